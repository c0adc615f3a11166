' A touchscreen button that paints itself as a rounded rectangle with centred, ellipsis-trimmed
' text, and fires from keys as well as clicks. The mouse overrides keep hover and press flags that
' OnPaint reads to pick the border colour and a one-pixel text offset. For keys, a form hands its
' KeyDown to the shared ProcessRoundedButtonKeys, which walks the control tree and asks each
' visible, enabled button through ProcessParentKeyPress whether the key is its own. A match calls
' Go, which queues OnClick on the message loop. The shadowed Visible records the requested
' visibility for WantsToBeVisible.
Imports RALVONO.Common.Core.Common

Public Class RALVONORoundedButton
	Inherits Control
	Implements IControlWantsToBeVisible

#Region "  DR848 ' 10.01.02  Button Styles and colours "

	Private Enum enmButtonFocusStyle
		None
		Underline
		DashedBox
	End Enum

	Private m_MouseDown As Boolean = False 'DR923
	Private m_MouseOver As Boolean = False 'DR923

	' Some defaults
	Private m_BackColor As Color = RALVONOColours.MediumBlue
	Private m_DefaultKey As Boolean
	Private m_CancelKey As Boolean
	Private m_Key As Keys
	Private m_Radius As Integer = 5
	Private m_GraduatedFill As Boolean = True
	Private m_LineThickness As Integer = 1
	Private m_FocusStyle As enmButtonFocusStyle = enmButtonFocusStyle.None
	Private m_KeyType As RoundedButtonKeyType
	Private m_ImageList As ImageList

	Public Enum RoundedButtonKeyType
		Regular
		Normal
		ktString
	End Enum

