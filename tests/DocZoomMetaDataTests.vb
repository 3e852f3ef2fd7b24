''' <summary>
''' Checks that DocZoomMetaData saves into and loads from a DzSource subfolder, and that loading a
''' folder without one fails with a message. It also checks how the comma-separated Tag string maps
''' onto TagList and the case-insensitive ContainsTag.
''' </summary>
Public Class DocZoomMetaDataTests

    <Fact>
    Public Sub MetaDataIsSavedInsideDzSourceAndLoadedBack()
        Dim folder = Directory.CreateTempSubdirectory().FullName
        Directory.CreateDirectory(Path.Combine(folder, "DzSource"))
        Dim meta As New DocZoomMetaData With {.Title = "Book", .Author = "Ann", .Tag = "red, blue"}
        meta.Save(folder)

        Dim file = Path.Combine(folder, "DzSource", "DocZoomMetaData.xml")
        Assert.True(IO.File.Exists(file))
        ' The file holds exactly the ToXMLWithUTF8 string, so Save writes that output unchanged.
        Assert.Equal(meta.ToXMLWithUTF8(), IO.File.ReadAllText(file, Text.Encoding.UTF8))
        Dim loaded = DocZoomMetaData.Load(folder)
        Assert.Equal("Book", loaded.Title)
        Assert.Equal("Ann", loaded.Author)
        Assert.Equal({"red", "blue"}, loaded.TagList)

        meta.Title = "Book" & ChrW(12)
        Assert.Throws(Of InvalidOperationException)(Sub() meta.Save(folder))
    End Sub

    <Fact>
    Public Sub LoadingAFolderWithoutMetaDataThrows()
        Dim folder = Directory.CreateTempSubdirectory().FullName
        ' xUnit's Assert.Throws matches the exact type, so Load throws a plain Exception and not a
        ' subclass.
        Dim ex = Assert.Throws(Of Exception)(Sub() DocZoomMetaData.Load(folder))
        Assert.EndsWith(" does not exist or cannot be accessed.", ex.Message)
    End Sub

    <Fact>
    Public Sub TagsAreTrimmedListedAndMatchedIgnoringCase()
        Dim meta As New DocZoomMetaData With {.Tag = " Red, ,blue ,red,"}
        ' " Red, ,blue ,red," yields three tags: each piece is trimmed, empty pieces are dropped,
        ' and tags that differ only in case are both kept.
        Assert.Equal({"Red", "blue", "red"}, meta.TagList)
        ' Reading Tag joins TagList with ", ", so the odd spacing of the input is normalized.
        Assert.Equal("Red, blue, red", meta.Tag)
        Assert.True(meta.ContainsTag("BLUE"))
        Assert.False(meta.ContainsTag("green"))

        ' TagList is the live list behind Tag.
        meta.TagList.Add("green")
        Assert.Equal("Red, blue, red, green", meta.Tag)
        Assert.True(meta.ContainsTag("Green"))
    End Sub

End Class
