''' <summary>
''' Checks three photo-zoom types that share the ToXML, SaveToFile, LoadFromFile, LoadFromXML and
''' Clone pattern: DeepZoomCollectionOption, DeepZoomCompositionOption and SceneGraph. Each
''' round-trip test holds a file copy, a string copy and a clone to the same expected values. Other
''' tests show that attributes missing from the XML leave the property initializers in place, and
''' that an empty scene graph loads back with no nodes.
''' </summary>
Public Class PhotoZoomTests

    <Fact>
    Public Sub CollectionOptionRoundTripsAndClones()
        Dim path = IO.Path.Combine(Directory.CreateTempSubdirectory().FullName, "collection.xml")
        ' CollectionTileSize is left at its initial value here.
        Dim opt As New DeepZoomCollectionOption With {.TileSize = 512, .TileFormat = DeepZoomCollectionOption.EnumTileFormat.PNG,
                                                      .ImageQuality = 0.5, .CollectionTileOverlap = 3}
        opt.SaveToFile(path)
        ' Clone's result must be cast back to the concrete type before its properties can be read.
        For Each loaded In {DeepZoomCollectionOption.LoadFromFile(path), DeepZoomCollectionOption.LoadFromXML(opt.ToXMLWithoutPI()),
                            DirectCast(opt.Clone(), DeepZoomCollectionOption)}
            Assert.Equal(512, loaded.TileSize)
            Assert.Equal(DeepZoomCollectionOption.EnumTileFormat.PNG, loaded.TileFormat)
            Assert.Equal(0.5, loaded.ImageQuality)
            Assert.Equal(3, loaded.CollectionTileOverlap)
        Next
        Assert.NotSame(opt, opt.Clone())
        ' CollectionTileSize is missing from the XML even with its initial value, so that property
        ' is never written.
        Assert.DoesNotContain("CollectionTileSize", opt.ToXML())
    End Sub

    <Fact>
    Public Sub CollectionOptionKeepsInitializersForMissingAttributes()
        ' The CollectionTileSize of 999 in the XML is ignored and the property stays 256.
        ' ImageQuality, CollectionImageQuality and CollectionTileOverlap are absent, so they keep
        ' 0.95, 0.9 and 1.
        Dim loaded = DeepZoomCollectionOption.LoadFromXML("<DeepZoomCollectionOption TileSize=""128"" CollectionTileSize=""999"" />")
        Assert.Equal(128, loaded.TileSize)
        Assert.Equal(0.95, loaded.ImageQuality)
        Assert.Equal(0.9, loaded.CollectionImageQuality)
        Assert.Equal(1, loaded.CollectionTileOverlap)
        Assert.Equal(256, loaded.CollectionTileSize)
    End Sub

    <Fact>
    Public Sub CompositionOptionRoundTripsAndClones()
        Dim path = IO.Path.Combine(Directory.CreateTempSubdirectory().FullName, "composition.xml")
        Dim opt As New DeepZoomCompositionOption With {.TileOverlap = 2, .TileFormat = DeepZoomCompositionOption.EnumTileFormat.WDP}
        opt.SaveToFile(path)
        For Each loaded In {DeepZoomCompositionOption.LoadFromFile(path), DeepZoomCompositionOption.LoadFromXML(opt.ToXMLWithoutPI()),
                            DirectCast(opt.Clone(), DeepZoomCompositionOption)}
            Assert.Equal(2, loaded.TileOverlap)
            Assert.Equal(DeepZoomCompositionOption.EnumTileFormat.WDP, loaded.TileFormat)
            ' TileSize was never set, so its initial value of 256 survives all three paths.
            Assert.Equal(256, loaded.TileSize)
        Next
        ' Only TileSize is given, so ImageQuality keeps its initial value of 0.95.
        Assert.Equal(0.95, DeepZoomCompositionOption.LoadFromXML("<DeepZoomCompositionOption TileSize=""64"" />").ImageQuality)
    End Sub

    <Fact>
    Public Sub SceneGraphRoundTripsAndClonesItsNodes()
        Dim path = IO.Path.Combine(Directory.CreateTempSubdirectory().FullName, "scene.xml")
        ' The second node sets only FileName, so both a filled node and a mostly default node are
        ' round-tripped.
        Dim graph As New SceneGraph With {.AspectRatio = 1.5, .version = 2, .SceneNode = {
            New SceneGraphSceneNode With {.FileName = "a.jpg", .x = 0.25, .y = 0.5, .Width = 0.5, .ZOrder = 2, .ActualWidth = 800},
            New SceneGraphSceneNode With {.FileName = "b.jpg"}}}
        graph.SaveToFile(path)
        Dim clone = DirectCast(graph.Clone(), SceneGraph)
        For Each loaded In {SceneGraph.LoadFromFile(path), SceneGraph.LoadFromXML(graph.ToXMLWithoutPI()), clone}
            Assert.Equal(1.5, loaded.AspectRatio)
            Assert.Equal(2, loaded.version)
            Assert.Equal({"a.jpg", "b.jpg"}, loaded.SceneNode.Select(Function(n) n.FileName))
            Assert.Equal(0.25, loaded.SceneNode(0).x)
            Assert.Equal(0.5, loaded.SceneNode(0).y)
            Assert.Equal(2, loaded.SceneNode(0).ZOrder)
            Assert.Equal(800.0, loaded.SceneNode(0).ActualWidth)
        Next
        Assert.Contains("version=""2""", graph.ToXML())
        ' The root's version is written as an attribute, while node fields such as x are child
        ' elements.
        Assert.Contains("<x>0.25</x>", graph.ToXML())
        For i = 0 To 1
            ' Clone copies the nodes themselves, not only the array, so each cloned node is a
            ' separate object.
            Assert.NotSame(graph.SceneNode(i), clone.SceneNode(i))
        Next
    End Sub

    <Fact>
    Public Sub SceneGraphWithoutNodesLoadsNothing()
        Dim loaded = SceneGraph.LoadFromXML(New SceneGraph().ToXML())
        ' A graph without nodes loads with SceneNode as Nothing, not an empty array, so callers
        ' must check it before indexing.
        Assert.Null(loaded.SceneNode)
        ' A new graph's AspectRatio of 1.3333 survives the round trip.
        Assert.Equal(1.3333, loaded.AspectRatio)
    End Sub

End Class
