' XML-serializable result: ResultCode starts at -1 and the strings start empty until set or
' loaded.
Imports System
Imports System.Xml.Serialization


Public Class TaskResult
    Inherits XmlSerializableClassBase(Of TaskResult)

    Public ResultCode As Integer = -1
    Public Message As String = ""
    Public Tag As String = ""

End Class
