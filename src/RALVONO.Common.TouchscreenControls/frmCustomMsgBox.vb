' Shows a modal message box whose buttons, icon, title, message and reference text are set through
' properties before it is displayed. The caller sets Buttons and Icons, then calls ShowDialog. The
' Load handler shows the requested buttons, picks the icon, sizes the form to the message, and
' lays the visible buttons out in a centred row along the bottom. Each button click stores its own
' result in m_Result and closes the form, and ShowDialog returns that value. The form can be
' dragged by pressing on its background, label or icon areas.
Imports RALVONO.Common.TouchscreenControls.Types

Public Class frmCustomMsgBox

#Region "Member Variables/ Constants"
    ''' <summary>
    ''' Shared by every instance: when it is not empty, each new box uses it as the form's Text.
    ''' </summary>
    Public Shared CustomMessageBoxText As String
  Private m_strTitle As String = String.Empty
  Private m_mbbButtons As enmMessageBoxButtons
  Private m_mbiIcon As MessageBoxIcon
  Private m_blnButtonsSet As Boolean = False
  Private m_blnIconSet As Boolean = False
  ''' <summary>
  ''' Holds every selectable button. Its order sets the left-to-right order of the visible buttons
  ''' in PositionButtons.
  ''' </summary>
  Private m_Buttons As List(Of RALVONORoundedButton) = New List(Of RALVONORoundedButton)
  ''' <summary>
  ''' Layout constants in pixels. They are used by SizeDialog for the height reserved under the
  ''' message and by the button positioning methods.
  ''' </summary>
  Private Const BUTTON_WIDTH As Integer = 112
  Private Const BUTTON_HEIGHT As Integer = 40
  Private Const BUTTON_SPACER As Integer = 8
  Private Const BUTTON_TOP_SPACER As Integer = 16
  Private Const BUTTON_BOTTOM_SPACER As Integer = 24

  Private m_Result As enmMessageBoxResult
  ''' <summary>
  ''' Drag state: set on left mouse down, cleared on left mouse up. MouseDownX/Y keep the press
  ''' point that later moves are measured from.
  ''' </summary>
  Dim Moving As Boolean = False
  Dim MouseDownX As Integer
  Dim MouseDownY As Integer

#End Region

#Region "Constructor"

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    lblMessageReference.Text = ""
    'If the CustomMessageBoxText is not equal to String.Empty then
    If CustomMessageBoxText <> String.Empty Then
      'Set the Text of the form to the custom message text that is passed from the source code.
      Me.Text = CustomMessageBoxText
    End If

    m_Buttons.Clear()
    m_Buttons.Add(Me.btnOK)
    m_Buttons.Add(Me.btnYes)
    m_Buttons.Add(Me.btnYesToAll)
    m_Buttons.Add(Me.btnNo)
    m_Buttons.Add(Me.btnNoToall)
    m_Buttons.Add(Me.btnRetry)
    m_Buttons.Add(Me.btnAbort)
    m_Buttons.Add(Me.btnIgnore)
    m_Buttons.Add(Me.btnCreateNew)
    m_Buttons.Add(Me.btnCancel)

  End Sub

#End Region

#Region "Form Events"

  ''' <summary>
  ''' The order matters. BuildButtons must set visibility before PositionButtons reads it.
  ''' SizeDialog must fix Width and Height before the button X and Y positions are computed from
  ''' them.
  ''' </summary>
  Private Sub frmCustomMsgBox_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    BuildButtons()
    BuildIcon()
    SizeDialog()
    PositionButtons()
    CenterToScreen()
    'Brings the form to the front
    Me.BringToFront()
  End Sub

#End Region

