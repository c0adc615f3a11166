' Builds a set of Windows Forms controls that size and place their children through
' ILMSAutoLayoutControl. A parent asks each child for its minimum and preferred size, sets the
' child's bounds, then calls the child's LayoutControl so it arranges its own contents, and this
' repeats down the tree. RALVONOAutoLayoutPanel arranges children in a row, in a column, or not at
' all, and shares leftover space among children that report themselves scalable.
' RALVONOAutoLayoutClientPanel sits inside margins and can resize its dialog to fit. The
' label-plus-editor panels place their own two parts and report their current size.
' RALVONOAutoLayoutPanel.Initialize must run after the panel is on its form, since dialog
' detection, tab order and the client panel's margins come from it.
Option Explicit On
Option Strict On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports RALVONO.Common.Core
Imports RALVONO.Common.Base

''' <summary>
''' Groups the auto-layout types and the shared helpers they use; the helpers are Private Shared, so
''' only the nested types can call them.
''' </summary>
Public Class RALVONOAutoLayoutControls

  ''' <summary>
  ''' Width in pixels kept free at the right edge when a control is asked to leave room for an error
  ''' marker. Label panels subtract it from their editor's width, the base panel subtracts it from
  ''' the client width it lays out, and the client panel subtracts it from its right margin.
  ''' </summary>
  Public Const ErrorMarkerWidth As Integer = 16

  ''' <summary>
  ''' Horizontal puts visible children in one row from left to right and Vertical stacks them from
  ''' top to bottom. None leaves child positions alone and only asks each child to lay itself out.
  ''' </summary>
  Public Enum AutoLayoutDirection
    None
    Horizontal
    Vertical
  End Enum  'AutoLayoutDirection

  ''' <summary>
  ''' Plain base control with a fixed 1024 by 768 starting size, white text, and the same background
  ''' colour that Background and the light labels use.
  ''' </summary>
  Public Class RALVONOAutoLayoutControl
    Inherits RALVONOBaseControl

    Public Sub New(ByVal i_Name As String)

      Me.ForeColor = System.Drawing.Color.White
      Me.BackColor = System.Drawing.Color.FromArgb(126, 125, 214)
      Me.Name = i_Name
      Me.Width = 1024
      Me.Height = 768

    End Sub

  End Class 'RALVONOAutoLayoutControl

  ''' <summary>
  ''' Dialog form for auto-layout pages: the button handlers set DialogResult and close, a page can
  ''' veto OK through ValidatePage, and a resize lays out the direct child panels.
  ''' </summary>
  Public Class RALVONOAutoLayoutDialog
    Inherits frmDialogBase

    Public Sub New(ByVal i_Name As String, ByVal i_Width As Integer, ByVal i_Height As Integer)
      MyBase.New()

      Me.ShowInTaskbar = False

      Me.Name = i_Name
      Me.Width = i_Width
      Me.Height = i_Height

    End Sub

    ''' <summary>
    ''' Override point for OK: return False to keep the dialog open. The base accepts every page.
    ''' </summary>
    Public Overridable Function ValidatePage() As Boolean

      Return True
    End Function

    Public Sub OKButtonClick(ByVal i_Sender As Object, ByVal i_EventArgs As EventArgs)

      ' DialogResult is cleared first, so a failed validation leaves it at None and the dialog
      ' stays open instead of closing with a result set earlier.
      Me.DialogResult = Windows.Forms.DialogResult.None
      If Not Me.ValidatePage() Then Exit Sub
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()

    End Sub

    Public Sub CancelButtonClick(ByVal i_Sender As Object, ByVal i_EventArgs As EventArgs)

      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()

    End Sub

    Public Sub CloseButtonClick(ByVal i_Sender As Object, ByVal i_EventArgs As EventArgs)

      Me.DialogResult = Windows.Forms.DialogResult.None
      Me.Close()

    End Sub

    Public Sub YesButtonClick(ByVal i_Sender As Object, ByVal i_EventArgs As EventArgs)

      Me.DialogResult = Windows.Forms.DialogResult.Yes
      Me.Close()

    End Sub

    Public Sub NoButtonClick(ByVal i_Sender As Object, ByVal i_EventArgs As EventArgs)

      Me.DialogResult = Windows.Forms.DialogResult.No
      Me.Close()

    End Sub

    ''' <summary>
    ''' Direct child panels are laid out before the base raises SizeChanged, so handlers see the
    ''' new layout. Only direct children of type RALVONOAutoLayoutPanel, including subclasses,
    ''' are reached here, and each of them lays out its own children.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)

      For Each l_Control As Object In Me.Controls
        If TypeOf l_Control Is RALVONOAutoLayoutPanel Then
          DirectCast(l_Control, RALVONOAutoLayoutPanel).LayoutControl()
        End If
      Next

      MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Friend pass-through to the base form-move handler, so the panels in this file have a member
    ''' they can reach when forwarding mouse events from their surfaces and labels to the dialog.
    ''' </summary>
    Friend Shadows Sub FormMove_MouseDown(ByVal Sender As Object, _
                                ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.FormMove_MouseDown(Sender, e)
    End Sub

    Friend Shadows Sub FormMove_MouseMove(ByVal Sender As Object, _
                                ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.FormMove_MouseMove(Sender, e)
    End Sub

    Friend Shadows Sub FormMove_MouseUp(ByVal Sender As Object, _
                                ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.FormMove_MouseUp(Sender, e)
    End Sub

  End Class

  ''' <summary>
  ''' Captioned RoundedArea that docks to fill its parent, using the same background colour as
  ''' RALVONOAutoLayoutControl.
  ''' </summary>
  Public Class Background
    Inherits RoundedArea

    Public Sub New(ByVal i_Caption As String)
      MyBase.New()

      Me.Caption = i_Caption
      Me.BackColor = System.Drawing.Color.FromArgb(126, 125, 214)
      Me.Dock = DockStyle.Fill

    End Sub

  End Class 'Background

  ''' <summary>
  ''' Every child of an auto-layout container is cast to this contract. The parent reads the minimum
  ''' and preferred sizes, sets the child's bounds, then calls LayoutControl so the child arranges
  ''' its contents within the size it was given. GetIsScalable decides whether a child shares the
  ''' leftover space in a row or column.
  ''' </summary>
  Public Interface ILMSAutoLayoutControl

    Function GetIsScalable() As Boolean

    Sub LayoutControl()

    Function GetPreferredWidth() As Integer
    Function GetPreferredHeight() As Integer
    Function GetMinWidth() As Integer
    Function GetMinHeight() As Integer

  End Interface 'ILMSAutoLayoutControl

  ''' <summary>
  ''' Counts the children before i_Control, in collection order, that implement the interface and
  ''' report themselves scalable. Children that do not implement it are skipped. If i_Control is not
  ''' in the collection, all scalable children are counted.
  ''' </summary>
  Private Shared Function GetNumScalableControlsBeforeGivenControl(ByVal i_Controls As Control.ControlCollection, _
                                                                   ByVal i_Control As Control) As Integer

    Dim l_NumScalableControls As Integer = 0

    For Each l_Control As Control In i_Controls
      If i_Control Is l_Control Then Exit For
      If TypeOf (l_Control) Is ILMSAutoLayoutControl Then
        Dim l_AutoLayoutControl As ILMSAutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
        If l_AutoLayoutControl.GetIsScalable Then
          l_NumScalableControls = l_NumScalableControls + 1
        End If
      End If
    Next

    Return l_NumScalableControls
  End Function 'GetNumScalableControlsBeforeGivenControl

  ''' <summary>
  ''' Counts the scalable children after i_Control by walking back from the end of the collection
  ''' until it reaches that control. LayoutControl adds one for the current child to get how many
  ''' children still share the spare space. Every child after i_Control must implement
  ''' ILMSAutoLayoutControl, since each one is cast directly.
  ''' </summary>
  Private Shared Function GetNumScalableControlsAfterGivenControl(ByVal i_Controls As Control.ControlCollection, _
                                                                   ByVal i_Control As Control) As Integer

    Dim l_NumScalableControls As Integer = 0

    For l_ControlIndex As Integer = i_Controls.Count - 1 To 0 Step -1
      Dim l_Control As Control = i_Controls(l_ControlIndex)
      If i_Control Is l_Control Then Exit For
      Dim l_AutoLayoutControl As ILMSAutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
      If l_AutoLayoutControl.GetIsScalable Then
        l_NumScalableControls = l_NumScalableControls + 1
      End If
    Next

    Return l_NumScalableControls
  End Function 'GetNumScalableControlsAfterGivenControl

  ''' <summary>
  ''' Sets each child's TabIndex to its position in its parent's Controls collection and recurses
  ''' through the whole subtree. Tab order therefore follows collection order at every level; for
  ''' example, children A, B and C get 0, 1 and 2.
  ''' </summary>
  Private Shared Sub CalculateChildControlTabIndices(ByVal i_Control As Control)

    Dim l_Control As Control
    Dim l_ControlIndex As Integer
    Dim l_Controls As Control.ControlCollection = i_Control.Controls

    For l_ControlIndex = 0 To l_Controls.Count - 1
      l_Control = l_Controls(l_ControlIndex)
      l_Control.TabIndex = l_ControlIndex
      CalculateChildControlTabIndices(l_Control)
    Next l_ControlIndex

  End Sub 'CalculateChildControlTabIndices

  ''' <summary>
  ''' Container that arranges its children according to its AutoLayoutDirection and reports its own
  ''' minimum and preferred sizes from theirs, so panels can nest. Every child must implement
  ''' ILMSAutoLayoutControl, since the layout and size methods cast each one directly.
  ''' </summary>
  Public Class RALVONOAutoLayoutPanel
    Inherits RALVONOPanel
    Implements ILMSAutoLayoutControl

    ''' <summary>
    ''' Default gaps in pixels between neighbouring visible children in a row or column. Each
    ''' instance keeps its own copy, which can be changed through HorizontalControlGap and
    ''' VerticalControlGap.
    ''' </summary>
    Public Const DefaultHorizontalControlGap As Integer = 8
    Public Const DefaultVerticalControlGap As Integer = 8

    ''' <summary>
    ''' Set by Initialize from FindForm and False until then.
    ''' </summary>
    Private m_InDialog As Boolean
    Private m_Dialog As frmDialogBase
    Private m_HorizontalControlGap As Integer
    Private m_VerticalControlGap As Integer

    Private m_AutoLayoutDirection As AutoLayoutDirection
    ''' <summary>
    ''' When True, LayoutControl lays out the children in a client width reduced by
    ''' ErrorMarkerWidth.
    ''' </summary>
    Private m_LeaveRoomForErrorMarker As Boolean

    ''' <summary>
    ''' Protected so that subclasses such as RALVONOAutoLayoutClientPanel can set scalability from
    ''' their own state during Initialize.
    ''' </summary>
    Protected m_IsScalable As Boolean

    ''' <summary>
    ''' The panel starts at zero size, so unless a caller sets Width or Height, its size comes from
    ''' its parent's layout. With direction None, its minimum and preferred size are simply its
    ''' current size.
    ''' </summary>
    Public Sub New(ByVal i_IsScalable As Boolean, _
                   ByVal i_AutoLayoutDirection As AutoLayoutDirection, _
                   ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New()

      Me.Width = 0
      Me.Height = 0
      m_IsScalable = i_IsScalable
      m_AutoLayoutDirection = i_AutoLayoutDirection
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker
      m_HorizontalControlGap = DefaultHorizontalControlGap
      m_VerticalControlGap = DefaultVerticalControlGap

    End Sub 'New

    ''' <summary>
    ''' Meaningful only after Initialize has run.
    ''' </summary>
    Public ReadOnly Property InDialog() As Boolean
      Get
        Return m_InDialog
      End Get
    End Property

    Public ReadOnly Property Dialog() As frmDialogBase
      Get
        Return m_Dialog
      End Get
    End Property

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    ''' <summary>
    ''' A parent row or column reads this on each layout pass, so a change takes effect at the next
    ''' layout.
    ''' </summary>
    Public Property IsScalable() As Boolean
      Get
        Return m_IsScalable
      End Get
      Set(ByVal value As Boolean)
        m_IsScalable = value
      End Set
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return m_AutoLayoutDirection
      End Get
    End Property 'AutoLayoutDirection

    ''' <summary>
    ''' The layout and size methods both read this gap, so measuring and placing use the same
    ''' spacing.
    ''' </summary>
    Public Property HorizontalControlGap() As Integer
      Get
        Return Me.m_HorizontalControlGap
      End Get
      Set(ByVal Value As Integer)
        Me.m_HorizontalControlGap = Value
      End Set
    End Property 'HorizontalControlGap

    Public Property VerticalControlGap() As Integer
      Get
        Return Me.m_VerticalControlGap
      End Get
      Set(ByVal Value As Integer)
        Me.m_VerticalControlGap = Value
      End Set
    End Property 'VerticalControlGap

    ''' <summary>
    ''' Adds an empty child of fixed width. A non-scalable panel with direction None reports its
    ''' current Width as both its minimum and preferred width. In a horizontal row it therefore
    ''' holds exactly i_Width pixels plus the gaps on each side, while the row sets its height.
    ''' </summary>
    Public Function AddHorizontalSpacer(ByVal i_Width As Integer) As RALVONOAutoLayoutPanel

      Dim l_AutoLayoutPanel As RALVONOAutoLayoutPanel = New RALVONOAutoLayoutPanel(False, AutoLayoutDirection.None, False)
      l_AutoLayoutPanel.Width = i_Width

      Me.Controls.Add(l_AutoLayoutPanel)

      Return l_AutoLayoutPanel

    End Function 'AddHorizontalSpacer

    ''' <summary>
    ''' Vertical counterpart of AddHorizontalSpacer: in a column the spacer keeps i_Height pixels,
    ''' and the column sets its width.
    ''' </summary>
    Public Function AddVerticalSpacer(ByVal i_Height As Integer) As RALVONOAutoLayoutPanel

      Dim l_AutoLayoutPanel As RALVONOAutoLayoutPanel = New RALVONOAutoLayoutPanel(False, AutoLayoutDirection.None, False)
      l_AutoLayoutPanel.Height = i_Height

      Me.Controls.Add(l_AutoLayoutPanel)

      Return l_AutoLayoutPanel

    End Function 'AddVerticalSpacer

    ''' <summary>
    ''' Must be called after the panel is placed on its form, since FindForm decides InDialog and
    ''' Dialog. A panel that is not yet on a form, or is on a form that is not a frmDialogBase, is
    ''' treated as outside a dialog. Initialize also renumbers tab indices for the whole subtree.
    ''' </summary>
    Public Overridable Sub Initialize()

      m_InDialog = TypeOf Me.FindForm Is frmDialogBase
      If m_InDialog Then
        m_Dialog = DirectCast(Me.FindForm, frmDialogBase)
      Else
        m_Dialog = Nothing
      End If

      RALVONOAutoLayoutControls.CalculateChildControlTabIndices(Me)

    End Sub 'Initialize

    ''' <summary>
    ''' In a row, each visible child gets the full height and either its preferred width or, if
    ''' scalable, its minimum width plus a share of the spare width. A column does the same with
    ''' heights. Each child's LayoutControl runs right after its size is set, so nested panels see
    ''' their final size.
    ''' </summary>
    Public Overridable Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl

      Dim l_AutoLayoutControl As ILMSAutoLayoutControl
      Dim l_ControlWidth, l_ExtraWidth As Integer
      Dim l_ExtraWidthForThisControl As Integer
      Dim l_Height As Integer

      ' Get the dimensions of the client area.

      l_ControlWidth = Me.ClientSize.Width
      l_Height = Me.ClientSize.Height

      ' If we have to leave room for an error marker, reduce the effective
      ' width of the client area.

      If m_LeaveRoomForErrorMarker Then
        l_ControlWidth = l_ControlWidth - ErrorMarkerWidth
      End If

      ' Set the dimensions and position of all scalable controls.

      Dim l_Control As Control
      Dim l_ControlIndex As Integer
      Dim l_NumScalableControls As Integer

      ' Cursor rectangle: X or Y moves past each placed child plus the gap, and the remaining
      ' width or height shrinks to match.
      Dim l_Rect As Rectangle = New Rectangle(0, 0, l_ControlWidth, l_Height)

      Select Case Me.AutoLayoutDirection

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.None

          ' With no direction, children keep their own bounds and are only asked to lay out their
          ' contents.
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            l_AutoLayoutControl.LayoutControl()
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal

          ' Spare width to share among scalable children, measured against the sum of the minimum
          ' widths plus gaps. It can be negative when the client area is narrower than that sum,
          ' and then scalable children end up below their minimum.
          l_ExtraWidth = l_ControlWidth - Me.GetMinWidth()

          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)

            ' Dimension and position the control.

            l_Control.Left = l_Rect.Left
            ' Every child, visible or not, is moved to the cursor and given the row height. Only
            ' visible children get a width and move the cursor on.
            l_Control.Top = l_Rect.Top
            l_Control.Height = l_Rect.Height

            If RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then

              If l_AutoLayoutControl.GetIsScalable Then
                ' Each share is the spare width divided by the number of scalable children from
                ' here to the end, and the share is then taken out of the spare, so any rounding
                ' remainder reaches the last scalable child. For example, 201 spare pixels over
                ' two scalable children give 201 \ 2 = 100 to the first and 101 \ 1 = 101 to the
                ' second.
                l_NumScalableControls = 1 + RALVONOAutoLayoutControls.GetNumScalableControlsAfterGivenControl(Me.Controls, l_Control)
                l_ExtraWidthForThisControl = l_ExtraWidth \ l_NumScalableControls
                l_Control.Width = l_AutoLayoutControl.GetMinWidth + l_ExtraWidthForThisControl
                l_ExtraWidth = l_ExtraWidth - l_ExtraWidthForThisControl
              Else
                ' A non-scalable child takes its preferred width, which can differ from the
                ' minimum width used when the spare width was computed.
                l_Control.Width = l_AutoLayoutControl.GetPreferredWidth
              End If

              ' Called after the size is set, so a nested panel lays out within its final size.
              l_AutoLayoutControl.LayoutControl()

              ' The next child starts at this child's right edge plus the gap. For example, a
              ' child at 0 that is 120 wide, with an 8-pixel gap, puts the next child at 128.
              l_Rect.X = l_Control.Right + m_HorizontalControlGap
              l_Rect.Width = l_Rect.Width - (l_Control.Width + m_HorizontalControlGap)

            End If
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical

          ' Same sharing as the horizontal case, applied to heights: the spare height is the
          ' client height minus GetMinHeight, held in the variable named for width.
          l_ExtraWidth = l_Height - Me.GetMinHeight()

          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)

            ' Dimension and position the control.

            l_Control.Left = l_Rect.Left
            ' Every child is moved to the cursor and given the full column width. Only visible
            ' children get a height and advance the cursor.
            l_Control.Top = l_Rect.Top
            l_Control.Width = l_Rect.Width

            If RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then

              If l_AutoLayoutControl.GetIsScalable Then
                ' For example, 90 spare pixels over three scalable children give 90 \ 3 = 30, then
                ' 60 \ 2 = 30, then 30 \ 1 = 30.
                l_NumScalableControls = 1 + RALVONOAutoLayoutControls.GetNumScalableControlsAfterGivenControl(Me.Controls, l_Control)
                l_ExtraWidthForThisControl = l_ExtraWidth \ l_NumScalableControls
                l_Control.Height = l_AutoLayoutControl.GetMinHeight + l_ExtraWidthForThisControl
                l_ExtraWidth = l_ExtraWidth - l_ExtraWidthForThisControl
              Else
                l_Control.Height = l_AutoLayoutControl.GetPreferredHeight
              End If

              l_AutoLayoutControl.LayoutControl()

              ' The next child starts below this one plus the vertical gap.
              l_Rect.Y = l_Control.Bottom + m_VerticalControlGap
              l_Rect.Height = l_Rect.Height - (l_Control.Height + m_VerticalControlGap)

            End If
          Next l_ControlIndex

        Case Else
          ' Any AutoLayoutDirection value other than the three named ones ends here with an
          ' exception.
          Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Control.Position", ""))

      End Select

    End Sub 'LayoutControl

    ''' <summary>
    ''' A row returns the sum of the visible children's preferred widths with a gap between each
    ''' pair; for example, 100, 50 and 80 with an 8-pixel gap give 100 + 8 + 50 + 8 + 80 = 246. A
    ''' column returns the widest visible child's preferred width, and None returns the current
    ''' Width. A row or column with no visible children returns 0.
    ''' </summary>
    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth

      Dim l_PreferredWidth As Integer

      Select Case Me.AutoLayoutDirection

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.None

          l_PreferredWidth = Me.Width

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer
          Dim l_FirstControl As Boolean
          l_PreferredWidth = 0

          l_FirstControl = True
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            ' The gap is added before every visible child except the first, so n visible children
            ' add n - 1 gaps. Hidden children add neither width nor a gap.
            If Not l_FirstControl Then l_PreferredWidth = l_PreferredWidth + m_HorizontalControlGap
            l_PreferredWidth = l_PreferredWidth + l_AutoLayoutControl.GetPreferredWidth
            l_FirstControl = False
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer

          l_PreferredWidth = 0

          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            l_PreferredWidth = Math.Max(l_PreferredWidth, l_AutoLayoutControl.GetPreferredWidth)
          Next l_ControlIndex

        Case Else
          Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Control.Position", ""))

      End Select

      Return l_PreferredWidth

    End Function 'GetPreferredWidth

    ''' <summary>
    ''' Mirror of GetPreferredWidth. A row returns the tallest visible child's preferred height, a
    ''' column returns the sum of preferred heights with a gap between each pair, and None returns
    ''' the current Height.
    ''' </summary>
    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight

      Dim l_PreferredHeight As Integer

      Select Case Me.AutoLayoutDirection

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.None

          l_PreferredHeight = Me.Height

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer

          l_PreferredHeight = 0

          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            l_PreferredHeight = Math.Max(l_PreferredHeight, l_AutoLayoutControl.GetPreferredHeight)
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer
          Dim l_FirstControl As Boolean
          l_PreferredHeight = 0

          l_FirstControl = True
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            If Not l_FirstControl Then l_PreferredHeight = l_PreferredHeight + m_VerticalControlGap
            l_PreferredHeight = l_PreferredHeight + l_AutoLayoutControl.GetPreferredHeight
            l_FirstControl = False
          Next l_ControlIndex

        Case Else
          Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Control.Position", ""))

      End Select

      Return l_PreferredHeight

    End Function 'GetPreferredHeight

    ''' <summary>
    ''' Supplies the minimum width a horizontal parent uses to compute spare width. A row returns
    ''' the sum of the visible children's minimum widths plus gaps, a column returns the largest
    ''' minimum width, and None returns the current Width. A direction value outside the three cases
    ''' falls through and returns 0 rather than throwing.
    ''' </summary>
    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth

      Dim l_MinWidth As Integer

      Select Case Me.AutoLayoutDirection

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.None

          l_MinWidth = Me.Width

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer
          Dim l_FirstControl As Boolean
          l_MinWidth = 0

          l_FirstControl = True
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            If Not l_FirstControl Then l_MinWidth = l_MinWidth + m_HorizontalControlGap
            l_MinWidth = l_MinWidth + l_AutoLayoutControl.GetMinWidth
            l_FirstControl = False
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer

          l_MinWidth = 0

          ' This loop reads every child in the collection, including children that do not want to
          ' be visible.
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            l_MinWidth = Math.Max(l_MinWidth, l_AutoLayoutControl.GetMinWidth)
          Next l_ControlIndex

      End Select

      Return l_MinWidth

    End Function 'GetMinWidth

    ''' <summary>
    ''' A row returns the largest minimum height over all children. A column returns the sum of the
    ''' visible children's minimum heights with gaps; for example, 32 and 40 with an 8-pixel gap
    ''' give 80. None returns the current Height.
    ''' </summary>
    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight

      Dim l_MinHeight As Integer

      Select Case Me.AutoLayoutDirection

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.None

          l_MinHeight = Me.Height

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer

          l_MinHeight = 0

          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            l_MinHeight = Math.Max(l_MinHeight, l_AutoLayoutControl.GetMinHeight)
          Next l_ControlIndex

        Case RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical

          Dim l_AutoLayoutControl As ILMSAutoLayoutControl
          Dim l_Control As Control
          Dim l_ControlIndex As Integer
          Dim l_FirstControl As Boolean
          l_MinHeight = 0

          l_FirstControl = True
          For l_ControlIndex = 0 To Me.Controls.Count - 1
            l_Control = Me.Controls(l_ControlIndex)
            If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
            l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
            If Not l_FirstControl Then l_MinHeight = l_MinHeight + m_VerticalControlGap
            l_MinHeight = l_MinHeight + l_AutoLayoutControl.GetMinHeight
            l_FirstControl = False
          Next l_ControlIndex

      End Select

      Return l_MinHeight

    End Function 'GetMinHeight

    ''' <summary>
    ''' Depth-first search for the first Label. It returns the control itself if it is a Label;
    ''' otherwise it walks the children in collection order and descends into each one before trying
    ''' the next. On False, o_Label is Nothing; on True, it holds the label found.
    ''' </summary>
    Private Function FindLabel(ByVal i_Control As Control, ByRef o_Label As Label) As Boolean

      Dim l_ChildControl As Control
      Dim l_Label As Label

      o_Label = Nothing

      If TypeOf i_Control Is Label Then
        o_Label = DirectCast(i_Control, Label)
        Return True
      End If

      For Each l_ChildControl In i_Control.Controls
        If FindLabel(l_ChildControl, l_Label) Then
          o_Label = l_Label
          Return True
        End If
      Next l_ChildControl

      Return False

    End Function

    ''' <summary>
    ''' For each visible direct child, measures the text of the first label FindLabel finds, using
    ''' that label's font, and returns the largest width rounded by CInt. For example, labels
    ''' measuring 87.4 and 120.6 give 121. Children with no label are skipped, and a panel with no
    ''' labels returns 0.
    ''' </summary>
    Public Function GetMaxTextWidthOfAllVisibleLabelControls() As Integer

      Dim l_MaxTextWidth As Integer
      Dim Control As Control
      Dim l_Label As Label
      Dim l_Graphics As Graphics
      Dim l_Size As SizeF

      l_MaxTextWidth = 0
      ' The Graphics object is disposed in Finally, so a failure while measuring does not leave it
      ' undisposed.
      l_Graphics = Me.CreateGraphics

      Try

        For Each Control In Me.Controls
          If Not RALVONO.Common.Core.Common.WantsToBeVisible(Control) Then Continue For
          If FindLabel(Control, l_Label) Then
            l_Size = l_Graphics.MeasureString(l_Label.Text, l_Label.Font)
            l_MaxTextWidth = Math.Max(l_MaxTextWidth, CInt(l_Size.Width))
          End If
        Next

      Finally
        l_Graphics.Dispose()

      End Try

      Return l_MaxTextWidth

    End Function 'GetMaxTextWidthOfAllVisibleLabelControls

    ''' <summary>
    ''' Sets the width of the first label found in each direct child, visible or not; with
    ''' i_IgnoreBlankLabels, labels with empty text keep their width. Passing it the value from
    ''' GetMaxTextWidthOfAllVisibleLabelControls gives every label the widest text's width, so once
    ''' the label panels are laid out again their editors start at the same x.
    ''' </summary>
    Public Sub SetWidthOfAllLabelControls(ByVal i_LabelWidth As Integer, ByVal i_IgnoreBlankLabels As Boolean)

      Dim l_Control As Control
      Dim l_Label As Label

      For Each l_Control In Controls
        If FindLabel(l_Control, l_Label) Then
          If l_Label.Text <> String.Empty OrElse Not i_IgnoreBlankLabels Then
            l_Label.Width = i_LabelWidth
          End If
        End If
      Next l_Control

    End Sub

    ''' <summary>
    ''' Mouse events are forwarded only when the containing form is a RALVONOAutoLayoutDialog; in
    ''' any other form they are ignored here.
    ''' </summary>
    Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseDown(Sender, e)
    End Sub

    Private Sub Common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseMove(Sender, e)
    End Sub

    Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseUp(Sender, e)
    End Sub

  End Class 'RALVONOAutoLayoutPanel

  ''' <summary>
  ''' Top-level panel that fills its parent inside fixed margins, which are larger on a plain
  ''' control than in a dialog. In a dialog with AutoSizeDialog set, it also sizes the dialog's
  ''' client area to fit its preferred content size, never below the minimum dialog size.
  ''' </summary>
  Public Class RALVONOAutoLayoutClientPanel
    Inherits RALVONOAutoLayoutPanel

    ''' <summary>
    ''' Margins in pixels. The Control values apply when the panel is not in a dialog and the Dialog
    ''' values apply when it is; Initialize picks one set.
    ''' </summary>
    Private Const ControlLeftMargin As Integer = 32
    Private Const DialogLeftMargin As Integer = 24
    Private Const ControlTopMargin As Integer = 48
    Private Const DialogTopMargin As Integer = 64
    Private Const ControlRightMargin As Integer = 32
    Private Const DialogRightMargin As Integer = 24
    Private Const ControlBottomMargin As Integer = 32
    Private Const DialogBottomMargin As Integer = 24

    ''' <summary>
    ''' Guard for LayoutControl, used as a flag: it is cleared while a layout runs and set again in
    ''' Finally.
    ''' </summary>
    Private m_InLayoutControl As New ControlCrossLinking
    ''' <summary>
    ''' Initialize reads this once to fix IsScalable, while LayoutControl reads it on every pass to
    ''' decide whether to resize the dialog.
    ''' </summary>
    Private m_AutoSizeDialog As Boolean = True
    ''' <summary>
    ''' Lower bounds for the dialog's client size when auto-sizing.
    ''' </summary>
    Private m_MinimumDialogWidth As Integer = 380
    Private m_MinimumDialogHeight As Integer = 100
    ''' <summary>
    ''' Kept here rather than passed to the base, which receives False. The room for the marker is
    ''' therefore taken from the right margin by Initialize, not from the client width by the base
    ''' layout.
    ''' </summary>
    Private m_LeaveRoomForErrorMarker As Boolean

    Private m_LeftMargin, m_TopMargin As Integer
    Private m_RightMargin, m_BottomMargin As Integer

    Public Sub New(ByVal i_AutoLayoutDirection As AutoLayoutDirection, _
                   ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, i_AutoLayoutDirection, False)

      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

    End Sub 'New

    ''' <summary>
    ''' Chooses margins from InDialog, which the base Initialize has just set, so the base call must
    ''' come first. With the error marker, the right margin shrinks by ErrorMarkerWidth: 24 - 16 = 8
    ''' in a dialog and 32 - 16 = 16 outside one. The panel counts as scalable only in an auto-sized
    ''' dialog, and margin values set before Initialize are overwritten here.
    ''' </summary>
    Public Overrides Sub Initialize()
      MyBase.Initialize()

      If InDialog Then
        m_LeftMargin = DialogLeftMargin
        m_TopMargin = DialogTopMargin
        m_RightMargin = DialogRightMargin
        m_BottomMargin = DialogBottomMargin
      Else
        m_LeftMargin = ControlLeftMargin
        m_TopMargin = ControlTopMargin
        m_RightMargin = ControlRightMargin
        m_BottomMargin = ControlBottomMargin
      End If
      If m_LeaveRoomForErrorMarker Then
        m_RightMargin = m_RightMargin - RALVONOAutoLayoutControls.ErrorMarkerWidth
      End If

      m_IsScalable = InDialog AndAlso m_AutoSizeDialog

    End Sub 'Initialize

    Public Property LeftMargin() As Integer
      Get
        Return Me.m_LeftMargin
      End Get
      Set(ByVal Value As Integer)
        Me.m_LeftMargin = Value
      End Set
    End Property 'LeftMargin

    Public Property TopMargin() As Integer
      Get
        Return Me.m_TopMargin
      End Get
      Set(ByVal Value As Integer)
        Me.m_TopMargin = Value
      End Set
    End Property 'TopMargin

    Public Property RightMargin() As Integer
      Get
        Return Me.m_RightMargin
      End Get
      Set(ByVal Value As Integer)
        Me.m_RightMargin = Value
      End Set
    End Property 'RightMargin

    Public Property BottomMargin() As Integer
      Get
        Return Me.m_BottomMargin
      End Get
      Set(ByVal Value As Integer)
        Me.m_BottomMargin = Value
      End Set
    End Property 'BottomMargin

    Public Property AutoSizeDialog() As Boolean
      Get
        Return Me.m_AutoSizeDialog
      End Get
      Set(ByVal Value As Boolean)
        Me.m_AutoSizeDialog = Value
      End Set
    End Property 'AutoSizeDialog

    Public Property MinimumDialogWidth() As Integer
      Get
        Return Me.m_MinimumDialogWidth
      End Get
      Set(ByVal Value As Integer)
        Me.m_MinimumDialogWidth = Value
      End Set
    End Property 'MinimumDialogWidth

    Public Property MinimumDialogHeight() As Integer
      Get
        Return Me.m_MinimumDialogHeight
      End Get
      Set(ByVal Value As Integer)
        Me.m_MinimumDialogHeight = Value
      End Set
    End Property 'MinimumDialogHeight

    ''' <summary>
    ''' First sets the dialog's client size when in an auto-sized dialog, then fills the parent's
    ''' client area inside the margins and lays out the children through the base. For example, a
    ''' preferred size of 300 by 200 with margins 24, 64, 8 and 24 gives a client size of max(332,
    ''' 380) by max(288, 100) = 380 by 288, and the panel becomes 348 by 200.
    ''' </summary>
    Public Overrides Sub LayoutControl()

      ' Setting Dialog.ClientSize makes the dialog lay out its direct child panels again. If this
      ' panel is one of them, that inner call stops here instead of recursing.
      If Not m_InLayoutControl.Enabled Then Exit Sub
      m_InLayoutControl.Disable()

      Try

        ' Requires Initialize to have run, since InDialog and Dialog come from it.
        If InDialog And AutoSizeDialog Then

          Dim l_Width As Integer = Me.GetPreferredWidth
          Dim l_Height As Integer = Me.GetPreferredHeight
          Dialog.ClientSize = New Size(Math.Max(Me.LeftMargin + l_Width + Me.RightMargin, m_MinimumDialogWidth), _
                                       Math.Max(Me.TopMargin + l_Height + Me.BottomMargin, m_MinimumDialogHeight))

        End If

        Me.Left = Me.LeftMargin
        Me.Top = Me.TopMargin
        ' Parent must be set, since the size is derived from the parent's client area. When the
        ' parent is the dialog, this reads the client size that was just assigned.
        Me.Width = Me.Parent.ClientSize.Width - Me.RightMargin - Me.LeftMargin
        Me.Height = Me.Parent.ClientSize.Height - Me.TopMargin - Me.BottomMargin
        MyBase.LayoutControl()

      Finally
        ' The guard is restored even if the layout throws, so later layouts still run.
        m_InLayoutControl.Enable()

      End Try

    End Sub

  End Class 'RALVONOAutoLayoutClientPanel

  ''' <summary>
  ''' Label that takes part in auto-layout and reports its current size as both its minimum and
  ''' preferred size. With AutoWidth, LayoutControl first resizes it to fit its text.
  ''' </summary>
  Public Class RALVONOAutoLayoutLabel
    Inherits RALVONOLabel
    Implements ILMSAutoLayoutControl

    Private m_AutoWidth As Boolean
    Private m_IsScalable As Boolean

    Public Sub New(ByVal i_Text As String, _
                   ByVal i_Left As Integer, _
                   ByVal i_Top As Integer, _
                   ByVal i_Width As Integer, _
                   ByVal i_Height As Integer, _
                   ByVal i_TextAlign As ContentAlignment, _
                   ByVal i_AutoWidth As Boolean, _
                   ByVal i_Dark As Boolean, _
                   ByVal i_IsScalable As Boolean)
      MyBase.New()

      Me.Text = i_Text
      Me.Left = i_Left
      Me.Top = i_Top
      Me.Width = i_Width
      Me.Height = i_Height
      Me.TextAlign = i_TextAlign
      m_AutoWidth = i_AutoWidth
      m_IsScalable = i_IsScalable

      ' The AutoWidth measurement in LayoutControl uses this font.
      Me.Font = New Font("Lucida Sans Unicode", 12, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
      Me.ForeColor = Color.White
      ' Dark labels get a darker background, and light labels use the same colour as Background.
      If i_Dark Then
        Me.BackColor = System.Drawing.Color.FromArgb(CType(9, Byte), CType(16, Byte), CType(123, Byte))
      Else
        Me.BackColor = System.Drawing.Color.FromArgb(CType(126, Byte), CType(125, Byte), CType(214, Byte))
      End If

    End Sub

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Property IsScalable() As Boolean
      Get
        Return m_IsScalable
      End Get
      Set(ByVal value As Boolean)
        m_IsScalable = value
      End Set
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.None
      End Get
    End Property 'AutoLayoutDirection

    ''' <summary>
    ''' Measures the text on a Graphics object created from the label's window handle, which creates
    ''' the handle if needed. It adds half a pixel before CInt rounds, so 80.3 becomes 81. Without
    ''' AutoWidth, the width stays as set. Since GetPreferredWidth returns the current width, a row
    ''' sees the measured width only after this has run.
    ''' </summary>
    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl
      If m_AutoWidth Then
        Dim Graphics As Graphics
        Dim Size As SizeF
        Graphics = Graphics.FromHwnd(Me.Handle)
        Size = Graphics.MeasureString(Me.Text, Me.Font)
        Graphics.Dispose()
        Me.Width = CInt(Size.Width + 0.5F)
      End If
    End Sub

    ''' <summary>
    ''' The current width is reported as both the preferred and the minimum width.
    ''' </summary>
    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return Me.Width
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return Me.Height
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return Me.Width
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return Me.Height
    End Function

  End Class 'RALVONOAutoLayoutLabel

  ''' <summary>
  ''' Combo box that reports its current size as its minimum and preferred size. Its LayoutControl
  ''' is empty because it has no children to arrange.
  ''' </summary>
  Public Class RALVONOAutoLayoutComboBox
    Inherits RALVONOComboBox
    Implements ILMSAutoLayoutControl

    Private m_IsScalable As Boolean

    Public Sub New(ByVal i_IsScalable As Boolean)
      MyBase.New()

      m_IsScalable = i_IsScalable

    End Sub

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Property IsScalable() As Boolean
      Get
        Return m_IsScalable
      End Get
      Set(ByVal value As Boolean)
        m_IsScalable = value
      End Set
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.None
      End Get
    End Property 'AutoLayoutDirection

    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl
    End Sub

    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return Me.Width
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return Me.Height
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return Me.Width
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return Me.Height
    End Function

  End Class 'RALVONOAutoLayoutComboBox

  ''' <summary>
  ''' Row of rounded buttons of one width, positioned inside the panel by alignment. Left alignment
  ''' makes the panel non-scalable; Center and Right make it scalable, so a horizontal parent widens
  ''' it and the buttons can sit in the middle or at the right.
  ''' </summary>
  Public Class RALVONOAutoLayoutHorizontalButtonPanel
    Inherits RALVONOPanel
    Implements ILMSAutoLayoutControl

    Public Const DefaultButtonWidth As Integer = 112
    Public Const DefaultButtonHeight As Integer = 40
    Public Const ButtonSpacing As Integer = 8

    Public Enum Align
      None
      Left
      Center
      Right
    End Enum

    Private m_ButtonWidth As Integer
    Private m_ButtonHeight As Integer
    Private m_Align As Align

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Delegate Sub Subroutine()

    ''' <summary>
    ''' Align.None throws here, so a panel built with it fails as soon as a row or column parent
    ''' asks whether it is scalable.
    ''' </summary>
    Public ReadOnly Property IsScalable() As Boolean
      Get
        Select Case m_Align
          Case Align.Left
            Return False
          Case Align.Center
            Return True
          Case Align.Right
            Return True
          Case Else
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Align", ""))
        End Select
      End Get
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.Horizontal
      End Get
    End Property 'AutoLayoutDirection

    ''' <summary>
    ''' The width starts at one button width and the height at zero. The parent's layout sets the
    ''' height, and LayoutControl copies it to the buttons.
    ''' </summary>
    Public Sub New(ByVal i_ButtonWidth As Integer, ByVal i_ButtonHeight As Integer, ByVal i_Align As Align)
      MyBase.New()

      m_ButtonHeight = i_ButtonHeight
      m_ButtonWidth = i_ButtonWidth
      m_Align = i_Align
      Me.Width = i_ButtonWidth
      Me.Height = 0
      Me.TabStop = False

    End Sub 'New

    ''' <summary>
    ''' The button height is copied from the panel's current height, which may still be zero, and
    ''' LayoutControl sets it again. TabIndex is the number of buttons already present, so buttons
    ''' are numbered 0, 1, 2 in the order they are added.
    ''' </summary>
    Public Function AddButton(ByVal i_Text As String, _
                              ByVal i_Key As Keys, _
                              ByVal i_DefaultKey As Boolean, _
                              ByVal i_CancelKey As Boolean) As RALVONORoundedButton

      Dim l_Button As New RALVONORoundedButton()
      l_Button.Left = 0
      l_Button.Top = 0
      l_Button.Width = m_ButtonWidth
      l_Button.Height = MyBase.Height
      l_Button.Text = i_Text
      l_Button.Font = New Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
      l_Button.ForeColor = System.Drawing.Color.White

      l_Button.Key = i_Key
      l_Button.DefaultKey = i_DefaultKey
      l_Button.CancelKey = i_CancelKey
      l_Button.TabStop = False
      l_Button.TabIndex = Me.Controls.Count

      Me.Controls.Add(l_Button)

      Return l_Button

    End Function 'AddButton

    ''' <summary>
    ''' All buttons take the panel's height, then the shared helper places the visible buttons
    ''' horizontally, using the alignment that matches m_Align. Align.None throws.
    ''' </summary>
    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl

      ' Set control heights.

      Dim l_Control As Control
      For Each l_Control In Me.Controls
        l_Control.Height = MyBase.Height
      Next

      ' Set control positions.

      Select Case m_Align
        Case Align.Left
          RALVONO.Common.Core.Common.PositionVisibleControlsByTabIndex(Me, ContentAlignment.TopLeft, RALVONO.Common.Core.Common.Direction.Horizontal)
        Case Align.Center
          RALVONO.Common.Core.Common.PositionVisibleControlsByTabIndex(Me, ContentAlignment.TopCenter, RALVONO.Common.Core.Common.Direction.Horizontal)
        Case Align.Right
          RALVONO.Common.Core.Common.PositionVisibleControlsByTabIndex(Me, ContentAlignment.TopRight, RALVONO.Common.Core.Common.Direction.Horizontal)
        Case Else
          Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Align", ""))
      End Select

    End Sub

    ''' <summary>
    ''' Counts every button, visible or not. For example, three 112-pixel buttons with 8-pixel
    ''' spacing give 3 * 112 + 2 * 8 = 352. Math.Max keeps the spacing term at zero for an empty
    ''' panel.
    ''' </summary>
    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return Me.Controls.Count * m_ButtonWidth + Math.Max(0, Me.Controls.Count - 1) * ButtonSpacing
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return m_ButtonHeight
    End Function

    ''' <summary>
    ''' The minimum width comes from the shared contents helper rather than from the button count.
    ''' </summary>
    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return RALVONO.Common.Core.Common.CalculateWidthOfContents(Me)
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return m_ButtonHeight
    End Function

  End Class 'RALVONOAutoLayoutHorizontalButtonPanel

  ''' <summary>
  ''' Column of buttons that share the panel's width. It is never scalable, and its preferred height
  ''' counts every button with spacing; for example, two 40-pixel buttons give 2 * 40 + 8 = 88.
  ''' </summary>
  Public Class RALVONOAutoLayoutVerticalButtonPanel
    Inherits RALVONOPanel
    Implements ILMSAutoLayoutControl

    Public Const DefaultButtonWidth As Integer = 112
    Public Const DefaultButtonHeight As Integer = 40
    Public Const ButtonSpacing As Integer = 8

    Private m_ButtonWidth As Integer
    Private m_ButtonHeight As Integer

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Delegate Sub Subroutine()

    Public ReadOnly Property IsScalable() As Boolean
      Get
        Return False
      End Get
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.Vertical
      End Get
    End Property 'AutoLayoutDirection

    Public Sub New(ByVal i_ButtonWidth As Integer, ByVal i_ButtonHeight As Integer)
      MyBase.New()

      m_ButtonHeight = i_ButtonHeight
      m_ButtonWidth = i_ButtonWidth
      Me.Width = i_ButtonWidth
      Me.Height = 0
      Me.TabStop = False

    End Sub 'New

    Public Function AddButton(ByVal i_Text As String, _
                              ByVal i_Key As Keys, _
                              ByVal i_DefaultKey As Boolean, _
                              ByVal i_CancelKey As Boolean) As RALVONORoundedButton

      Dim l_Button As New RALVONORoundedButton()
      l_Button.Left = 0
      l_Button.Top = 0
      ' The width is copied from the panel here, and LayoutControl applies it again.
      l_Button.Width = MyBase.Width
      l_Button.Height = m_ButtonHeight
      l_Button.Text = i_Text
      l_Button.Font = New Font("Lucida Sans Unicode", 9.75!, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
      l_Button.ForeColor = System.Drawing.Color.White

      l_Button.Key = i_Key
      l_Button.DefaultKey = i_DefaultKey
      l_Button.CancelKey = i_CancelKey
      l_Button.TabStop = False
      l_Button.TabIndex = Me.Controls.Count

      Me.Controls.Add(l_Button)

      Return l_Button

    End Function 'AddButton

    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl

      ' Set control widths.

      Dim l_Control As Control
      For Each l_Control In Me.Controls
        l_Control.Width = MyBase.Width
      Next

      ' Set control positions.

      RALVONO.Common.Core.Common.PositionVisibleControlsByTabIndex(Me, ContentAlignment.TopLeft, RALVONO.Common.Core.Common.Direction.Vertical)

    End Sub

    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return m_ButtonWidth
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return Me.Controls.Count * m_ButtonHeight + Math.Max(0, Me.Controls.Count - 1) * ButtonSpacing
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return m_ButtonWidth
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return RALVONO.Common.Core.Common.CalculateHeightOfContents(Me)
    End Function

  End Class 'RALVONOAutoLayoutVerticalButtonPanel

  ''' <summary>
  ''' List box that reports at least 100 by 100: its preferred size is the larger of its current
  ''' size and 100, and its minimum is always 100. LayoutControl has nothing to arrange.
  ''' </summary>
  Public Class RALVONOAutoLayoutListBox
    Inherits RALVONOListBox
    Implements ILMSAutoLayoutControl

    Private m_IsScalable As Boolean

    Public Sub New(ByVal i_IsScalable As Boolean)
      MyBase.New()

      m_IsScalable = i_IsScalable

    End Sub

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Property IsScalable() As Boolean
      Get
        Return m_IsScalable
      End Get
      Set(ByVal value As Boolean)
        m_IsScalable = value
      End Set
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.None
      End Get
    End Property 'AutoLayoutDirection

    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      ' For example, a width of 80 gives a preferred width of 100, and a width of 250 gives 250.
      Return Math.Max(Me.Width, Me.GetMinWidth)
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return Math.Max(Me.Height, Me.GetMinHeight)
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return 100
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return 100
    End Function

    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl
    End Sub

  End Class 'RALVONOAutoLayoutListBox

  ''' <summary>
  ''' Panel holding a label with a list box to its right. The list box fills the remaining width,
  ''' less ErrorMarkerWidth when asked, and keeps the height it was given at construction.
  ''' </summary>
  Public Class RALVONOAutoLayoutListBoxPanel
    Inherits RALVONOAutoLayoutPanel

    Private m_LeaveRoomForErrorMarker As Boolean
    ''' <summary>
    ''' Guard, used as a flag, that keeps SetListBoxSizeAndPosition from running while the label is
    ''' being built and ListBox is still Nothing.
    ''' </summary>
    Private m_EnableSetListBoxSizeAndPosition As New ControlCrossLinking

    Public WithEvents Label As RALVONOLabel
    Public WithEvents ListBox As RALVONOAutoLayoutListBox

    ''' <summary>
    ''' The panel is non-scalable with direction None, so its parent uses the given width and height
    ''' as both its minimum and preferred size.
    ''' </summary>
    Public Sub New(ByVal i_Width As Integer, ByVal i_Height As Integer, ByVal i_LabelText As String, ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = i_Height
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

      m_EnableSetListBoxSizeAndPosition.Disable()
      Try

        ' The label starts at width 0, so the list box starts at the left edge until a caller
        ' gives the label a width, for example through SetWidthOfAllLabelControls on the parent.
        Me.Label = New RALVONOLabel()
        Me.Controls.Add(Me.Label)

        Me.Label.Left = 0
        Me.Label.Top = 0
        Me.Label.Width = 0
        Me.Label.Height = 32
        Me.Label.Text = i_LabelText
        Me.Label.TextAlign = ContentAlignment.MiddleRight

      Finally
        ' Re-enabled in Finally, so a failure while building the label does not leave sizing
        ' switched off.
        m_EnableSetListBoxSizeAndPosition.Enable()

      End Try

      ' The list box is created scalable, but this panel places it directly and does not share
      ' space according to that flag.
      Me.ListBox = New RALVONOAutoLayoutControls.RALVONOAutoLayoutListBox(True)
      Me.ListBox.Height = i_Height
      Me.Controls.Add(Me.ListBox)

      SetListBoxSizeAndPosition()

    End Sub

    ''' <summary>
    ''' Places the list box 8 pixels to the right of a label with non-zero width, or at 0 when the
    ''' label's width is 0, and gives it the rest of the panel's width. For example, a 400-wide
    ''' panel with a 120-wide label and marker room gives left 128 and width 400 - 128 - 16 = 256.
    ''' </summary>
    Private Sub SetListBoxSizeAndPosition()

      If Not m_EnableSetListBoxSizeAndPosition.Enabled Then Exit Sub

      If Me.Label.Width <> 0 Then
        Me.ListBox.Left = Me.Label.Width + 8
      Else
        Me.ListBox.Left = 0
      End If
      Me.ListBox.Top = 0
      If m_LeaveRoomForErrorMarker Then
        Me.ListBox.Width = Me.Width - Me.ListBox.Left - ErrorMarkerWidth
      Else
        Me.ListBox.Width = Me.Width - Me.ListBox.Left
      End If
    End Sub

    ''' <summary>
    ''' Replaces the base layout entirely: only the list box is placed, and the label keeps its own
    ''' bounds.
    ''' </summary>
    Public Overrides Sub LayoutControl()

      SetListBoxSizeAndPosition()

    End Sub

    ''' <summary>
    ''' The label covers part of the panel, so its mouse events are forwarded to the dialog like the
    ''' panel's own, after the same check on the containing form.
    ''' </summary>
    Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseDown
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseDown(Sender, e)
    End Sub

    Private Sub Common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseMove
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseMove(Sender, e)
    End Sub

    Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseUp
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseUp(Sender, e)
    End Sub

  End Class 'RALVONOAutoLayoutListBoxPanel

  ''' <summary>
  ''' List view in details view with grid lines and alternate row colours. Like the list box, it
  ''' reports at least 100 by 100 and has nothing to arrange.
  ''' </summary>
  Public Class RALVONOAutoLayoutListView
    Inherits RALVONOListView
    Implements ILMSAutoLayoutControl

    Private m_IsScalable As Boolean

    Public Sub New(ByVal i_MultiSelect As Boolean, ByVal i_IsScalable As Boolean)
      MyBase.New()

      Me.UseAlternatingBackgroundColor = True
      Me.AlternateBackgroundColor = Color.FromArgb(CInt(CType(204, Byte)), CInt(CType(204, Byte)), CInt(CType(254, Byte)))
      Me.GridLines = True
      Me.HideSelection = False
      Me.MultiSelect = i_MultiSelect
      Me.UseCompatibleStateImageBehavior = False
      Me.UseRALVONOCustomSorting = True
      Me.View = System.Windows.Forms.View.Details
      m_IsScalable = i_IsScalable

    End Sub

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public Property IsScalable() As Boolean
      Get
        Return m_IsScalable
      End Get
      Set(ByVal value As Boolean)
        m_IsScalable = value
      End Set
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.None
      End Get
    End Property

    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return Math.Max(Me.Width, Me.GetMinWidth)
    End Function

    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Return Math.Max(Me.Height, Me.GetMinHeight)
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return 100
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return 100
    End Function

    ''' <summary>
    ''' Shadows the base AddColumn to build a RALVONOColumnHeader whose width behaviour and value
    ''' type are set before it is added to Columns.
    ''' </summary>
    Public Shadows Function AddColumn(ByVal i_Text As String, _
                                      ByVal i_Width As Integer, _
                                      ByVal i_WidthBehaviour As RALVONOColumnHeader.enmRALVONOListViewColumnWidthBehaviour, _
                                      ByVal i_TextAlign As HorizontalAlignment, _
                                      ByVal i_ValueType As RALVONOColumnHeader.enmRALVONOListViewColumnValueType) As RALVONOColumnHeader

      Dim l_RALVONOColumnHeader As RALVONOColumnHeader = New RALVONOColumnHeader()

      l_RALVONOColumnHeader.Text = i_Text
      l_RALVONOColumnHeader.Width = i_Width
      l_RALVONOColumnHeader.WidthBehaviour = i_WidthBehaviour
      l_RALVONOColumnHeader.TextAlign = i_TextAlign
      l_RALVONOColumnHeader.ValueType = i_ValueType

      Me.Columns.Add(l_RALVONOColumnHeader)

      Return l_RALVONOColumnHeader

    End Function 'AddColumn

    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl
    End Sub

  End Class 'RALVONOAutoLayoutListView

  ''' <summary>
  ''' Same arrangement as the list box panel, with a list view in place of the list box.
  ''' </summary>
  Public Class RALVONOAutoLayoutListViewPanel
    Inherits RALVONOAutoLayoutPanel

    Private m_LeaveRoomForErrorMarker As Boolean
    Private m_EnableSetListViewSizeAndPosition As New ControlCrossLinking

    Public WithEvents Label As RALVONOLabel
    Public WithEvents ListView As RALVONOAutoLayoutListView

    Public Sub New(ByVal i_Width As Integer, ByVal i_Height As Integer, ByVal i_LabelText As String, ByVal i_MultiSelect As Boolean, ByVal i_LeaveRoomForErrorMarker As Boolean, ByVal i_SupportTouchscreenMode As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = i_Height
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

      m_EnableSetListViewSizeAndPosition.Disable()
      Try

        Me.Label = New RALVONOLabel()
        Me.Controls.Add(Me.Label)

        Me.Label.Left = 0
        Me.Label.Top = 0
        Me.Label.Width = 0
        Me.Label.Height = 32
        Me.Label.Text = i_LabelText
        Me.Label.TextAlign = ContentAlignment.MiddleRight

      Finally
        m_EnableSetListViewSizeAndPosition.Enable()

      End Try

      ' The multi-select and touchscreen settings are applied before the list view is added to the
      ' panel.
      Me.ListView = New RALVONOAutoLayoutControls.RALVONOAutoLayoutListView(i_MultiSelect, True)
      Me.ListView.Height = i_Height
      Me.ListView.SupportTouchscreenMode = i_SupportTouchscreenMode
      Me.Controls.Add(Me.ListView)

      SetListViewSizeAndPosition()

    End Sub

    ''' <summary>
    ''' Same placement rule as the list box panel: 8 pixels after a label with non-zero width, then
    ''' the rest of the width, less ErrorMarkerWidth when asked.
    ''' </summary>
    Private Sub SetListViewSizeAndPosition()

      If Not m_EnableSetListViewSizeAndPosition.Enabled Then Exit Sub

      If Me.Label.Width <> 0 Then
        Me.ListView.Left = Me.Label.Width + 8
      Else
        Me.ListView.Left = 0
      End If
      Me.ListView.Top = 0
      If m_LeaveRoomForErrorMarker Then
        Me.ListView.Width = Me.Width - Me.ListView.Left - ErrorMarkerWidth
      Else
        Me.ListView.Width = Me.Width - Me.ListView.Left
      End If
    End Sub

    Public Overrides Sub LayoutControl()

      SetListViewSizeAndPosition()

    End Sub

    Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseDown
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseDown(Sender, e)
    End Sub

    Private Sub Common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseMove
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseMove(Sender, e)
    End Sub

    Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseUp
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseUp(Sender, e)
    End Sub

  End Class 'RALVONOAutoLayoutListViewPanel

  ''' <summary>
  ''' Group box that stacks its visible children from top to bottom inside fixed margins, each at
  ''' the full inner width and its preferred height. It is never scalable and reports a minimum of
  ''' 100 by 100.
  ''' </summary>
  Public Class RALVONOAutoLayoutGroupBox
    Inherits RALVONOGroupBox
    Implements ILMSAutoLayoutControl

    Public Const LeftMargin As Integer = 12
    Public Const RightMargin As Integer = 12
    Public Const TopMargin As Integer = 24
    Public Const BottomMargin As Integer = 16
    Public Const VerticalControlGap As Integer = 8


    Public Sub New()
      MyBase.New()

    End Sub

    Private Function GetIsScalable() As Boolean Implements ILMSAutoLayoutControl.GetIsScalable
      Return IsScalable
    End Function

    Public ReadOnly Property IsScalable() As Boolean
      Get
        Return False
      End Get
    End Property

    Public ReadOnly Property AutoLayoutDirection() As AutoLayoutDirection
      Get
        Return RALVONOAutoLayoutControls.AutoLayoutDirection.None
      End Get
    End Property 'AutoLayoutDirection

    Public Function GetPreferredWidth() As Integer Implements ILMSAutoLayoutControl.GetPreferredWidth
      Return Math.Max(Me.Width, Me.GetMinWidth)
    End Function

    ''' <summary>
    ''' Adds the top margin, then each visible child's preferred height with an 8-pixel gap between
    ''' pairs, then the bottom margin. For example, children of 32 and 40 give 24 + 32 + 8 + 40 + 16
    ''' = 120, and no visible children give 40.
    ''' </summary>
    Public Function GetPreferredHeight() As Integer Implements ILMSAutoLayoutControl.GetPreferredHeight
      Dim l_AutoLayoutControl As ILMSAutoLayoutControl
      Dim l_Control As Control
      Dim l_ControlIndex As Integer
      Dim l_FirstControl As Boolean
      Dim l_Height As Integer

      l_Height = CInt(TopMargin)

      l_FirstControl = True
      For l_ControlIndex = 0 To Me.Controls.Count - 1
        l_Control = Me.Controls(l_ControlIndex)
        If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
        l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
        If Not l_FirstControl Then l_Height += VerticalControlGap
        l_Height += l_AutoLayoutControl.GetPreferredHeight
        l_FirstControl = False
      Next l_ControlIndex

      l_Height += BottomMargin

      Return l_Height
    End Function

    Public Function GetMinWidth() As Integer Implements ILMSAutoLayoutControl.GetMinWidth
      Return 100
    End Function

    Public Function GetMinHeight() As Integer Implements ILMSAutoLayoutControl.GetMinHeight
      Return 100
    End Function

    ''' <summary>
    ''' Each visible child gets Left 12 and width Width - 24, which is 276 in a 300-wide box, before
    ''' its own LayoutControl runs. Each visible child must implement ILMSAutoLayoutControl; hidden
    ''' children are skipped and keep their bounds.
    ''' </summary>
    Public Sub LayoutControl() Implements ILMSAutoLayoutControl.LayoutControl
      Dim l_AutoLayoutControl As ILMSAutoLayoutControl
      Dim l_Control As Control
      Dim l_ControlIndex As Integer
      Dim l_Top As Integer

      l_Top = CInt(TopMargin)
      For l_ControlIndex = 0 To Me.Controls.Count - 1
        l_Control = Me.Controls(l_ControlIndex)
        If Not RALVONO.Common.Core.Common.WantsToBeVisible(l_Control) Then Continue For
        l_AutoLayoutControl = DirectCast(l_Control, ILMSAutoLayoutControl)
        l_Control.Left = LeftMargin
        l_Control.Width = Me.Width - LeftMargin - RightMargin
        l_Control.Top = l_Top
        l_Control.Height = l_AutoLayoutControl.GetPreferredHeight
        l_AutoLayoutControl.LayoutControl()
        ' The top advances by the height the child has after its own layout, so a child that
        ' resized itself pushes later children down by its new height.
        l_Top += l_Control.Height
        l_Top += VerticalControlGap
      Next l_ControlIndex
    End Sub

  End Class 'RALVONOAutoLayoutGroupBox

  ''' <summary>
  ''' Single-row panel, 32 pixels high, with a label of the given width and a text box that fills
  ''' the rest of the width after an 8-pixel gap, less ErrorMarkerWidth when asked.
  ''' </summary>
  Public Class RALVONOAutoLayoutTextBoxPanel
    Inherits RALVONOAutoLayoutPanel

    Private m_LeaveRoomForErrorMarker As Boolean
    Private m_EnableSetTextBoxSizeAndPosition As New ControlCrossLinking

    Public WithEvents Label As RALVONOLabel
    Public WithEvents TextBox As RALVONOTextBox

    Public Sub New(ByVal i_Width As Integer, ByVal i_LabelWidth As Integer, ByVal i_LabelText As String, ByVal i_Text As String, ByVal i_ReadOnly As Boolean, ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = 32
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

      m_EnableSetTextBoxSizeAndPosition.Disable()
      Try

        Me.Label = New RALVONOLabel()
        Me.Controls.Add(Me.Label)

        Me.Label.Left = 0
        Me.Label.Top = 0
        Me.Label.Width = i_LabelWidth
        Me.Label.Height = 32
        Me.Label.Text = i_LabelText
        Me.Label.TextAlign = ContentAlignment.MiddleRight

      Finally
        m_EnableSetTextBoxSizeAndPosition.Enable()

      End Try

      Me.TextBox = New RALVONOTextBox()
      Me.Controls.Add(Me.TextBox)

      ' The text box is sized and placed before its text and read-only state are applied.
      SetTextBoxSizeAndPosition()
      Me.TextBox.Text = i_Text
      Me.TextBox.ReadOnly = i_ReadOnly


    End Sub

    Private Sub SetTextBoxSizeAndPosition()

      If Not m_EnableSetTextBoxSizeAndPosition.Enabled Then Exit Sub

      If Me.Label.Width <> 0 Then
        Me.TextBox.Left = Me.Label.Width + 8
      Else
        Me.TextBox.Left = 0
      End If
      Me.TextBox.Top = 0
      If m_LeaveRoomForErrorMarker Then
        Me.TextBox.Width = Me.Width - Me.TextBox.Left - ErrorMarkerWidth
      Else
        Me.TextBox.Width = Me.Width - Me.TextBox.Left
      End If
    End Sub

    Public Overrides Sub LayoutControl()

      SetTextBoxSizeAndPosition()

    End Sub

    Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseDown
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseDown(Sender, e)
    End Sub

    Private Sub Common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseMove
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseMove(Sender, e)
    End Sub

    Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseUp
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseUp(Sender, e)
    End Sub

  End Class 'RALVONOAutoLayoutTextBoxPanel

  ''' <summary>
  ''' Row with a check box at the left and a label from x = 32 that fills the rest of the width.
  ''' Clicking the panel or the label clicks the check box, and Changed is raised on the check box's
  ''' Click.
  ''' </summary>
  Public Class RALVONOAutoLayoutLeftCheckBoxPanel
    Inherits RALVONOAutoLayoutPanel

    Private m_LeaveRoomForErrorMarker As Boolean

    Public WithEvents Label As RALVONOLabel
    Public WithEvents CheckBox As RALVONOCheckBox
    Public Event Changed(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs)

    Public Sub New(ByVal i_Width As Integer, ByVal i_Text As String, ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = 32
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

      Me.CheckBox = New RALVONOCheckBox()
      Me.CheckBox.Left = 0
      Me.CheckBox.Top = 2
      Me.Controls.Add(Me.CheckBox)

      Me.Label = New RALVONOLabel()
      Me.Label.Left = 32
      Me.Label.Top = 2
      Me.Label.Width = 0
      Me.Label.Height = 32
      Me.Label.Text = i_Text
      Me.Label.TextAlign = ContentAlignment.MiddleLeft
      Me.Controls.Add(Me.Label)

    End Sub

    ''' <summary>
    ''' For example, a 300-wide panel with marker room gives a label width of 300 - 32 - 16 = 252.
    ''' </summary>
    Public Overrides Sub LayoutControl()
      If m_LeaveRoomForErrorMarker Then
        Me.Label.Width = Me.Width - Me.Label.Left - ErrorMarkerWidth
      Else
        Me.Label.Width = Me.Width - Me.Label.Left
      End If

    End Sub

    ''' <summary>
    ''' Clicks on the panel background or the label are routed to the check box, so the whole row
    ''' acts as one target.
    ''' </summary>
    Private Sub RALVONOAutoLayoutLeftCheckBoxPanel_Click(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs) Handles Me.Click, Label.Click
      Me.CheckBox.DoClick()
    End Sub

    Private Sub CheckBox_Click(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs) Handles CheckBox.Click
      RaiseEvent Changed(i_Sender, i_EventArgs)
    End Sub

  End Class 'RALVONOAutoLayoutLeftCheckBoxPanel

  ''' <summary>
  ''' Row with a label and a check box 3 pixels to its right. With Align.Left the label has a fixed
  ''' width and the check box follows it. With Align.Right the label fills the row, so the check box
  ''' sits at the right edge, less ErrorMarkerWidth when asked.
  ''' </summary>
  Public Class RALVONOAutoLayoutRightCheckBoxPanel
    Inherits RALVONOAutoLayoutPanel

    Public Enum Align
      None
      Left
      Right
    End Enum

    Private m_LeaveRoomForErrorMarker As Boolean
    ''' <summary>
    ''' Guard, used as a flag, that makes LayoutControl return early while the label is built and
    ''' CheckBox is still Nothing.
    ''' </summary>
    Private m_EnableLayoutControl As New ControlCrossLinking
    Private m_AlignCheckBox As Align

    Public WithEvents Label As RALVONOLabel
    Public WithEvents CheckBox As RALVONOCheckBox
    Public Event Changed(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs)

    Public Sub New(ByVal i_Width As Integer, ByVal i_AlignCheckBox As Align, ByVal i_LabelWidth As Integer, ByVal i_Text As String, ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = 32
      m_AlignCheckBox = i_AlignCheckBox
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker


      m_EnableLayoutControl.Disable()
      Try
        Me.Label = New RALVONOLabel()
        Me.Label.Left = 0
        Me.Label.Top = 2
        ' Align.Right leaves the label's width to LayoutControl. Align.None throws, and Finally
        ' still restores the guard.
        Select Case i_AlignCheckBox
          Case Align.Left
            Me.Label.Width = i_LabelWidth
          Case Align.Right
          Case Else
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "AlignCheckBox", ""))
        End Select
        Me.Label.Height = 32
        Me.Label.Text = i_Text
        Me.Label.TextAlign = ContentAlignment.MiddleRight
        Me.Controls.Add(Me.Label)

      Finally
        m_EnableLayoutControl.Enable()

      End Try

      Me.CheckBox = New RALVONOCheckBox()
      Me.CheckBox.Top = 2
      ' Runs after CheckBox exists, since LayoutControl reads its width, and before the check box
      ' is added to Controls.
      LayoutControl()
      Me.Controls.Add(Me.CheckBox)

    End Sub

    ''' <summary>
    ''' For example, with Align.Right, a 300-wide panel, a 20-wide check box and marker room, the
    ''' label is 300 - 20 - 3 - 16 = 261 wide and the check box is at 264. With Align.Left the label
    ''' keeps its width and the check box goes at the label width plus 3.
    ''' </summary>
    Public Overrides Sub LayoutControl()

      If Not m_EnableLayoutControl.Enabled Then Exit Sub

      If m_AlignCheckBox = Align.Right Then
        If m_LeaveRoomForErrorMarker Then
          Me.Label.Width = Me.Width - Me.CheckBox.Width - 3 - ErrorMarkerWidth
        Else
          Me.Label.Width = Me.Width - Me.CheckBox.Width - 3
        End If
      End If

      Me.CheckBox.Left = Me.Label.Width + 3
    End Sub

    Private Sub RALVONOAutoLayoutRightCheckBoxPanel_Click(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs) Handles Me.Click, Label.Click
      Me.CheckBox.DoClick()
    End Sub

    ''' <summary>
    ''' Here Changed is raised from the check box's CheckedChanged event, whereas the left check box
    ''' panel raises it on Click.
    ''' </summary>
    Private Sub CheckBox_Click(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs) Handles CheckBox.CheckedChanged
      RaiseEvent Changed(i_Sender, i_EventArgs)
    End Sub

  End Class 'RALVONOAutoLayoutRightCheckBoxPanel

  ''' <summary>
  ''' Row with a radio button at the left and a label from x = 32 that fills the rest of the width.
  ''' Clicking the panel or the label checks the radio button, and clicking the radio button itself
  ''' unchecks its sibling panels and raises Changed.
  ''' </summary>
  Public Class RALVONOAutoLayoutRadioButtonPanel
    Inherits RALVONOAutoLayoutPanel

    Public WithEvents Label As RALVONOLabel
    Public WithEvents RadioButton As RALVONORadioButton
    Public Event Changed(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs)

    Public Sub New(ByVal i_Width As Integer, ByVal i_Text As String)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = 32

      Me.RadioButton = New RALVONORadioButton()
      Me.RadioButton.Left = 0
      Me.RadioButton.Top = 2
      Me.Controls.Add(Me.RadioButton)

      Me.Label = New RALVONOLabel()
      Me.Label.Left = 32
      Me.Label.Top = 2
      Me.Label.Width = 0
      Me.Label.Height = 32
      Me.Label.Text = i_Text
      Me.Label.TextAlign = ContentAlignment.MiddleLeft
      Me.Controls.Add(Me.Label)

    End Sub

    Public Overrides Sub LayoutControl()

      ' For example, a 300-wide panel gives a 268-wide label. No room is kept for an error marker
      ' here.
      Me.Label.Width = Me.Width - Me.Label.Left

    End Sub

    Private Sub RALVONOAutoLayoutRadioButtonPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Label.Click
      ' Sets Checked directly; this handler itself does not uncheck sibling panels or raise
      ' Changed.
      Me.RadioButton.Checked = True
    End Sub

    Private Sub RadioButton_Click(ByVal i_Sender As Object, ByVal i_EventArgs As System.EventArgs) Handles RadioButton.Click

      ' Each radio button sits in its own panel, so the Windows Forms grouping of radio buttons
      ' within one container does not cover them. Instead, every sibling
      ' RALVONOAutoLayoutRadioButtonPanel under the same parent is unchecked here. A panel with
      ' no parent skips this step.
      If Not Me.Parent Is Nothing Then
        For Each l_Control As Control In Me.Parent.Controls
          If TypeOf l_Control Is RALVONOAutoLayoutRadioButtonPanel Then
            Dim l_RALVONOAutoLayoutRadioButtonPanel As RALVONOAutoLayoutRadioButtonPanel = DirectCast(l_Control, RALVONOAutoLayoutRadioButtonPanel)
            If l_RALVONOAutoLayoutRadioButtonPanel IsNot Me Then l_RALVONOAutoLayoutRadioButtonPanel.RadioButton.Checked = False
          End If
        Next
      End If
      Me.RadioButton.Checked = True  ' Don't just wait for all the other buttons to unclick, this button needs to click!

      RaiseEvent Changed(i_Sender, i_EventArgs)

    End Sub

  End Class 'RALVONOAutoLayoutRadioButtonPanel

  ''' <summary>
  ''' Combo box panel, 32 pixels high, with the same label-then-editor placement as the other label
  ''' panels.
  ''' </summary>
  Public Class RALVONOAutoLayoutComboBoxPanel
    Inherits RALVONOAutoLayoutPanel

    Private m_LeaveRoomForErrorMarker As Boolean
    Private m_EnableSetComboBoxSizeAndPosition As New ControlCrossLinking

    Public WithEvents Label As RALVONOLabel
    Public WithEvents ComboBox As RALVONOComboBox

    Public Sub New(ByVal i_Width As Integer, ByVal i_LabelText As String, ByVal i_DropDownStyle As ComboBoxStyle, ByVal i_ReadOnly As Boolean, ByVal i_LeaveRoomForErrorMarker As Boolean)
      MyBase.New(False, AutoLayoutDirection.None, False)

      Me.Width = i_Width
      Me.Height = 32
      m_LeaveRoomForErrorMarker = i_LeaveRoomForErrorMarker

      m_EnableSetComboBoxSizeAndPosition.Disable()
      Try
        Me.Label = New RALVONOLabel()
        Me.Controls.Add(Me.Label)

        Me.Label.Left = 0
        Me.Label.Top = 0
        Me.Label.Width = 0
        Me.Label.Height = 32
        Me.Label.Text = i_LabelText
        Me.Label.TextAlign = ContentAlignment.MiddleRight

      Finally
        m_EnableSetComboBoxSizeAndPosition.Enable()

      End Try

      Me.ComboBox = New RALVONOAutoLayoutControls.RALVONOAutoLayoutComboBox(True)
      Me.Controls.Add(Me.ComboBox)

      ' The combo settings are applied after the combo box is added and before it is sized and
      ' placed.
      Me.ComboBox.DropDownStyle = i_DropDownStyle
      Me.ComboBox.IntegralHeight = False
      Me.ComboBox.IsReadOnly = i_ReadOnly
      Me.ComboBox.MaxDropDownItems = 20
      SetComboBoxSizeAndPosition()

    End Sub

    ''' <summary>
    ''' Same placement rule as the other label panels: the combo box goes 8 pixels after a label
    ''' with non-zero width, or at 0, and fills the rest of the width, less ErrorMarkerWidth when
    ''' asked.
    ''' </summary>
    Private Sub SetComboBoxSizeAndPosition()

      If Not m_EnableSetComboBoxSizeAndPosition.Enabled Then Exit Sub

      If Me.Label.Width <> 0 Then
        Me.ComboBox.Left = Me.Label.Width + 8
      Else
        Me.ComboBox.Left = 0
      End If
      Me.ComboBox.Top = 0
      If m_LeaveRoomForErrorMarker Then
        Me.ComboBox.Width = Me.Width - Me.ComboBox.Left - ErrorMarkerWidth
      Else
        Me.ComboBox.Width = Me.Width - Me.ComboBox.Left
      End If
    End Sub

    Public Overrides Sub LayoutControl()

      SetComboBoxSizeAndPosition()

    End Sub

    Private Sub Common_MouseDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseDown
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseDown(Sender, e)
    End Sub

    Private Sub Common_MouseMove(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseMove
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseMove(Sender, e)
    End Sub

    Private Sub Common_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseUp
      If TypeOf Me.FindForm Is RALVONOAutoLayoutDialog Then DirectCast(Me.FindForm, RALVONOAutoLayoutDialog).FormMove_MouseUp(Sender, e)
    End Sub

  End Class 'RALVONOAutoLayoutComboBoxPanel

End Class 'RALVONOAutoLayoutControls
