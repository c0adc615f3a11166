<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskEditor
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
        Me.btnOK = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.btnCancel = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.ctlRequiredInputValue = New RALVONO.Common.TouchscreenControls.RALVONOTextBox
        Me.RalvonoLabel1 = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.ImageList = Nothing
        Me.btnOK.Key = System.Windows.Forms.Keys.None
        Me.btnOK.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.Regular
        Me.btnOK.Location = New System.Drawing.Point(308, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 40)
        Me.btnOK.TabIndex = 0
        Me.btnOK.TabStop = False
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.ImageList = Nothing
        Me.btnCancel.Key = System.Windows.Forms.Keys.None
        Me.btnCancel.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.Regular
        Me.btnCancel.Location = New System.Drawing.Point(308, 54)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 40)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.TabStop = False
        Me.btnCancel.Text = "Cancel"
        '
        'ctlRequiredInputValue
        '
        Me.ctlRequiredInputValue.BackColor = System.Drawing.Color.White
        Me.ctlRequiredInputValue.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.ctlRequiredInputValue.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlRequiredInputValue.ForeColor = System.Drawing.Color.Black
        Me.ctlRequiredInputValue.ForeColorDisabled = System.Drawing.Color.Black
        Me.ctlRequiredInputValue.HasChanged = True
        Me.ctlRequiredInputValue.Location = New System.Drawing.Point(190, 5)
        Me.ctlRequiredInputValue.Name = "ctlRequiredInputValue"
        Me.ctlRequiredInputValue.Size = New System.Drawing.Size(100, 32)
        Me.ctlRequiredInputValue.TabIndex = 2
        '
        'RalvonoLabel1
        '
        Me.RalvonoLabel1.AutoSize = True
        Me.RalvonoLabel1.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RalvonoLabel1.Location = New System.Drawing.Point(8, 8)
        Me.RalvonoLabel1.Name = "RalvonoLabel1"
        Me.RalvonoLabel1.Size = New System.Drawing.Size(179, 20)
        Me.RalvonoLabel1.TabIndex = 3
        Me.RalvonoLabel1.Text = "Required input value:"
        '
        'frmTaskEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 98)
        Me.Controls.Add(Me.RalvonoLabel1)
        Me.Controls.Add(Me.ctlRequiredInputValue)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "frmTaskCreator"
        Me.Text = "Task Creator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Friend WithEvents btnCancel As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Friend WithEvents ctlRequiredInputValue As RALVONO.Common.TouchscreenControls.RALVONOTextBox
    Friend WithEvents RalvonoLabel1 As RALVONO.Common.TouchscreenControls.RALVONOLabel
End Class
