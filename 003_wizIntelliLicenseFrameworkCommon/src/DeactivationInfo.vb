' Flat record that is saved to and loaded from XML. Its strings start empty, and DeactivatedTime
' holds the local time of construction unless the loaded XML supplies that element.
Imports System.Xml.Serialization
Imports System

Public Class DeactivationInfo
    Inherits XmlSerializableClassBase(Of DeactivationInfo)

    Public AppID As String = ""
    Public Code As String = ""
    Public HardwareID As String = ""
    Public DeactivatedTime As DateTime = Now
    Public UserName As String = ""
    Public CompanyName As String = ""
    Public EmailAddress As String = ""
    Public SerialNumber As String = ""
    Public MachineName As String = ""
    Public Tag As String = ""

End Class
