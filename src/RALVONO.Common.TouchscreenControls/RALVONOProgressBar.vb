Imports System.ComponentModel.Design
''' <summary>
''' Rounded bar drawn entirely by user painting: a border path around a filled bar scaled from
''' Minimum to Maximum.
''' </summary>
Public Class RALVONOProgressBar

#Region " Fields "

    Private min As Integer = 0
    Private max As Integer = 100
    Private val As Integer = 0

    Private m_barColor As System.Drawing.Color = RALVONOColours.MediumBlue
    Private m_borderColour As System.Drawing.Color = Color.White
    Private m_borderThickness As Integer = 2
    Private m_radius As Integer = 6


    ''' <summary>
    ''' Initializers run before InitializeComponent sets the size, so these use the starting client
    ''' area until OnResize rebuilds them. They also rely on the thickness and radius fields being
    ''' declared above; moved below, those would still be 0.
    ''' </summary>
    Private m_OutlineRectangle As Rectangle = GetInnerRectangle(Me.ClientRectangle, m_borderThickness)
    Private m_Outline As Drawing2D.GraphicsPath = ControlGraphics.CreateRoundRectGraphicsPath(m_OutlineRectangle, m_radius)

    Private m_baseBarRectangle As Rectangle = GetBaseBarRectangle(m_OutlineRectangle, m_radius)
    ''' <summary>
    ''' Bar width from the last paint. Value uses it to invalidate only the strip that changed.
    ''' </summary>
    Private m_lastBarRectangle As Rectangle = m_baseBarRectangle

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' User painting with double buffering avoids flicker. ResizeRedraw repaints the whole
        ' control on resize.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " ProgressBar Functionality "