#Region "Properties"

  Public Property Title() As String
    Get
      Title = m_strTitle
    End Get
    Set(ByVal Value As String)
      If Value <> m_strTitle Then
        m_strTitle = Value
        Me.CustomMsgBoxBackground.Caption = Value
      End If
    End Set
  End Property

  Public Property MessageText() As String
    Get
      MessageText = Me.lblMessage.Text
    End Get
    Set(ByVal Value As String)
      Me.lblMessage.Text = Value
    End Set
  End Property

  Public Property MessageReference() As String
    Get
      ' return reference
      MessageReference = Me.lblMessageReference.Text
    End Get
    Set(ByVal Value As String)
      Me.lblMessageReference.Text = Value
    End Set
  End Property


  Public Property Buttons() As enmMessageBoxButtons
    Get
      Buttons = m_mbbButtons
    End Get
    Set(ByVal Value As enmMessageBoxButtons)
      ' Records the first assignment even when it equals the enum default, and marks that Buttons
      ' was given.
      If ((Value <> m_mbbButtons) Or Not m_blnButtonsSet) Then
        m_blnButtonsSet = True
        m_mbbButtons = Value
      End If
    End Set
  End Property

  Public Property Icons() As MessageBoxIcon
    Get
      Icons = m_mbiIcon
    End Get
    Set(ByVal Value As MessageBoxIcon)
      If ((Value <> m_mbiIcon) Or Not m_blnIconSet) Then
        m_blnIconSet = True
        m_mbiIcon = Value
      End If
    End Set
  End Property

#End Region

