<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBufferOptions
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLinearDistance = New System.Windows.Forms.TextBox
        Me.btnBuffer = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbUnitsOfDistance = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Linear Distance"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(130, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Units of Distance"
        '
        'txtLinearDistance
        '
        Me.txtLinearDistance.Location = New System.Drawing.Point(15, 25)
        Me.txtLinearDistance.Name = "txtLinearDistance"
        Me.txtLinearDistance.Size = New System.Drawing.Size(78, 20)
        Me.txtLinearDistance.TabIndex = 0
        '
        'btnBuffer
        '
        Me.btnBuffer.Location = New System.Drawing.Point(156, 71)
        Me.btnBuffer.Name = "btnBuffer"
        Me.btnBuffer.Size = New System.Drawing.Size(75, 23)
        Me.btnBuffer.TabIndex = 3
        Me.btnBuffer.Text = "Buffer"
        Me.btnBuffer.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(75, 71)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbUnitsOfDistance
        '
        Me.cmbUnitsOfDistance.FormattingEnabled = True
        Me.cmbUnitsOfDistance.Location = New System.Drawing.Point(113, 25)
        Me.cmbUnitsOfDistance.Name = "cmbUnitsOfDistance"
        Me.cmbUnitsOfDistance.Size = New System.Drawing.Size(121, 21)
        Me.cmbUnitsOfDistance.TabIndex = 1
        '
        'frmBufferOptions
        '
        Me.AcceptButton = Me.btnBuffer
        Me.AccessibleDescription = "Set Buffer Distance"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(243, 106)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmbUnitsOfDistance)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnBuffer)
        Me.Controls.Add(Me.txtLinearDistance)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBufferOptions"
        Me.Text = "Set Buffer Distance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLinearDistance As System.Windows.Forms.TextBox
    Friend WithEvents btnBuffer As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbUnitsOfDistance As System.Windows.Forms.ComboBox
End Class
