' Stands in for ArcMap, the host program of ArcGIS Desktop, which is not to be had here. It draws
' no map: it registers the GALTEREN commands, puts those of the ArcMap commands category on its
' toolbar, and lists the focus map's layers and the chosen layer's features.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework

''' <summary>
''' Runs GALTEREN's commands against one in-memory map. The form is at once the application and the
''' document, since Document returns the form itself. That one map is both FocusMap and ActiveView,
''' so unlike ArcMap there is no separate document object and no layout view.
''' </summary>
Public Class ArcMap
    Inherits Form
    Implements IApplication, IMxApplication, IMxDocument

    Private WithEvents m_map As New MapClass()
    Public ReadOnly Toolbar As New ToolStrip()
    Public ReadOnly lstLayers As New ListBox() With {.Dock = DockStyle.Fill, .DisplayMember = "Name"}
    Public WithEvents btnRemove As New Button() With {.Text = "Remove", .Dock = DockStyle.Bottom}
    Public WithEvents clbFeatures As New CheckedListBox() With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly lblExtent As New Label() With {.Dock = DockStyle.Bottom}

    ''' <summary>"/register" or "/unregister" do what regasm does for GALTEREN.dll; no argument opens the window.</summary>
    <STAThread()>
    Public Shared Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Application.Run(New ArcMap())
            Return
        End If
        Dim attribute As Type = If(args(0) = "/unregister", GetType(ComUnregisterFunctionAttribute), GetType(ComRegisterFunctionAttribute))
        For Each commandType In Assembly.Load("GALTEREN").GetExportedTypes()
            For Each method In commandType.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                If method.IsDefined(attribute, False) Then method.Invoke(Nothing, New Object() {commandType})
            Next
        Next
    End Sub

    Public Sub New()
        Text = "ArcMap"
        Size = New Drawing.Size(900, 500)
        Dim layersPanel As New Panel() With {.Dock = DockStyle.Left, .Width = 200}
        layersPanel.Controls.AddRange(New Control() {lstLayers, btnRemove})
        Controls.AddRange(New Control() {clbFeatures, lblExtent, layersPanel, Toolbar})
        For Each commandType In Assembly.Load("GALTEREN").GetExportedTypes()
            If MxCommands.Holds(String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", commandType.GUID)) Then
                Dim command = CType(Activator.CreateInstance(commandType), BaseCommand)
                command.OnCreate(Me)
                ' Enabled is read once, when the button is made. ArcMap asks a command for Enabled
                ' again and again, so here a command whose Enabled changes later keeps its first
                ' state.
                Toolbar.Items.Add(New ToolStripButton(command.Caption, command.Bitmap, Sub() Run(command)) With {.Enabled = command.Enabled})
            End If
        Next
        AddHandler lstLayers.SelectedIndexChanged, Sub() ShowFeatures()
        ShowLayers()
    End Sub

    Private Sub Run(ByVal command As BaseCommand)
        command.OnClick()
        ' Under Mono a dialog that ends ShowDialog by hiding itself leaves this window disabled.
        Enabled = True
    End Sub

    Public ReadOnly Property Document As Object Implements IApplication.Document
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
        Get
            Return m_map
        End Get
    End Property

    Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
        Get
            Return m_map
        End Get
    End Property

    Public Sub UpdateContents() Implements IMxDocument.UpdateContents
        ShowLayers()
    End Sub

    Private Sub m_map_AfterDraw() Handles m_map.AfterDraw
        ShowLayers()
    End Sub

    ''' <summary>Lists the layers, keeping the chosen one where it is still on the map.</summary>
    Private Sub ShowLayers()
        Dim chosen = lstLayers.SelectedItem
        lstLayers.Items.Clear()
        For i = 0 To m_map.LayerCount - 1
            lstLayers.Items.Add(m_map.Layer(i))
        Next
        lstLayers.SelectedIndex = Math.Min(If(chosen Is Nothing, 0, lstLayers.Items.IndexOf(chosen)), lstLayers.Items.Count - 1)
        lblExtent.Text = "Extent: " & m_map.Extent.ToString()
        ShowFeatures()
    End Sub

    ''' <summary>Lists the chosen layer's features, FID then values, checked where selected.</summary>
    Private Sub ShowFeatures()
        clbFeatures.Items.Clear()
        Dim layer = TryCast(lstLayers.SelectedItem, FeatureLayerClass)
        If layer Is Nothing Then Return
        Dim cursor = layer.FeatureClass.Search(Nothing, False)
        Dim feature = cursor.NextFeature()
        While feature IsNot Nothing
            Dim values As New List(Of String)
            For i = 0 To cursor.Fields.FieldCount - 1
                If i <> 1 Then values.Add(cursor.Fields.Field(i).Name & "=" & Convert.ToString(feature.Value(i)))
            Next
            clbFeatures.Items.Add(String.Join(", ", values), layer.SelectionSet.Contains(CInt(feature.Value(0))))
            feature = cursor.NextFeature()
        End While
    End Sub

    Private Sub clbFeatures_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles clbFeatures.ItemCheck
        Dim layer = CType(lstLayers.SelectedItem, FeatureLayerClass)
        If Not layer.Selectable Then
            e.NewValue = e.CurrentValue
        ElseIf e.NewValue = CheckState.Checked Then
            layer.SelectionSet.Add(e.Index)
        Else
            layer.SelectionSet.Remove(e.Index)
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        If lstLayers.SelectedItem IsNot Nothing Then m_map.DeleteLayer(CType(lstLayers.SelectedItem, ILayer))
        ShowLayers()
    End Sub
End Class