#Region "Public Interface"

  ''' <summary>
  ''' Buttons and Icons must already be set, since Load reads them. The result is reset to None so
  ''' that closing without a button click returns None. MyBase.ShowDialog blocks until a click
  ''' handler sets DialogResult, and the owner is refreshed afterwards to repaint it.
  ''' </summary>
  Public Overloads Function ShowDialog(Optional ByVal i_Form As Form = Nothing) As enmMessageBoxResult
    m_Result = enmMessageBoxResult.None
    MyBase.ShowDialog(i_Form)
    If i_Form IsNot Nothing Then
      i_Form.Refresh()
    End If
    Return m_Result
  End Function

#End Region

#Region "Protected"

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' Base key handling runs first, then the form's controls are passed to the rounded button key
    ' handler.
    MyBase.OnKeyDown(e)
    RALVONORoundedButton.ProcessRoundedButtonKeys(e, Me.Controls, True)
  End Sub

#End Region

#Region "Private"

  Private Sub BuildIcon()
    ' Only these four icons set an image; any other value leaves picIcon as designed. In the
    ' MessageBoxIcon enum, Error and Hand share Stop's value, Asterisk shares Information's, and
    ' Exclamation shares Warning's, so those names land in the same cases.
    Select Case m_mbiIcon
      Case MessageBoxIcon.Stop
        Me.picIcon.Image = Me.ImageList1.Images.Item(4)
      Case MessageBoxIcon.Information
        Me.picIcon.Image = Me.ImageList1.Images.Item(3)
      Case MessageBoxIcon.Question
        Me.picIcon.Image = Me.ImageList1.Images.Item(1)
      Case MessageBoxIcon.Warning
        Me.picIcon.Image = Me.ImageList1.Images.Item(6)

    End Select
  End Sub

  Private Sub SizeDialog()
		Dim grfx As System.Drawing.Graphics

    grfx = Me.CreateGraphics
    Try

      Dim sz As SizeF
      sz = grfx.MeasureString(Me.lblMessage.Text, Me.lblMessage.Font)
      ' Adds a 20 pixel margin to the one-line width. If the text is 300 wide it becomes 320;
      ' against a 280 wide label, the form grows by 40 pixels, with the total width capped at 800.
      sz.Width = sz.Width + 20
      If sz.Width > Me.lblMessage.Width Then
        Dim widthdiff As Integer
        widthdiff = CInt(sz.Width) - Me.lblMessage.Width
        Dim wd As Integer
        wd = Math.Min(Me.Width + widthdiff, 800)
        Me.Width = wd
        End If
      Dim textHeight As Integer
      ' Measures again with wrapping at the label width and up to 1000 pixels tall, so the height
      ' reflects wrapped lines.
      Dim textSize As SizeF = New SizeF(Me.lblMessage.Width, 1000)
      sz = grfx.MeasureString(Me.lblMessage.Text, Me.lblMessage.Font, textSize)
      ' The form height is the message bottom plus 80 pixels for the button band (16 + 40 + 24),
      ' clamped to 240..1000. With the label top at 40 and text 50 tall, 170 is raised to 240, and
      ' the label height becomes 240 - 80 - 40 = 120.
      textHeight = Me.lblMessage.Top + sz.Height + BUTTON_BOTTOM_SPACER + BUTTON_HEIGHT + BUTTON_TOP_SPACER
      If textHeight < 240 Then
        textHeight = 240
      End If
      If textHeight > 1000 Then
        textHeight = 1000
      End If
      Me.Height = textHeight
      Me.lblMessage.Height = Me.Height - BUTTON_BOTTOM_SPACER - BUTTON_HEIGHT - BUTTON_TOP_SPACER - Me.lblMessage.Top
    Finally
      ' Disposed in Finally because CreateGraphics returns an object that the caller owns.
      grfx.Dispose()
    End Try
  End Sub

  Private Sub BuildButtons()
    ' Hides every button first, so that only the flags in m_mbbButtons end up shown.
    Me.DisableAllButtons()
    btnOK.CancelKey = False
    ' CancelKey is set on OK only when OK is the sole button requested.
    If m_mbbButtons = enmMessageBoxButtons.OK Then
      btnOK.CancelKey = True
    End If
    ' Buttons is a bit flag set: each flag present in it shows its own button, independently of
    ' the others.
    If (m_mbbButtons And enmMessageBoxButtons.OK) <> 0 Then
      Me.SetButtonVisible(Me.btnOK, True)
    End If

    If (m_mbbButtons And enmMessageBoxButtons.Cancel) <> 0 Then
      Me.SetButtonVisible(Me.btnCancel, True)
    End If

    If (m_mbbButtons And enmMessageBoxButtons.Yes) <> 0 Then
      Me.SetButtonVisible(Me.btnYes, True)
    End If

    If (m_mbbButtons And enmMessageBoxButtons.YesToAll) <> 0 Then
      Me.SetButtonVisible(Me.btnYesToAll, True)
    End If
    If (m_mbbButtons And enmMessageBoxButtons.No) <> 0 Then
      Me.SetButtonVisible(Me.btnNo, True)
    End If
    If (m_mbbButtons And enmMessageBoxButtons.NoToAll) <> 0 Then
      Me.SetButtonVisible(Me.btnNoToall, True)
    End If

    If (m_mbbButtons And enmMessageBoxButtons.Abort) <> 0 Then
      Me.SetButtonVisible(Me.btnAbort, True)
    End If
    If (m_mbbButtons And enmMessageBoxButtons.Retry) <> 0 Then
      Me.SetButtonVisible(Me.btnRetry, True)
    End If
    If (m_mbbButtons And enmMessageBoxButtons.Ignore) <> 0 Then
      Me.SetButtonVisible(Me.btnIgnore, True)
    End If

    If (m_mbbButtons And enmMessageBoxButtons.CreateNew) <> 0 Then
      Me.SetButtonVisible(Me.btnCreateNew, True)
    End If


  End Sub

  Private Sub PositionButtons()
    Dim button As RALVONORoundedButton
    Dim i As Integer
    Dim buttonYPos As Integer, visibleButtons As List(Of RALVONORoundedButton)

    buttonYPos = Me.ButtonYPosition()
    visibleButtons = Me.GetVisibleButtons()
    ' The buttons are placed in m_Buttons order, and each one's X position is computed from the
    ' count of visible buttons and its index among them.
    For i = 0 To visibleButtons.Count - 1
      button = visibleButtons(i)
      Me.PositionIndividualButton(button, Me.ButtonXPosition(Me.GetVisibleButtons().Count, i), buttonYPos)

    Next

  End Sub

  Private Sub DisableAllButtons()
    Dim button As RALVONORoundedButton
    For Each button In m_Buttons
      Me.SetButtonVisible(button, False)
    Next
  End Sub

  Private Function GetVisibleButtons() As List(Of RALVONORoundedButton)
    Dim visibleButtons As List(Of RALVONORoundedButton) = New List(Of RALVONORoundedButton)
    Dim button As RALVONORoundedButton

    For Each button In m_Buttons
      If button.Visible Then
        visibleButtons.Add(button)
      End If
    Next

    Return visibleButtons
  End Function

  ''' <summary>
  ''' Enabled follows Visible so that hidden buttons cannot be triggered.
  ''' </summary>
  Private Sub SetButtonVisible(ByVal i_Button As RALVONORoundedButton, ByVal i_Visible As Boolean)
    i_Button.Enabled = i_Visible
    i_Button.Visible = i_Visible
  End Sub

  Private Sub PositionIndividualButton(ByVal i_Button As RALVONORoundedButton, ByVal i_XPosition As Integer, ByVal i_YPosition As Integer)
    i_Button.Width = BUTTON_WIDTH
    i_Button.Height = BUTTON_HEIGHT
    i_Button.Location = New Point(i_XPosition, i_YPosition)
  End Sub

  ''' <summary>
  ''' Centres the row of buttons. With two buttons the total width is 2*112 + 8 = 232; on a 400 wide
  ''' form the first button starts at (400 - 232)/2 = 84 and the second at 84 + 120 = 204. The step
  ''' of 120 equals BUTTON_WIDTH + BUTTON_SPACER.
  ''' </summary>
  Private Function ButtonXPosition(ByVal i_NumButtons As Integer, ByVal i_CurrentButton As Integer) As Integer
    Dim totalButtonWidth As Integer
    Dim maxDialogWidth As Integer
    Dim maxButtonWidth As Integer

    totalButtonWidth = i_NumButtons * BUTTON_WIDTH + (i_NumButtons - 1) * BUTTON_SPACER
    maxDialogWidth = 0.5 * (Me.Width - BUTTON_WIDTH)
    maxButtonWidth = 0.5 * (Me.Width - totalButtonWidth)
    Return maxButtonWidth + (i_CurrentButton * 120)
  End Function

  Private Function ButtonYPosition() As Integer
    ' Places the top of each button so that its bottom sits 24 pixels above the form's bottom
    ' edge.
    Return Me.Height - BUTTON_BOTTOM_SPACER - BUTTON_HEIGHT
  End Function

#End Region

#Region "Button Events"

  Private Sub btnAbort_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
    m_Result = enmMessageBoxResult.Abort
    ' Every button closes the dialog with DialogResult.OK; callers tell the buttons apart by
    ' m_Result, which ShowDialog returns.
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnYes_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
    m_Result = enmMessageBoxResult.Yes
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnYesToAll_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnYesToAll.Click
    m_Result = enmMessageBoxResult.YesToAll
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnNo_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
    m_Result = enmMessageBoxResult.No
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnNoToAll_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnNoToall.Click
    m_Result = enmMessageBoxResult.NoToAll
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnRetry_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnRetry.Click
    m_Result = enmMessageBoxResult.Retry
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnIgnore_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnore.Click
    m_Result = enmMessageBoxResult.Ignore
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnOK_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    m_Result = enmMessageBoxResult.OK
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnCancel_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    m_Result = enmMessageBoxResult.Cancel
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnOverwrite_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    m_Result = enmMessageBoxResult.Yes
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnCreateNew_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
    m_Result = enmMessageBoxResult.CreateNew
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  ''' <summary>
  ''' The same handlers are attached to the form and to its background, label and icon controls, so
  ''' the box can be dragged from any area that is not a button.
  ''' </summary>
  Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomMsgBoxBackground.MouseDown, MyBase.MouseDown, lblMessageReference.MouseDown, picIcon.MouseDown, lblMessage.MouseDown
    If e.Button = Windows.Forms.MouseButtons.Left Then
      Moving = True
      MouseDownX = e.X
      MouseDownY = e.Y
    End If
  End Sub

  Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomMsgBoxBackground.MouseUp, MyBase.MouseUp, lblMessageReference.MouseUp, picIcon.MouseUp, lblMessage.MouseUp
    If e.Button = Windows.Forms.MouseButtons.Left Then
      Moving = False
    End If
  End Sub

  Private Sub common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomMsgBoxBackground.MouseMove, MyBase.MouseMove, lblMessageReference.MouseMove, picIcon.MouseMove, lblMessage.MouseMove
    If Moving Then
      Dim NewPoint As Point
      ' Moves the form by the cursor's offset from the press point. Because the form follows the
      ' cursor, that offset stays small between moves.
      NewPoint = New Point(Me.Location.X + (e.X - MouseDownX), Me.Location.Y + (e.Y - MouseDownY))
      Me.Location = NewPoint
    End If
  End Sub

#End Region

End Class
