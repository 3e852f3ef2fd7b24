''' <summary>
''' Exercises SearchIndexInfo, the index of pages and text runs. NewIndex builds one page with one
''' run, and AssertSameIndex checks any loaded copy against it, so every save and load path is held
''' to the same expectations. Further tests pin the short XML attribute names, the version default
''' for files without one, the error for a missing file, the percentage encoding of glyph positions
''' and the run's rectangle helpers.
''' </summary>
Public Class PdfTextIndexTests

    Private Shared Function NewIndex() As SearchIndexInfo
        ' FontName, FontSize and GlyphPositions are set so AssertSameIndex can show they are
        ' dropped. GlyphPositionString is set by hand and does not match GlyphPositions, which
        ' would give "0", so the "0,50" read back proves that saving does not recompute it.
        Dim run As New TextRunInfo With {.Text = "Hello", .Left = 10, .Top = 20, .Right = 60, .Bottom = 30,
                                         .FontName = "Arial", .FontSize = 12, .GlyphPositionString = "0,50"}
        run.GlyphPositions.Add(New PointF(10, 20))
        Dim page As New PageTextInfo With {.PageIndex = 3, .Rotation = 90, .Width = 612, .Height = 792}
        page.TextRuns.Add(run)
        Dim index As New SearchIndexInfo With {.Version = 2}
        index.PageTextInfos.Add(page)
        Return index
    End Function

    Private Shared Sub AssertSameIndex(loaded As SearchIndexInfo)
        Assert.Equal(2, loaded.Version)
        Dim page = Assert.Single(loaded.PageTextInfos)
        Assert.Equal(3, page.PageIndex)
        Assert.Equal(90, page.Rotation)
        Assert.Equal(792.0F, page.Height)
        Dim run = Assert.Single(page.TextRuns)
        Assert.Equal("Hello", run.Text)
        Assert.Equal(60.0, run.Right)
        Assert.Equal("0,50", run.GlyphPositionString)
        ' XmlIgnore fields are not saved.
        Assert.Equal("", run.FontName)
        Assert.Equal(0.0, run.FontSize)
        Assert.Empty(run.GlyphPositions)
    End Sub

    <Fact>
    Public Sub SearchIndexRoundTripsThroughFilesAndXml()
        Dim dir = Directory.CreateTempSubdirectory().FullName
        Dim index = NewIndex()
        index.SaveToFIle(Path.Combine(dir, "a.xml"))
        index.SaveToUTF8TextFIle(Path.Combine(dir, "b.xml"))
        AssertSameIndex(SearchIndexInfo.LoadFromFile(Path.Combine(dir, "a.xml")))
        AssertSameIndex(SearchIndexInfo.LoadFromFile(Path.Combine(dir, "b.xml")))
        AssertSameIndex(SearchIndexInfo.LoadFromXML(index.ToXML()))
        AssertSameIndex(SearchIndexInfo.LoadFromXML(index.ToXMLWithoutPI()))
        ' The UTF-8 save writes the single-quoted declaration at the very start of the file.
        Assert.StartsWith("<?xml version='1.0' encoding='utf-8'?>", File.ReadAllText(Path.Combine(dir, "b.xml")))

        ' Text that XML cannot hold (a form feed) makes the UTF-8 save fail loudly, and the file can be saved again.
        index.PageTextInfos(0).TextRuns(0).Text = "Hello" & ChrW(12)
        Assert.Throws(Of InvalidOperationException)(Sub() index.SaveToUTF8TextFIle(Path.Combine(dir, "b.xml")))
        ' After the failed save, the same path can be written again and loads correctly.
        index.PageTextInfos(0).TextRuns(0).Text = "Hello"
        index.SaveToUTF8TextFIle(Path.Combine(dir, "b.xml"))
        AssertSameIndex(SearchIndexInfo.LoadFromFile(Path.Combine(dir, "b.xml")))
    End Sub

    <Fact>
    Public Sub SearchIndexXmlUsesCompactNames()
        Dim xml = NewIndex().ToXMLWithoutPI()
        ' The XML uses short attribute names: v for the version, P with r, i, w and h for a page,
        ' and W with T, l, t, r, b and gtp for a run, in this order.
        Assert.Contains("v=""2""", xml)
        Assert.Contains("<P r=""90"" i=""3"" w=""612"" h=""792""", xml)
        Assert.Contains("<W T=""Hello"" l=""10"" t=""20"" r=""60"" b=""30"" gtp=""0,50""", xml)
        ' The font name appears nowhere, because FontName is not serialized.
        Assert.DoesNotContain("Arial", xml)
    End Sub

    <Fact>
    Public Sub SearchIndexWithoutVersionLoadsVersionOne()
        ' Without a v attribute, Version loads as 1.
        Dim loaded = SearchIndexInfo.LoadFromXML("<SearchIndexInfo><P i=""1"" /></SearchIndexInfo>")
        Assert.Equal(1, loaded.Version)
        Assert.Equal(1, Assert.Single(loaded.PageTextInfos).PageIndex)
    End Sub

    <Fact>
    Public Sub LoadingAMissingIndexFileThrows()
        Dim missing = Path.Combine(Directory.CreateTempSubdirectory().FullName, "none.xml")
        Dim ex = Assert.Throws(Of Exception)(Sub() SearchIndexInfo.LoadFromFile(missing))
        ' The message is the full path followed by a fixed sentence.
        Assert.Equal(missing & " does not exist or cannot be accessed.", ex.Message)
    End Sub

    <Fact>
    Public Sub GlyphPositionsAreStoredAsPercentOffsets()
        ' Wide run: X offsets as a percentage of the width.
        Dim wide As New TextRunInfo With {.Left = 100, .Right = 150, .Top = 0, .Bottom = 10}
        ' The run is 50 wide and 10 high, so the X offsets from Left 100 are 0/50, 25/50 and
        ' 37.6/50, which give 0, 50 and 75.2, stored as whole numbers 0, 50 and 75.
        wide.GlyphPositions.AddRange({New PointF(100, 0), New PointF(125, 0), New PointF(137.6F, 5)})
        wide.UpdateGlyphPositionsString()
        Assert.Equal("0,50,75", wide.GlyphPositionString)

        ' Tall run: Y offsets as a percentage of the height.
        Dim tall As New TextRunInfo With {.Left = 0, .Right = 8, .Top = 200, .Bottom = 300}
        ' The run is 8 wide and 100 high, so the Y offsets from Top are used: 40/100 gives 40.
        tall.GlyphPositions.AddRange({New PointF(4, 200), New PointF(4, 240)})
        tall.UpdateGlyphPositionsString()
        Assert.Equal("0,40", tall.GlyphPositionString)

        ' Exactly 0.9 times as wide as high still counts as wide.
        Dim edge As New TextRunInfo With {.Left = 0, .Right = 9, .Top = 0, .Bottom = 10}
        ' Width 9 against height 10 counts as wide, so X is used: 4.5/9 gives 50, where Y would
        ' have given 80.
        edge.GlyphPositions.Add(New PointF(4.5F, 8))
        edge.UpdateGlyphPositionsString()
        Assert.Equal("50", edge.GlyphPositionString)

        Dim empty As New TextRunInfo With {.GlyphPositionString = "old", .Right = 10, .Bottom = 10}
        ' With no glyph positions, the old string is replaced by an empty one.
        empty.UpdateGlyphPositionsString()
        Assert.Equal("", empty.GlyphPositionString)
    End Sub

    <Fact>
    Public Sub TextRunRectangleIsSetAndRead()
        Dim run As New TextRunInfo
        ' The rectangle (10, 20, 30, 40) sets Right to 10+30=40 and Bottom to 20+40=60, and Width
        ' and Height read back as 30 and 40.
        run.SetRect(New Rectangle(10, 20, 30, 40))
        Assert.Equal(40.0, run.Right)
        Assert.Equal(60.0, run.Bottom)
        Assert.Equal(30.0, run.Width)
        Assert.Equal(40.0, run.Height)

        ' The second point is the size, not a corner.
        run.SetRect(New Point(5, 6), New Point(7, 8))
        Assert.Equal(New Rectangle(5, 6, 7, 8), run.GetRect())

        run.Left = 1.4 : run.Top = 2.6 : run.Right = 11.4 : run.Bottom = 12.6
        ' Left 1.4 rounds to 1 and Top 2.6 to 3, and the size comes out 10 by 10.
        Assert.Equal(New Rectangle(1, 3, 10, 10), run.GetRect())
    End Sub

End Class
