' Adds an ArcMap command that buffers the selected road features by a distance the user picks. It
' then copies the parcels lying completely within that buffer to a new shapefile, and can write
' chosen parcel fields to a CSV file beside it. OnClick drives the whole run: it asks
' frmBufferOptions for a distance and a save dialog for the output path, then runs four
' geoprocessing tools in turn. Each tool reads the previous tool's output from the shared
' workspace folder. After the CSV export it deletes the temporary shapefiles, clears the map
' selection and can add the result as a layer through AddShapefileFromFile.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass exposes the command to COM using the three GUID constants below, and ProgId gives the
''' name the command can be created by.
''' </summary>
<ComClass(BufferSelectedRoads.ClassId, BufferSelectedRoads.InterfaceId, BufferSelectedRoads.EventsId)> _
<ProgId("GALTEREN.BufferSelectedRoads")> _
Public NotInheritable Class BufferSelectedRoads
    Inherits BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration and passes the type on to the ArcGIS category registration, so
    ''' ArcMap lists the command.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are String.Format escapes for literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' MxCommands.Register places the class under that key in the ArcMap commands component
        ' category.
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Builds the same key as registration, so that exactly that category entry is removed.
        MxCommands.Unregister(regKey)

    End Sub

#End Region

#Region "Class Constants"
    ''' <summary>
    ''' ComClass gives the class this GUID, and registration builds its key from it.
    ''' </summary>
    Public Const ClassId As String = "1654e5bf-6ee9-44e1-affa-b6313b45d2b3"
    Public Const InterfaceId As String = "dce5b09e-8692-408a-8b98-f2298203d8c5"
    Public Const EventsId As String = "92455534-9101-4612-83f8-0e930104b987"
#End Region

    'A reference to the application object is used to get at the Document 
    '(IMxDocument) and the active view (IActiveView)
    Private m_application As IApplication

#Region "Class Instance Declarations"

#End Region

    Public Sub New()
        ' These base fields give the text ArcMap shows for the command, and m_name is the
        ' identifier that tells it apart from other commands.
        MyBase.m_category = "GALTEREN"
        MyBase.m_caption = "Buffer selected roads and extract parcels"
        MyBase.m_message = "Buffer selected roads and extract parcels"
        MyBase.m_toolTip = "Buffer selected roads and extract parcels"
        MyBase.m_name = "GALTEREN_BufferSelectedRoads"   'Must be unique
        Try
            ' The bitmap comes from an embedded resource named after the class, here
            ' BufferSelectedRoads.bmp. If loading fails, the exception is only traced and the
            ' command is created without an image.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

