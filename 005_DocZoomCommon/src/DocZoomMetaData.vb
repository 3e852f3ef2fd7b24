' Holds a document's title, author, dates and tags, and stores them as UTF-8 XML in a DzSource
' subfolder of a given folder through the inherited serializer. Tags live in a list, but XML
' carries them only as the comma-joined Tag string.
Imports System.Collections.Generic

Public Class DocZoomMetaData
    Inherits XmlSerializableClassBase(Of DocZoomMetaData)

    ' Property Member
    Private m_tagList As New List(Of String)

    ' Property
    ' handles "tags" dynamically
    Public Property Tag As String
        Get
            Return String.Join(", ", m_tagList.ToArray())
        End Get
        Set(ByVal value As String)
            Dim ss() As String
            ' Empty and blank pieces are dropped and the rest trimmed, so " a, ,b " stores "a" and
            ' "b", and the getter returns "a, b".
            ss = Split(value, ",")
            m_tagList.Clear()
            For i As Integer = 0 To ss.Length - 1
                If ss(i).Trim <> "" Then
                    m_tagList.Add(ss(i).Trim)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Kept out of XML so tags are not written twice, and it returns the live list, so edits here
    ''' show up in Tag.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public ReadOnly Property TagList As List(Of String)
        Get
            Return m_tagList
        End Get
    End Property

    ' Shared Functions
    Public Shared Function Load(ByVal DocZoomFolderPath As String) As DocZoomMetaData
        ' Uses the same path as Save so the two round-trip.
        Dim sPath As String = System.IO.Path.Combine(DocZoomFolderPath, "DzSource", "DocZoomMetaData.xml")
        Return DocZoomMetaData.LoadFromFile(sPath)
    End Function

    Public Sub Save(ByVal DocZoomFolderPath As String)
        Dim sPath As String = System.IO.Path.Combine(DocZoomFolderPath, "DzSource", "DocZoomMetaData.xml")
        SaveToUTF8TextFIle(sPath)
    End Sub

    Public Function ContainsTag(ByVal tag As String) As Boolean
        For Each t As String In m_tagList
            ' Matching ignores case, so "Draft" matches a stored "draft".
            If t.ToLower() = tag.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Title As String = ""
    Public Author As String = ""
    Public CreationDate As String = ""
    Public LastModifiedDate As String = ""

End Class
