Partial Class RALVONONavButton
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Control Designer
    'It can be modified using the Control Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents pbButton As RALVONO.Common.TouchscreenControls.RALVONOPictureBox
    Friend WithEvents lblCaption As RALVONO.Common.TouchscreenControls.RALVONOLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pbButton = New RALVONO.Common.TouchscreenControls.RALVONOPictureBox
        Me.lblCaption = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        Me.SuspendLayout()
        '
        'pbButton
        '
        Me.pbButton.BackColor = System.Drawing.Color.Transparent
        Me.pbButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbButton.HasChanged = False
        Me.pbButton.Location = New System.Drawing.Point(6, 6)
        Me.pbButton.Name = "pbButton"
        Me.pbButton.Size = New System.Drawing.Size(52, 38)
        Me.pbButton.TabIndex = 0
        Me.pbButton.TabStop = False
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.Color.Transparent
        Me.lblCaption.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.Color.White
        Me.lblCaption.Location = New System.Drawing.Point(0, 46)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(64, 28)
        Me.lblCaption.TabIndex = 1
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RALVONONavButton
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.ForeColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.pbButton)
        Me.Name = "RALVONONavButton"
        Me.Size = New System.Drawing.Size(64, 74)
        Me.ResumeLayout(False)

    End Sub

End Class
