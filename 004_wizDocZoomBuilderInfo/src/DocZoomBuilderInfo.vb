' Describes one build job: source and output paths, source and build type, flags and a nested
' BuildOption. It loads from a file or string and saves as XML through one shared XmlSerializer.
' Fields marked XmlIgnore, including ItemList and the path dictionaries, live only at run time and
' start empty after a load. ItemList drives both OutputDocZoomFolderName and
' ExistOutputDocZoomFolder.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Text

Public Class DocZoomBuilderInfo

    Public Enum EnumSourceType
        PDF
        TIFF
        ImageFolder
    End Enum

    Public Enum EnumBuildType
        Full
        ChangedOnly
        ComponentOnly
    End Enum

#Region " Property or Field "
    <XmlAttribute()> _
    Public SourcePath As String = ""

    <XmlAttribute()> _
    Public OutputPath As String = ""

    <XmlAttribute()> _
    Public SourceType As EnumSourceType = EnumSourceType.PDF

    <XmlAttribute()> _
    Public BuildType As EnumBuildType = EnumBuildType.Full

    <XmlAttribute()> _
    Public IncludeViewerComponent As Boolean = True

    <XmlAttribute()> _
    Public MakeContentsFolder As Boolean = True

    <XmlAttribute()> _
    Public MakeDocFlow As Boolean = False

    ''' <summary>
    ''' With no XmlAttribute, this is written as a child element, and its own fields become
    ''' attributes of that element.
    ''' </summary>
    Public BuildOption As BuildOption = New BuildOption()

    Private _outputDocZoomFolderName As String = ""

    <XmlIgnore()> _
    Public Property OutputDocZoomFolderName() As String
        Get
            ' With two or more items the name is empty, whatever was set. With zero or one item
            ' the stored value comes back.
            If ItemList.Count > 1 Then
                Return ""
            Else
                Return _outputDocZoomFolderName
            End If
        End Get
        Set(ByVal value As String)
            _outputDocZoomFolderName = value
        End Set
    End Property

    <XmlIgnore()> _
    Public AltPDFFilePathDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

    <XmlIgnore()> _
    Public AltBookmarkFilePathDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

    <XmlIgnore()> _
    Public ImportDataFilePathDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

    Public Enum EnumImportDataType
        PPTDocumentData
    End Enum

    <XmlIgnore()> _
    Public ImportDataFileType As EnumImportDataType = EnumImportDataType.PPTDocumentData

    <XmlIgnore()> _
    Public ItemList As List(Of String) = New List(Of String)

#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Built once for the type and reused by every load and save method instead of being created
    ''' per call.
    ''' </summary>
    Private Shared oSerializer As XmlSerializer = New XmlSerializer(GetType(DocZoomBuilderInfo))

    Public Shared Function LoadFromFile(ByVal sPath As String) As DocZoomBuilderInfo

        If Not IO.File.Exists(sPath) Then
            Throw New Exception(sPath & " does not exist or cannot be accessed.")
        End If

        ' FileShare.ReadWrite lets the file be read while another process still has it open for
        ' writing.
        Dim oStream As IO.FileStream = New IO.FileStream(sPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

        ' Byte-order-mark detection lets files from both save paths read back: Unicode from
        ' SaveToFIle and BOM-prefixed UTF-8 from SaveToUTF8TextFIle.
        Dim oReader As IO.StreamReader = New IO.StreamReader(oStream, True)
        Dim oResult As DocZoomBuilderInfo
        Try
            ' If Deserialize throws on bad XML, Finally still closes the reader and stream before
            ' the exception leaves.
            oResult = DirectCast(oSerializer.Deserialize(oReader), DocZoomBuilderInfo)
        Finally
            oReader.Close()
            oStream.Close()
        End Try
        oReader = Nothing
        oStream = Nothing
        Return oResult

    End Function

    Public Shared Function LoadFromXML(ByVal sXML As String) As DocZoomBuilderInfo

        Dim oReader As IO.StringReader = New IO.StringReader(sXML)
        Dim oResult As DocZoomBuilderInfo = DirectCast(oSerializer.Deserialize(oReader), DocZoomBuilderInfo)
        Return oResult

    End Function

#End Region

#Region " Normal Methods "

    Public Function ToXML() As String

        Dim oWriter As IO.StringWriter = New IO.StringWriter
        ' StringWriter reports UTF-16, so the output starts with a utf-16 declaration.
        oSerializer.Serialize(oWriter, Me)
        ToXML = oWriter.ToString
        oWriter.Close()

    End Function

    Public Function ToXMLWithoutPI() As String

        Try
            Dim sb As StringBuilder = New StringBuilder()
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            ' The declaration is left out so ToXMLWithUTF8 and the UTF-8 save can write their own
            ' utf-8 one instead of utf-16.
            settings.OmitXmlDeclaration = True
            settings.Indent = True
            Using writer As XmlWriter = XmlWriter.Create(sb, settings)
                oSerializer.Serialize(writer, Me)
                Return sb.ToString
            End Using
        Catch ex As Exception
            ' A serialization failure is passed on, so neither ToXMLWithUTF8 nor a UTF-8 save gives
            ' only the declaration as success.
            Throw
        End Try

    End Function

    Public Function ToXMLWithUTF8() As String

        ' Only the declaration says utf-8; the result is still a .NET string until it is written
        ' with a UTF-8 encoding.
        Return "<?xml version='1.0' encoding='utf-8'?>" & vbCrLf & ToXMLWithoutPI()

    End Function

    Public Sub SaveToFIle(ByVal sPath As String)

        ' Unicode bytes, as the utf-16 declaration from ToXML says.
        Dim oWriter As New IO.StreamWriter(sPath, False, Encoding.Unicode)
        oWriter.Write(ToXML)
        oWriter.Close()

    End Sub

    Public Sub SaveToUTF8TextFIle(ByVal sPath As String)

        ' Encoding.UTF8 makes StreamWriter write a byte-order mark before the text.
        SaveToFIle(sPath, Encoding.UTF8)

    End Sub

    Public Sub SaveToFIle(ByVal sPath As String, encoding As Encoding)

        Using oWriter As New IO.StreamWriter(sPath, False, encoding)
            ' UTF8Encoding reports BodyName "utf-8", so it gets the utf-8 declaration. Any other
            ' encoding writes ToXML output unchanged.
            If encoding.BodyName.ToLower() = "utf-8" OrElse encoding.BodyName.ToLower() = "utf8" Then
                oWriter.Write("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf)
                oWriter.Write(ToXMLWithoutPI)
            Else
                oWriter.Write(ToXML)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns True at the first item whose output folder already exists, and False for an empty
    ''' ItemList. Example: file item C:\in\a#b.pdf gives a#b, then a_b, so the check is
    ''' OutputPath\a_b.
    ''' </summary>
    Public Function ExistOutputDocZoomFolder() As Boolean
        Dim sOutputDocZoomPath As String = ""
        For Each itm As String In Me.ItemList
            If System.IO.Directory.Exists(itm) Then
                ' A folder item keeps its whole last segment, so a dot in a folder name is not cut
                ' off as an extension.
                sOutputDocZoomPath = IO.Path.Combine(Me.OutputPath, IO.Path.GetFileName(itm).Replace("#", "_"))
            Else
                sOutputDocZoomPath = IO.Path.Combine(Me.OutputPath, IO.Path.GetFileNameWithoutExtension(itm).Replace("#", "_"))
            End If
            If IO.Directory.Exists(sOutputDocZoomPath) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
