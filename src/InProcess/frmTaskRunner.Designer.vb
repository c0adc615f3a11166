<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskRunner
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
        Me.btnCancel = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.ctlEnteredValue = New RALVONO.Common.TouchscreenControls.RALVONOTextBox
        Me.RalvonoLabel1 = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        Me.btnGuess = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.ImageList = Nothing
        Me.btnCancel.Key = System.Windows.Forms.Keys.None
        Me.btnCancel.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.Normal
        Me.btnCancel.Location = New System.Drawing.Point(307, 54)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 40)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.TabStop = False
        Me.btnCancel.Text = "Cancel"
        '
        'ctlEnteredValue
        '
        Me.ctlEnteredValue.BackColor = System.Drawing.Color.White
        Me.ctlEnteredValue.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.ctlEnteredValue.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlEnteredValue.ForeColor = System.Drawing.Color.Black
        Me.ctlEnteredValue.ForeColorDisabled = System.Drawing.Color.Black
        Me.ctlEnteredValue.HasChanged = True
        Me.ctlEnteredValue.Location = New System.Drawing.Point(184, 5)
        Me.ctlEnteredValue.Name = "ctlEnteredValue"
        Me.ctlEnteredValue.Size = New System.Drawing.Size(100, 32)
        Me.ctlEnteredValue.TabIndex = 6
        '
        'RalvonoLabel1
        '
        Me.RalvonoLabel1.AutoSize = True
        Me.RalvonoLabel1.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RalvonoLabel1.Location = New System.Drawing.Point(8, 8)
        Me.RalvonoLabel1.Name = "RalvonoLabel1"
        Me.RalvonoLabel1.Size = New System.Drawing.Size(179, 20)
        Me.RalvonoLabel1.TabIndex = 5
        Me.RalvonoLabel1.Text = "Required input value:"
        '
        'btnGuess
        '
        Me.btnGuess.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuess.ForeColor = System.Drawing.Color.White
        Me.btnGuess.ImageList = Nothing
        Me.btnGuess.Key = System.Windows.Forms.Keys.None
        Me.btnGuess.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.Normal
        Me.btnGuess.Location = New System.Drawing.Point(307, 8)
        Me.btnGuess.Name = "btnGuess"
        Me.btnGuess.Size = New System.Drawing.Size(96, 40)
        Me.btnGuess.TabIndex = 4
        Me.btnGuess.TabStop = False
        Me.btnGuess.Text = "Guess"
        '
        'frmTaskRunner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(407, 98)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.ctlEnteredValue)
        Me.Controls.Add(Me.RalvonoLabel1)
        Me.Controls.Add(Me.btnGuess)
        Me.Name = "frmTaskRunner"
        Me.Text = "frmTaskRunner"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Friend WithEvents ctlEnteredValue As RALVONO.Common.TouchscreenControls.RALVONOTextBox
    Friend WithEvents RalvonoLabel1 As RALVONO.Common.TouchscreenControls.RALVONOLabel
    Friend WithEvents btnGuess As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
End Class
