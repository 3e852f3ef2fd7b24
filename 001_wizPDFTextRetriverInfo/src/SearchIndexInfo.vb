' Index root: one P element per page plus a v version attribute, persisted through the base.
Imports System.Collections.Generic
Imports System.Xml.Serialization

Public Class SearchIndexInfo
    Inherits XmlSerializableClassBase(Of SearchIndexInfo)

    <XmlElement("P")>
    Public PageTextInfos As New System.Collections.Generic.List(Of PageTextInfo)

    <XmlAttribute("v")>
    Public Version As Int32 = 1

End Class
