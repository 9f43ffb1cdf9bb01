<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressMeter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.txtCurrentOperation = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(12, 12)
        Me.ProgressBar.Maximum = 5
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(260, 23)
        Me.ProgressBar.TabIndex = 0
        '
        'txtCurrentOperation
        '
        Me.txtCurrentOperation.Location = New System.Drawing.Point(12, 41)
        Me.txtCurrentOperation.Name = "txtCurrentOperation"
        Me.txtCurrentOperation.ReadOnly = True
        Me.txtCurrentOperation.Size = New System.Drawing.Size(260, 20)
        Me.txtCurrentOperation.TabIndex = 1
        '
        'ProgressMeter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 73)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtCurrentOperation)
        Me.Controls.Add(Me.ProgressBar)
        Me.Name = "ProgressMeter"
        Me.Text = "Extracting Parcels"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents txtCurrentOperation As System.Windows.Forms.TextBox
End Class
