' Paints its own tab header: a flat background, each caption at measured positions, and an outline
' in which the selected tab joins a continuous border while unselected tabs are outlined
' separately. OnPaint first walks the tab pages to draw the captions and record each tab's right
' edge. It then builds the border path, calling AddRoundedTab for each tab shape. The colour,
' width and radius properties feed only painting, so each setter invalidates, and a selection
' change repaints just the header strip.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class RALVONOTabControl
	Inherits TabControl
       Implements RALVONO.Common.Base.IControlChanged

	Public Sub New()
		MyBase.New()

		InitializeComponent()

		' Redraw when resized
		Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
		' UserPaint hands all drawing to OnPaint and OnPaintBackground, so the base tab header is
		' not drawn.
		Me.UpdateStyles()
	End Sub

	' Components container
       Private components As System.ComponentModel.IContainer

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	' Required method for Designer support - do not modify
	' the contents of this method with the code editor.

	<DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(126, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(214, Byte), Integer))
	End Sub

#Region "IControlChanged  interface"

	Dim m_HasChanged As Boolean = False
       Dim m_IncludeInChangedChecking As Boolean = True

       Public Property HasChanged() As Boolean Implements RALVONO.Common.Base.IControlChanged.HasChanged
		Get
			' The getter does not return the stored flag directly; it passes it, with this control
			' and the inclusion switch, to ControlChangedManagement.CalculateHasChanged.
			Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
		End Get
		Set(ByVal Value As Boolean)
			m_HasChanged = Value
		End Set
	End Property

	Public Property IncludeInChangedChecking() As Boolean Implements RALVONO.Common.Base.IControlChanged.IncludeInChangedChecking
		Get
			Return m_IncludeInChangedChecking
		End Get
		Set(ByVal Value As Boolean)
			m_IncludeInChangedChecking = Value
		End Set
	End Property

#End Region

#Region " Properties "

	Dim m_cSelLineColor As Color = Color.White
	''' <summary>
	''' Outline colour of unselected tabs; the selected tab and the body border use
	''' SelectedLineColor.
	''' </summary>
	Dim m_cBaseLineColor As Color = Color.FromArgb(9, 16, 123)
	Dim m_cBackColor As Color = RALVONOColours.MediumBlue
	Dim m_cForeColor As Color = Color.White
	Dim m_iPenWidth As Integer = 2
	Dim m_iRoundingRadius As Integer = 12

       Public Property BackgroundColor() As Color
           Get
               Return m_cBackColor
           End Get
           Set(ByVal Value As Color)
               m_cBackColor = Value
               Me.Invalidate()
           End Set
       End Property

       Public Property ForegroundColor() As Color
           Get
               Return m_cForeColor
           End Get
           Set(ByVal Value As Color)
               m_cForeColor = Value
               Me.Invalidate()
           End Set
       End Property

       Public Property SelectedLineColor() As Color
           Get
               Return m_cSelLineColor
           End Get
           Set(ByVal Value As Color)
               m_cSelLineColor = Value
               Me.Invalidate()
           End Set
       End Property

       Public Property LineWidth() As Integer
           Get
               Return m_iPenWidth
           End Get
           Set(ByVal Value As Integer)
               ' Values outside 1 to 4 are ignored and the previous width is kept.
               If Value > 0 And Value < 5 Then
                   m_iPenWidth = Value
                   Me.Invalidate()
               End If
           End Set
       End Property

       Public Property RoundingRadius() As Integer
           Get
               Return m_iRoundingRadius
           End Get
           Set(ByVal Value As Integer)
               ' Radii outside 1 to 16 are ignored and the previous radius is kept.
               If Value > 0 And Value < 17 Then
                   m_iRoundingRadius = Value
                   Me.Invalidate()
               End If
           End Set
       End Property

       Public Property BaseLineColor() As Color
           Get
               Return m_cBaseLineColor
           End Get
           Set(ByVal Value As Color)
               m_cBaseLineColor = Value
               Me.Invalidate()
           End Set
       End Property

