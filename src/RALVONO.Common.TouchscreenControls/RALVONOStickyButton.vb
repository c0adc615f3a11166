' Draws a touch-style button as a rounded shape, with a gradient fill unless gradient filling is
' turned off, and keeps a Checked state that a left mouse press toggles or sets according to
' ButtonStyle. Each appearance setter calls Invalidate. OnPaint then reads the shared hover, press
' and checked fields to choose the fill, the border pen and a one-pixel offset for the caption and
' image. In Radio style a press checks this button, and ResetControls then unchecks the other
' Radio-style buttons under the same parent, so the button must have a parent before it is
' clicked.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class RALVONOStickyButton
	Inherits Control

	#Region "Events and Class Variables"

	''' <summary>
	''' Set by a left press and cleared on a left release; together with m_MouseOver it picks the
	''' border pen and the pressed offset in OnPaint.
	''' </summary>
	Private m_MouseDown As Boolean = False
	Private m_KeyDown As Boolean = False
	Private m_MouseOver As Boolean = False
	''' <summary>
	''' Used for the button fill, while the base BackColor keeps the ambient value the constructor
	''' assigns.
	''' </summary>
	Private m_BackColor As Color = RALVONOColours.MediumBlue
	Private m_CheckedColor As Color = RALVONOColours.LightBlue
	Private m_Checked As Boolean = False
	Private m_Radius As Integer = 7
	Private m_imageList As ImageList
	Private m_GraduatedFill As Boolean = True
	Private m_LineThickness As Integer = 1
       ''' <summary>
       ''' Defaults to Radio, so a new button joins its parent's one-checked-at-a-time group unless
       ''' the style is changed.
       ''' </summary>
       Private m_ButtonStyle As enmButtonStyle = enmButtonStyle.Radio

	Public Delegate Sub OnCheckedEventHandler()
	Public Event OnChecked As OnCheckedEventHandler
	Public Delegate Sub OnUncheckedEventHandler()
	Public Event OnUnchecked As OnUncheckedEventHandler

	Public Enum enmButtonStyle As Integer
           Checked = 0
           Radio = 1
           ParentControlled = 2
       End Enum

#End Region

#Region "Management Interface"

	Public Sub New()
		MyBase.New()
		SetStyle(ControlStyles.StandardClick Or _
		  ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or _
		  ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or _
		  ControlStyles.SupportsTransparentBackColor, True)
		MyBase.BackColor = (New AmbientProperties()).BackColor
		MyBase.ForeColor = Color.White
		MyBase.Font = New Font("Arial", 9.75, FontStyle.Bold)
	End Sub

	Public Property Checked() As Boolean
		Get
			Return m_Checked
		End Get
		Set(ByVal cVal As Boolean)
			' OnChecked or OnUnchecked is raised on every assignment, even when the value does not
			' change; ResetControls relies on this setter to repaint and notify the siblings it
			' unchecks.
			m_Checked = cVal
			Invalidate()
			If m_Checked = True Then
				RaiseEvent OnChecked()
			Else
				RaiseEvent OnUnchecked()
			End If
		End Set
	End Property

	''' <summary>
	''' Shadows rather than overrides, so code typed as Control reads the base ambient colour, not
	''' this fill colour.
	''' </summary>
	Public Shadows Property BackColor() As Color
		Get
			Return m_BackColor
		End Get
		Set(ByVal cVal As Color)
			m_BackColor = cVal
			Invalidate()
		End Set
	End Property

	Public Property CheckedColor() As Color
		Get
			Return m_CheckedColor
		End Get
		Set(ByVal cVal As Color)
			m_CheckedColor = cVal
			Invalidate()
		End Set
	End Property

	Public Overrides Property [Text]() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal sNewValue As String)
			MyBase.Text = sNewValue
			Invalidate()
		End Set
	End Property

	Public Property ImageList() As ImageList
		Get
			Return m_imageList
		End Get
		Set(ByVal inLst As ImageList)
			m_imageList = inLst
			Invalidate()
		End Set
	End Property

	Public Property ButtonStyle() As enmButtonStyle
		Get
               Return m_ButtonStyle
		End Get
           Set(ByVal value As enmButtonStyle)
               ' Changing the style neither repaints nor alters Checked; it only changes what the
               ' next press does.
               m_ButtonStyle = value
           End Set
	End Property

