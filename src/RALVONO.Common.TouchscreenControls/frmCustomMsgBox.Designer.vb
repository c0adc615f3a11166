<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomMsgBox
  Inherits System.Windows.Forms.Form

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
	  If disposing Then
      If components IsNot Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Windows Form Designer
  ' It can be modified using the Windows Form Designer.  
  ' Do not modify it using the code editor.
  Friend WithEvents btnNo As RALVONORoundedButton
  Friend WithEvents btnCancel As RALVONORoundedButton
  Friend WithEvents btnOK As RALVONORoundedButton
  Friend WithEvents btnIgnore As RALVONORoundedButton
  Friend WithEvents btnRetry As RALVONORoundedButton
  Friend WithEvents btnYes As RALVONORoundedButton
  Friend WithEvents btnAbort As RALVONORoundedButton
  Friend WithEvents btnYesToAll As RALVONORoundedButton
  Friend WithEvents btnNoToall As RALVONORoundedButton
	Friend WithEvents lblMessage As RALVONOLabel
	Friend WithEvents picIcon As System.Windows.Forms.PictureBox
  Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
  Friend WithEvents lblMessageReference As RALVONOLabel
  Friend WithEvents CustomMsgBoxBackground As CustomMsgBoxBackground
  Friend WithEvents btnCreateNew As RALVONORoundedButton
  <System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomMsgBox))
    Me.picIcon = New System.Windows.Forms.PictureBox
    Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
    Me.btnCreateNew = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.lblMessageReference = New RALVONO.Common.TouchscreenControls.RALVONOLabel
    Me.btnCancel = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnOK = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnIgnore = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnRetry = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnYes = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnAbort = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnNo = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.lblMessage = New RALVONO.Common.TouchscreenControls.RALVONOLabel
    Me.CustomMsgBoxBackground = New RALVONO.Common.TouchscreenControls.CustomMsgBoxBackground
    Me.btnYesToAll = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    Me.btnNoToall = New RALVONO.Common.TouchscreenControls.RALVONORoundedButton
    CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'picIcon
    '
    Me.picIcon.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
    Me.picIcon.Location = New System.Drawing.Point(40, 64)
    Me.picIcon.Name = "picIcon"
    Me.picIcon.Size = New System.Drawing.Size(32, 32)
    Me.picIcon.TabIndex = 10
    Me.picIcon.TabStop = False
    '
    'ImageList1
    '
    Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
    Me.ImageList1.Images.SetKeyName(0, "")
    Me.ImageList1.Images.SetKeyName(1, "")
    Me.ImageList1.Images.SetKeyName(2, "")
    Me.ImageList1.Images.SetKeyName(3, "")
    Me.ImageList1.Images.SetKeyName(4, "")
    Me.ImageList1.Images.SetKeyName(5, "")
    Me.ImageList1.Images.SetKeyName(6, "")
    Me.ImageList1.Images.SetKeyName(7, "")
    '
    'btnCreateNew
    '
    Me.btnCreateNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnCreateNew.CancelKey = False
    Me.btnCreateNew.DefaultKey = True
    Me.btnCreateNew.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCreateNew.ForeColor = System.Drawing.Color.White
    Me.btnCreateNew.Key = System.Windows.Forms.Keys.None
    Me.btnCreateNew.Location = New System.Drawing.Point(40, 216)
    Me.btnCreateNew.Name = "btnCreateNew"
    Me.btnCreateNew.Size = New System.Drawing.Size(112, 24)
    Me.btnCreateNew.TabIndex = 20
    Me.btnCreateNew.TabStop = False
    Me.btnCreateNew.Text = "Create New"
    '
    'lblMessageReference
    '
    Me.lblMessageReference.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblMessageReference.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
    Me.lblMessageReference.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMessageReference.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(19, Byte), Integer))
    Me.lblMessageReference.Location = New System.Drawing.Point(328, 16)
    Me.lblMessageReference.Name = "lblMessageReference"
    Me.lblMessageReference.Size = New System.Drawing.Size(264, 24)
    Me.lblMessageReference.TabIndex = 19
    Me.lblMessageReference.Text = "Message reference"
    Me.lblMessageReference.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.CancelKey = True
    Me.btnCancel.DefaultKey = False
    Me.btnCancel.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCancel.ForeColor = System.Drawing.Color.White
    Me.btnCancel.Key = System.Windows.Forms.Keys.None
    Me.btnCancel.Location = New System.Drawing.Point(520, 184)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 24)
    Me.btnCancel.TabIndex = 18
    Me.btnCancel.TabStop = False
    Me.btnCancel.Text = "Cancel"
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnOK.CancelKey = False
    Me.btnOK.DefaultKey = True
    Me.btnOK.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnOK.ForeColor = System.Drawing.Color.White
    Me.btnOK.Key = System.Windows.Forms.Keys.None
    Me.btnOK.Location = New System.Drawing.Point(440, 184)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 24)
    Me.btnOK.TabIndex = 17
    Me.btnOK.TabStop = False
    Me.btnOK.Text = "OK"
    '
    'btnIgnore
    '
    Me.btnIgnore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnIgnore.CancelKey = True
    Me.btnIgnore.DefaultKey = False
    Me.btnIgnore.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnIgnore.ForeColor = System.Drawing.Color.White
    Me.btnIgnore.Key = System.Windows.Forms.Keys.I
    Me.btnIgnore.Location = New System.Drawing.Point(360, 184)
    Me.btnIgnore.Name = "btnIgnore"
    Me.btnIgnore.Size = New System.Drawing.Size(75, 24)
    Me.btnIgnore.TabIndex = 16
    Me.btnIgnore.TabStop = False
    Me.btnIgnore.Text = "Ignore"
    '
    'btnRetry
    '
    Me.btnRetry.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnRetry.CancelKey = False
    Me.btnRetry.DefaultKey = False
    Me.btnRetry.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnRetry.ForeColor = System.Drawing.Color.White
    Me.btnRetry.Key = System.Windows.Forms.Keys.R
    Me.btnRetry.Location = New System.Drawing.Point(280, 184)
    Me.btnRetry.Name = "btnRetry"
    Me.btnRetry.Size = New System.Drawing.Size(75, 24)
    Me.btnRetry.TabIndex = 15
    Me.btnRetry.TabStop = False
    Me.btnRetry.Text = "Retry"
    '
    'btnYes
    '
    Me.btnYes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnYes.CancelKey = False
    Me.btnYes.DefaultKey = False
    Me.btnYes.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnYes.ForeColor = System.Drawing.Color.White
    Me.btnYes.Key = System.Windows.Forms.Keys.Y
    Me.btnYes.Location = New System.Drawing.Point(120, 184)
    Me.btnYes.Name = "btnYes"
    Me.btnYes.Size = New System.Drawing.Size(75, 24)
    Me.btnYes.TabIndex = 14
    Me.btnYes.TabStop = False
    Me.btnYes.Text = "Yes"
    '
    'btnAbort
    '
    Me.btnAbort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnAbort.CancelKey = True
    Me.btnAbort.DefaultKey = False
    Me.btnAbort.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnAbort.ForeColor = System.Drawing.Color.White
    Me.btnAbort.Key = System.Windows.Forms.Keys.A
    Me.btnAbort.Location = New System.Drawing.Point(40, 184)
    Me.btnAbort.Name = "btnAbort"
    Me.btnAbort.Size = New System.Drawing.Size(75, 24)
    Me.btnAbort.TabIndex = 13
    Me.btnAbort.TabStop = False
    Me.btnAbort.Text = "Abort"
    '
    'btnNo
    '
    Me.btnNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnNo.CancelKey = False
    Me.btnNo.DefaultKey = False
    Me.btnNo.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnNo.ForeColor = System.Drawing.Color.White
    Me.btnNo.Key = System.Windows.Forms.Keys.N
    Me.btnNo.Location = New System.Drawing.Point(200, 184)
    Me.btnNo.Name = "btnNo"
    Me.btnNo.Size = New System.Drawing.Size(75, 24)
    Me.btnNo.TabIndex = 12
    Me.btnNo.TabStop = False
    Me.btnNo.Text = "No"
    '
    'lblMessage
    '
    Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblMessage.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMessage.ForeColor = System.Drawing.Color.White
    Me.lblMessage.Location = New System.Drawing.Point(96, 64)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(440, 88)
    Me.lblMessage.TabIndex = 5
    Me.lblMessage.Text = "Message Text"
    '
    'CustomMsgBoxBackground
    '
    Me.CustomMsgBoxBackground.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
    Me.CustomMsgBoxBackground.Caption = "Caption"
    Me.CustomMsgBoxBackground.Dark = True
    Me.CustomMsgBoxBackground.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CustomMsgBoxBackground.FullScreen = False
    Me.CustomMsgBoxBackground.Location = New System.Drawing.Point(0, 0)
    Me.CustomMsgBoxBackground.Name = "CustomMsgBoxBackground"
    Me.CustomMsgBoxBackground.Size = New System.Drawing.Size(624, 264)
    Me.CustomMsgBoxBackground.TabIndex = 0
    Me.CustomMsgBoxBackground.TabStop = False
    '
    'btnYesToAll
    '
    Me.btnYesToAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnYesToAll.CancelKey = False
    Me.btnYesToAll.DefaultKey = False
    Me.btnYesToAll.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnYesToAll.ForeColor = System.Drawing.Color.White
    Me.btnYesToAll.Key = System.Windows.Forms.Keys.None
    Me.btnYesToAll.Location = New System.Drawing.Point(160, 216)
    Me.btnYesToAll.Name = "btnYesToAll"
    Me.btnYesToAll.Size = New System.Drawing.Size(75, 24)
    Me.btnYesToAll.TabIndex = 21
    Me.btnYesToAll.TabStop = False
    Me.btnYesToAll.Text = "Yes to all"
    '
    'btnNoToall
    '
    Me.btnNoToall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnNoToall.CancelKey = False
    Me.btnNoToall.DefaultKey = False
    Me.btnNoToall.Font = New System.Drawing.Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnNoToall.ForeColor = System.Drawing.Color.White
    Me.btnNoToall.Key = System.Windows.Forms.Keys.None
    Me.btnNoToall.Location = New System.Drawing.Point(240, 216)
    Me.btnNoToall.Name = "btnNoToall"
    Me.btnNoToall.Size = New System.Drawing.Size(75, 24)
    Me.btnNoToall.TabIndex = 22
    Me.btnNoToall.TabStop = False
    Me.btnNoToall.Text = "No to all"
    '
    'frmCustomMsgBox
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(624, 264)
    Me.Controls.Add(Me.btnNoToall)
    Me.Controls.Add(Me.btnYesToAll)
    Me.Controls.Add(Me.btnCreateNew)
    Me.Controls.Add(Me.lblMessageReference)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.btnIgnore)
    Me.Controls.Add(Me.btnRetry)
    Me.Controls.Add(Me.btnYes)
    Me.Controls.Add(Me.btnAbort)
    Me.Controls.Add(Me.btnNo)
    Me.Controls.Add(Me.picIcon)
    Me.Controls.Add(Me.lblMessage)
    Me.Controls.Add(Me.CustomMsgBoxBackground)
    Me.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Name = "frmCustomMsgBox"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Message"
    CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
