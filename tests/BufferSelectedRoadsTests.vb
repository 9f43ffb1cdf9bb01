Imports ESRI.ArcGIS.Carto
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

''' <summary>Buffer selected roads and extract parcels, clicked in the start's window.</summary>
Public Class BufferSelectedRoadsTests
    Inherits ArcMapTest

    Private Const Extract As String = "Buffer selected roads and extract parcels"
    ''' <summary>
    ''' The CSV is expected beside it as extracted.csv, which is why the folder's base names come to
    ''' just extracted, parcels and roads.
    ''' </summary>
    Private ReadOnly output As String = IO.Path.Combine(folder, "extracted.shp")

    ''' <summary>
    ''' Adds both layers: two roads 1000 ft long, 5000 ft apart, and parcels P0 within 0.05 miles
    ''' (264 ft) of the first road, P1 across that edge, P2 far away, P3 beside the second road, and
    ''' within the buffer again a fifth named "Doe, J" with no LOT.
    ''' </summary>
    Private Sub AddLayers()
        Dim path = Parcels(folder, New Coordinate(100, 50), New Coordinate(500, 200), New Coordinate(100, 3000), New Coordinate(100, 5050), New Coordinate(600, 50))
        Dim features = Shapefile.ReadAllFeatures(path)
        ' The comma in this name makes the CSV quote it, and the null LOT leaves an empty last
        ' cell, giving the expected line "Doe, J",.
        features(4).Attributes("NAME") = "Doe, J"
        features(4).Attributes("LOT") = Nothing
        Shapefile.WriteAllFeatures(features, path, FeetPrj)
        ' Parcels go in first and roads second, so roads is layer 1 and the extracted layer
        ' becomes layer 2.
        AddLayer(host, "Add Parcel Layer", path)
        AddLayer(host, "Add Road Layer", Roads(folder, {0, 1000, 0}, {0, 1000, 5000}))
    End Sub

    Private Sub SelectTheFirstRoad()
        host.lstLayers.SelectedIndex = 1
        ' Checking item 0 goes through the host's ItemCheck handler, which adds FID 0 to the
        ' roads' selection, since the list shows features in FID order.
        host.clbFeatures.SetItemChecked(0, True)
    End Sub

    <Fact>
    Public Sub ExtractsTheParcelsWithinTheBuffer_WithTheCheckedFieldsAsCsv()
        AddLayers()
        SelectTheFirstRoad()
        Dim listed As String() = Nothing
        ' Each answer handles the next dialog in turn: the distance, the output path, the field
        ' dialog, then Yes to the last question.
        ClickAnswering(host, Extract, Type("0.05", "Buffer"), Type(output, "Save"),
                       Sub(f)
                           Dim fields = CType(f, FieldSelection).clbFields
                           listed = fields.Items.Cast(Of String)().ToArray()
                           fields.SetItemChecked(fields.Items.IndexOf("NAME"), True)
                           fields.SetItemChecked(fields.Items.IndexOf("LOT"), True)
                           Press("Export")(f)
                       End Sub,
                       Press("Yes"))
        ' P1 straddles the buffer's edge, so it is not completely within it. P2 is far away, and
        ' P3 lies by the unselected second road, which leaves P0 and Doe, J.
        Assert.Equal({"P0", "Doe, J"}, Shapefile.ReadAllFeatures(output).Select(Function(p) CStr(p.Attributes("NAME"))))
        Assert.Equal({"FID", "NAME", "LOT"}, listed)
        Assert.Equal({"NAME,LOT", "P0,1", """Doe, J"","}, IO.File.ReadAllLines(IO.Path.Combine(folder, "extracted.csv")))
        Assert.Equal({"extracted", "parcels", "roads"}, IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileNameWithoutExtension(f)).Distinct().OrderBy(Function(n) n))
        Assert.Equal(0, CType(AddRoadLayer.pLayerRoads, IFeatureSelection).SelectionSet.Count)
        Assert.Equal("extracted", host.FocusMap.Layer(2).Name)
    End Sub

    <Fact>
    Public Sub StopsWithItsMessage_WhenSomethingIsMissingOrCancelled()
        Assert.Equal({"Missing Input"}, ClickAnswering(host, Extract, Press("OK")))
        AddLayers()
        Assert.Equal({"Missing Required Selection"}, ClickAnswering(host, Extract, Press("OK")))
        SelectTheFirstRoad()
        Assert.Equal({"Set Buffer Distance"}, ClickAnswering(host, Extract, Press("Cancel")))
        Assert.Equal({"Set Buffer Distance", "Save Extracted Parcels As...", "Missing Required File Name"},
                     ClickAnswering(host, Extract, Type("0.05", "Buffer"), Press("Cancel"), Press("OK")))
        Dim titles = ClickAnswering(host, Extract, Type("0.05", "Buffer"), Type(output, "Save"), Press("Export"), Press("OK"), Press("No"))
        ' Titles 0 to 2 are the buffer, save and field dialogs. Export with no field checked
        ' brings Skipping Export, after which the shapefile is still written but no CSV is.
        Assert.Equal("Skipping Export", titles(3))
        Assert.True(IO.File.Exists(output))
        Assert.False(IO.File.Exists(IO.Path.ChangeExtension(output, ".csv")))
    End Sub
End Class
