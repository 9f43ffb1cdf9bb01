''' <summary>
''' Collects a positive buffer distance and its unit, and leaves the combined string in
''' linearDistance for the caller that showed the form modally. Both buttons hide the form instead
''' of closing it, which ends ShowDialog while keeping the field readable.
''' </summary>
Public Class frmBufferOptions
    Friend linearDistance As String = ""

    Private Sub frmBufferOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbUnitsOfDistance.Items.Add("Meters")
        cmbUnitsOfDistance.Items.Add("Feet")
        cmbUnitsOfDistance.Items.Add("Miles")
        cmbUnitsOfDistance.Items.Add("Kilometers")
        ' Index 2 preselects Miles.
        cmbUnitsOfDistance.SelectedIndex = 2
    End Sub

    Private Sub btnBuffer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuffer.Click
        If Not IsNumeric(txtLinearDistance.Text) OrElse CDbl(txtLinearDistance.Text) <= 0 Then
            MsgBox("Linear Distance must be a positive number.", MsgBoxStyle.Information, "Invalid Distance")
        Else
            ' For example, 5 with Feet gives "5 Feet".
            linearDistance = txtLinearDistance.Text & " " & cmbUnitsOfDistance.SelectedItem.ToString
            Me.Hide()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        linearDistance = ""
        Me.Hide()
    End Sub
End Class
