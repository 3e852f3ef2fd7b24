' Holds one page's geometry (rotation, index, full size and the visible box edges) together with
' the text runs found on it. Short attribute names keep the serialized index compact.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization

Public Class PageTextInfo

    <XmlAttribute("r")>
    Public Rotation As Integer = 0

    <XmlAttribute("i")>
    Public PageIndex As Integer = 0

    <XmlAttribute("w")>
    Public Width As Single = 0

    <XmlAttribute("h")>
    Public Height As Single = 0

    <XmlAttribute("vw")>
    Public VisibleWidth As Single = 0

    <XmlAttribute("vh")>
    Public VisibleHeight As Single = 0

    <XmlAttribute("vl")>
    Public VisibleLeft As Single = 0

    <XmlAttribute("vb")>
    Public VisibleBottom As Single = 0

    <XmlAttribute("vt")>
    Public VisibleTop As Single = 0

    <XmlAttribute("vr")>
    Public VisibleRight As Single = 0

    ''' <summary>
    ''' Each run becomes a repeated W child element of the page, with no wrapping list element.
    ''' </summary>
    <XmlElement("W")>
    Public TextRuns As New System.Collections.Generic.List(Of TextRunInfo)


End Class
