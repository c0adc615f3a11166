''' <summary>
''' Makes a dialog form draggable by its child control Background, which also holds the form's
''' caption and colour. Left-button MouseDown stores the grab point and sets Moving, MouseMove
''' shifts the form while Moving is set, and left-button MouseUp clears it.
''' </summary>
Public Class frmDialogBase

    Private Moving As Boolean = False
    Private MouseDownX As Integer
    Private MouseDownY As Integer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SupportSpaceKeyForButtons = True

    End Sub

    Public Overloads Property Caption() As String
        Get
            Return Background.Caption
        End Get
        Set(ByVal Value As String)
            Background.Caption = Value
        End Set
    End Property

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return Background.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Background.BackColor = Value
            ' Setting both colours keeps the form and Background matching, while the getter reads
            ' only Background.
            MyBase.BackColor = Value
        End Set
    End Property

    Protected Sub FormMove_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Background.MouseDown
        If e.Button = MouseButtons.Left Then
            Moving = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Protected Sub FormMove_MouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Background.MouseMove
        If Moving Then
            Dim p As Point
            ' e.X is relative to Background, which moves with the form, so if the grab point was
            ' 10 and the pointer is at 15, the form moves 5 right and the pointer is back at 10.
            p.X = Me.Location.X + (e.X - MouseDownX)
            p.Y = Me.Location.Y + (e.Y - MouseDownY)
            Me.Location = p
        End If
    End Sub

    Protected Sub FormMove_MouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Background.MouseUp
        If e.Button = MouseButtons.Left Then
            Moving = False
        End If
    End Sub

End Class
