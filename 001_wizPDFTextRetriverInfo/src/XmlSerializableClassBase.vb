' Generic base that gives a class XML persistence. Shared functions build a T from a file or a
' string, and instance methods turn the object into XML text or write it to a file. Each path goes
' through one XmlSerializer kept per type T. Text from ToXML carries a utf-16 declaration, so the
' saving methods either write UTF-16 bytes or, for UTF-8, write their own declaration before
' undeclared XML.
Imports System.Text
Imports System.IO
Imports System
Imports System.Xml
Imports System.Xml.Serialization

Public MustInherit Class XmlSerializableClassBase(Of T)

    ''' <summary>
    ''' A shared field of a generic class exists once per constructed type, so each T builds its
    ''' serializer once rather than on every call.
    ''' </summary>
    Shared oSerializer As XmlSerializer = New XmlSerializer(GetType(T))

    Public Shared Function LoadFromFile(ByVal sPath As String) As T
        If Not System.IO.File.Exists(sPath) Then
            Throw New Exception(sPath & " does not exist or cannot be accessed.")
        End If
        ' Open and deserialize the file
        Dim ofs As New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim objRet As T
        ' True makes the reader take the encoding from a byte order mark, so files saved as UTF-16
        ' or UTF-8 both load back.
        Dim sr As StreamReader = New StreamReader(ofs, True)
        ' The Finally closes both streams even when Deserialize throws on malformed XML.
        Try
            objRet = oSerializer.Deserialize(sr)
        Finally
            sr.Close()
            ofs.Close()
        End Try
        sr = Nothing
        ofs = Nothing
        Return objRet
    End Function
    Public Shared Function LoadFromXML(ByVal sXML As String) As T

        Dim objRet As T
        Dim strReader As StringReader
        strReader = New StringReader(sXML)
        objRet = oSerializer.Deserialize(strReader)
        Return objRet
    End Function
    Public Function ToXML() As String
        Dim strXML As String

        Dim sw As StringWriter = New StringWriter()
        oSerializer.Serialize(sw, Me)

        strXML = sw.ToString()
        sw.Close()
        Return strXML
    End Function
    ''' <summary>
    ''' Produces indented XML with no declaration, for callers that write their own encoding header.
    ''' </summary>
    Public Function ToXMLWithoutPI() As String

        Try
            Dim sb As New StringBuilder()
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.OmitXmlDeclaration = True
            settings.Indent = True

            Using writer As XmlWriter = XmlWriter.Create(sb, settings)
                oSerializer.Serialize(writer, Me)

                Return sb.ToString()
            End Using
        Catch ex As Exception
            ' A serialization failure is passed on, so no caller saves an empty body as success.
            Throw
        End Try
    End Function
    Public Sub SaveToFIle(ByVal sPath As String)
        ' Unicode bytes, as the utf-16 declaration from ToXML says.
        Dim writer As StreamWriter = New StreamWriter(sPath, False, Encoding.Unicode)

        writer.Write(ToXML())

        writer.Close()
    End Sub
    Public Sub SaveToUTF8TextFIle(ByVal sPath As String)
        SaveToFIle(sPath, System.Text.Encoding.UTF8)
    End Sub
    Public Sub SaveToFIle(ByVal sPath As String, encoding As Encoding)
        Using writer As StreamWriter = New StreamWriter(sPath, False, encoding)

            ' BodyName is "utf-8" for UTF8Encoding. The declaration is written here because the
            ' one from ToXML would name utf-16.
            If encoding.BodyName.ToLower = "utf-8" OrElse encoding.BodyName.ToLower = "utf8" Then
                writer.Write("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf)
                writer.Write(ToXMLWithoutPI)
            Else
                writer.Write(ToXML())
            End If

        End Using
    End Sub
End Class
