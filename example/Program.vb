' Saves one object of each library into the folder given, loads it back and prints what it read.
Module Program

    Sub Main(args As String())
        ' args(0) is required; with no argument this throws IndexOutOfRangeException before
        ' anything is written.
        Dim dir = args(0)
        Directory.CreateDirectory(dir)

        Dim index As New SearchIndexInfo
        Dim page As New PageTextInfo With {.PageIndex = 1}
        page.TextRuns.Add(New TextRunInfo With {.Text = "Hello", .Right = 50, .Bottom = 10})
        index.PageTextInfos.Add(page)
        index.SaveToUTF8TextFIle(Path.Combine(dir, "index.xml"))
        ' The chain reads the first page's first run, so it relies on the index built above
        ' holding at least one page with one run.
        Dim run = SearchIndexInfo.LoadFromFile(Path.Combine(dir, "index.xml")).PageTextInfos(0).TextRuns(0)
        Console.WriteLine($"001 search index: page 1 text ""{run.Text}"" at {run.GetRect()}")

        ' SceneNode is an array, not a list, so it is set with an array literal instead of Add.
        Dim scene As New SceneGraph With {.SceneNode = {New SceneGraphSceneNode With {.FileName = "photo.jpg", .x = 0.5}}}
        scene.SaveToFile(Path.Combine(dir, "scene.xml"))
        Dim node = SceneGraph.LoadFromFile(Path.Combine(dir, "scene.xml")).SceneNode(0)
        Console.WriteLine($"002 scene graph: {node.FileName} at x={node.x}")

        Dim activation As New ActivationInfo With {.UserName = "Ann", .SerialNumber = "S-123"}
        activation.SaveToFIle(Path.Combine(dir, "activation.xml"))
        Dim readActivation = ActivationInfo.LoadFromFile(Path.Combine(dir, "activation.xml"))
        Console.WriteLine($"003 activation: {readActivation.UserName}, serial {readActivation.SerialNumber}")

        Dim builder As New DocZoomBuilderInfo With {.SourcePath = "book.pdf", .BuildType = DocZoomBuilderInfo.EnumBuildType.ChangedOnly}
        builder.SaveToUTF8TextFIle(Path.Combine(dir, "build.xml"))
        Dim readBuilder = DocZoomBuilderInfo.LoadFromFile(Path.Combine(dir, "build.xml"))
        ' OutputDPI is never set here, so the printed value is whatever a new BuildOption starts
        ' with.
        Console.WriteLine($"004 build settings: {readBuilder.SourcePath}, {readBuilder.BuildType}, {readBuilder.BuildOption.OutputDPI} dpi")

        ' Save writes DocZoomMetaData.xml inside a DzSource subfolder of the given folder, so that
        ' subfolder is created first, as the tests also do.
        Directory.CreateDirectory(Path.Combine(dir, "DzSource"))
        ' Tag is one comma-separated string that DocZoomMetaData splits into its TagList.
        Dim meta As New DocZoomMetaData With {.Title = "Book", .Author = "Ann", .Tag = "red, blue"}
        meta.Save(dir)
        Dim readMeta = DocZoomMetaData.Load(dir)
        Console.WriteLine($"005 metadata: {readMeta.Title} by {readMeta.Author}, tags {readMeta.Tag}")
    End Sub

End Module
