Partial Class CustomMsgBoxBackground

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ILBorder As System.Windows.Forms.ImageList
    Private WithEvents lblCaption As System.Windows.Forms.Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomMsgBoxBackground))
        Me.ILBorder = New System.Windows.Forms.ImageList(Me.components)
        Me.lblCaption = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ILBorder
        '
        Me.ILBorder.ImageStream = CType(resources.GetObject("ILBorder.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ILBorder.TransparentColor = System.Drawing.Color.Transparent
        Me.ILBorder.Images.SetKeyName(0, "dark_topleft.bmp")
        Me.ILBorder.Images.SetKeyName(1, "")
        Me.ILBorder.Images.SetKeyName(2, "dark_topright.bmp")
        Me.ILBorder.Images.SetKeyName(3, "")
        Me.ILBorder.Images.SetKeyName(4, "")
        Me.ILBorder.Images.SetKeyName(5, "dark_bottomleft.bmp")
        Me.ILBorder.Images.SetKeyName(6, "")
        Me.ILBorder.Images.SetKeyName(7, "dark_bottomright.bmp")
        Me.ILBorder.Images.SetKeyName(8, "light_topleft.bmp")
        Me.ILBorder.Images.SetKeyName(9, "")
        Me.ILBorder.Images.SetKeyName(10, "light_topright.bmp")
        Me.ILBorder.Images.SetKeyName(11, "")
        Me.ILBorder.Images.SetKeyName(12, "")
        Me.ILBorder.Images.SetKeyName(13, "light_bottomleft.bmp")
        Me.ILBorder.Images.SetKeyName(14, "")
        Me.ILBorder.Images.SetKeyName(15, "light_bottomright.bmp")
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.BackColor = System.Drawing.Color.Transparent
        Me.lblCaption.Font = New System.Drawing.Font("Lucida Sans Unicode", 15.7!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(19, Byte), Integer))
        Me.lblCaption.Location = New System.Drawing.Point(24, 16)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(67, 22)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "Caption"
        Me.Controls.Add(Me.lblCaption)
        '
        'CustomMsgBoxBackground
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(126, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Size = New System.Drawing.Size(290, 200)
        Me.ResumeLayout(False)

    End Sub

End Class
