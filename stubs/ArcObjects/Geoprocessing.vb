' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.Geoprocessor,
' AnalysisTools and DataManagementTools), which are not to be had here.
Imports ESRI.ArcGIS.esriSystem

Namespace Geoprocessor
    Public Class Geoprocessor
        Public Property AddOutputsToMap As Boolean = True
        Public Property OverwriteOutput As Boolean
        Private m_workspace As String = ""

        Public Sub SetEnvironmentValue(ByVal environmentName As String, ByVal value As Object)
            If environmentName = "workspace" Then m_workspace = CStr(value)
        End Sub

        Public Function Execute(ByVal process As Object, ByVal trackCancel As ITrackCancel) As Object
            Throw New NotSupportedException(process.GetType().Name)
        End Function
    End Class
End Namespace

Namespace AnalysisTools
    Public Class Buffer
        Public Property in_features As Object
        Public Property out_feature_class As Object
        ''' <summary>"number unit", such as "2 Miles".</summary>
        Public Property buffer_distance_or_field As Object
    End Class
End Namespace

Namespace DataManagementTools
    Public Class CopyFeatures
        Public Property in_features As Object
        Public Property out_feature_class As Object
    End Class

    Public Class SelectLayerByLocation
        Public Property in_layer As Object
        Public Property overlap_type As String
        Public Property select_features As Object
        Public Property search_distance As Object
        Public Property selection_type As String
    End Class
End Namespace
