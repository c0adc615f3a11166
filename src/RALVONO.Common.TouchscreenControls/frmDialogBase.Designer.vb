Partial Class frmDialogBase
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Background = New RALVONO.Common.TouchscreenControls.CustomMsgBoxBackground()
        Me.SuspendLayout()
        '
        'Background
        '
        Me.Background.BackColor = System.Drawing.Color.FromArgb(CType(CType(9, Byte), Integer), CType(CType(16, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.Background.Caption = ""
        Me.Background.Dark = True
        Me.Background.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Background.FullScreen = False
        Me.Background.Location = New System.Drawing.Point(0, 0)
        Me.Background.Name = "Background"
        Me.Background.Size = New System.Drawing.Size(520, 272)
        Me.Background.TabIndex = 0
        Me.Background.TabStop = False
        '
        'frmDialogBase
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.Background)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmDialogBase"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents Background As CustomMsgBoxBackground

End Class
