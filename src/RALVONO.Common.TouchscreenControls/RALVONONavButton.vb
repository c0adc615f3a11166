' A touchscreen navigation button that shows one of three images in a picture box and a caption in
' a label, and reports presses through OnSelect with its ID. The images are set together through
' InitializeControl or one at a time through the image properties. The Selected flag then decides
' which image is shown, and mouse enter and leave swap in the rollover image only while the button
' is not selected. A left press shows the selected image and raises OnSelect, and the release
' raises the control's own Click. Visibility requests are recorded so WantsToBeVisible can report
' them apart from the actual Visible state.
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base

Public Class RALVONONavButton
    Implements IControlWantsToBeVisible

    Private m_ID As Integer
    Private m_Image_Normal As Image
    Private m_Image_Rollover As Image
    Private m_Image_Selected As Image
    Private m_Selected As Boolean
    ''' <summary>
    ''' Last visibility requested through Visible, Show or Hide; it starts True to match a new
    ''' control.
    ''' </summary>
    Private m_WantsToBeVisible As Boolean = True

    Public Event OnSelect(ByVal id As Integer)

    Public Sub New()
        MyBase.New()

        ' The control paints itself and skips a separate background erase.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'This call is required by the Win Form Designer.
        InitializeComponent()
    End Sub

#Region " IControlWantsToBeVisible implementation "

    ''' <summary>
    ''' Shadows the base property so each set is recorded; the getter returns the base value, which
    ''' WinForms reports as False while a parent is hidden, whereas WantsToBeVisible keeps the
    ''' requested value.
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

    Public ReadOnly Property WantsToBeVisible() As Boolean Implements IControlWantsToBeVisible.WantsToBeVisible
        Get
            Return m_WantsToBeVisible
        End Get
    End Property

#End Region

#Region " Properties "

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting it only swaps the shown image and raises no event; the image setters below reassign
    ''' it to redraw.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal Value As Boolean)
            m_Selected = Value
            If Value = True Then
                pbButton.Image = m_Image_Selected
            Else
                pbButton.Image = m_Image_Normal
            End If
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal Value As String)
            lblCaption.Text = Value
        End Set
    End Property

    Public Property Image_Normal() As Image
        Get
            Return m_Image_Normal
        End Get
        Set(ByVal Value As Image)
            m_Image_Normal = Value
            ' Shows the image of the current state, the selected one while selected.
            Selected = m_Selected
        End Set
    End Property

    Public Property Image_Rollover() As Image
        Get
            Return m_Image_Rollover
        End Get
        Set(ByVal Value As Image)
            m_Image_Rollover = Value
            ' Shows the image of the current state, the selected one while selected.
            Selected = m_Selected
        End Set
    End Property

    Public Property Image_Selected() As Image
        Get
            Return m_Image_Selected
        End Get
        Set(ByVal Value As Image)
            m_Image_Selected = Value
            ' Shows the image of the current state, the selected one while selected.
            Selected = m_Selected
        End Set
    End Property

#End Region

#Region " Public Procedures "

    ''' <summary>
    ''' Assigns the fields directly rather than through the properties, so it always shows the
    ''' normal image and leaves Selected as it was.
    ''' </summary>
    Public Sub InitializeControl(ByVal ID As Integer, _
                                 ByVal Caption As String, _
                                 ByVal imgNormal As Image, _
                                 ByVal imgRollover As Image, _
                                 ByVal imgSelected As Image)
        m_ID = ID
        lblCaption.Text = Caption
        m_Image_Normal = imgNormal
        m_Image_Rollover = imgRollover
        m_Image_Selected = imgSelected
        pbButton.Image = m_Image_Normal
    End Sub

    ''' <summary>
    ''' Routed through the shadowed Visible so the request is recorded for WantsToBeVisible.
    ''' </summary>
    Public Sub Hide()
        Me.Visible = False
    End Sub

    Public Sub Show()
        Me.Visible = True
    End Sub

#End Region

#Region " Local Event Handlers "

    ''' <summary>
    ''' Rollover applies only while not selected, so a selected button keeps its selected image
    ''' under the pointer.
    ''' </summary>
    Private Sub pbButton_MouseEnter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles pbButton.MouseEnter
        If m_Selected = False Then pbButton.Image = m_Image_Rollover
    End Sub

    Private Sub pbButton_MouseLeave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles pbButton.MouseLeave
        If m_Selected = False Then pbButton.Image = m_Image_Normal
    End Sub

    ''' <summary>
    ''' Only the left button counts. The selected image is shown at once as feedback, but m_Selected
    ''' is not changed here; an OnSelect handler that sets Selected decides which image stays after
    ''' release.
    ''' </summary>
    Private Sub pbButton_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbButton.MouseDown
        If e.Button = MouseButtons.Left Then
            pbButton.Image = m_Image_Selected
            RaiseEvent OnSelect(m_ID)
        End If
    End Sub

    ''' <summary>
    ''' On left release an unselected button goes back to rollover, since the pointer is still over
    ''' it, and Click is raised on this control because the press landed on pbButton.
    ''' </summary>
    Private Sub pbButton_MouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbButton.MouseUp
        If e.Button = MouseButtons.Left Then
            If m_Selected = False Then pbButton.Image = m_Image_Rollover
            Me.OnClick(New EventArgs)
        End If
    End Sub

#End Region

End Class
