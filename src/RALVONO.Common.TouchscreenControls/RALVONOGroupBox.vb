' Draws a group box frame by hand, in a settable colour, with the caption at the top left and a
' line that runs from the caption's right end around the control back to its left edge. The frame
' drawn on each paint is rebuilt from the current Text, Font and size, and the control redraws
' when its text changes. The control also keeps the last visibility it was asked for, apart from
' its actual visibility, and reports a changed flag through ControlChangedManagement.
Imports System.ComponentModel

Public Class RALVONOGroupBox
    Implements IControlChanged
    Implements RALVONO.Common.Core.Common.IControlWantsToBeVisible

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' These styles make the control paint itself in one double-buffered pass, and ResizeRedraw
        ' repaints everything on resize because every corner of the frame depends on Width and
        ' Height.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()
    End Sub

#Region "Control Has Changed Code"

    ''' <summary>
    ''' The base Visible can read False while a parent is hidden, so this field keeps the value that
    ''' was actually requested.
    ''' </summary>
    Dim m_WantsToBeVisible As Boolean = True

    ''' <summary>
    ''' Shadows hides the base property, so only sets made through this type record the request, and
    ''' a set through a Control reference bypasses it.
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

    ReadOnly Property WantsToBeVisible() As Boolean Implements RALVONO.Common.Core.Common.IControlWantsToBeVisible.WantsToBeVisible
        Get
            Return m_WantsToBeVisible
        End Get
    End Property

    Dim m_HasChanged As Boolean = False

    Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            ' The getter does not echo the stored flag; it passes this control, the inclusion
            ' setting and the flag to ControlChangedManagement.CalculateHasChanged for the result.
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    Dim m_IncludeInChangedChecking As Boolean = True

    <System.ComponentModel.DefaultValue(True)> _
    Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInChangedChecking = Value
        End Set
    End Property

#End Region

    Private m_LineColour As Color = Color.White

    Public Property LineColour() As Color
        Get
            Return m_LineColour
        End Get
        Set(ByVal Value As Color)
            m_LineColour = Value
        End Set
    End Property

    Private Const cPenWidth As Integer = 2

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        Dim TextBrush As Brush = New SolidBrush(Me.ForeColor)
        Dim LinePen As Pen = New Pen(m_LineColour, cPenWidth)
        ' With a pen width of 2, Half is 1, so the left edge sits one pixel in while the right and
        ' bottom edges sit the full pen width in.
        Dim Half As Single = cPenWidth / 2
        Try

            pe.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            pe.Graphics.DrawString(Me.Text, Me.Font, TextBrush, 10, 0)
            TextBrush.Dispose()

            Dim StringSize As SizeF = pe.Graphics.MeasureString(Me.Text, Me.Font)
            Dim TextMidPoint As Single = StringSize.Height / 2

            ' Draw the line around the group box
            Dim LineBox As New Drawing2D.GraphicsPath

            ' For example, with Width 200, Height 100 and a caption measured at 60 by 16, the path
            ' runs from (70,8) to (198,8), down to (198,98), across to (1,98), up to (1,8) and on
            ' to (10,8), leaving x 10 to 70 open for the caption.
            LineBox.AddLine(10 + StringSize.Width, TextMidPoint, Me.Width - cPenWidth, TextMidPoint)
            LineBox.AddLine(Me.Width - cPenWidth, TextMidPoint, Me.Width - cPenWidth, Me.Height - cPenWidth)
            LineBox.AddLine(Me.Width - cPenWidth, Me.Height - cPenWidth, Half, Me.Height - cPenWidth)
            LineBox.AddLine(Half, Me.Height - cPenWidth, Half, TextMidPoint)
            LineBox.AddLine(Half, TextMidPoint, 10, TextMidPoint)

            pe.Graphics.DrawPath(LinePen, LineBox)
            LinePen.Dispose()
            LineBox.Dispose()

        Catch ex As Exception
            ' A drawing error is shown in a message box rather than raised from the paint call.
            MsgBox(ex.ToString)
        End Try
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' A new caption changes its measured width and so the gap in the top line, so the whole
        ' control is repainted.
        Me.Invalidate()
        MyBase.OnTextChanged(e)
    End Sub


End Class
