' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.Framework, ArcMapUI,
' esriSystem and Geometry), which are not to be had here. The host implements the application
' interfaces.
Imports ESRI.ArcGIS.Carto

Namespace Framework
    Public Interface IApplication
        ReadOnly Property Document As Object
    End Interface
End Namespace

Namespace ArcMapUI
    ''' <summary>Marks an application as ArcMap.</summary>
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
        Sub UpdateContents()
    End Interface
End Namespace

Namespace esriSystem
    ''' <summary>Lets a long operation be cancelled; callers pass Nothing.</summary>
    Public Interface ITrackCancel
    End Interface
End Namespace

Namespace Geometry
    Public Interface IEnvelope
    End Interface

    ''' <summary>A rectangle in map units, empty when nothing has been drawn.</summary>
    Public Class EnvelopeClass
        Implements IEnvelope
        Public ReadOnly Envelope As New NetTopologySuite.Geometries.Envelope()

        Public Overrides Function ToString() As String
            Return Envelope.ToString()
        End Function
    End Class
End Namespace
