''' <summary>
''' Supplies the application's fixed palette as shared read-only Color properties: five custom RGB
''' colours built once in shared fields, plus pass-throughs to the system Black and White. The
''' private constructor leaves only the shared members usable, so callers such as the rounded button
''' read values like RALVONOColours.MediumBlue for their defaults.
''' </summary>
Public Class RALVONOColours

	Private Shared ReadOnly clrDarkBlue As Color = Color.FromArgb(9, 16, 123)

	Private Shared ReadOnly clrMediumBlue As Color = Color.FromArgb(126, 125, 214)

	Private Shared ReadOnly clrLightBlue As Color = Color.FromArgb(204, 204, 254)

	Private Shared ReadOnly clrOrange As Color = Color.FromArgb(255, 180, 19)

	Private Shared ReadOnly clrDarkGrey As Color = Color.FromArgb(64, 64, 64)

	Private Sub New() 'Prevents this class from being creatable
	End Sub

	Public Shared ReadOnly Property DarkBlue() As Color
		Get
			Return clrDarkBlue
		End Get
	End Property

	Public Shared ReadOnly Property MediumBlue() As Color
		Get
			Return clrMediumBlue
		End Get
	End Property

	Public Shared ReadOnly Property LightBlue() As Color
		Get
			Return clrLightBlue
		End Get
	End Property

	Public Shared ReadOnly Property Orange() As Color
		Get
			Return clrOrange
		End Get
	End Property

	Public Shared ReadOnly Property DarkGrey() As Color
		Get
			Return clrDarkGrey
		End Get
	End Property

	Public Shared ReadOnly Property Black() As Color
		Get
			Return Color.Black
		End Get
	End Property

	Public Shared ReadOnly Property White() As Color
		Get
			Return Color.White
		End Get
	End Property

End Class
