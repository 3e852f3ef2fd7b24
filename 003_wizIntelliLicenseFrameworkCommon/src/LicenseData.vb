' XML-serializable result record: ResultCode starts at -1 and the strings start empty until set or
' loaded.
Imports System
Imports System.Xml.Serialization


Public Class LicenseData
    Inherits XmlSerializableClassBase(Of LicenseData)

    Public ResultCode As Integer = -1
    Public Message As String = ""
    Public License As String = ""
    Public Tag As String = ""

End Class
