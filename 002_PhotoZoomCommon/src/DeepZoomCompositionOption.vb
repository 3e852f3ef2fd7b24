' Holds the tile settings for building one image pyramid and persists them as XML attributes on a
' single root element. ToXML feeds the file save, the string without a declaration and Clone.
' LoadFromFile and LoadFromXML deserialize through the same shared serializer, so the saved and
' loaded formats stay identical.
Imports System.Xml.Serialization

Public Class DeepZoomCompositionOption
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
    ''' One serializer for this type, shared by all instances and by the Shared load methods.
    ''' </summary>
    Private Shared oSerialize As New XmlSerializer(GetType(DeepZoomCompositionOption))
    Public Function ToXML() As String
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
            ' Parsing the serialized text and keeping only the root element's markup strips the
            ' XML declaration; on any error the result is an empty string.
            xDom.LoadXml(ToXML)
            s = xDom.DocumentElement.OuterXml
        Catch ex As Exception
            s = ""
        End Try

        Return s

    End Function

    Public Sub SaveToFile(ByVal sPath As String)
        SaveToFile(sPath, System.Text.Encoding.Unicode)
    End Sub

    Public Sub SaveToFile(ByVal sPath As String, ByVal encoding As System.Text.Encoding)
        Dim SW As New System.IO.StreamWriter(sPath, False, encoding)
        SW.Write(Me.ToXML)
        SW.Close()
        SW = Nothing
    End Sub

    Public Shared Function LoadFromFile(ByVal sPath As String) As DeepZoomCompositionOption
        ' Fails early with a message naming the path, instead of leaving the FileStream
        ' constructor to raise its own error.
        If System.IO.File.Exists(sPath) = False Then
            Throw New Exception(sPath & " does not exist or cannot be accessed. - DeepZoomCompositionOption.LoadFromFile")
        End If

        Dim FS As New System.IO.FileStream(sPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

        Dim ResultObject As DeepZoomCompositionOption
        ' The encoding is detected from the byte-order mark, which pairs with the UTF-16 default
        ' of SaveToFile.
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

    Public Shared Function LoadFromXML(ByVal sXML As String) As DeepZoomCompositionOption
        Dim ResultObject As DeepZoomCompositionOption
        Dim SR As New System.IO.StringReader(sxml)
        ResultObject = oSerialize.Deserialize(sr)
        Return ResultObject

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Copies by serializing and reading back, so the clone shares no object references with
        ' this instance.
        Return DeepZoomCompositionOption.LoadFromXML(Me.ToXML)
    End Function
End Class
