' Builds a rounded border around a container from eight picture boxes, keeps the control at least
' 90 by 90, and shows short messages in a right-aligned strip (pnlMessage holding lblMessage). One
' strip serves two modes: a persistent red error message from SetErrorMessage, and an amber
' message from SetFadeMessage that UpdateFadeTimer fades out over a few seconds. Once a fade
' finishes, the stored error message is shown again if there is one; otherwise the strip is
' hidden. m_blnShowingError decides which colour the fade uses, and m_ErrorMessage holds the error
' to return to.
#Region "Revision History"

#End Region

#Region "Imports statements"

#End Region

Partial Public Class RoundedArea

    ' Setup Variables

    Private m_FadeStep As Integer
    ''' <summary>
    ''' True after SetErrorMessage with text, False after SetFadeMessage with text; each fade tick
    ''' reads it to choose red or amber.
    ''' </summary>
    Private m_blnShowingError As Boolean

    Private clrUpdateTextNormal As System.Drawing.Color = Color.FromArgb(255, 180, 19)
    Private clrBackgroundColor As System.Drawing.Color = RALVONOColours.MediumBlue
    Private clrErrorMessage As System.Drawing.Color = Color.FromArgb(255, 0, 0)
    ''' <summary>
    ''' The error to show again when a fade ends; Nothing compares equal to String.Empty in VB, so
    ''' an unset value means there is nothing to restore.
    ''' </summary>
    Private m_ErrorMessage As String

    ''' <summary>
    ''' InitializeComponent must run before InitBorder, because InitBorder reads ILBorder and the
    ''' designer-set Width and Height.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' * Init border
        Me.InitBorder()

    End Sub

    ' This method sets up the Border Around the Area
    Private Sub InitBorder()
        Dim intIndex As Integer
        ' Eight pieces: 30x30 corners at 0, 2, 5 and 7, top and bottom edges at 1 and 6, left and
        ' right edges at 3 and 4. For a 200x100 control, piece 1 is 140x30 at (30,0) and piece 4
        ' is 30x40 at (170,30).
        Dim Widget(7) As PictureBox

        For intIndex = 0 To 7
            Widget(intIndex) = New PictureBox
        Next

        Widget(0).Size = New Size(30, 30)
        Widget(1).Size = New Size(Me.Width - 60, 30)
        Widget(2).Size = New Size(30, 30)
        Widget(3).Size = New Size(30, Me.Height - 60)
        Widget(4).Size = New Size(30, Me.Height - 60)
        Widget(5).Size = New Size(30, 30)
        Widget(6).Size = New Size(Me.Width - 60, 30)
        Widget(7).Size = New Size(30, 30)

        Widget(0).Location = New Point(0, 0)
        Widget(1).Location = New Point(30, 0)
        Widget(2).Location = New Point(Me.Width - 30, 0)
        Widget(3).Location = New Point(0, 30)
        Widget(4).Location = New Point(Me.Width - 30, 30)
        Widget(5).Location = New Point(0, Me.Height - 30)
        Widget(6).Location = New Point(30, Me.Height - 30)
        Widget(7).Location = New Point(Me.Width - 30, Me.Height - 30)

        ' The anchors make the edges stretch and keep the corners pinned when the control resizes,
        ' so the Resize handler never has to lay the border out again.
        Widget(0).Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Widget(1).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Widget(2).Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Widget(3).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom
        Widget(4).Anchor = AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
        Widget(5).Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        Widget(6).Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Widget(7).Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        For intIndex = 0 To 7
            ' Image i goes to piece i, so ILBorder must hold at least eight images in the same
            ' corner/edge order as the pieces.
            Widget(intIndex).BackgroundImage = ILBorder.Images(intIndex)
        Next

        ' This updates the layout
        Me.Controls.AddRange(Widget)

    End Sub

    ''' <summary>
    ''' 90 leaves room for two 30-pixel corners plus a 30-pixel edge on each side.
    ''' </summary>
    Private Sub RoundedArea_Resize(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' This keeps the minimum size of the area

        If Me.Height < 90 Then Me.Height = 90
        If Me.Width < 90 Then Me.Width = 90

    End Sub

    Public Property Caption() As String
        Get
            Return Me.lblCaption.Text
        End Get
        Set(ByVal Value As String)
            Me.lblCaption.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The interval is 250 ms. Steps 1 to 11 keep the text fully opaque, steps 12 to 14 drop the
    ''' alpha to 191, 128 and 64, and step 15 (about 3.75 s after the start) stops the timer.
    ''' Clearing the text stops the fade at once.
    ''' </summary>
    Private Sub UpdateFadeTimer_Tick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UpdateFadeTimer.Tick

        ' Processes the Message Fader

        Try

            ' Checks to see if Control has expired
            If Me.lblMessage.Text = "" Then
                m_FadeStep = 0
                Me.UpdateFadeTimer.Enabled = False
                Me.pnlMessage.Visible = False
            Else

                ' Update Control
                m_FadeStep += 1

                Select Case m_FadeStep
                    Case 12
                        If m_blnShowingError Then
                            Me.lblMessage.ForeColor = Color.FromArgb(191, 255, 0, 0)
                        Else
                            Me.lblMessage.ForeColor = Color.FromArgb(191, 255, 180, 19)
                        End If
                    Case 13
                        If m_blnShowingError Then
                            Me.lblMessage.ForeColor = Color.FromArgb(128, 255, 0, 0)
                        Else
                            Me.lblMessage.ForeColor = Color.FromArgb(128, 255, 180, 19)
                        End If
                    Case 14
                        If m_blnShowingError Then
                            Me.lblMessage.ForeColor = Color.FromArgb(64, 255, 0, 0)
                        Else
                            Me.lblMessage.ForeColor = Color.FromArgb(64, 255, 180, 19)
                        End If
                    ' When the fade ends, an error that is still stored is redrawn at full red;
                    ' otherwise the strip is hidden and its colour reset.
                    Case Is > 14
                        Me.UpdateFadeTimer.Enabled = False
                        ' Check to see if error message needs to restore
                        If m_ErrorMessage <> String.Empty Then
                            Me.lblMessage.ForeColor = clrErrorMessage
                            Me.SetMessageControls(m_ErrorMessage)
                        Else
                            Me.HideMessageControls()
                        End If
                End Select

            End If

        Catch
            ' Any failure during a tick stops the fade and clears the strip, so the timer cannot
            ' keep failing on every tick.
            Me.UpdateFadeTimer.Enabled = False
            Me.pnlMessage.Visible = False
            Me.lblMessage.Text = ""
        Finally
        End Try

    End Sub

    Private Sub SetMessageControls(ByVal i_Message As String)

        ' Sets up Message Controls

        Me.lblMessage.Text = i_Message
        ' The panel width is copied from the label after its text is set, and the panel's right
        ' edge sits 28 pixels inside the control. For example, width 300 and label 100 give Left =
        ' 172.
        Me.pnlMessage.Width = lblMessage.Width
        Me.pnlMessage.Left = (Me.Width - 28 - pnlMessage.Width)
        Me.pnlMessage.Visible = True
        Me.pnlMessage.BringToFront()

    End Sub

    Private Sub HideMessageControls()

        ' Resets Message Controls

        Me.pnlMessage.Visible = False
        Me.lblMessage.Text = ""
        ' Resets to opaque amber, so a later message does not start with the faded alpha.
        Me.lblMessage.ForeColor = Color.FromArgb(255, 180, 19)

    End Sub

    ''' <summary>
    ''' Text is shown at once in red and stored for restoring after a fade. An empty string hides
    ''' the strip but leaves the fade timer running.
    ''' </summary>
    Public Sub SetErrorMessage(ByVal i_Message As String)
        ' Set Message and Colour

        m_ErrorMessage = i_Message

        If i_Message = "" Then
            Me.pnlMessage.Visible = False
        Else
            m_blnShowingError = True
            Me.lblMessage.ForeColor = clrErrorMessage
            Me.SetMessageControls(i_Message)
        End If

    End Sub

    ''' <summary>
    ''' A non-empty message resets the step count and restarts the timer, so a new message gets the
    ''' full fade time. An empty message stops the fade.
    ''' </summary>
    Public Sub SetFadeMessage(ByVal i_Message As String)
        ' Sets the Message and Fade Message

        If i_Message = "" Then

            Me.pnlMessage.Visible = False
            Me.UpdateFadeTimer.Enabled = False
            m_FadeStep = 0
        Else

            m_blnShowingError = False
            Me.lblMessage.ForeColor = Color.FromArgb(255, 180, 19)

            ' Sets Message and Starts Processing

            Me.SetMessageControls(i_Message)
            UpdateFadeTimer.Interval = 250
            m_FadeStep = 0
            UpdateFadeTimer.Enabled = True

        End If

    End Sub

    Public Sub ClearMessages()
        ' Clears all Error Messages
        Me.SetErrorMessage(String.Empty)
        ' Both calls are needed: clearing the error alone would leave a running fade, and stopping
        ' the fade alone would keep the stored error.
        Me.SetFadeMessage(String.Empty)
    End Sub


End Class
