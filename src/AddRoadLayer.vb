Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile

''' <summary>
''' Command that works in ArcGIS Desktop
''' </summary>
<ComClass(AddRoadLayer.ClassId, AddRoadLayer.InterfaceId, AddRoadLayer.EventsId), _
 ProgId("GALTEREN.AddRoadLayer")>  _
Public NotInheritable Class AddRoadLayer
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the command in the registry and in saved ArcMap customizations, so they
    ''' must stay fixed once registered.
    ''' </summary>
    Public Const ClassId As String = "57cdf614-1264-42bf-9a32-cc7b11be7802"
    Public Const InterfaceId As String = "5dde1c20-07fb-4db6-999f-9939e35f7555"
    Public Const EventsId As String = "55f609b9-2d16-4c08-b25a-ee7b346ac044"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes, giving a key such as
        ' HKEY_CLASSES_ROOT\CLSID\{57cdf614-1264-42bf-9a32-cc7b11be7802}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adds the class to the ArcMap commands category so it can be placed on a toolbar.
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub
#End Region
#Region "My Code"
    Private m_application As IApplication
    Private pMap As IMap
    ''' <summary>
    ''' Shared and Friend, so there is one working road layer per process and other classes in the
    ''' assembly can read it. Nothing means no road layer is set.
    ''' </summary>
    Friend Shared pLayerRoads As ILayer
    ''' <summary>
    ''' WithEvents wires up the ItemDeleted handler. This placeholder map is replaced by the focus
    ''' map in OnCreate.
    ''' </summary>
    Private WithEvents m_pActiveView As Map = New MapClass 'Holds a reference the events in the map
#End Region
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        MyBase.New()

        m_category = ("GALTEREN") 'localizable text
        m_caption = "Add Road Layer"  'localizable text
        m_message = "Add Road Layer to Active View" 'localizable text
        m_toolTip = "Add Road Layer to Active View" 'localizable text
        m_name = "GALTEREN_AddRoadLayer" 'unique id

        Try
            'Get the bitmap for this command from an embedded resource
            Dim resourceName As String = Me.GetType().Name + ".bmp"
            ' The resource must be named after the class, here AddRoadLayer.bmp. If it is missing,
            ' the command still loads without an icon.
            m_bitmap = New Bitmap(Me.GetType(), resourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            m_application = CType(hook, IApplication)
            'Disable if it is not ArcMap
            Dim pMxDoc As IMxDocument = m_application.Document
            pMap = pMxDoc.FocusMap
            ' Events come only from the map that has focus at creation time, so layers removed
            ' from a map focused later do not raise ItemDeleted here.
            m_pActiveView = pMxDoc.FocusMap
            ' The command is enabled only when hosted by ArcMap.
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        'Check to make sure there isn't a conflict
        If pLayerRoads Is Nothing Then
            'do the routine
            AddShapefileUsingOpenFileDialog(pMap)
            ' If the dialog was cancelled and no earlier layer existed, the variable is still
            ' Nothing, hence the check.
            Dim pFlayer As IFeatureLayer = pLayerRoads
            If pFlayer IsNot Nothing Then
                ' Road layers are always left selectable, unlike parcel layers.
                pFlayer.Selectable = True
            End If
        Else
            'ask we should change over
            Dim ans = MsgBox("Road layer already on map listed as: " & pLayerRoads.Name & ControlChars.NewLine & "Add new layer and set it as the road layer?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Roads Exist")
            ' On No, the current road layer stays as it is.
            If ans = vbYes Then
                'do the routine
                AddShapefileUsingOpenFileDialog(pMap)
                Dim pFlayer As IFeatureLayer = pLayerRoads
                pFlayer.Selectable = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Matching is by layer name only, so removing any layer with the same name also clears the
    ''' road layer.
    ''' </summary>
    Public Sub m_pActiveView_ItemDeleted(ByVal Item As Object) Handles m_pActiveView.ItemDeleted
        Dim pLayer = CType(Item, ILayer)

        'Check to see if this is the roads layer.
        If pLayerRoads IsNot Nothing AndAlso pLayer.Name = pLayerRoads.Name Then
            'Set the roads layer to nothing
            pLayerRoads = Nothing

            'Alert the user who is dumb
            MsgBox("Roads removed.  You must have the roads in the map to continue.")
        End If

    End Sub


    ''' <summary>
    ''' Opens a chosen shapefile as a layer in the focus map and makes it the road layer. It does
    ''' nothing on a null view, a cancelled dialog or an empty file name.
    ''' </summary>
    Public Sub AddShapefileUsingOpenFileDialog(ByVal activeView As IActiveView)
        'this is an open file dialog to find the shapefile
        If (activeView Is Nothing) Then
            Exit Sub
        End If

        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog
        With openFileDialog1
            .InitialDirectory = "C:\Documents and Settings\Jane Doe\My Documents\My Dropbox\GALTEREN\Jane"
            .Filter = "Shapefiles (*.shp)|*.shp"
            .FilterIndex = 2
            ' Restores the process's current directory after the dialog closes.
            .RestoreDirectory = True
            .Multiselect = False
        End With
        'ensure the dialog opens
        If openFileDialog1.ShowDialog() <> DialogResult.OK Then
            ' Cancelling leaves pLayerRoads unchanged.
            Exit Sub
        End If
        Dim shapefileName As String = openFileDialog1.FileName

        'if we move past here then it is success
        If shapefileName <> "" Then
            'get the folder name of the shapefile and the name of the file
            Dim path As String = System.IO.Path.GetDirectoryName(shapefileName)
            ' OpenFeatureClass takes the base name, so C:\data\roads.shp gives path C:\data and
            ' name roads.
            Dim name As String = System.IO.Path.GetFileNameWithoutExtension(shapefileName)

            'deal with the path and the name of the file to create a feature layer using the function
            Dim workspaceFactory As IWorkspaceFactory = New ShapefileWorkspaceFactoryClass()
            ' The second argument is a window handle; 0 gives any prompt no parent window.
            Dim featureWorkspace As IFeatureWorkspace = CType(workspaceFactory.OpenFromFile(path, 0), IFeatureWorkspace)

            ' Open the data source you've been given to create the feature class. 
            Dim shapefileFeatureClass As IFeatureClass = featureWorkspace.OpenFeatureClass(name)

            'Create a new feature layer
            Dim FeatureLayer As IFeatureLayer = New FeatureLayerClass()
            FeatureLayer.FeatureClass = shapefileFeatureClass
            ' ItemDeleted later recognises the layer by this name.
            FeatureLayer.Name = shapefileFeatureClass.AliasName
            FeatureLayer.Visible = True

            'Add the layer to the active view focus map
            activeView.FocusMap.AddLayer(FeatureLayer)

            'Set the layer global variable
            pLayerRoads = FeatureLayer

            'Redraw the active view to force a redraw if the focus map is the display map
            activeView.Extent = activeView.FullExtent
            ' Redraws only the geography phase, meaning the layers, after zooming to the full
            ' extent.
            activeView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)

        Else
            Exit Sub
        End If

    End Sub
End Class
