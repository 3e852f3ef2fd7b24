' Gives a derived type T XML load and save through one XmlSerializer per T. Objects come in from a
' file path or an XML string. They go out as a string or a file. Output either carries the utf-16
' declaration that a StringWriter produces or has no declaration, with a utf-8 declaration written
' in front.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Public MustInherit Class XmlSerializableClassBase(Of T)
    ''' <summary>
    ''' Shared per closed generic type, so it is built once and reused by every load and save of
    ''' that T.
    ''' </summary>
    Private Shared oSerializer As New XmlSerializer(GetType(T))

    Public Shared Function LoadFromFile(ByVal sPath As String) As T
        If Not File.Exists(sPath) Then
            Throw New Exception(sPath & " does not exist or cannot be accessed.")
        End If
        ' FileShare.ReadWrite lets the file be read while another handle has it open for writing.
        Dim oFS As New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        ' Byte-order-mark detection lets files written as UTF-8 or as Unicode both load here.
        Dim oSR As New StreamReader(oFS, True)
        Dim oReturn As T
        ' Finally closes both streams even when deserialization throws, and the exception still
        ' reaches the caller.
        Try
            oReturn = oSerializer.Deserialize(oSR)
        Finally
            oSR.Close()
            oFS.Close()
        End Try
        oSR = Nothing
        oFS = Nothing
        Return oReturn
    End Function

    Public Shared Function LoadFromXML(ByVal sXML As String) As T
        Dim oSR As New StringReader(sXML)
        Dim oReturn As T = oSerializer.Deserialize(oSR)
        Return oReturn
    End Function

    Public Function ToXML() As String
        Dim oSW As New StringWriter
        ' Serializing into a StringWriter puts an encoding="utf-16" declaration at the top of the
        ' result.
        oSerializer.Serialize(oSW, Me)
        Dim sReturn As String = oSW.ToString()
        oSW.Close()
        Return sReturn
    End Function

    Public Function ToXMLWithoutPI() As String
        Try
            Dim objStringBuilder As New StringBuilder()
            Dim xmlWriterSettings As New XmlWriterSettings()
            ' The declaration is left out so callers can put their own in front, as ToXMLWithUTF8
            ' and SaveToFIle do.
            xmlWriterSettings.OmitXmlDeclaration = True
            xmlWriterSettings.Indent = True
            Using xmlWriter As XmlWriter = XmlWriter.Create(objStringBuilder, xmlWriterSettings)
                oSerializer.Serialize(xmlWriter, Me)
                Return objStringBuilder.ToString()
            End Using


        Catch e As Exception
            ' A serialization failure is passed on, so no caller saves an empty body as success.
            Throw
        End Try

    End Function

    Public Function ToXMLWithUTF8() As String
        Return "<?xml version='1.0' encoding='utf-8'?>" & vbCrLf & ToXMLWithoutPI()
    End Function

    Public Sub SaveToFIle(ByVal sPath As String)
        ' Unicode bytes, as the utf-16 declaration from ToXML says.
        Dim oSW As New StreamWriter(sPath, False, System.Text.Encoding.Unicode)
        oSW.Write(ToXML())
        oSW.Close()
    End Sub

    Public Sub SaveToUTF8TextFIle(ByVal sPath As String)
        SaveToFIle(sPath, System.Text.Encoding.UTF8)
    End Sub

    Public Sub SaveToFIle(ByVal sPath As String, ByVal encoding As System.Text.Encoding)
        Using oSW As New StreamWriter(sPath, False, encoding)
            ' Only a UTF-8 encoding gets the hand-written utf-8 declaration ahead of the
            ' declaration-free body. Any other encoding writes the ToXML output with its utf-16
            ' declaration.
            If encoding.BodyName.ToLower() = "utf-8" OrElse encoding.BodyName.ToLower() = "utf8" Then
                oSW.Write("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf)
                oSW.Write(ToXMLWithoutPI())
            Else
                oSW.Write(ToXML())

            End If
        End Using
    End Sub

End Class
