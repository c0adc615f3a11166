' Draws a message-box background from eight PictureBox border pieces (four 30-pixel corners and
' four edges) around a coloured fill. Dark picks the fill colour and the set of border images.
' FullScreen hides the border and calls ControlGraphics.RoundMe with False. Resize reapplies that
' choice whenever the size really changes. Mouse events on the caption label are forwarded as if
' they happened on this control.
Imports RALVONO.Common.Base

Public Class CustomMsgBoxBackground
    Inherits Control

    ''' <summary>
    ''' Defaults to False, so the control starts with the light colour and images.
    ''' </summary>
    Private m_Dark As Boolean
    Public Property Dark() As Boolean
        Get
            Return m_Dark
        End Get
        Set(ByVal Value As Boolean)
            ' Colours and images are reloaded only on a real change.
            If Value <> m_Dark Then
                m_Dark = Value
                InitColours()
            End If
        End Set
    End Property

    Private m_FullScreen As Boolean
    Public Property FullScreen() As Boolean
        Get
            Return m_FullScreen
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_FullScreen Then
                m_FullScreen = Value
                SetBorderVisibilityAndCorners()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty size, so the first Resize to a non-empty size always applies border
    ''' visibility and corners.
    ''' </summary>
    Private m_PreviousSize As Size
    ''' <summary>
    ''' Holds the top row (0–2), the left and right edges (3, 4) and the bottom row (5–7), in
    ''' reading order.
    ''' </summary>
    Private Images() As PictureBox
    Private LightColour As Color
    Private DarkColour As Color

    Public Sub New()
        MyBase.New()
        ' Sized first: the designer's size, set in InitializeComponent, raises Resize.
        ReDim Images(7)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both colours must be set before InitBorder, because InitBorder calls InitColours, which
        ' reads them.
        DarkColour = RALVONOColours.DarkBlue
        LightColour = RALVONOColours.MediumBlue
        InitBorder()

    End Sub

    Private Sub InitColours()
        Dim Index As Integer
        Dim Offset As Integer
        If m_Dark Then
            'set background to Dark version
            BackColor = DarkColour
            'set picture boxes to Dark versions
            Offset = 0
        Else
            'set background to Light version
            BackColor = LightColour
            'set picture boxes to Light versions
            Offset = 8
        End If
        ' ILBorder holds the eight dark pieces at 0–7 and the eight light pieces at 8–15. In light
        ' mode, piece 3 therefore shows image 11.
        For Index = 0 To 7
            Images(Index).BackgroundImage = ILBorder.Images(Index + Offset)
        Next
    End Sub

    Private Sub InitBorder()
        Dim Index As Integer
        For Index = 0 To 7
            Images(Index) = New PictureBox
            Images(Index).Enabled = False
        Next
        InitColours()

        'the following code initialises the image sizes,positions,anchors and backgrounds
        'and is too laborious to implement via the Form designer
        'top row
        Images(0).Size = New Size(30, 30)
        ' Sizes use the size at construction time. With Width 200, the top edge is 140 wide at x
        ' 30, and the right corner sits at x 170.
        Images(1).Size = New Size(Width - 60, 30)
        Images(2).Size = New Size(30, 30)
        'middle rows
        Images(3).Size = New Size(30, Height - 60)
        Images(4).Size = New Size(30, Height - 60)
        'bottom row
        Images(5).Size = New Size(30, 30)
        Images(6).Size = New Size(Width - 60, 30)
        Images(7).Size = New Size(30, 30)

        'set locations
        Images(0).Location = New Point(0, 0)
        Images(1).Location = New Point(30, 0)
        Images(2).Location = New Point(Width - 30, 0)
        Images(3).Location = New Point(0, 30)
        Images(4).Location = New Point(Width - 30, 30)
        Images(5).Location = New Point(0, Height - 30)
        Images(6).Location = New Point(30, Height - 30)
        Images(7).Location = New Point(Width - 30, Height - 30)

        'set anchors
        Images(0).Anchor = AnchorStyles.Top Or AnchorStyles.Left
        ' Edges anchor to both opposite sides so they stretch with the control, while corners stay
        ' fixed at their own corner.
        Images(1).Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Left
        Images(2).Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Images(3).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom
        Images(4).Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
        Images(5).Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        Images(6).Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Images(7).Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        'Add border components to this control
        Controls.AddRange(Images)


    End Sub

    Private Sub SetBorderVisibility(ByVal i_Visible As Boolean)
        Dim Index As Integer
        For Index = 0 To 7
            ' The designer's Resize can run before InitBorder has created the boxes, so the empty
            ' slots stop the loop.
            If Images(Index) Is Nothing Then
                Exit For
            End If
            Images(Index).Visible = i_Visible
        Next
    End Sub

    Private Sub SetBorderVisibilityAndCorners()
        If m_FullScreen Then
            SetBorderVisibility(False)
            ' Full screen has no border pieces and no rounding.
            ControlGraphics.RoundMe(Me, False)
        Else
            SetBorderVisibility(True)
            ControlGraphics.RoundMe(Me, True)
        End If
    End Sub


    Private Sub CustomMsgBoxBackground_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'if the size of this control has changed
        'then the Border may have to be redrawn
        If m_PreviousSize <> Size Then
            SetBorderVisibilityAndCorners()
            m_PreviousSize = Size
        End If
    End Sub


    Public Property Caption() As String
        Get
            ' The caption text lives only in the label.
            Caption = lblCaption.Text
        End Get
        Set(ByVal Value As String)
            lblCaption.Text = Value
        End Set
    End Property

    Private Sub lblCaption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseDown
        ' Lets a press on the caption count as a press on the background.
        OnMouseDown(e)
    End Sub

    Private Sub lblCaption_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseMove
        OnMouseMove(e)
    End Sub

    Private Sub lblCaption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseUp
        OnMouseUp(e)
    End Sub
End Class
