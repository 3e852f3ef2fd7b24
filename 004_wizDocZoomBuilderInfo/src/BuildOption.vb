' Holds rendering and output settings that XmlSerializer writes as attributes, with defaults such
' as 150, 95 and 256. SkinFileName is left out of the XML, so a loaded instance has it empty.
Imports System.Xml.Serialization

Public Class BuildOption

    Public Enum EnumRenderingEngineType
        Managed
        Unmanaged
    End Enum


    <XmlAttribute()> _
    Public OutputDPI As Integer = 150

    <XmlAttribute()> _
    Public ImagePdfDPI As Integer = 96

    <XmlAttribute()> _
    Public ChangeOutputExtToXML As Boolean = False

    <XmlAttribute()> _
    Public DocZoomQuality As Integer = 95

    <XmlAttribute()> _
    Public DocZoomTileSize As Integer = 256

    <XmlIgnore()> _
    Public SkinFileName As String = ""

    <XmlAttribute()> _
    Public RenderingEngineType As EnumRenderingEngineType = EnumRenderingEngineType.Unmanaged

End Class
