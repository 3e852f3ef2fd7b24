' Gives each derived data class XML round-tripping through one XmlSerializer, created once for
' each T and shared by all its instances. Derived classes pass themselves as T, so the serializer
' matches the instance being written. Loading reads from a file or a string. Saving goes through
' ToXML, whose StringWriter produces a utf-16 declaration, or through ToXMLWithoutPI, which
' SaveToFIle prefixes with its own utf-8 declaration when the target encoding is UTF-8.
Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization


Public MustInherit Class XmlSerializableClassBase(Of T)
    Private Shared oSerializer As New XmlSerializer(GetType(T))

    Public Shared Function LoadFromFile(ByVal sPath As String) As T

        If Not System.IO.File.Exists(sPath) Then
            Throw New Exception(sPath & " does not exist or cannot be accessed.")
        End If

        ' FileShare.ReadWrite lets the read succeed while another handle holds the file open for
        ' writing. The True argument makes the reader detect the encoding from a byte order mark.
        Dim oFs As New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim oSr As New StreamReader(oFs, True)
        Dim oResult As T

        Try
            oResult = CType(oSerializer.Deserialize(oSr), T)
        Finally
            oSr.Close()
            oFs.Close()
        End Try

        oSr = Nothing
        oFs = Nothing
        Return oResult
    End Function

    Public Shared Function LoadFromXML(ByVal sXML As String) As T

        Dim oSr As New StringReader(sXML)
        Dim oResult As T

        oResult = CType(oSerializer.Deserialize(oSr), T)

        Return oResult
    End Function

    Public Overridable Function ToXML() As String
        Dim oSw As New StringWriter()

        oSerializer.Serialize(oSw, Me)

        ToXML = oSw.ToString()
        oSw.Close()
    End Function

    Public Function ToXMLWithoutPI() As String
        ' Remove PI from XML
        Try
            Dim sb As New StringBuilder()

            Dim settings As New XmlWriterSettings()
            ' The declaration is left out so the caller can write one that matches the file's
            ' encoding, as SaveToFIle does.
            settings.OmitXmlDeclaration = True

            settings.Indent = True

            Using writer As XmlWriter = XmlWriter.Create(sb, settings)
                oSerializer.Serialize(writer, Me)
                Return sb.ToString()
            End Using
        Catch e As Exception
            ' A serialization failure is passed on, so no caller saves an empty body as success.
            Throw
        End Try

    End Function

    Public Sub SaveToFIle(ByVal sPath As String)

        ' Unicode bytes, as the utf-16 declaration from ToXML says.
        Dim oSw As New StreamWriter(sPath, False, System.Text.Encoding.Unicode)
        oSw.Write(ToXML())
        oSw.Close()
    End Sub

    Public Sub SaveToUTF8TextFIle(ByVal sPath As String)
        SaveToFIle(sPath, System.Text.Encoding.UTF8)
    End Sub

    Public Sub SaveToFIle(ByVal sPath As String, ByVal encoding As System.Text.Encoding)
        Using oSw As New StreamWriter(sPath, False, encoding)

            ' BodyName is compared in lowercase, so Encoding.UTF8 takes this branch. Any other
            ' encoding gets the ToXML text unchanged, with its utf-16 declaration.
            If encoding.BodyName.ToLower() = "utf-8" OrElse encoding.BodyName.ToLower = "utf8" Then
                oSw.Write("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf)
                oSw.Write(ToXMLWithoutPI())
            Else
                oSw.Write(ToXML())
            End If
        End Using
    End Sub
End Class