#End Region

       Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
           Try
               Dim g As Graphics = pe.Graphics
               g.SmoothingMode = SmoothingMode.HighQuality
               Dim brush As New SolidBrush(m_cForeColor)
               ' Store tab x-coordinates in Array
               Dim iTabsWidth As Integer = 0
               ' Has TabPages.Count + 1 slots because the VB bound is an upper index; slot i + 1
               ' receives the right edge of tab i and slot 0 later gets the border's left edge, so
               ' tab i spans slots i and i + 1.
               Dim aiTabXPos(TabPages.Count) As Integer
               For iI As Integer = 0 To TabPages.Count - 1
                   Dim iTabOffset As Integer = Padding.Y
                   ' The selected tab's caption is drawn one pixel higher than the others.
                   If Me.SelectedIndex = iI Then
                       iTabOffset -= 1
                   End If
                   Dim thisTabpage As TabPage = TabPages(iI)
                   Dim iTabWidth As Integer
                   ' Unnamed tab pages take the fixed ItemSize.Width, and named ones are sized by
                   ' their text; a caption measuring 60 pixels with a Padding.X of 6 gives a
                   ' 72-pixel tab, with the caption drawn 6 pixels in from the tab's left edge.
                   If thisTabpage.Name = "" Then
                       iTabWidth = ItemSize.Width
                   Else
                       Dim stringSize As SizeF = g.MeasureString(thisTabpage.Text, Me.Font)
                       iTabWidth = CInt(stringSize.Width + 2 * Padding.X)
                   End If

                   g.DrawString(thisTabpage.Text, Me.Font, brush, iTabsWidth + Padding.X, iTabOffset)
                   iTabsWidth += iTabWidth
                   aiTabXPos(iI + 1) = iTabsWidth
               Next
               brush.Dispose()

               ' Calculate offset for drawing outside of the borders
               Dim iOffset As Integer
               ' Insets the border by about half the pen width so the stroke stays inside the
               ' control: widths 2 and 3 both give an offset of 1, and width 4 gives 2.
               If m_iPenWidth Mod 2 = 0 Then
                   iOffset = m_iPenWidth / 2
               Else
                   iOffset = (m_iPenWidth - 1) / 2
               End If

               ' Draw tabpanel border
               Dim r As New Rectangle(iOffset, iOffset, Me.Width - iOffset - m_iPenWidth, Me.Height - iOffset - m_iPenWidth)
               ' The border rectangle leaves the whole pen width on the right and bottom; for a
               ' 300-pixel-wide control with pen width 2 it runs from x 1 to 298, and the first
               ' tab starts at its left edge.
               aiTabXPos(0) = r.Left

               ' Setup pens
               Dim bluePen As New Pen(m_cBaseLineColor, m_iPenWidth)
               Dim whitePen As New Pen(m_cSelLineColor, m_iPenWidth)

               ' The outline starts on the right border at header height and runs down, across the
               ' bottom and up the left side; the tab loop continues it along the header line, and
               ' CloseFigure adds the last stretch from the final tab back to the start on the
               ' right.
               Dim bottomLines As New GraphicsPath
               bottomLines.AddLine(r.Right, Me.ItemSize.Height, r.Right, r.Bottom)
               bottomLines.AddLine(r.Right, r.Bottom, r.Left, r.Bottom)
               bottomLines.AddLine(r.Left, r.Bottom, r.Left, Me.ItemSize.Height)

               For iI As Integer = 0 To Me.TabPages.Count - 1
                   If iI = Me.SelectedIndex Then
                       ' The selected tab is added to the same path, so it is drawn in
                       ' SelectedLineColor with no baseline under it and joins the body border.
                       AddRoundedTab(bottomLines, aiTabXPos(iI), aiTabXPos(iI + 1), r.Top, Me.ItemSize.Height, True)
                   Else

                       ' An unselected tab adds only its baseline segment to the border path; its
                       ' rounded shape goes into a separate path one pixel lower, drawn in
                       ' BaseLineColor.
                       bottomLines.AddLine(aiTabXPos(iI), ItemSize.Height, aiTabXPos(iI + 1), ItemSize.Height)
                       Dim topLines As New GraphicsPath
                       ' Only the first tab draws its left vertical edge; later tabs rely on the
                       ' previous tab's right edge, which AddRoundedTab always draws.
                       If iI = 0 Then
                           AddRoundedTab(topLines, aiTabXPos(iI), aiTabXPos(iI + 1), r.Top + 1, Me.ItemSize.Height, True)
                       Else
                           AddRoundedTab(topLines, aiTabXPos(iI), aiTabXPos(iI + 1), r.Top + 1, Me.ItemSize.Height, False)
                       End If
                       g.DrawPath(bluePen, topLines)
                       topLines.Dispose()
                   End If
               Next
               bottomLines.CloseFigure()

               g.DrawPath(whitePen, bottomLines)
               bottomLines.Dispose()
               bluePen.Dispose()
               whitePen.Dispose()

           Catch ex As Exception
               ' Any exception while painting is shown in a message box instead of propagating.
               MsgBox(ex.ToString)
           End Try
       End Sub
       ''' <summary>
       ''' Appends one tab shape to gp: optionally up the left side, then a curved corner, the top
       ''' edge, a second corner, and down the right side to iBottom, so consecutive segments join
       ''' into one figure.
       ''' </summary>
       Private Sub AddRoundedTab(ByVal gp As GraphicsPath, ByVal iLeft As Integer, ByVal iRight As Integer, ByVal iTop As Integer, ByVal iBottom As Integer, ByVal bDrawFirstLine As Boolean)

           ' Get radius for given angle
           Dim fR As Single = m_iRoundingRadius - (m_iRoundingRadius * Math.Sin(DegreeToRad(45)))

           If bDrawFirstLine Then
               gp.AddLine(iLeft, iBottom, iLeft, iTop + m_iRoundingRadius)
           End If

           gp.AddCurve(New Point() {New Point(iLeft, iTop + m_iRoundingRadius), New Point(iLeft + fR, iTop + fR), New Point(iLeft + m_iRoundingRadius, iTop)})
           gp.AddLine(iLeft + m_iRoundingRadius, iTop, iRight - m_iRoundingRadius, iTop)
           gp.AddCurve(New Point() {New Point(iRight - m_iRoundingRadius, iTop), New Point(iRight - fR, iTop + fR), New Point(iRight, iTop + m_iRoundingRadius)})

           gp.AddLine(iRight, iTop + m_iRoundingRadius, iRight, iBottom)

       End Sub
       Private Shared Function DegreeToRad(ByVal degree As Integer) As Double
           ' Converts degrees to radians; 45 gives π/4.
           Return (degree / 180F * Math.PI)
       End Function

       Protected Overrides Sub OnPaintBackground(ByVal pe As PaintEventArgs)
           Try
               Dim b As New SolidBrush(m_cBackColor)
               ' Fills the whole control with BackgroundColor; the inherited BackColor set in
               ' InitializeComponent is not used for this fill.
               pe.Graphics.FillRectangle(b, 0, 0, Me.Width, Me.Height)
               b.Dispose()
           Catch ex As Exception
               MsgBox(ex.ToString)
           End Try
       End Sub
       Private Sub RALVONOTabControl_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
           ' Only the header strip, ItemSize.Height plus the pen width, is repainted, because
           ' caption offsets and tab outlines change there on a selection change.
           Me.Invalidate(New Rectangle(0, 0, Me.Width, Me.ItemSize.Height + m_iPenWidth))
       End Sub
   End Class