#End Region

	Public Sub New()
		' Give us some flicker-free rendering
		SetStyle(ControlStyles.UserPaint Or _
		ControlStyles.ResizeRedraw Or _
		ControlStyles.StandardClick Or _
		ControlStyles.SupportsTransparentBackColor Or _
		ControlStyles.AllPaintingInWmPaint Or _
		ControlStyles.DoubleBuffer, True)

		Me.ForeColor = Color.White
		Me.BackColor = RALVONOColours.MediumBlue

		Me.TabStop = False ' Not always true but stops the user from tabbing out of the control.

		Me.Font = New Font("Lucida Sans Unicode", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0)

	End Sub

	<System.ComponentModel.DefaultValueAttribute(1)> _
	Public Property LineThickness() As Integer
		Get
			Return m_LineThickness
		End Get
		Set(ByVal Value As Integer)
			' Only large values are clamped, so 25 is stored as 10; smaller values, including
			' zero, are kept as given.
			If Value > 10 Then Value = 10 ' set upper limit
			m_LineThickness = Value
			Invalidate()
		End Set
	End Property

	<System.ComponentModel.DefaultValueAttribute(True)> _
	Public Property GraduatedFill() As Boolean
		Get
			Return m_GraduatedFill
		End Get
		Set(ByVal Value As Boolean)
			m_GraduatedFill = Value
			Invalidate()
		End Set
	End Property

	''' <summary>
	''' The colour is kept in m_BackColor, and OnPaint reads only that field; because this shadows
	''' the base property, code holding the button as a plain Control still reaches the base
	''' BackColor.
	''' </summary>
	Public Shadows Property BackColor() As Color
		Get
			Return m_BackColor
		End Get
		Set(ByVal Value As Color)
			m_BackColor = Value
			Invalidate()
		End Set
	End Property

	Public Overloads Overrides Property Text() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal Value As String)
			MyBase.Text = Value
			Invalidate()
		End Set
	End Property

	''' <summary>
	''' When True, the Return key fires this button through ProcessParentKeyPress.
	''' </summary>
	Public Property DefaultKey() As Boolean
		Get
			Return m_DefaultKey
		End Get
		Set(ByVal Value As Boolean)
			m_DefaultKey = Value
		End Set
	End Property

	''' <summary>
	''' When True, the Escape key fires this button through ProcessParentKeyPress.
	''' </summary>
	Public Property CancelKey() As Boolean
		Get
			Return m_CancelKey
		End Get
		Set(ByVal Value As Boolean)
			m_CancelKey = Value
		End Set
	End Property

	''' <summary>
	''' Compared with the event's KeyCode; Keys.None never fires because ProcessParentKeyPress
	''' rejects it first.
	''' </summary>
	Public Property Key() As Keys
		Get
			Return m_Key
		End Get
		Set(ByVal Value As Keys)
			m_Key = Value
		End Set
	End Property

	Public Property KeyType() As RoundedButtonKeyType
		Get
			Return m_KeyType
		End Get
		Set(ByVal Value As RoundedButtonKeyType)
			m_KeyType = Value
		End Set
	End Property

	Public Property ImageList() As ImageList
		Get
			Return m_ImageList
		End Get
		Set(ByVal Value As ImageList)
			m_ImageList = Value
			Invalidate()
		End Set
	End Property

	''' <summary>
	''' Hidden from the property grid but otherwise passes straight through to the base Font used
	''' for the text.
	''' </summary>
	<System.ComponentModel.Browsable(False)> _
	Public Shadows Property Font() As Font
		Get
			Return MyBase.Font
		End Get
		Set(ByVal Value As Font)
			MyBase.Font = Value
		End Set
	End Property

	Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaint(e)

		Dim g As System.Drawing.Graphics
		Dim rect As Rectangle
		Dim path As System.Drawing.Drawing2D.GraphicsPath
		Dim fillBrush As Brush
		Dim borderPen As Pen
		Dim iTop As Integer
		Dim iLeft As Integer
		Dim iHeight As Integer
		Dim iWidth As Integer
		Dim rectF As RectangleF
		Dim textSize As SizeF
		Dim sf As StringFormat = New StringFormat
		Dim textFont As Font
		Dim iAdjust As Integer
		g = e.Graphics

		' The pen is centred on the path, so thick borders are inset by half the thickness: with
		' thickness 4 on a 100x40 client area, rect becomes (2, 2, 96, 36) and the whole stroke
		' stays inside the control.
		If m_LineThickness > 1 Then
			Dim iAdjustment As Integer = CInt(m_LineThickness / 2)
			Dim iRectAdjustment As Integer = m_LineThickness
			rect = New Rectangle(Me.ClientRectangle.X + iAdjustment, Me.ClientRectangle.Y + iAdjustment, _
			Me.ClientRectangle.Width - iRectAdjustment, Me.ClientRectangle.Height - iRectAdjustment)
		Else
			rect = Me.ClientRectangle
		End If
		path = ControlGraphics.CreateRoundRectGraphicsPath(rect, m_Radius)

		iAdjust = 0
		' An angle of 90 degrees runs the gradient vertically across the full client area, from a
		' darker shade of the back colour at the top to a lighter one at the bottom.
		If m_GraduatedFill = True Then
			fillBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
			ControlPaint.Dark(m_BackColor), _
			ControlPaint.Light(m_BackColor), _
			90.0F)
		Else
			fillBrush = New SolidBrush(m_BackColor)
		End If

		' The text colour is reset on every paint, so an enabled button always draws white text
		' whatever ForeColor was set to.
		If Not Me.Enabled Then
			MyBase.ForeColor = SystemColors.GrayText
		Else
			MyBase.ForeColor = Color.White 'DR923
		End If
		' Three states: not hovered gives a dark border and no offset; hovered gives a border in
		' the text colour and moves the text up-left by 1; hovered and pressed moves it down-right
		' by 1. Pressing and then dragging off the button falls back to the first state.
		If Not m_MouseOver Then 'DR923
			borderPen = New Pen(ControlPaint.DarkDark(m_BackColor), m_LineThickness)
		ElseIf Not m_MouseDown Then
			iAdjust = -1
			borderPen = New Pen(Me.ForeColor, m_LineThickness)
		Else
			iAdjust = 1
			borderPen = New Pen(Me.ForeColor, m_LineThickness)
		End If

		g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

		g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
		g.FillPath(fillBrush, path)
		g.DrawPath(borderPen, path)
		path.Dispose()
		fillBrush.Dispose()
		borderPen.Dispose()
		If Text.Length > 0 Then
			textFont = Me.Font
			textSize = g.MeasureString(Text, textFont, New SizeF(ClientSize.Width, ClientSize.Height))

			sf.Alignment = StringAlignment.Center
			sf.LineAlignment = StringAlignment.Center
			sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.LineLimit Or StringFormatFlags.FitBlackBox

			sf.Trimming = StringTrimming.EllipsisCharacter
			sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

			' Example: a 100x40 client area with text measured at 57.6x18 gives iTop = 20 - 9 =
			' 11, iWidth = 58 + 2 = 60 and iLeft = 20, each before iAdjust. Text wider than the
			' control makes iLeft negative, so the box is widened to the full client width at 0
			' and trimming adds the ellipsis.
			iTop = Convert.ToInt16((ClientSize.Height / 2) - (textSize.Height / 2)) + iAdjust
			iHeight = Convert.ToInt16(textSize.Height)

			iWidth = Convert.ToInt16(textSize.Width) + 2

			iLeft = CInt((ClientSize.Width - iWidth) / 2) + iAdjust
			If iLeft < 0 Then
				iWidth = ClientSize.Width
				iLeft = 0
			End If
			rectF = New RectangleF(iLeft, iTop, iWidth, iHeight)

			Select Case m_FocusStyle
				Case enmButtonFocusStyle.Underline
					If Focused Then
						If Me.Font.Underline Then
							textFont = New System.Drawing.Font(Me.Font.FontFamily, CInt(Me.Font.Style) + 11)
						Else
							textFont = New System.Drawing.Font(Me.Font, Me.Font.Style Or FontStyle.Underline)
						End If
					End If

				Case enmButtonFocusStyle.DashedBox
					If Focused Then
						Dim p As New Pen(Color.Black)
						p.DashStyle = Drawing.Drawing2D.DashStyle.Dot
						g.DrawRectangle(p, Me.Left, Me.Top, Me.Width, Me.Height)
						p.Dispose()
					End If
			End Select

			' textFont is either the control's font or the underlined variant chosen above for a
			' focused button.
			Dim textBrush As New SolidBrush(Me.ForeColor)
			g.DrawString(Me.Text, textFont, textBrush, rectF, sf)
			textBrush.Dispose()
		End If
		sf.Dispose()

	End Sub


	''' <summary>
	''' Only the left button sets the pressed look; other buttons still raise MouseDown but leave
	''' the painting unchanged.
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

		If e.Button = MouseButtons.Left Then
			m_MouseDown = True 'DR923
			Invalidate()
		End If
		MyBase.OnMouseDown(e)
	End Sub

	Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
		m_MouseOver = True 'DR923
		Invalidate()
		MyBase.OnMouseEnter(e)
	End Sub

	Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
		m_MouseOver = False 'DR923
		Invalidate()
		MyBase.OnMouseLeave(e)
	End Sub

	''' <summary>
	''' Hover is also recomputed from the pointer position on every move, which covers dragging out
	''' with the button held; it repaints only when the flag actually changes.
	''' </summary>
	Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

		If Me.ClientRectangle.Contains(e.X, e.Y) Then
			If Not m_MouseOver Then
				m_MouseOver = True 'DR923
				Invalidate()
			End If
		Else
			If m_MouseOver Then
				m_MouseOver = False 'DR923
				Invalidate()
			End If
		End If
		MyBase.OnMouseMove(e)
	End Sub

	Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			m_MouseDown = False 'DR923
			Invalidate()
		End If
		MyBase.OnMouseUp(e)
	End Sub

	''' <summary>
	''' Taking focus first means OnGotFocus repaints for the focus style before Click handlers run.
	''' </summary>
	Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
		Me.Focus()
		MyBase.OnClick(e)
	End Sub

	Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
		Invalidate()
		MyBase.OnGotFocus(e)
	End Sub

	Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
		Invalidate()
		MyBase.OnLostFocus(e)
	End Sub
	''' <summary>
	''' The base is never called, so DoubleClick handlers attached to this button never run.
	''' </summary>
	Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
		'Do nothing
	End Sub

	''' <summary>
	''' BeginInvoke posts OnClick to the control's message loop, so Go returns before Click handlers
	''' run and they run on the UI thread. The control's handle must exist for BeginInvoke to
	''' succeed.
	''' </summary>
	Public Sub Go()
		Dim d As New Go_OnClickDelegate(AddressOf OnClick)
		Dim e As New EventArgs
		BeginInvoke(d, New Object() {e})
	End Sub

	Private Delegate Sub Go_OnClickDelegate(ByVal e As EventArgs)

	''' <summary>
	''' Checks run in order: this button's own Key, then Return when DefaultKey is set, then Escape
	''' when CancelKey is set. Example: Key = F5 with DefaultKey True fires on either F5 or Return.
	''' True tells the caller the key was consumed.
	''' </summary>
	Public Function ProcessParentKeyPress(ByVal i_Key As System.Windows.Forms.Keys) As Boolean
		If Not Visible Or Not Enabled Then Return False
		If i_Key = System.Windows.Forms.Keys.None Then Return False

		If i_Key = Me.Key Then
			Go()
			Return True
		End If

		If Me.DefaultKey AndAlso i_Key = System.Windows.Forms.Keys.Return Then
			Go()
			Return True
		End If

		If Me.CancelKey AndAlso i_Key = System.Windows.Forms.Keys.Escape Then
			Go()
			Return True
		End If

		Return False
	End Function

