' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.Carto), which are not to
' be had here. One MapClass is the focus map and the active view; it keeps layers and draws nothing.
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace Carto
    ''' <summary>
    ''' Keeps one map's layers in a list and draws nothing. Refresh and PartialRefresh ignore their
    ''' arguments and only raise AfterDraw, where ArcObjects redraws just the given phase and area.
    ''' </summary>
    Public Enum esriViewDrawPhase
        esriViewGeography = 2
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
    End Interface

    Public Interface IFeatureLayer2
        Inherits IFeatureLayer
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ISelectionSet
    End Interface

    ''' <summary>A layer of a feature class, whose selection holds feature ids (FID).</summary>
    Public Class FeatureLayerClass
        Implements IFeatureLayer2, IFeatureSelection
        Private ReadOnly m_selection As New SelectionSet()

        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean Implements ILayer.Visible
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable

        Public ReadOnly Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                Return m_selection
            End Get
        End Property
    End Class

    Public Interface IMap
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        Sub AddLayer(ByVal Layer As ILayer)
        Sub DeleteLayer(ByVal Layer As ILayer)
        Sub ClearSelection()
    End Interface

    ''' <summary>The map with its events.</summary>
    Public Interface Map
        Inherits IMap
        Event ItemDeleted(ByVal Item As Object)
    End Interface

    Public Interface IActiveView
        ReadOnly Property FocusMap As IMap
        Property Extent As IEnvelope
        ReadOnly Property FullExtent As IEnvelope
        Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope)
        Sub Refresh()
    End Interface

    Public Class MapClass
        Implements Map, IActiveView
        Private ReadOnly m_layers As New List(Of ILayer)

        Public Event ItemDeleted(ByVal Item As Object) Implements Map.ItemDeleted
        ''' <summary>Raised by Refresh and PartialRefresh, so that the host shows the map anew.</summary>
        Public Event AfterDraw()

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(Index)
            End Get
        End Property

        ''' <summary>
        ''' Raises no event, whereas ArcObjects raises ItemAdded for an added layer; unlike
        ''' DeleteLayer, nothing here tells listeners of the change.
        ''' </summary>
        Public Sub AddLayer(ByVal Layer As ILayer) Implements IMap.AddLayer
            m_layers.Add(Layer)
        End Sub

        Public Sub DeleteLayer(ByVal Layer As ILayer) Implements IMap.DeleteLayer
            If m_layers.Remove(Layer) Then RaiseEvent ItemDeleted(Layer)
        End Sub

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each selection As IFeatureSelection In m_layers.OfType(Of IFeatureSelection)()
                selection.SelectionSet.Clear()
            Next
        End Sub

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public Property Extent As IEnvelope = New EnvelopeClass() Implements IActiveView.Extent

        ''' <summary>The extent of every feature of every feature layer.</summary>
        Public ReadOnly Property FullExtent As IEnvelope Implements IActiveView.FullExtent
            Get
                Dim full As New EnvelopeClass()
                For Each featureLayer As IFeatureLayer In m_layers.OfType(Of IFeatureLayer)()
                    For Each feature In CType(featureLayer.FeatureClass, ShapefileFeatureClass).Features
                        full.Envelope.ExpandToInclude(feature.Geometry.EnvelopeInternal)
                    Next
                Next
                Return full
            End Get
        End Property

        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope) Implements IActiveView.PartialRefresh
            RaiseEvent AfterDraw()
        End Sub

        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent AfterDraw()
        End Sub
    End Class
End Namespace
