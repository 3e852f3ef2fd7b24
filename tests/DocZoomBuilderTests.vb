''' <summary>
''' Checks DocZoomBuilderInfo's XML persistence and its output-folder logic. One test builds
''' settings with nested BuildOption values and saves them four ways: a file, a UTF-8 file, XML with
''' the processing instruction and XML without it. It checks each copy, including that enums are
''' written by name and XmlIgnore members are dropped. Two further tests pin down how
''' OutputDocZoomFolderName depends on the number of items in ItemList, and how
''' ExistOutputDocZoomFolder turns items into folder names under OutputPath.
''' </summary>
Public Class DocZoomBuilderTests

    <Fact>
    Public Sub BuildSettingsRoundTripWithEnumNames()
        Dim dir = Directory.CreateTempSubdirectory().FullName
        Dim info As New DocZoomBuilderInfo With {.SourcePath = "in.pdf", .OutputPath = "out", .MakeDocFlow = True,
                                                 .SourceType = DocZoomBuilderInfo.EnumSourceType.TIFF,
                                                 .BuildType = DocZoomBuilderInfo.EnumBuildType.ChangedOnly}
        ' BuildOption is changed in place through the property, so it is already non-null on a new
        ' DocZoomBuilderInfo.
        info.BuildOption.OutputDPI = 300
        info.BuildOption.SkinFileName = "skin.xml"
        info.BuildOption.RenderingEngineType = BuildOption.EnumRenderingEngineType.Managed
        ' ItemList and AltPDFFilePathDictionary get content only so the loop below can show that
        ' they are not saved.
        info.ItemList.Add("a.pdf")
        info.AltPDFFilePathDictionary.Add("a.pdf", "b.pdf")

        Dim xml = info.ToXMLWithUTF8()
        ' The UTF-8 form must begin with this exact single-quoted declaration naming utf-8.
        Assert.StartsWith("<?xml version='1.0' encoding='utf-8'?>", xml)
        Assert.Contains("SourceType=""TIFF""", xml)
        Assert.Contains("BuildType=""ChangedOnly""", xml)
        Assert.Contains("RenderingEngineType=""Managed""", xml)

        info.SaveToFIle(Path.Combine(dir, "a.xml"))
        info.SaveToUTF8TextFIle(Path.Combine(dir, "b.xml"))
        ' Each pass checks one copy: two read back from disk and two parsed from strings, so the
        ' form without the processing instruction must load too.
        For Each loaded In {DocZoomBuilderInfo.LoadFromFile(Path.Combine(dir, "a.xml")), DocZoomBuilderInfo.LoadFromFile(Path.Combine(dir, "b.xml")),
                            DocZoomBuilderInfo.LoadFromXML(info.ToXML()), DocZoomBuilderInfo.LoadFromXML(info.ToXMLWithoutPI())}
            Assert.Equal("in.pdf", loaded.SourcePath)
            Assert.True(loaded.MakeDocFlow)
            Assert.Equal(DocZoomBuilderInfo.EnumSourceType.TIFF, loaded.SourceType)
            Assert.Equal(DocZoomBuilderInfo.EnumBuildType.ChangedOnly, loaded.BuildType)
            Assert.Equal(300, loaded.BuildOption.OutputDPI)
            Assert.Equal(BuildOption.EnumRenderingEngineType.Managed, loaded.BuildOption.RenderingEngineType)
            ' XmlIgnore members are not saved.
            Assert.Equal("", loaded.BuildOption.SkinFileName)
            ' The collections come back empty rather than Nothing, otherwise Assert.Empty would
            ' fail.
            Assert.Empty(loaded.ItemList)
            Assert.Empty(loaded.AltPDFFilePathDictionary)
        Next

        ' Character 12 (form feed) cannot appear in XML 1.0, so serializing this path must fail
        ' with InvalidOperationException instead of producing an unreadable file.
        info.SourcePath = "in" & ChrW(12) & ".pdf"
        Assert.Throws(Of InvalidOperationException)(Sub() info.ToXMLWithUTF8())
        ' The file save passes the same exception on instead of swallowing it.
        Assert.Throws(Of InvalidOperationException)(Sub() info.SaveToUTF8TextFIle(Path.Combine(dir, "b.xml")))
    End Sub

    ''' <summary>
    ''' With zero or one item the getter returns the stored name; from two items on it reports an
    ''' empty string.
    ''' </summary>
    <Fact>
    Public Sub OutputFolderNameIsHiddenForSeveralItems()
        Dim info As New DocZoomBuilderInfo With {.OutputDocZoomFolderName = "book"}
        Assert.Equal("book", info.OutputDocZoomFolderName)
        info.ItemList.Add("a.pdf")
        Assert.Equal("book", info.OutputDocZoomFolderName)
        info.ItemList.Add("b.pdf")
        Assert.Equal("", info.OutputDocZoomFolderName)
    End Sub

    ''' <summary>
    ''' ExistOutputDocZoomFolder is true only once a folder named after some item exists directly
    ''' under OutputPath.
    ''' </summary>
    <Fact>
    Public Sub OutputFolderExistsForAnItemMappedToItsName()
        Dim root = Directory.CreateTempSubdirectory().FullName
        Dim output = Directory.CreateDirectory(Path.Combine(root, "out")).FullName
        Dim info As New DocZoomBuilderInfo With {.OutputPath = output}
        ' An empty ItemList gives false even though OutputPath itself exists.
        Assert.False(info.ExistOutputDocZoomFolder())

        ' A file item drops its extension and '#' becomes '_'.
        info.ItemList.Add(Path.Combine(root, "report#1.pdf"))
        Assert.False(info.ExistOutputDocZoomFolder())
        ' "report#1.pdf" maps to "report_1": the extension is dropped and '#' becomes '_'.
        Directory.CreateDirectory(Path.Combine(output, "report_1"))
        Assert.True(info.ExistOutputDocZoomFolder())

        ' A folder item keeps its full name, dots included.
        info.ItemList(0) = Directory.CreateDirectory(Path.Combine(root, "scans#2.v1")).FullName
        Assert.False(info.ExistOutputDocZoomFolder())
        ' After the insert, the matching folder item sits at index 1 behind a file with no folder,
        ' so the check looks past the first item.
        info.ItemList.Insert(0, Path.Combine(root, "missing.pdf"))
        Directory.CreateDirectory(Path.Combine(output, "scans_2.v1"))
        Assert.True(info.ExistOutputDocZoomFolder())
    End Sub

End Class