#End Region

#Region "Implementation"

	''' <summary>
	''' Read-only is expressed by disabling the control and removing it from the tab order, which
	''' also makes OnPaint draw the caption in gray.
	''' </summary>
	Public Sub SetReadOnly(ByVal i_ReadState As Boolean)
		Me.TabStop = Not (i_ReadState)
		Me.Enabled = Not (i_ReadState)
	End Sub

	Private Sub ResetControls()
		Dim obj As Control
		Dim btn As RALVONOStickyButton
		' Only Radio-style buttons clear their siblings; for Checked and ParentControlled styles
		' the method returns at once, so a ParentControlled press changes no Checked state here.
		If ButtonStyle <> enmButtonStyle.Radio Then Exit Sub
		For Each obj In Parent.Controls
			' The exact-type comparison leaves out controls of classes derived from this one, so
			' they never take part in the group.
			If obj.GetType() Is GetType(RALVONOStickyButton) Then
				btn = DirectCast(obj, RALVONOStickyButton)
				' Only this button itself is skipped, whatever the siblings' names.
				If btn IsNot Me Then
					If btn.ButtonStyle = enmButtonStyle.Radio Then
						If Checked Then
							btn.Checked = False
						End If
					End If
				End If
			End If
		Next obj
	End Sub

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		MyBase.OnPaint(e)
		Dim rect As Rectangle
		' A thicker pen straddles the path edge, so the rectangle is inset by half the width and
		' shrunk by the full width; for a thickness of 4 it starts 2 pixels in and is 4 pixels
		' narrower and shorter.
		If (m_lineThickness > 1) Then
			Dim halfPenWidth As Integer = CInt(CDbl(m_lineThickness) / 2.0)
			Dim doublePenWidth As Integer = m_lineThickness
			rect = New Rectangle(ClientRectangle.X + halfPenWidth, ClientRectangle.Y + halfPenWidth, ClientRectangle.Width - doublePenWidth, ClientRectangle.Height - doublePenWidth)
		Else
			rect = ClientRectangle
		End If
		Dim pth As GraphicsPath = ControlGraphics.CreateRoundRectGraphicsPath(rect, m_Radius)
		Dim g As Graphics = e.Graphics
		Dim offset As Integer = 0
		Dim b As Brush
		Dim p As Pen
		If (Not (m_GraduatedFill)) Then
			b = New SolidBrush(m_BackColor)
		Else
			' The gradient runs at 90 degrees over the client area: unchecked buttons go from a
			' darkened to a lightened BackColor, checked ones from BackColor to a lightened
			' CheckedColor.
			If (Not (Checked)) Then
				b = New LinearGradientBrush(ClientRectangle, ControlPaint.Dark(m_BackColor), ControlPaint.Light(m_BackColor), 90!)
			Else
				b = New LinearGradientBrush(ClientRectangle, m_BackColor, ControlPaint.Light(m_CheckedColor), 90!)
			End If
		End If
		' Idle buttons get a dark border and no offset; hovering gives a ForeColor border with the
		' content lifted one pixel (offset -1); pressing or a key down gives the same border with
		' the content moved one pixel down and right (offset 1).
		If Not (m_MouseOver Or m_KeyDown) Then
			p = New Pen(ControlPaint.DarkDark(m_BackColor), m_LineThickness)
		Else
			If Not (m_MouseDown Or m_KeyDown) Then
				offset = -1
				p = New Pen(MyBase.ForeColor, m_LineThickness)
			Else
				offset = 1
				p = New Pen(MyBase.ForeColor, m_LineThickness)
			End If
		End If
		g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
		g.SmoothingMode = SmoothingMode.AntiAlias
		g.FillPath(b, pth)
		g.DrawPath(p, pth)
		pth.Dispose()
		b.Dispose()
		p.Dispose()

           If [Text].Length > 0 Then
               Dim bFont As Font = Font
               Dim bText As String = [Text]
               Dim bRect As New StringFormat()
               Dim bStringSize As SizeF = g.MeasureString([Text], Font)
               If m_imageList Is Nothing Then
                   bRect.Alignment = StringAlignment.Center
               Else
                   ' With an image list the caption is right-aligned, while the image is drawn
                   ' near the left edge.
                   bRect.Alignment = StringAlignment.Far
               End If
               bRect.LineAlignment = StringAlignment.Center
               bRect.FormatFlags = StringFormatFlags.FitBlackBox
               bRect.Trimming = StringTrimming.EllipsisCharacter
               bRect.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
               ' Centres the measured text vertically: for a client height of 40 and a text height
               ' of 16 the top is 20 - 8 = 12, or 13 while pressed; the width gets 2 pixels of
               ' slack.
               Dim bTop As Integer = Convert.ToInt16(ClientSize.Height / 2 - bStringSize.Height / 2) + offset
               Dim bHeight As Integer = Convert.ToInt16(bStringSize.Height)
               Dim bWidth As Integer = Convert.ToInt16(bStringSize.Width) + 2
               Dim bLeft As Integer = CInt((ClientSize.Width - bWidth) / 2 + offset)
               ' When the caption is wider than the button, the rectangle spans the full client
               ' width from 0 and EllipsisCharacter trimming shortens the text; for a width of 100
               ' and text 48 wide, the rectangle is 50 wide at left 25.
               If bLeft < 0 Then
                   bWidth = ClientSize.Width
                   bLeft = 0
               End If
               Dim bRectF As New RectangleF(bLeft, bTop, bWidth, bHeight)
               Dim bBrush As Brush
               If [Enabled] = False Then
                   bBrush = New SolidBrush(Color.Gray)
               Else
                   If Checked Then
                       bBrush = New SolidBrush(Color.Black)
                   Else
                       bBrush = New SolidBrush(ForeColor)
                   End If
               End If
               g.DrawString([Text], bFont, bBrush, bRectF, bRect)
               Dim Image As Image
               If Not m_imageList Is Nothing Then
                   ' Only the first image in the list is drawn, 10 pixels from the left plus the
                   ' state offset, and centred vertically.
                   Image = m_imageList.Images(0)
               Else
                   Image = Nothing
               End If

               If Not Image Is Nothing Then
                   Dim bImgHeight, bImgWidth, bImgLeft, bImgTop As Integer
                   bImgHeight = Image.Height
                   bImgWidth = Image.Width
                   bImgLeft = 10 + offset
                   bImgTop = CInt((ClientRectangle.Height - bImgHeight) / 2 + offset)
                   g.DrawImage(Image, bImgLeft, bImgTop, bImgWidth, bImgHeight)
               End If
               ' ForeColor is reassigned on each paint that has text, so a ForeColor set by
               ' callers is replaced by White or GrayText; the hover and press border pen reads
               ' this value too.
               If Not [Enabled] Then
                   ForeColor = SystemColors.GrayText
               Else
                   ForeColor = Color.White
               End If
           End If
	End Sub

	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		MyBase.OnMouseDown(e)
		If (e.Button = MouseButtons.Left) Then
			m_MouseDown = True
			' The Try/Finally runs ResetControls even if an OnChecked or OnUnchecked handler
			' throws; the Radio branch only ever sets Checked to True, so pressing a checked radio
			' button leaves it checked.
			Select Case m_ButtonStyle
				Case enmButtonStyle.Checked
					Try
						Me.Checked = Not (Me.Checked)
					Finally
						Me.ResetControls()
					End Try
				Case enmButtonStyle.Radio
					Try
						If Me.Checked = False Then Me.Checked = True
					Finally
						Me.ResetControls()
					End Try
				Case enmButtonStyle.ParentControlled
					Me.ResetControls()
				Case Else
			End Select
		End If
	End Sub

	Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
		MyBase.OnMouseEnter(e)
		m_MouseOver = True
		Invalidate()
	End Sub


	Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
		MyBase.OnMouseLeave(e)
		m_MouseOver = False
		Invalidate()
	End Sub

	Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
		MyBase.OnMouseMove(e)
		' Repaints only when the hover flag actually flips, not on every move.
		If ClientRectangle.Contains(e.X, e.Y) Then
			If Not (m_MouseOver) Then
				m_MouseOver = True
				Invalidate()
			End If
		Else
			If m_MouseOver Then
				m_MouseOver = False
				Invalidate()
			End If
		End If
	End Sub

	Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			' Invalidate only queues a repaint, so clearing the flag afterwards still takes effect
			' in that paint and the raised look returns.
			Invalidate()
			m_MouseDown = False
		End If
		MyBase.OnMouseUp(e)
	End Sub
#End Region
End Class
