Partial Public Class RoundedArea
    Inherits PictureBox

    Private components As System.ComponentModel.IContainer

#Region " Control Definitions "

    Friend WithEvents ILBorder As System.Windows.Forms.ImageList
    Private WithEvents lblCaption As RALVONOLabel
    Friend WithEvents lblMessage As RALVONOLabel
    Friend WithEvents pnlMessage As RALVONOPanel
    Friend WithEvents UpdateFadeTimer As System.Windows.Forms.Timer

#End Region

    'Required by the Control Designer 
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RoundedArea))
        Me.ILBorder = New System.Windows.Forms.ImageList(Me.components)
        Me.UpdateFadeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblCaption = New RALVONOLabel
        Me.pnlMessage = New RALVONOPanel
        Me.lblMessage = New RALVONOLabel
        Me.pnlMessage.SuspendLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ILBorder
        '
        Me.ILBorder.ImageStream = CType(resources.GetObject("ILBorder.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ILBorder.TransparentColor = System.Drawing.Color.Transparent
        Me.ILBorder.Images.SetKeyName(0, "")
        Me.ILBorder.Images.SetKeyName(1, "")
        Me.ILBorder.Images.SetKeyName(2, "")
        Me.ILBorder.Images.SetKeyName(3, "")
        Me.ILBorder.Images.SetKeyName(4, "")
        Me.ILBorder.Images.SetKeyName(5, "")
        Me.ILBorder.Images.SetKeyName(6, "")
        Me.ILBorder.Images.SetKeyName(7, "")
        '
        'UpdateFadeTimer
        '
        Me.UpdateFadeTimer.Interval = 250
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.Font = New System.Drawing.Font("Lucida Sans Unicode", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.Color.White
        Me.lblCaption.Location = New System.Drawing.Point(28, 8)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(234, 40)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "Caption"
        '
        'pnlMessage
        '
        Me.pnlMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMessage.Controls.Add(Me.lblMessage)
        Me.pnlMessage.HasChanged = False
        Me.pnlMessage.Location = New System.Drawing.Point(0, 8)
        Me.pnlMessage.Name = "pnlMessage"
        Me.pnlMessage.Size = New System.Drawing.Size(0, 40)
        Me.pnlMessage.TabIndex = 0
        Me.pnlMessage.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.Yellow
        Me.lblMessage.Location = New System.Drawing.Point(0, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(78, 20)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Message"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RoundedArea
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(126, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.pnlMessage)
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Size = New System.Drawing.Size(290, 200)
        Me.pnlMessage.ResumeLayout(False)
        Me.pnlMessage.PerformLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
