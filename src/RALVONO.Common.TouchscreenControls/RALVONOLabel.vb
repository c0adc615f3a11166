Imports RALVONO.Common.Core.Common

''' <summary>
''' Label that paints its own text and records requested visibility separately from effective
''' visibility.
''' </summary>
Public Class RALVONOLabel
	Inherits Label
	Implements IControlWantsToBeVisible

	Private m_WantsToBeVisible As Boolean = True

	''' <summary>
	''' The base getter reports False while any parent is hidden; the setter keeps the requested
	''' value so WantsToBeVisible still holds what was asked for.
	''' </summary>
	Overridable Overloads Property Visible() As Boolean
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			m_WantsToBeVisible = Value
			MyBase.Visible = Value
		End Set
	End Property

	ReadOnly Property WantsToBeVisible() As Boolean Implements IControlWantsToBeVisible.WantsToBeVisible
		Get
			Return m_WantsToBeVisible
		End Get
	End Property

	Public Sub New()
		MyBase.New()

		' UserPaint makes OnPaint below draw all text itself; DoubleBuffer with
		' AllPaintingInWmPaint avoids flicker on redraw.
		SetStyle(ControlStyles.UserPaint Or _
		ControlStyles.ResizeRedraw Or _
		ControlStyles.StandardClick Or _
		ControlStyles.SupportsTransparentBackColor Or _
		ControlStyles.AllPaintingInWmPaint Or _
		ControlStyles.DoubleBuffer, True)

		Me.BackColor = (New AmbientProperties()).BackColor
		Me.Font = New Font("Lucida Sans Unicode", 12, FontStyle.Regular, GraphicsUnit.Point, 0)
		Me.UseMnemonic = False

	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Hides the control.
	''' </summary>
	Public Sub Hide()
		' Goes through the shadowed Visible so WantsToBeVisible is updated; calling Hide through a
		' Control reference sets only the base property.
		Visible = False
	End Sub

	''' <summary>
	''' Shows the control.
	''' </summary>
	Public Sub Show()
		Visible = True
	End Sub

	''' <summary>
	''' Get/Set whether the Framework should be used to generate shortcut mnemonics.
	''' </summary>
	''' <value>Boolean</value>
	''' <remarks>Shortcut mnemonics conflict with our button shortcuts, therefore by default this is set to false.
	''' </remarks>
	<System.ComponentModel.DefaultValue(False)> _
	Overloads Property UseMnemonic() As Boolean
		Get
			Return MyBase.UseMnemonic
		End Get
		Set(ByVal Value As Boolean)
			MyBase.UseMnemonic = Value
		End Set
	End Property

	Private Function GetStringFormat(ByVal g As Graphics, ByVal sText As String) As StringFormat
		Dim sf As New StringFormat
		With sf
			'Ensure that the characters are trimmed using an
			'elipsis character
			.Trimming = StringTrimming.EllipsisCharacter
			' No hotkey prefix, so an ampersand in Text is drawn literally, matching UseMnemonic
			' being False.
			.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
			' LineAlignment sets the vertical position and Alignment the horizontal; TopRight, for
			' example, maps to Near and Far.
			Select Case Me.TextAlign
				Case ContentAlignment.BottomCenter
					.LineAlignment = StringAlignment.Far
					.Alignment = StringAlignment.Center

				Case ContentAlignment.BottomLeft
					.LineAlignment = StringAlignment.Far
					.Alignment = StringAlignment.Near

				Case ContentAlignment.BottomRight
					.LineAlignment = StringAlignment.Far
					.Alignment = StringAlignment.Far

				Case ContentAlignment.MiddleCenter
					.LineAlignment = StringAlignment.Center
					.Alignment = StringAlignment.Center

				Case ContentAlignment.MiddleLeft
					.LineAlignment = StringAlignment.Center
					.Alignment = StringAlignment.Near

				Case ContentAlignment.MiddleRight
					.LineAlignment = StringAlignment.Center
					.Alignment = StringAlignment.Far

				Case ContentAlignment.TopCenter
					.LineAlignment = StringAlignment.Near
					.Alignment = StringAlignment.Center

				Case ContentAlignment.TopLeft
					.LineAlignment = StringAlignment.Near
					.Alignment = StringAlignment.Near

				Case ContentAlignment.TopRight
					.LineAlignment = StringAlignment.Near
					.Alignment = StringAlignment.Far

			End Select

			' Measure the string based upon the Font
			Dim ctrlSize As SizeF = g.MeasureString(sText, Me.Font)
			If ctrlSize.Height > Me.Height Then
				' We can't show more than one line of text
			Else
				' Only one line can be shown due to the size
				' of the control
				.FormatFlags = StringFormatFlags.LineLimit
			End If
			If Me.RightToLeft = RightToLeft.Yes Then
				.FormatFlags = .FormatFlags Or StringFormatFlags.DirectionRightToLeft
			End If
		End With
		Return sf
	End Function

	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

		Dim rect = New RectangleF(0, 0, Me.Width, Me.Height)
		Dim sf As StringFormat = GetStringFormat(e.Graphics, Me.Text)
		Dim TextBrush As Brush
		' Disabled text is drawn in GrayText instead of ForeColor.
		If Me.Enabled Then
			TextBrush = New SolidBrush(Me.ForeColor)
		Else
			TextBrush = New SolidBrush(SystemColors.GrayText)
		End If
		e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
		e.Graphics.DrawString(Me.Text, Me.Font, TextBrush, rect, _
		 sf)
		TextBrush.Dispose()
		sf.Dispose()
	End Sub

End Class