#Region " Visibile Property used for RALVONORoundedButtonControl Group "

	''' <summary>
	''' The getter returns the real state, which reads False when a parent is hidden, while
	''' m_WantsToBeVisible keeps what was requested. Only calls made through this type record it.
	''' </summary>
	Public Overridable Shadows Property Visible() As Boolean
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			m_WantsToBeVisible = Value
			MyBase.Visible = Value
		End Set
	End Property

	Public ReadOnly Property WantsToBeVisible() As System.Boolean Implements IControlWantsToBeVisible.WantsToBeVisible
		Get
			Return m_WantsToBeVisible
		End Get
	End Property

	Private m_WantsToBeVisible As Boolean = True

#End Region

	''' <summary>
	''' Depth-first collection in control order. Hidden containers are skipped with all their
	''' children, but Enabled is ignored, so disabled buttons are counted.
	''' </summary>
	Private Shared Function GetVisibleButtons(ByVal i_Controls As Control.ControlCollection) As List(Of RALVONORoundedButton)
		Dim ThisList As New List(Of RALVONORoundedButton)
		Dim ThisButton As RALVONORoundedButton
		For Each ThisControl As Control In i_Controls
			If ThisControl.Visible Then
				If TypeOf ThisControl Is RALVONORoundedButton Then
					ThisButton = CType(ThisControl, RALVONORoundedButton)
					ThisList.Add(ThisButton)
				End If
				ThisList.AddRange(GetVisibleButtons(ThisControl.Controls))
			End If
		Next
		Return ThisList
	End Function


	''' <summary>
	''' Returns True whenever exactly one visible button exists, even if it is disabled and so not
	''' fired, which still lets the caller consume the key. Zero or two or more buttons return
	''' False.
	''' </summary>
	Private Shared Function FireSingleButtonIfPresent(ByVal i_Controls As Control.ControlCollection) As Boolean
		Dim TheList As List(Of RALVONORoundedButton) = GetVisibleButtons(i_Controls)
		If TheList.Count <> 1 Then
			Return False

		Else
			Dim ThisButton As RALVONORoundedButton = TheList(0)
			If ThisButton.Visible And ThisButton.Enabled Then
				ThisButton.Go()
			End If


			Return True
		End If

	End Function
	''' <summary>
	''' Depth-first search in collection order; the first button that claims the key stops the walk.
	''' Unlike GetVisibleButtons, disabled containers are skipped along with everything inside them.
	''' </summary>
	Private Shared Function ProcessRoundedButtonKeys_Internal(ByVal e As System.Windows.Forms.KeyEventArgs, _
		   ByVal Controls As Control.ControlCollection) As Boolean
		For Each ThisControl As Control In Controls
			If ThisControl.Visible And ThisControl.Enabled Then
				If TypeOf ThisControl Is RALVONORoundedButton Then
					Dim ThisButton = DirectCast(ThisControl, RALVONORoundedButton)
					If ThisButton.ProcessParentKeyPress(e.KeyCode) Then
						Return True
					End If
				End If
				If ProcessRoundedButtonKeys_Internal(e, ThisControl.Controls) Then
					Return True
				End If
			End If

		Next
		Return False
	End Function

	''' <summary>
	''' Example: with i_SupportSpaceKey True and exactly one visible button, Space fires it. With
	''' two visible buttons, Space goes on to the normal matching, which fires a button only if
	''' Space is its Key. Handled and SuppressKeyPress are set together so a consumed key raises no
	''' KeyPress.
	''' </summary>
	<CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")> _
	Public Shared Sub ProcessRoundedButtonKeys(ByVal e As System.Windows.Forms.KeyEventArgs, _
										  ByVal Controls As Control.ControlCollection, _
										  Optional ByVal i_SupportSpaceKey As Boolean = False)

		If i_SupportSpaceKey AndAlso e.KeyCode = Keys.Space AndAlso _
		   FireSingleButtonIfPresent(Controls) Then
			'NOTE If there is more than one button present with scroll controls, the first
			'active rounded button handles the value controls
			e.Handled = True
			e.SuppressKeyPress = True
			Return
		End If


		e.Handled = ProcessRoundedButtonKeys_Internal(e, Controls)
		e.SuppressKeyPress = e.Handled
	End Sub


#Region "Show/Hide"

	''' <summary>
	''' Hides the control.
	''' </summary>
	Public Sub Hide()
		' Goes through the shadowed Visible, so WantsToBeVisible becomes False as well.
		Visible = False
	End Sub

	''' <summary>
	''' Shows the control.
	''' </summary>
	Public Sub Show()
		Visible = True
	End Sub


#End Region

End Class
