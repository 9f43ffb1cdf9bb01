Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports System.Diagnostics
Imports ESRI.ArcGIS.Carto


<ProgId("GALTEREN.ClearSelection")> _
<ComClass(ClearSelection.ClassId, ClearSelection.InterfaceId, ClearSelection.EventsId)> _
Public NotInheritable Class ClearSelection
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass gives the class this GUID, and registration builds its key from registerType.GUID.
    ''' </summary>
    Public Const ClassId As String = "2a96856f-042a-483c-a018-a6125a782cfd"
    Public Const InterfaceId As String = "4f2e8f70-5b44-4921-a58f-fd5a8564936c"
    Public Const EventsId As String = "87759184-ee19-4291-8dc7-1a5172fd1512"
#End Region
    Private m_application As IApplication

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces print literal braces around the GUID, giving a key like
        ' HKEY_CLASSES_ROOT\CLSID\{2a96856f-...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.m_category = "GALTEREN" 'localizable text
        MyBase.m_caption = "Clear Selected Features"  'localizable text 
        MyBase.m_message = "Clear Selected Features"  'localizable text 
        MyBase.m_toolTip = "Clear selected features" 'localizable text 
        MyBase.m_name = "GALTEREN_ClearSelection" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            'the ressource specified must be in the form "filename.bmp" if the bitmap is located in your project or an installed path of your control
            'the ressource specified must be in the form "BitmapResourceName" if the bitmap is compiled into an external resource dll
            'to add a new bitmap resource to an assembly add the bmp file to the project and set the buildaction to "embedded resource"
            'the bmp should be 16 x 16 pixels in size and in color
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            ' Loads the embedded resource "ClearSelection.bmp". If it fails, the error is only
            ' traced and the command still loads without an icon.
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' A Nothing hook leaves both m_application and m_enabled unchanged.
        If Not hook Is Nothing Then
            m_application = hook

            'Cast hook to ArcMap IMxApplication
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub
    Public Overrides Sub OnClick()
        ' OnCreate must have stored the hook first. The command is enabled only when that hook was
        ' an IMxApplication, so Document can be used as an IMxDocument here.
        Dim pMxDoc As IMxDocument = m_application.Document
        pMxDoc.FocusMap.ClearSelection()
        ' Refresh runs after clearing so the redraw no longer shows the old selection. ActiveView
        ' is whatever the user is viewing, while the selection lives on FocusMap.
        pMxDoc.ActiveView.Refresh()

    End Sub

End Class
