' Holds tile settings at two levels, one set for each image and one for the collection, as public
' fields that XmlSerializer writes as attributes of a single root element. ToXML is the single
' serialization point: the file save, the string without a declaration and Clone all build on it.
' LoadFromFile and LoadFromXML read the same format back through the one shared serializer.
Imports System.Xml.Serialization

Public Class DeepZoomCollectionOption
    Implements ICloneable


    Public Enum EnumTileFormat
        JPG
        PNG
        WDP
    End Enum
    <Xml.Serialization.XmlAttribute()> Public TileSize As Integer = 256
    <Xml.Serialization.XmlAttribute()> Public TileFormat As EnumTileFormat = EnumTileFormat.JPG
    <Xml.Serialization.XmlAttribute()> Public ImageQuality As Double = 0.95

    <Xml.Serialization.XmlAttribute()> Public TileOverlap As Integer = 1

    ''' <summary>
    ''' ReadOnly, so every instance keeps 256 here and, unlike its neighbours, callers cannot set
    ''' it.
    ''' </summary>
    <Xml.Serialization.XmlAttribute()> Public ReadOnly CollectionTileSize As Integer = 256
    <Xml.Serialization.XmlAttribute()> Public CollectionTileFormat As EnumTileFormat = EnumTileFormat.JPG
    <Xml.Serialization.XmlAttribute()> Public CollectionImageQuality As Double = 0.9
    <Xml.Serialization.XmlAttribute()> Public CollectionTileOverlap As Integer = 1

    ''' <summary>
    ''' Built once and shared by every instance and by the Shared loaders, so the serializer for
    ''' this type is not rebuilt on each call.
    ''' </summary>
    Private Shared oSerialize As New XmlSerializer(GetType(DeepZoomCollectionOption))
    Public Function ToXML() As String
        ' StringWriter reports UTF-16, so the XML declaration written here names utf-16 whatever
        ' encoding the text is later saved in.
        Dim SW As New System.IO.StringWriter
        oSerialize.Serialize(SW, Me)
        Dim sXml As String = SW.ToString
        SW.Close()
        SW = Nothing
        Return sXml
    End Function

    Public Function ToXMLWithoutPI() As String

        Dim s As String
        Try
            Dim xDom As New Xml.XmlDocument
            ' Reparsing and keeping only the root element's OuterXml drops the XML declaration;
            ' any parse failure returns an empty string instead of throwing.
            xDom.LoadXml(ToXML)
            s = xDom.DocumentElement.OuterXml
        Catch ex As Exception
            s = ""
        End Try

        Return s

    End Function

    Public Sub SaveToFile(ByVal sPath As String)
        ' The Unicode (UTF-16) default matches the encoding that ToXML names in its declaration.
        SaveToFile(sPath, System.Text.Encoding.Unicode)
    End Sub

    Public Sub SaveToFile(ByVal sPath As String, ByVal encoding As System.Text.Encoding)
        Dim SW As New System.IO.StreamWriter(sPath, False, encoding)
        SW.Write(Me.ToXML)
        SW.Close()
        SW = Nothing
    End Sub

    Public Shared Function LoadFromFile(ByVal sPath As String) As DeepZoomCollectionOption


        If System.IO.File.Exists(sPath) = False Then
            Throw New Exception(sPath & " does not exist or cannot be accessed. - DeepZoomGenerationOption.LoadFromFile")
        End If

        ' FileShare.ReadWrite lets the file be opened even while another process has it open for
        ' writing.
        Dim FS As New System.IO.FileStream(sPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

        Dim ResultObject As DeepZoomCollectionOption
        ' True makes the reader detect the encoding from a byte-order mark, so files saved with
        ' the Unicode default read back correctly.
        Dim SR As New System.IO.StreamReader(FS, True)
        Try
            ResultObject = oSerialize.Deserialize(sr)
        Finally
            sr.Close()
            FS.Close()
        End Try
        FS = Nothing
        SR = Nothing
        Return ResultObject

    End Function

    Public Shared Function LoadFromXML(ByVal sXML As String) As DeepZoomCollectionOption
        Dim ResultObject As DeepZoomCollectionOption
        Dim SR As New System.IO.StringReader(sxml)
        ResultObject = oSerialize.Deserialize(sr)
        Return ResultObject

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Deep copy by XML round trip: only members the serializer writes are carried over to the
        ' new instance.
        Return DeepZoomCollectionOption.LoadFromXML(Me.ToXML)
    End Function
End Class