#Region "Overridden Class Methods"

    ''' <summary>
    ''' ArcMap passes the host application as hook, and m_application is kept so that OnClick can
    ''' read the document from it.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Get the IApplication interface
            m_application = CType(hook, IApplication)
            ' The command is enabled only when the hook is an IMxApplication, that is, inside
            ' ArcMap; any other host leaves it disabled.
            If (TypeOf hook Is IMxApplication) Then
                MyBase.m_enabled = True
            Else
                MyBase.m_enabled = False
            End If

        End If

    End Sub

    Public Overrides Sub OnClick()
        ' Both layer references must be set before anything runs; otherwise only a message is
        ' shown.
        If Not AddParcelLayer.pLayerParcels Is Nothing And Not AddRoadLayer.pLayerRoads Is Nothing Then
            Dim fLayerRoads As IFeatureLayer2 = CType(AddRoadLayer.pLayerRoads, IFeatureLayer2)
            Dim fSelectionRoads As IFeatureSelection = CType(fLayerRoads, IFeatureSelection)
            ' The run continues only when the road selection is not empty, because the copy below
            ' takes just the selected roads.
            If (fSelectionRoads.SelectionSet.Count > 0) Then

                Dim linearDistance As String = ""
                Dim frmBufferOptions As New frmBufferOptions()
                frmBufferOptions.ShowDialog()
                ' The form sets linearDistance to a value such as "5 Miles" only when Buffer is
                ' pressed with a positive number. Cancel leaves it empty, and the command then
                ' stops.
                linearDistance = frmBufferOptions.linearDistance
                If (linearDistance = "") Then
                    Exit Sub
                End If

                Dim saveFile As New System.Windows.Forms.SaveFileDialog()
                saveFile.Filter = "Shapefiles (*.shp)|*.shp"
                saveFile.FilterIndex = 2
                saveFile.Title = "Save Extracted Parcels As..."
                ' Cancelling the save dialog stops the command before any geoprocessing runs.
                If Not (saveFile.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    MsgBox("Select parcel file name must be specified.", MsgBoxStyle.Critical, "Missing Required File Name")
                    Exit Sub
                End If

                Dim pProgress As New ProgressMeter()
                pProgress.Show()

                pProgress.ProgressBar.Value = 0
                pProgress.txtCurrentOperation.Text = "Starting up Geoprocessor..."
                Dim gp As New ESRI.ArcGIS.Geoprocessor.Geoprocessor
                ' Tool results are not added to the map, and tools may overwrite existing outputs,
                ' so rerunning with the same output name replaces the earlier files.
                gp.AddOutputsToMap = False
                gp.OverwriteOutput = True
                Dim workspace As String = System.IO.Path.GetDirectoryName(saveFile.FileName)
                ' The output folder becomes the geoprocessing workspace, so the bare shapefile
                ' names given to the tools below are created and read there.
                gp.SetEnvironmentValue("workspace", workspace)

                pProgress.Show()
                pProgress.ProgressBar.Value = 1
                pProgress.txtCurrentOperation.Text = "Getting selected roads..."
                Dim copyFeatures1 As New CopyFeatures
                ' When run on a layer, CopyFeatures copies only the selected features, so the
                ' temporary shapefile holds just the selected roads.
                copyFeatures1.in_features = fLayerRoads
                ' Only the temp file's base name is kept; with .shp added, it names a new
                ' shapefile in the workspace rather than in the temp folder.
                Dim tempRoadFeatures As String = System.IO.Path.GetFileNameWithoutExtension(My.Computer.FileSystem.GetTempFileName) & ".shp" 'Actually returns a file too
                Debug.Print(tempRoadFeatures)
                copyFeatures1.out_feature_class = tempRoadFeatures
                gp.Execute(copyFeatures1, Nothing)

                pProgress.Show()
                pProgress.ProgressBar.Value = 2
                pProgress.txtCurrentOperation.Text = "Buffering selected roads..."
                Dim buffer1 As New Buffer
                buffer1.in_features = tempRoadFeatures
                Dim tempLinearBuffer As String = System.IO.Path.GetFileNameWithoutExtension(My.Computer.FileSystem.GetTempFileName) & ".shp"
                Debug.Print(tempLinearBuffer)
                buffer1.out_feature_class = tempLinearBuffer
                ' The distance string carries its unit, for example "5 Miles", and Buffer accepts
                ' it directly as a linear distance.
                buffer1.buffer_distance_or_field = linearDistance
                gp.Execute(buffer1, Nothing)

                pProgress.Show()
                pProgress.ProgressBar.Value = 3
                pProgress.txtCurrentOperation.Text = "Selecting parcels..."
                ' Replaces the parcel layer's selection with the parcels lying completely inside
                ' the road buffer, so parcels that only cross the buffer are not selected.
                Dim selectParcels As New SelectLayerByLocation()
                Dim fLayerParcels As IFeatureLayer = CType(AddParcelLayer.pLayerParcels, IFeatureLayer)
                selectParcels.in_layer = fLayerParcels
                selectParcels.overlap_type = "COMPLETELY_WITHIN"
                selectParcels.select_features = tempLinearBuffer
                selectParcels.search_distance = ""
                selectParcels.selection_type = "NEW_SELECTION"
                gp.Execute(selectParcels, Nothing)

                pProgress.Show()
                pProgress.ProgressBar.Value = 4
                pProgress.txtCurrentOperation.Text = "Creating output...Parcels"
                Dim copyFeatures2 As New CopyFeatures()
                ' This step must run after the selection above: the parcel layer now holds that
                ' selection, so only the selected parcels are written to the shapefile named in
                ' the save dialog.
                copyFeatures2.in_features = fLayerParcels
                copyFeatures2.out_feature_class = System.IO.Path.GetFileNameWithoutExtension(saveFile.FileName)
                gp.Execute(copyFeatures2, Nothing)

                pProgress.Show()
                pProgress.ProgressBar.Value = 4
                pProgress.txtCurrentOperation.Text = "Creating output...Parcels CSV"
                ' Reopens the shapefile just written from disk, so its fields and rows can be read
                ' for the CSV.
                Dim fClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = GetFeatureClassFromShapefileOnDisk(workspace, System.IO.Path.GetFileNameWithoutExtension(saveFile.FileName))
                If (fClass.Fields.FieldCount > 0) Then
                    Dim fFields As New FieldSelection
                    Dim fField As IField
                    For i = 0 To fClass.Fields.FieldCount - 1
                        fField = fClass.Fields.Field(i)
                        ' Leaves the geometry field named shape out of the list; the name is
                        ' compared without regard to case.
                        If fField.Name.ToLower <> "shape" Then
                            fFields.clbFields.Items.Add(fField.Name, False)
                        End If
                    Next
                    ' The user ticks the fields to export, and their order in the list fixes the
                    ' column order of the header and of every row.
                    fFields.ShowDialog()
                    Dim checkedFields As Windows.Forms.CheckedListBox.CheckedItemCollection = fFields.clbFields.CheckedItems
                    If checkedFields.Count > 0 Then
                        ' Writes the CSV beside the shapefile under the same base name; False
                        ' replaces any existing file instead of appending to it.
                        Using sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(System.IO.Path.Combine(workspace, System.IO.Path.GetFileNameWithoutExtension(saveFile.FileName) & ".csv"), False)
                            Dim strValue As String = ""
                            ' The header line is the checked field names joined by commas, for
                            ' example FID,OWNER.
                            For i = 0 To checkedFields.Count - 1
                                If (i = 0) Then
                                    strValue += CStr(checkedFields.Item(i))
                                Else
                                    strValue += "," & CStr(checkedFields.Item(i))
                                End If
                            Next
                            sw.WriteLine(strValue)
                            sw.Flush()
                            ' A Nothing filter walks every parcel in the new shapefile, so the CSV
                            ' gets one row per feature.
                            Dim ifCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = fClass.Search(Nothing, False)
                            Dim pFeat As IFeature = ifCursor.NextFeature
                            Dim strRecord As String = ""
                            While Not pFeat Is Nothing
                                strRecord = ""
                                For i = 0 To checkedFields.Count - 1
                                    If (i = 0) Then
                                        ' Each field's index is looked up by name on the cursor,
                                        ' and its value is formatted through CsvValue.
                                        strRecord += CsvValue(pFeat.Value(ifCursor.Fields.FindField(CStr(checkedFields.Item(i)))))
                                    Else
                                        strRecord += "," & CsvValue(pFeat.Value(ifCursor.Fields.FindField(CStr(checkedFields.Item(i)))))
                                    End If
                                Next
                                sw.WriteLine(strRecord)
                                sw.Flush()
                                pFeat = ifCursor.NextFeature
                            End While
                        End Using
                    Else
                        MsgBox("No fields selected.  Skipping export.", MsgBoxStyle.Information, "Skipping Export")
                    End If
                    fField = Nothing
                    fClass = Nothing
                Else
                    MsgBox("No Fields were found, unable to export to CSV..skipping.", MsgBoxStyle.Exclamation, "No Fields Found")
                End If

                pProgress.Show()
                pProgress.ProgressBar.Value = 5
                pProgress.txtCurrentOperation.Text = "Cleaning up..."
                gp = Nothing
                'Delete the tempLinearbuffer, subsitituting into file patterns
                DeleteFilesFromDir(workspace, System.IO.Path.GetFileNameWithoutExtension(tempLinearBuffer) & ".*")
                ' The same pattern removes every component file of the copied-roads shapefile,
                ' such as its .shp, .shx and .dbf.
                DeleteFilesFromDir(workspace, System.IO.Path.GetFileNameWithoutExtension(tempRoadFeatures) & ".*")
                ' GetTempFileName also left an empty "<base name>.tmp" of each in the temp folder.
                DeleteFilesFromDir(System.IO.Path.GetTempPath, System.IO.Path.GetFileNameWithoutExtension(tempLinearBuffer) & ".tmp")
                DeleteFilesFromDir(System.IO.Path.GetTempPath, System.IO.Path.GetFileNameWithoutExtension(tempRoadFeatures) & ".tmp")

                Dim pDoc As IMxDocument = CType(m_application.Document, IMxDocument)
                ' Clearing the focus map selection drops both the road selection and the parcel
                ' selection made by the tool.
                pDoc.ActiveView.FocusMap.ClearSelection()

                pProgress.Show()
                pProgress.txtCurrentOperation.Text = "Done!"
                pProgress.Close()

                ' Offers to add the new shapefile to the map as a layer through
                ' AddShapefileFromFile.
                Dim strResult As MsgBoxResult = MsgBox("Shapefile and CSV written to: " & System.IO.Path.GetDirectoryName(saveFile.FileName) & ControlChars.NewLine & ControlChars.NewLine & "Add shapefile to map?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Add Shapefile to Map?")
                If (strResult = MsgBoxResult.Yes) Then
                    AddShapefileFromFile(pDoc.ActiveView, saveFile.FileName)
                End If

                ' Redraws the map and the table of contents after the selection change and any
                ' added layer.
                pDoc.ActiveView.Refresh()
                pDoc.UpdateContents()

            Else
                MsgBox("Road layer must have selected features.", MsgBoxStyle.Exclamation, "Missing Required Selection")
            End If
        Else
            MsgBox("Parcel and Road layers required.", MsgBoxStyle.Critical, "Missing Input")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Does nothing for a Nothing view or an empty path. The path's folder is opened as a shapefile
    ''' workspace and its base name as the feature class, so D:\data\parcels.shp opens parcels in
    ''' D:\data.
    ''' </summary>
    Public Sub AddShapefileFromFile(ByVal activeView As ESRI.ArcGIS.Carto.IActiveView, ByVal shapefileLocation As String)
        If activeView Is Nothing Then Exit Sub
        If shapefileLocation <> "" Then
            Dim f As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass
            Dim sw As IFeatureWorkspace = CType(f.OpenFromFile(System.IO.Path.GetDirectoryName(shapefileLocation), 0), IFeatureWorkspace)
            Dim fClass As IFeatureClass = sw.OpenFeatureClass(System.IO.Path.GetFileNameWithoutExtension(shapefileLocation))
            Dim fLayer As IFeatureLayer = New ESRI.ArcGIS.Carto.FeatureLayerClass
            fLayer.FeatureClass = fClass
            ' Names the layer after the feature class alias.
            fLayer.Name = fClass.AliasName
            fLayer.Visible = True
            activeView.FocusMap.AddLayer(fLayer)
            ' Zooms to the full extent so the added layer is in view, and the partial refresh
            ' redraws only the geography phase.
            activeView.Extent = activeView.FullExtent
            activeView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
        End If
    End Sub

    Public Sub DeleteFilesFromDir(ByVal filePath As String, ByVal pattern As String)
        Dim dir As New System.IO.DirectoryInfo(filePath)
        ' GetFiles matches the wildcard only in this folder, not in subfolders, and each matching
        ' file is deleted.
        For Each fil As System.IO.FileInfo In dir.GetFiles(pattern)
            fil.Delete()
        Next
    End Sub

    ''' <summary>
    ''' The value as a CSV field: empty when it is null, and quoted with its quotes doubled when it
    ''' holds a comma, a quote or a line break.
    ''' </summary>
    Private Shared Function CsvValue(ByVal value As Object) As String
        ' A null value becomes empty text, and anything else is converted with CStr.
        Dim text As String = If(IsDBNull(value), "", CStr(value))
        If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            ' For example, a"b becomes "a""b" and 1,5 becomes "1,5"; text without those characters
            ' is returned unchanged.
            Return """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function

    ''' <summary>
    ''' Checks both the folder and the .shp file before opening; if either check fails, a message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function GetFeatureClassFromShapefileOnDisk(ByVal string_ShapefileDirectory As String, ByVal string_ShapefileName As String) As IFeatureClass
        Dim pDir As New System.IO.DirectoryInfo(string_ShapefileDirectory)
        If (pDir.Exists) Then
            ' Builds the file path by joining the parts with a backslash, and then opens the
            ' feature class by its base name from the folder workspace.
            Dim pFile As New System.IO.FileInfo(string_ShapefileDirectory & "\" & string_ShapefileName & ".shp")
            If (pFile.Exists) Then
                Dim pWorkspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass
                Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace = pWorkspaceFact.OpenFromFile(string_ShapefileDirectory, 0)
                Dim pFeatureWorkspace As IFeatureWorkspace = CType(pWorkspace, IFeatureWorkspace)
                Dim pFeatureClass As IFeatureClass = pFeatureWorkspace.OpenFeatureClass(string_ShapefileName)
                Return pFeatureClass
            Else
                'Not shapefile
                MsgBox("Not valid shapefile")
                Return Nothing
            End If
        Else
            'Not directory
            MsgBox("Not valid directory")
            Return Nothing
        End If
    End Function
End Class
