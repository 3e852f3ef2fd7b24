' Holds flat string fields that are saved to and loaded from XML through XmlSerializableClassBase.
' Every field starts empty except AppVersion, so a new instance serializes with version 1.0.0.
Imports System.Xml.Serialization
Imports System

Public Class ActivationInfo
    Inherits XmlSerializableClassBase(Of ActivationInfo)

    Public UserName As String = ""
    Public CompanyName As String = ""
    Public EmailAddress As String = ""
    Public SerialNumber As String = ""
    Public AppID As String = ""
    Public AppVersion As String = "1.0.0"
    Public HardwareID As String = ""
    Public LocaleID As String = ""
    Public CultureName As String = ""
    Public Tag As String = ""

End Class
