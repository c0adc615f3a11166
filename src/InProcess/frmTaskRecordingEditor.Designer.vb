<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskRecordingEditor
    Inherits RALVONO.Common.TouchscreenControls.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RoundedAreaBackdrop = New RALVONO.Common.TouchscreenControls.RoundedArea
        Me.RalvonoLabel1 = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        Me.ctlFrameNumber = New RALVONO.Common.TouchscreenControls.RALVONOTextBox
        Me.ctlTotalFrames = New RALVONO.Common.TouchscreenControls.RALVONOTextBox
        Me.RalvonoLabel2 = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        Me.RalvonoPanel1 = New RALVONO.Common.TouchscreenControls.RALVONOPanel
        Me.btnRemoveFrame = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.btnSave = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        Me.btnClose = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
        CType(Me.RoundedAreaBackdrop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RalvonoPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RoundedAreaBackdrop
        '
        Me.RoundedAreaBackdrop.BackColor = System.Drawing.Color.FromArgb(CType(CType(122, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.RoundedAreaBackdrop.Caption = "Task Recording Editor"
        Me.RoundedAreaBackdrop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RoundedAreaBackdrop.Location = New System.Drawing.Point(0, 0)
        Me.RoundedAreaBackdrop.Name = "RoundedAreaBackdrop"
        Me.RoundedAreaBackdrop.Size = New System.Drawing.Size(700, 254)
        Me.RoundedAreaBackdrop.TabIndex = 0
        Me.RoundedAreaBackdrop.TabStop = False
        '
        'RalvonoLabel1
        '
        Me.RalvonoLabel1.AutoSize = True
        Me.RalvonoLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(122, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.RalvonoLabel1.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RalvonoLabel1.ForeColor = System.Drawing.Color.White
        Me.RalvonoLabel1.Location = New System.Drawing.Point(32, 64)
        Me.RalvonoLabel1.Name = "RalvonoLabel1"
        Me.RalvonoLabel1.Size = New System.Drawing.Size(131, 20)
        Me.RalvonoLabel1.TabIndex = 1
        Me.RalvonoLabel1.Text = "Frame number:"
        '
        'ctlFrameNumber
        '
        Me.ctlFrameNumber.BackColor = System.Drawing.Color.White
        Me.ctlFrameNumber.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.ctlFrameNumber.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlFrameNumber.ForeColor = System.Drawing.Color.Black
        Me.ctlFrameNumber.ForeColorDisabled = System.Drawing.Color.Black
        Me.ctlFrameNumber.HasChanged = True
        Me.ctlFrameNumber.Location = New System.Drawing.Point(168, 60)
        Me.ctlFrameNumber.Name = "ctlFrameNumber"
        Me.ctlFrameNumber.Size = New System.Drawing.Size(100, 32)
        Me.ctlFrameNumber.TabIndex = 3
        '
        'ctlTotalFrames
        '
        Me.ctlTotalFrames.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ctlTotalFrames.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.ctlTotalFrames.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlTotalFrames.ForeColor = System.Drawing.Color.Black
        Me.ctlTotalFrames.ForeColorDisabled = System.Drawing.Color.Black
        Me.ctlTotalFrames.HasChanged = True
        Me.ctlTotalFrames.Location = New System.Drawing.Point(168, 98)
        Me.ctlTotalFrames.Name = "ctlTotalFrames"
        Me.ctlTotalFrames.ReadOnly = True
        Me.ctlTotalFrames.Size = New System.Drawing.Size(100, 32)
        Me.ctlTotalFrames.TabIndex = 7
        '
        'RalvonoLabel2
        '
        Me.RalvonoLabel2.AutoSize = True
        Me.RalvonoLabel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(122, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.RalvonoLabel2.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RalvonoLabel2.ForeColor = System.Drawing.Color.White
        Me.RalvonoLabel2.Location = New System.Drawing.Point(32, 102)
        Me.RalvonoLabel2.Name = "RalvonoLabel2"
        Me.RalvonoLabel2.Size = New System.Drawing.Size(114, 20)
        Me.RalvonoLabel2.TabIndex = 6
        Me.RalvonoLabel2.Text = "Total frames:"
        '
        'RalvonoPanel1
        '
        Me.RalvonoPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.RalvonoPanel1.Controls.Add(Me.btnClose)
        Me.RalvonoPanel1.Controls.Add(Me.btnSave)
        Me.RalvonoPanel1.Controls.Add(Me.btnRemoveFrame)
        Me.RalvonoPanel1.HasChanged = False
        Me.RalvonoPanel1.Location = New System.Drawing.Point(548, 60)
        Me.RalvonoPanel1.Name = "RalvonoPanel1"
        Me.RalvonoPanel1.Size = New System.Drawing.Size(128, 168)
        Me.RalvonoPanel1.TabIndex = 8
        '
        'btnRemoveFrame
        '
        Me.btnRemoveFrame.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveFrame.ForeColor = System.Drawing.Color.White
        Me.btnRemoveFrame.ImageList = Nothing
        Me.btnRemoveFrame.Key = System.Windows.Forms.Keys.None
        Me.btnRemoveFrame.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.ktString
        Me.btnRemoveFrame.Location = New System.Drawing.Point(3, 3)
        Me.btnRemoveFrame.Name = "btnRemoveFrame"
        Me.btnRemoveFrame.Size = New System.Drawing.Size(120, 48)
        Me.btnRemoveFrame.TabIndex = 3
        Me.btnRemoveFrame.TabStop = False
        Me.btnRemoveFrame.Text = "Remove Frame"
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.ImageList = Nothing
        Me.btnSave.Key = System.Windows.Forms.Keys.None
        Me.btnSave.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.ktString
        Me.btnSave.Location = New System.Drawing.Point(3, 57)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 48)
        Me.btnSave.TabIndex = 6
        Me.btnSave.TabStop = False
        Me.btnSave.Text = "Save"
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.501!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.ImageList = Nothing
        Me.btnClose.Key = System.Windows.Forms.Keys.None
        Me.btnClose.KeyType = RALVONO.Common.TouchscreenControls.RALVONORoundedButton.RoundedButtonKeyType.ktString
        Me.btnClose.Location = New System.Drawing.Point(3, 113)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 48)
        Me.btnClose.TabIndex = 7
        Me.btnClose.TabStop = False
        Me.btnClose.Text = "Close"
        '
        'frmTaskRecordingEditor
        '
        Me.ClientSize = New System.Drawing.Size(700, 254)
        Me.Controls.Add(Me.RalvonoPanel1)
        Me.Controls.Add(Me.ctlTotalFrames)
        Me.Controls.Add(Me.RalvonoLabel2)
        Me.Controls.Add(Me.ctlFrameNumber)
        Me.Controls.Add(Me.RalvonoLabel1)
        Me.Controls.Add(Me.RoundedAreaBackdrop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmTaskRecordingEditor"
        CType(Me.RoundedAreaBackdrop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RalvonoPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RoundedAreaBackdrop As RALVONO.Common.TouchscreenControls.RoundedArea
    Friend WithEvents RalvonoLabel1 As RALVONO.Common.TouchscreenControls.RALVONOLabel
    Friend WithEvents ctlFrameNumber As RALVONO.Common.TouchscreenControls.RALVONOTextBox
    Friend WithEvents ctlTotalFrames As RALVONO.Common.TouchscreenControls.RALVONOTextBox
    Friend WithEvents RalvonoLabel2 As RALVONO.Common.TouchscreenControls.RALVONOLabel
    Friend WithEvents RalvonoPanel1 As RALVONO.Common.TouchscreenControls.RALVONOPanel
    Friend WithEvents btnClose As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Friend WithEvents btnSave As RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Friend WithEvents btnRemoveFrame As RALVONO.Common.TouchscreenControls.RALVONORoundedButton

End Class
