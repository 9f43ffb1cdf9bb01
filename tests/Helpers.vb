Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Answers the real dialogs: each step acts on the next modal form that opens, as a user would.
''' </summary>
Friend Module Dialogs
    ''' <summary>Returns the titles of the dialogs answered, as they are answered.</summary>
    Function Answer(ByVal ParamArray steps() As Action(Of Form)) As List(Of String)
        Dim titles As New List(Of String)
        Dim pending As New Queue(Of Action(Of Form))(steps)
        Dim answered As Form = Nothing
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                If pending.Count = 0 Then timer.Stop() : Return
                Dim newest = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                If newest Is Nothing OrElse newest Is answered Then Return
                answered = newest
                titles.Add(newest.Text)
                newest.BeginInvoke(pending.Dequeue(), newest)
            End Sub
        timer.Start()
        Return titles
    End Function

    ''' <summary>Types into the box that has the focus, then presses the button.</summary>
    Function Type(ByVal text As String, ByVal button As String) As Action(Of Form)
        Return Sub(f)
                   f.ActiveControl.Text = text
                   Press(button)(f)
               End Sub
    End Function

    Function Press(ByVal button As String) As Action(Of Form)
        Return Sub(f) Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
    End Function

    Private Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Sub Click(ByVal host As ArcMap.ArcMap, ByVal caption As String)
        host.Toolbar.Items.Cast(Of ToolStripItem)().First(Function(b) b.Text = caption).PerformClick()
    End Sub

    ''' <summary>Clicks a command, answering its dialogs; returns their titles.</summary>
    Function ClickAnswering(ByVal host As ArcMap.ArcMap, ByVal caption As String, ByVal ParamArray steps() As Action(Of Form)) As List(Of String)
        Dim titles = Answer(steps)
        Click(host, caption)
        Return titles
    End Function

    ''' <summary>Adds a layer through its command, choosing the file in the open dialog.</summary>
    Sub AddLayer(ByVal host As ArcMap.ArcMap, ByVal caption As String, ByVal shapefile As String)
        ClickAnswering(host, caption, Type(shapefile, "Open"))
    End Sub
End Module

''' <summary>
''' Registers the commands and opens the start's window for each test, with no layer set yet and a
''' new folder for its shapefiles.
''' </summary>
Public MustInherit Class ArcMapTest
    Implements IDisposable
    Protected ReadOnly folder As String = NewFolder()
    Protected ReadOnly host As ArcMap.ArcMap

    Protected Sub New()
        ArcMap.ArcMap.Main({"/register"})
        AddParcelLayer.pLayerParcels = Nothing
        AddRoadLayer.pLayerRoads = Nothing
        host = New ArcMap.ArcMap()
        host.Show()
    End Sub

    ''' <summary>Disposes every form left open, so that none is left for the finalizer.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            For Each owned In f.OwnedForms
                owned.Dispose()
            Next
            f.Dispose()
        Next
    End Sub
End Class

''' <summary>Writes small shapefiles, in feet, into a new folder.</summary>
Friend Module Shapes
    Private ReadOnly factory As New GeometryFactory()
    Public Const FeetPrj As String = "PROJCS[""Test_Feet"",GEOGCS[""GCS_North_American_1983"",DATUM[""D_North_American_1983"",SPHEROID[""GRS_1980"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",0.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",0.0],PARAMETER[""Scale_Factor"",1.0],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Foot"",0.3048]]"

    Function NewFolder() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "galteren-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Square parcels of side 100 ft at the given lower left corners, named P0, P1, ...</summary>
    Function Parcels(ByVal folder As String, ByVal ParamArray corners() As Coordinate) As String
        Return Write(folder, "parcels", corners.Select(Function(c) CType(factory.ToGeometry(New Envelope(c.X, c.X + 100, c.Y, c.Y + 100)), Geometry)))
    End Function

    ''' <summary>Straight roads from (x1, y) to (x2, y), given as {x1, x2, y}, named P0, P1, ... as the parcels are</summary>
    Function Roads(ByVal folder As String, ByVal ParamArray lines()() As Double) As String
        Return Write(folder, "roads", lines.Select(Function(l) CType(factory.CreateLineString({New Coordinate(l(0), l(2)), New Coordinate(l(1), l(2))}), Geometry)))
    End Function

    Private Function Write(ByVal folder As String, ByVal name As String, ByVal geometries As IEnumerable(Of Geometry)) As String
        Dim path = IO.Path.Combine(folder, name & ".shp")
        Shapefile.WriteAllFeatures(geometries.Select(Function(g, i) New Feature(g, New AttributesTable From {{"NAME", "P" & i}, {"LOT", i + 1}})), path, FeetPrj)
        Return path
    End Function
End Module
