' Shapes a control's parent form into a rounded rectangle by building a GraphicsPath of four
' corner arcs and assigning it as the form's Region. Passing False to RoundMe sets the Region back
' to Nothing, so the form is rectangular again.
Option Strict On

Imports System.Drawing.Drawing2D

Partial Public Class ControlGraphics

    ''' <summary>
    ''' Does nothing when the control is not yet on a form, because FindForm then returns Nothing.
    ''' </summary>
    Public Shared Sub RoundMe(ByVal i_Control As System.Windows.Forms.Control, ByVal i_Enable As Boolean)
        Dim l_UnderlyingForm As System.Windows.Forms.Form

        l_UnderlyingForm = i_Control.FindForm
        If Not l_UnderlyingForm Is Nothing Then
            If i_Enable Then
                ' The one extra pixel on each side makes the region slightly larger than the form;
                ' radius 16 gives corners 32 pixels across.
                Dim l_RectShape As Rectangle = New Rectangle(0, 0, l_UnderlyingForm.Width + 1, l_UnderlyingForm.Height + 1)
                Dim l_RoundedRect As GraphicsPath = CreateRoundRectGraphicsPath(l_RectShape, 16)
                l_UnderlyingForm.Region = New Region(l_RoundedRect)
            Else
                l_UnderlyingForm.Region = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' The rectangle with its corners rounded to i_Radius, at most half its shorter side. A
    ''' radius of 0 gives the plain rectangle.
    ''' </summary>
    Public Shared Function CreateRoundRectGraphicsPath(ByVal i_Rectangle As Rectangle, ByVal i_Radius As Integer) As GraphicsPath
        Dim l_Path As New GraphicsPath
        ' The diameter is capped by the shorter side; for a 100 x 20 rectangle with radius 16,
        ' min(32, 20) gives arcs 20 pixels across, so the short ends become full semicircles.
        Dim l_Diameter As Integer = Math.Min(i_Radius * 2, Math.Min(i_Rectangle.Width, i_Rectangle.Height))

        If l_Diameter <= 0 Then
            l_Path.AddRectangle(i_Rectangle)
            Return l_Path
        End If

        ' The arcs go clockwise from the top-left corner (start angles 180, 270, 0, 90, each
        ' sweeping 90 degrees), and CloseFigure joins them with the straight edges between.
        l_Path.AddArc(i_Rectangle.Left, i_Rectangle.Top, l_Diameter, l_Diameter, 180, 90)
        l_Path.AddArc(i_Rectangle.Right - l_Diameter, i_Rectangle.Top, l_Diameter, l_Diameter, 270, 90)
        l_Path.AddArc(i_Rectangle.Right - l_Diameter, i_Rectangle.Bottom - l_Diameter, l_Diameter, l_Diameter, 0, 90)
        l_Path.AddArc(i_Rectangle.Left, i_Rectangle.Bottom - l_Diameter, l_Diameter, l_Diameter, 90, 90)
        l_Path.CloseFigure()
        Return l_Path
    End Function

    Private Shared Function DegreeToRad(ByVal degree As Integer) As Double
        Return degree / 180.0F * Math.PI
    End Function

End Class
