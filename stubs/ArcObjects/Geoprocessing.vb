' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.Geoprocessor,
' AnalysisTools and DataManagementTools), which are not to be had here. The tools do their work on
' shapefiles through NetTopologySuite.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports NtsFeature = NetTopologySuite.Features.Feature

Namespace Geoprocessor
    ''' <summary>A tool that Execute runs.</summary>
    Friend Interface ITool
        Sub Run(ByVal gp As Geoprocessor)
    End Interface

    Public Class Geoprocessor
        Public Property AddOutputsToMap As Boolean = True
        Public Property OverwriteOutput As Boolean
        Private m_workspace As String = ""

        Public Sub SetEnvironmentValue(ByVal environmentName As String, ByVal value As Object)
            If environmentName = "workspace" Then m_workspace = CStr(value)
        End Sub

        Public Function Execute(ByVal process As Object, ByVal trackCancel As ITrackCancel) As Object
            CType(process, ITool).Run(Me)
            Return Nothing
        End Function

        ''' <summary>A shapefile's path: a name that is not a full path lies in the workspace folder.</summary>
        Friend Function PathOf(ByVal name As Object) As String
            Dim shp = CStr(name)
            If Not shp.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then shp &= ".shp"
            Return Path.Combine(m_workspace, shp)
        End Function

        ''' <summary>Writes a tool's output, replacing an existing one only when OverwriteOutput is set.</summary>
        Friend Sub Save(ByVal output As ShapefileFeatureClass, ByVal name As Object)
            Dim shp = PathOf(name)
            If File.Exists(shp) AndAlso Not OverwriteOutput Then Throw New IOException(shp & " already exists.")
            output.Save(shp)
        End Sub

        ''' <summary>
        ''' The features of a feature layer, only its selected ones where it has a selection, or of a
        ''' shapefile named by a string.
        ''' </summary>
        Friend Function Read(ByVal input As Object) As ShapefileFeatureClass
            Dim layer = TryCast(input, IFeatureLayer)
            If layer Is Nothing Then Return ShapefileFeatureClass.Open(PathOf(input))
            Dim all = CType(layer.FeatureClass, ShapefileFeatureClass)
            Dim selection = CType(layer, IFeatureSelection).SelectionSet
            Return New ShapefileFeatureClass(all.ShapeType, all.DbfFields, all.Projection,
                                             all.Features.Where(Function(f, fid) selection.Count = 0 OrElse selection.Contains(fid)))
        End Function
    End Class
End Namespace

Namespace AnalysisTools
    ''' <summary>One buffer polygon per input feature, with its attributes; no dissolve.</summary>
    Public Class Buffer
        Implements Geoprocessor.ITool
        Public Property in_features As Object
        Public Property out_feature_class As Object
        ''' <summary>"number unit", such as "2 Miles", in Meters, Feet, Miles or Kilometers.</summary>
        Public Property buffer_distance_or_field As Object

        Private Sub Run(ByVal gp As Geoprocessor.Geoprocessor) Implements Geoprocessor.ITool.Run
            Dim input = gp.Read(in_features)
            Dim parts = CStr(buffer_distance_or_field).Split(" "c)
            Dim meters = CDbl(parts(0)) * New Dictionary(Of String, Double) From {{"Meters", 1}, {"Feet", 0.3048}, {"Miles", 1609.344}, {"Kilometers", 1000}}(parts(1))
            Dim distance = meters / MetersPerUnit(input.Projection)
            gp.Save(New ShapefileFeatureClass(NetTopologySuite.IO.Esri.ShapeType.Polygon, input.DbfFields, input.Projection,
                                              input.Features.Select(Function(f) New NtsFeature(f.Geometry.Buffer(distance), f.Attributes))), out_feature_class)
        End Sub

        ''' <summary>The linear unit of a projected .prj (its last UNIT), or meters where there is none.</summary>
        Private Shared Function MetersPerUnit(ByVal prj As String) As Double
            If prj Is Nothing OrElse Not prj.TrimStart().StartsWith("PROJCS") Then Return 1
            Dim units = Regex.Matches(prj, "UNIT\[""[^""]*"",\s*([-+.0-9eE]+)")
            Return Double.Parse(units(units.Count - 1).Groups(1).Value, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace

Namespace DataManagementTools
    ''' <summary>Writes the input's features, with their attributes, to a new shapefile.</summary>
    Public Class CopyFeatures
        Implements Geoprocessor.ITool
        Public Property in_features As Object
        Public Property out_feature_class As Object

        Private Sub Run(ByVal gp As Geoprocessor.Geoprocessor) Implements Geoprocessor.ITool.Run
            gp.Save(gp.Read(in_features), out_feature_class)
        End Sub
    End Class

    ''' <summary>
    ''' COMPLETELY_WITHIN with NEW_SELECTION: the layer's selection becomes exactly its features that
    ''' lie completely within one of select_features.
    ''' </summary>
    Public Class SelectLayerByLocation
        Implements Geoprocessor.ITool
        Public Property in_layer As Object
        Public Property overlap_type As String
        Public Property select_features As Object
        Public Property search_distance As Object
        Public Property selection_type As String

        Private Sub Run(ByVal gp As Geoprocessor.Geoprocessor) Implements Geoprocessor.ITool.Run
            Dim areas = gp.Read(select_features).Features
            Dim layer = CType(in_layer, IFeatureLayer)
            Dim selection = CType(layer, IFeatureSelection).SelectionSet
            Dim features = CType(layer.FeatureClass, ShapefileFeatureClass).Features
            selection.Clear()
            For fid = 0 To features.Count - 1
                Dim shape = features(fid).Geometry
                If areas.Any(Function(a) shape.Within(a.Geometry)) Then selection.Add(fid)
            Next
        End Sub
    End Class
End Namespace
