Partial Class RALVONOCheckBox
	Inherits System.Windows.Forms.PictureBox

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents Images As System.Windows.Forms.ImageList
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RALVONOCheckBox))
		Me.Images = New System.Windows.Forms.ImageList(Me.components)
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Images
		'
		Me.Images.ImageStream = CType(resources.GetObject("Images.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.Images.TransparentColor = System.Drawing.Color.Empty
		Me.Images.Images.SetKeyName(0, "Disabled and unchecked.png")
		Me.Images.Images.SetKeyName(1, "Disabled and checked.png")
		Me.Images.Images.SetKeyName(2, "Enabled and unchecked.png")
		Me.Images.Images.SetKeyName(3, "Enabled and checked.png")
		'
		'RALVONOCheckBox
		'
		Me.Size = New System.Drawing.Size(35, 29)
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