#Region " Control Resizing "

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' rebuild the background 
        Me.RefreshRectangles()
        Me.Invalidate()
        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' Outline must be computed first, since the path and the base bar both derive from it.
    ''' </summary>
    Private Sub RefreshRectangles()
        ' used to refresh the background behind the progress bar, only called when necesssary
        m_OutlineRectangle = GetInnerRectangle(Me.ClientRectangle, m_borderThickness)
        If m_Outline IsNot Nothing Then m_Outline.Dispose()
        m_Outline = ControlGraphics.CreateRoundRectGraphicsPath(m_OutlineRectangle, m_radius)
        m_baseBarRectangle = GetBaseBarRectangle(m_OutlineRectangle, m_radius)
    End Sub

    Private Function GetInnerRectangle(ByVal clientRect As Rectangle, ByVal lineThickness As Integer) As Rectangle
        ' get controls inner rectangle, based upon the thickness of the border (i.e line thickness)
        Dim innerRect As Rectangle
        If lineThickness > 1 Then
            ' Insets by half the pen width so a centred stroke stays inside. Example: thickness 2
            ' on 150x24 gives (1,1,148,22). CInt rounds half to even, so thickness 3 and 5 both
            ' inset by 2.
            Dim halfBorder As Integer = CInt(lineThickness / 2)
            Dim doubleBorder As Integer = lineThickness
            innerRect = New Rectangle(clientRect.X + halfBorder, clientRect.Y + halfBorder, clientRect.Width - doubleBorder, clientRect.Height - doubleBorder)
        Else
            ' use the client rectangle
            innerRect = clientRect
        End If
        Return innerRect
    End Function

    Private Function GetBaseBarRectangle(ByVal innerRect As Rectangle, ByVal radius As Integer) As Rectangle
        ' return the background 'empty bar' rectangle
        Dim _barRect As Rectangle
        ' Insets by half the radius on each side. Example: radius 6 on (1,1,148,22) gives
        ' (4,4,142,16).
        Dim halfRadius As Integer = CInt(radius / 2)
        _barRect = New Rectangle(innerRect.X + halfRadius, innerRect.Y + halfRadius, innerRect.Width - radius, innerRect.Height - radius)
        Return _barRect
    End Function

    Private Function ScaleBarRectangle(ByVal BarRect As Rectangle, ByVal Percent As Single) As Rectangle
        ' scale the bar rectangle based upon the Percent value passed in.
        Dim _BarRect As Rectangle = BarRect
        ' Keeps at least the radius as width so the rounded ends fit. Example: width 142, radius
        ' 6, 50% gives 136*0.5+6 = 74.
        _BarRect.Width = CInt(((_BarRect.Width - m_radius) * Percent) + m_radius)
        Return _BarRect
    End Function

#End Region

#Region " Paint "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim bar As Drawing2D.GraphicsPath
        Dim barRect As Rectangle
        Dim paintBrush As SolidBrush = New SolidBrush(m_barColor)
        Dim borderPen As Pen = New Pen(m_borderColour, m_borderThickness)
        ' VB / divides as floating point. Example: val 25, min 0, max 100 gives 0.25. With val
        ' clamped, the result runs from 0 to 1; an empty range (max = min) gives 0.
        Dim scaleAmount As Single = If(max = min, 0, CSng((val - min) / (max - min)))
        Dim barRadius As Integer = CInt(m_radius / 2)

        ' 'Background_Path'
        Dim background As Drawing2D.GraphicsPath = ControlGraphics.CreateRoundRectGraphicsPath(m_OutlineRectangle, m_radius)

        ' handle the scaling procedure if necesssary, to be as efficient as possible
        barRect = ScaleBarRectangle(m_baseBarRectangle, scaleAmount)

        ' 'Bar_Path'
        bar = ControlGraphics.CreateRoundRectGraphicsPath(barRect, barRadius)

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' At 0 the bar is not filled, because ScaleBarRectangle would still return a radius-wide
        ' stub. Width 0 is recorded to match the Value setter.
        If scaleAmount > 0 Then
            g.FillPath(paintBrush, bar)
            m_lastBarRectangle = barRect
        Else
            m_lastBarRectangle = barRect
            m_lastBarRectangle.Width = 0
        End If

        ' Border drawn after the bar so it covers the bar's edge.
        g.DrawPath(borderPen, background)
        paintBrush.Dispose()
        borderPen.Dispose()
        background.Dispose()
        bar.Dispose()

    End Sub

#End Region

#End Region

#Region " Properties "

#Region " UnObscured "

    ''' <summary>
    ''' Kept between 0 and Maximum, and Value is pulled up to the new minimum.
    ''' </summary>
    Public Property Minimum() As System.Int32
        Get
            Return min
        End Get
        Set(ByVal Value As System.Int32)
            ' don't allow a negative
            If Value < 0 Then
                min = 0
            ElseIf Value > max Then
                ' don't allow the minimum to be set to higher than the maximum
                min = max
            Else
                min = Value
            End If

            If val < min Then
                val = min
            End If

            Me.Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' A maximum below the minimum moves the minimum down to it. Value is pulled down to the new
    ''' maximum.
    ''' </summary>
    Public Property Maximum() As Integer
        Get
            Return max
        End Get
        Set(ByVal Value As Integer)
            ' don't allow the maximum to be set to less than the minimum
            If Value < min Then
                min = Value
            End If

            max = Value

            If val > max Then
                val = max
            End If

            Me.Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' Clamps to the range and repaints only the strip between the old and new bar ends. Update
    ''' paints it at once, before further work on this thread.
    ''' </summary>
    Public Property Value() As System.Int32
        Get
            Return val
        End Get
        Set(ByVal Value As System.Int32)
            ' if value is less than min or greater than max, assign the appropriate one
            If Value < min Then
                val = min
            ElseIf Value > max Then
                val = max
            Else
                val = Value
            End If

            Dim scaleAmount As Single = If(max = min, 0, CSng((val - min) / (max - min)))
            Dim currentBar As Rectangle

            ' Zero width matches what OnPaint records for an empty bar.
            If scaleAmount = 0 Then
                currentBar = m_baseBarRectangle
                currentBar.Width = 0
            Else
                currentBar = ScaleBarRectangle(m_baseBarRectangle, scaleAmount)
            End If

            Dim diffRegion As Rectangle
            With diffRegion
                .Y = currentBar.Y
                .Height = currentBar.Height
                If currentBar.Width > m_lastBarRectangle.Width Then
                    ' Starts half a radius before the shorter end so its rounded cap is repainted.
                    ' Example: last X 4 width 74, new width 110, radius 6 gives X 75, width 39.
                    .X = CInt(m_lastBarRectangle.Width + m_lastBarRectangle.X - (m_radius / 2))
                    .Width = CInt(currentBar.Width - m_lastBarRectangle.Width + (m_radius / 2))
                Else
                    .X = CInt(currentBar.Width + currentBar.X - (m_radius / 2))
                    .Width = CInt(m_lastBarRectangle.Width - currentBar.Width + (m_radius / 2))
                End If
            End With

            Me.Invalidate(diffRegion)
            Me.Update()
        End Set
    End Property

    Public Property ProgressBarColour() As System.Drawing.Color
        Get
            Return m_barColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_barColor = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property BorderColour() As System.Drawing.Color
        Get
            Return m_borderColour
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_borderColour = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Rounded to an even number, then capped at half the height and width at the time of setting.
    ''' Example: 7 becomes 8, 5 becomes 4, and on a 150x24 control anything above 12 becomes 12.
    ''' </summary>
    Public Property BorderRadius() As Integer
        Get
            Return m_radius
        End Get
        Set(ByVal Value As Integer)

            ' ensure the radius matches the border size
            m_radius = CInt(Value / 2) * 2

            ' make sure we don't get a too-high value for radius
            ' the max radius is such that the bar actually appears to be ellipse rather
            ' than the intended rectangle. Not setting a maximum results in a similar
            ' ellipse-rectangle appearance 
            If m_radius > CInt(Me.Height / 2) Then
                m_radius = CInt(Me.Height / 2)
            End If
            If m_radius > CInt(Me.Width / 2) Then
                m_radius = CInt(Me.Width / 2)
            End If

            ' refresh rectangles based on the new radius.
            RefreshRectangles()

            Me.Invalidate()
        End Set
    End Property

    Public Property BorderThickness() As Integer
        Get
            Return m_borderThickness
        End Get
        Set(ByVal Value As Integer)
            m_borderThickness = Value

            ' keep the border visible
            If m_borderThickness > (Me.Height / 3) Then
                ' Example: height 24 caps the thickness at 8.
                m_borderThickness = CInt(Me.Height / 3)
            End If

            ' don't let the border (line) thickness be 0
            If m_borderThickness = 0 Then
                m_borderThickness = 1
            End If

            RefreshRectangles()
            Me.Invalidate()
        End Set
    End Property

#End Region

#End Region

End Class
