Imports ESRI.ArcGIS.Carto
Imports NetTopologySuite.Geometries

''' <summary>The layer, selection and registration commands, clicked in the start's window.</summary>
Public Class CommandTests
    Inherits ArcMapTest

    <Fact>
    Public Sub AddParcelLayer_AddsAnUnselectableLayerAndZooms()
        ' Parcels at (0,0) and (300,200), each 100 ft square, span 0 to 400 by 0 to 300 feet,
        ' which is the extent checked below.
        AddLayer(host, "Add Parcel Layer", Parcels(folder, New Coordinate(0, 0), New Coordinate(300, 200)))
        Dim layer = CType(host.FocusMap.Layer(0), IFeatureLayer)
        Assert.Equal({"parcels", "True", "False"}, {layer.Name, layer.Visible.ToString(), layer.Selectable.ToString()})
        ' The command keeps the layer it added in a shared field, which the base class clears
        ' before each test.
        Assert.Same(layer, AddParcelLayer.pLayerParcels)
        Assert.Equal("Env[0 : 400, 0 : 300]", host.ActiveView.Extent.ToString())
    End Sub

    <Fact>
    Public Sub AddParcelLayer_AsksBeforeReplacing_AndCancelKeepsTheLayer()
        ' Both opens use the same shapefile, so the replacement layer differs only by being added
        ' later.
        Dim first = Parcels(folder, New Coordinate(0, 0))
        AddLayer(host, "Add Parcel Layer", first)
        ClickAnswering(host, "Add Parcel Layer", Press("No"))
        ' The answers act in order: Yes confirms the replacement, then Cancel closes the open
        ' dialog, so nothing is added.
        ClickAnswering(host, "Add Parcel Layer", Press("Yes"), Press("Cancel"))
        Assert.Equal(1, host.FocusMap.LayerCount)
        ' After the confirmed replacement there are two layers, and the shared field points to the
        ' newer one, at index 1.
        ClickAnswering(host, "Add Parcel Layer", Press("Yes"), Type(first, "Open"))
        Assert.Equal(2, host.FocusMap.LayerCount)
        Assert.Same(host.FocusMap.Layer(1), AddParcelLayer.pLayerParcels)
    End Sub

    <Fact>
    Public Sub AddRoadLayer_AddsASelectableLayer()
        ' One road runs from (0,50) to (500,50).
        AddLayer(host, "Add Road Layer", Roads(folder, {0, 500, 50}))
        Assert.True(CType(AddRoadLayer.pLayerRoads, IFeatureLayer).Selectable)
        Assert.Same(host.FocusMap.Layer(0), AddRoadLayer.pLayerRoads)
    End Sub

    <Fact>
    Public Sub RemovingTheParcelLayer_ClearsItAndKeepsTheRoadLayer()
        AddLayer(host, "Add Parcel Layer", Parcels(folder, New Coordinate(0, 0)))
        AddLayer(host, "Add Road Layer", Roads(folder, {0, 500, 50}))
        host.lstLayers.SelectedIndex = 0
        ' The answer is queued before the click because the confirmation is modal and blocks until
        ' its timer presses OK.
        Answer(Press("OK"))
        host.btnRemove.PerformClick()
        Assert.Null(AddParcelLayer.pLayerParcels)
        Assert.NotNull(AddRoadLayer.pLayerRoads)
        Assert.Equal(1, host.FocusMap.LayerCount)
    End Sub

    <Fact>
    Public Sub ClearSelectedFeatures_EmptiesTheSelection()
        AddLayer(host, "Add Road Layer", Roads(folder, {0, 500, 50}, {0, 500, 900}))
        ' Checking the second road in the list selects that feature in the layer.
        host.clbFeatures.SetItemChecked(1, True)
        Assert.Equal(1, CType(AddRoadLayer.pLayerRoads, IFeatureSelection).SelectionSet.Count)
        Click(host, "Clear Selected Features")
        Assert.Equal(0, CType(AddRoadLayer.pLayerRoads, IFeatureSelection).SelectionSet.Count)
        Assert.Empty(host.clbFeatures.CheckedItems)
    End Sub

    <Fact>
    Public Sub Registration_PutsTheCommandsInTheArcMapCategory()
        ArcMap.ArcMap.Main({"/unregister"})
        ' A new window after unregistering has no commands, so its toolbar shows what is
        ' registered.
        Assert.Empty(New ArcMap.ArcMap().Toolbar.Items)
        ArcMap.ArcMap.Main({"/register"})
        Assert.Equal({"Add Parcel Layer", "Add Road Layer", "Buffer selected roads and extract parcels", "Clear Selected Features"},
                     New ArcMap.ArcMap().Toolbar.Items.Cast(Of ToolStripItem)().Select(Function(b) b.Text).OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub BufferOptions_TakeOnlyAPositiveNumber()
        ' Setting the owner lets the base class dispose this form through its owner.
        Dim options As New frmBufferOptions() With {.Owner = host}
        ' Each rejected entry brings up a message dismissed with OK, after which the options form
        ' takes the next entry. The accepted 2 is returned with its unit.
        Answer(Type("abc", "Buffer"), Press("OK"), Type("0", "Buffer"), Press("OK"), Type("2", "Buffer"))
        options.ShowDialog()
        Assert.Equal("2 Miles", options.linearDistance)
        Answer(Press("Cancel"))
        options.ShowDialog()
        Assert.Equal("", options.linearDistance)
    End Sub
End Class
