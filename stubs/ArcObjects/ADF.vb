' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.ADF), which are not to be had here.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace ADF.BaseClasses
    ''' <summary>
    ''' Base of a command: the command sets the fields, the host reads them through the properties
    ''' and calls OnCreate once with itself as the hook, then OnClick on each click.
    ''' </summary>
    <ComVisible(True)>
    Public MustInherit Class BaseCommand
        Protected m_category As String
        Protected m_caption As String
        Protected m_message As String
        Protected m_toolTip As String
        Protected m_name As String
        Protected m_bitmap As Bitmap
        Protected m_enabled As Boolean = True

        Public ReadOnly Property Caption As String
            Get
                Return m_caption
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
        End Property

        Public ReadOnly Property Bitmap As Bitmap
            Get
                Return m_bitmap
            End Get
        End Property

        Public MustOverride Sub OnCreate(ByVal hook As Object)
        Public MustOverride Sub OnClick()
    End Class
End Namespace

Namespace ADF.CATIDs
    ''' <summary>
    ''' The ArcMap commands category. Register and Unregister take a class's key, such as
    ''' HKEY_CLASSES_ROOT\CLSID\{guid}, and add or remove the category under it.
    ''' </summary>
    Public NotInheritable Class MxCommands
        Private Const CATID As String = "{13727a30-86e0-4712-9c57-15f3ccb3b203}"

        Public Shared Sub Register(ByVal regKey As String)
            Registry.ClassesRoot.CreateSubKey(CategoryKey(regKey)).Close()
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
            Registry.ClassesRoot.DeleteSubKey(CategoryKey(regKey), False)
        End Sub

        ''' <summary>True when the class with this key is in the category.</summary>
        Public Shared Function Holds(ByVal regKey As String) As Boolean
            Return Registry.ClassesRoot.OpenSubKey(CategoryKey(regKey)) IsNot Nothing
        End Function

        ''' <summary>The category's key under the class's key, below HKEY_CLASSES_ROOT.</summary>
        Private Shared Function CategoryKey(ByVal regKey As String) As String
            Return regKey.Substring(regKey.IndexOf("\") + 1) & "\Implemented Categories\" & CATID
        End Function
    End Class
End Namespace
