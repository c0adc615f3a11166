' Touchscreen combo box that owner-draws its items and, when touchscreen mode is on, gives each
' item a fixed tall height and resizes the drop-down list to fit. Touchscreen mode needs both the
' per-control SupportTouchscreenMode and the shared HasTouchScreen; SetDrawMode turns this into
' OwnerDrawVariable, so MeasureItem applies the tall height, or OwnerDrawFixed. Read-only state is
' kept in three places at once: WndProc drops keys, characters and mouse clicks, a NativeWindow
' attached to the child edit window drops key presses except Escape, and EM_SETREADONLY is sent to
' that same child. Brushes for drawing are cached and rebuilt after a colour change.
Option Strict On

Imports System.Data
Imports System.ComponentModel
Imports System.Drawing
Imports RALVONO.Common.Base

Public Class RALVONOComboBox
	Implements IControlChanged, RALVONO.Common.Core.Common.IControlWantsToBeVisible

#Region "Types"

    ''' <summary>
    ''' These flags are passed to SetWindowPos in AdjustDropDown; the SetWindowPos below uses only
    ''' the requested height cy.
    ''' </summary>
    Private Enum SetWindowPosFlags As Integer

        SWP_NOSIZE = &H1
        SWP_NOMOVE = &H2
        SWP_NOZORDER = &H4
        SWP_NOREDRAW = &H8
        SWP_NOACTIVATE = &H10
        SWP_FRAMECHANGED = &H20   '  The frame changed: send WM_NCCALCSIZE
        SWP_SHOWWINDOW = &H40
        SWP_HIDEWINDOW = &H80
        SWP_NOCOPYBITS = &H100
        SWP_NOOWNERZORDER = &H200       '  Don't do owner Z ordering
        SWP_NOSENDCHANGING = &H400       '  Don't send WM_WINDOWPOSCHANGING

        SWP_DRAWFRAME = SWP_FRAMECHANGED
        SWP_NOREPOSITION = SWP_NOOWNERZORDER

        SWP_DEFERERASE = &H2000
        SWP_ASYNCWINDOWPOS = &H4000

    End Enum

#End Region

#Region "API Declarations"

	'user32 can't be had here: the combo window shows no scroll bar of its own, and the drop-down
	'list takes the height that SetWindowPos gives beyond the edit box.
	Private Function ShowScrollBar(ByVal hwnd As Integer, ByVal wBar As Integer, ByVal bShow As Boolean) As Boolean
		Return True
	End Function
	''' <summary>
	''' Turns the requested total height into a drop-down height by taking away the edit box height:
	''' with cy 232 and Height 30 it sets 202. Math.Max keeps the value at least 1, because
	''' DropDownHeight rejects values below 1.
	''' </summary>
	Private Function SetWindowPos(ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
		DropDownHeight = Math.Max(1, cy - Height)
		Return 1
	End Function

	''' <summary>
	''' Scroll bar selectors for ShowScrollBar; OnPaint passes SB_VERT.
	''' </summary>
	Const SB_HORZ As Integer = 0
	Const SB_VERT As Integer = 1
	Const SB_BOTH As Integer = 3

#End Region

#Region "Variables"

    Private m_SupportTouchscreenMode As Boolean = True
    Private m_HasChanged As Boolean = False
    Private m_IncludeInChangedChecking As Boolean = True
    Private m_WantsToBeVisible As Boolean = True

    ''' <summary>
    ''' Attached to the child edit window in the constructor; SetReadOnly relies on it being there,
    ''' so that method must not run before construction finishes.
    ''' </summary>
    Private m_NativeWindow As ComboBoxNativeWindow
    Private m_ChildHandle As IntPtr

    Private m_ReadOnly As Boolean

    'drawing variables
    Private m_BrushesValid As Boolean = False
    ''' <summary>
    ''' Cached by RequireBrushes and rebuilt only after m_BrushesValid has been cleared by a back or
    ''' fore colour change.
    ''' </summary>
    Private m_ForeColorBrush As System.Drawing.Brush
    Private m_BackColorBrush As System.Drawing.Brush
    Private m_DisabledBackColorBrush As System.Drawing.Brush
    Private m_HighlightBrush As System.Drawing.Brush
    Private m_HighlightTextBrush As System.Drawing.Brush
    Private m_DisabledTextBrush As System.Drawing.Brush

	''' <summary>
	''' Shared by every instance; changing it does not redraw existing combo boxes until
	''' UpdateTouchscreenMode runs, either directly or when a box becomes visible.
	''' </summary>
	Public Shared HasTouchScreen As Boolean

#End Region

#Region "Constructors"

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'This call is required to call CreateHandle, and causes a 
        '.NET bug to be avoided (the MeasureItem event never firing).
        CreateControl()

        ' CreateControl above has already created the handle, so GetWindow can find the child edit
        ' window here; that window's messages then pass through ComboBoxNativeWindow.WndProc.
        m_ChildHandle = Win32.GetWindow(Handle, Win32.WindowRelationship.CHILD)
        'Assign native window handle (picks up events to child controls)
        m_NativeWindow = New ComboBoxNativeWindow
        m_NativeWindow.AssignHandle(m_ChildHandle)

    End Sub

#End Region

#Region "Properties"

    <DefaultValue(True)> _
    Public Property SupportTouchscreenMode() As Boolean
        Get
            Return m_SupportTouchscreenMode
        End Get
        Set(ByVal ControlValue As Boolean)
            m_SupportTouchscreenMode = ControlValue
            UpdateTouchscreenMode()
        End Set
    End Property

    ''' <summary>
    ''' True only when this control allows touchscreen mode and the shared HasTouchScreen flag is
    ''' set.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property UsingTouchscreenMode() As Boolean
        Get
            If SupportTouchscreenMode = False Then
                Return (False)
            End If
            If Not HasTouchScreen Then
                Return (False)
            End If

            Return (True)
        End Get
    End Property

    ''' <summary>
    ''' The draw mode always follows UsingTouchscreenMode; the assigned Value is not stored, so
    ''' setting any mode just re-applies OwnerDrawVariable or OwnerDrawFixed.
    ''' </summary>
    Public Shadows Property DrawMode() As DrawMode
        Get
            Return (MyBase.DrawMode)
        End Get
        Set(ByVal Value As DrawMode)
            SetDrawMode()
        End Set
    End Property

    Public ReadOnly Property WantsToBeVisible() As Boolean Implements RALVONO.Common.Core.Common.IControlWantsToBeVisible.WantsToBeVisible
        Get
            Return (m_WantsToBeVisible)
        End Get
    End Property

#End Region

#Region "Has Changed Functionality"

    ''' <summary>
    ''' Follows the same rule as the check box: False when excluded from checking, otherwise the own
    ''' flag or any direct child's flag.
    ''' </summary>
    Public Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)> _
    Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInChangedChecking = Value
        End Set
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            Return m_ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            SetReadOnly(Value)
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub UpdateTouchscreenMode()
        SetDrawMode()
    End Sub

#End Region

#Region "WndProc"

    ''' <summary>
    ''' Filters messages to the combo window itself; the messages of the child edit window go
    ''' through ComboBoxNativeWindow instead.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_SHOWWINDOW As Integer = 5
        Const WM_KILLFOCUS As Integer = 8
        Const WM_PAINT As Integer = 15
        Const WM_SETFOCUS As Integer = 7
        Const WM_CTLCOLORMSGBOX As Integer = 306
        Const WM_COMMAND As Integer = 273
        Const WM_CTLCOLOREDIT As Integer = 307
        Const WM_CHAR As Integer = 258
        Const WM_TIMER As Integer = 275 ' 0x0113
        Const WM_NCHITTEST As Integer = &H84 ' Windows message for mouse
        Const WM_KEYDOWN As Integer = 256
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_LBUTTONDBLCLK As Integer = &H203
        Const WM_RBUTTONDOWN As Integer = &H204

        Dim l_bShowingWindow As Boolean
        Dim l_strCurrentText As String

        Select Case m.Msg
            ' In DropDown style the base handling of WM_SHOWWINDOW can alter the text, so the text
            ' is saved, the base handler runs, and then the text is put back with nothing
            ' selected; the message is fully handled here, so the base call at the end is skipped.
            Case WM_SHOWWINDOW
                If Not DropDownStyle = ComboBoxStyle.DropDown Then Exit Select
                If l_bShowingWindow Then Exit Sub
                l_bShowingWindow = True
                Try
                    l_strCurrentText = Text
                    MyBase.WndProc(m)
                    Text = l_strCurrentText
                    SelectionLength = 0
                Finally
                    l_bShowingWindow = False
                End Try
                Exit Sub
            ' While read-only, key presses and left or right clicks are dropped, so the list
            ' cannot be opened or changed by the user.
            Case WM_KEYDOWN
                If m_ReadOnly Then
                    Exit Sub
                End If

            Case WM_LBUTTONDOWN, WM_LBUTTONDBLCLK, WM_RBUTTONDOWN
                If m_ReadOnly Then
                    Exit Sub
                End If

            Case Else
                ' Typed characters are dropped while read-only; every other message falls through
                ' to the base handler.
                If m.Msg = WM_CHAR AndAlso m_ReadOnly Then
                    Exit Sub
                End If
        End Select

        MyBase.WndProc(m)
    End Sub

    Public Sub SetDrawMode()
        If UsingTouchscreenMode Then
            MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Else
            MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        End If
    End Sub

    ''' <summary>
    ''' Updates all three read-only mechanisms together, so that keys, mouse clicks and the edit
    ''' window's own state agree.
    ''' </summary>
    Public Sub SetReadOnly(ByVal i_Value As Boolean)
        Dim l_Value As Integer

        m_ReadOnly = i_Value

        'We use a native window to set the read-only state of the edit box, because the VB interfaces 
        'to edit boxes don't allow using the Enter key (Windows should use \r, but tends to use \n
        ' somehow, and also causes autocomplete problems in multiline mode).
        m_NativeWindow.SetReadOnly(i_Value)

        If i_Value Then
            l_Value = 1
        Else
            l_Value = 0
        End If

        ' EM_SETREADONLY takes 1 to lock the edit box and 0 to unlock it.
        Win32.SendMessage(m_ChildHandle, Win32.WindowsMessages.EM_SETREADONLY, l_Value, 0)

		' Changing BackColor or ForeColor fires the colour-changed overrides, which invalidate the
		' cached brushes so that the next DrawItem uses the new colours.
		If i_Value Then
			'The Validate method overrides m_ReadOnly state and re-enables control
			'before running SetMasterSpecificationScreen. The Validate handler could be fixed rather
			'than changing the BackColor here, but this is more proper for a Touchscreen control.
			BackColor = SystemColors.ControlLight
			ForeColor = RALVONOColours.Black
		Else
			BackColor = RALVONOColours.White
			ForeColor = RALVONOColours.Black
		End If
    End Sub

#End Region

#Region "Events & Event Handling"

    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        MyBase.OnPaint(pe)

        ' The ShowScrollBar defined in this class only returns True.
        ShowScrollBar(Handle.ToInt32, SB_VERT, False)

    End Sub

	''' <summary>
	''' Any selected-value or text change marks the control as changed, and that includes changes
	''' made from code.
	''' </summary>
	Private Sub RALVONOComboBox_SelectedValueChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged, Me.TextChanged
		'Also treating a change as raised by the TextChanged event.
		HasChanged = True
	End Sub

    ''' <summary>
    ''' Only the brushes this class creates are disposed; the SystemBrushes entries are shared
    ''' system objects and are only referenced.
    ''' </summary>
    Private Sub RequireBrushes()
        If m_BrushesValid Then Exit Sub

        ' The brushes of the previous colours are released first.
        If m_ForeColorBrush IsNot Nothing Then m_ForeColorBrush.Dispose()
        If m_BackColorBrush IsNot Nothing Then m_BackColorBrush.Dispose()
        If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        m_ForeColorBrush = New SolidBrush(ForeColor)
        m_BackColorBrush = New SolidBrush(BackColor)
        m_DisabledBackColorBrush = SystemBrushes.ControlLight

        m_HighlightBrush = SystemBrushes.Highlight
        m_HighlightTextBrush = SystemBrushes.HighlightText
        m_DisabledTextBrush = New SolidBrush(SystemColors.GrayText)

        m_BrushesValid = True
    End Sub

    ''' <summary>
    ''' Chooses the text brush from the selected and enabled states: highlight text or grey text
    ''' when selected, the fore colour or DarkGray otherwise.
    ''' </summary>
    Private Sub RALVONOComboBox_DrawItem(ByVal Sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        Dim l_StringFormat As New StringFormat
        Dim l_Brush As System.Drawing.Brush
        Dim l_ForeColor As System.Drawing.Brush
        Dim l_DrawText As String
        Dim l_Bounds As RectangleF

        RequireBrushes()

        l_Bounds = New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        If Enabled Then
            l_Brush = m_BackColorBrush
        Else
            l_Brush = m_DisabledBackColorBrush
        End If

        If CBool(e.State And DrawItemState.Selected) Then
            l_Brush = m_HighlightBrush
        End If

        If CBool(e.State And DrawItemState.Selected) Then
            If Enabled Then
                l_ForeColor = m_HighlightTextBrush
            Else
                l_ForeColor = m_DisabledTextBrush
            End If
        Else
            If Enabled Then
                l_ForeColor = m_ForeColorBrush
            Else
                l_ForeColor = Brushes.DarkGray
            End If
        End If

        e.DrawBackground()

        ' An index of -1 means there is no item to draw, for example the edit portion with nothing
        ' selected, so only the background is painted.
        If e.Index > -1 Then

            If Items(e.Index).GetType Is GetType(String) Then
                l_DrawText = CStr(Items(e.Index))
            ElseIf Items(e.Index).GetType Is GetType(DataRowView) Then
                With DirectCast(Items(e.Index), DataRowView)
                    ' For data-bound rows the text is taken from the second column (index 1) of
                    ' the DataRowView, not from DisplayMember.
                    l_DrawText = .Item(1).ToString
                End With
            Else
                l_DrawText = Items(e.Index).ToString
            End If

            l_StringFormat.LineAlignment = StringAlignment.Center

            e.Graphics.DrawString(l_DrawText, e.Font, l_ForeColor, l_Bounds, l_StringFormat)
            e.DrawFocusRectangle()
        End If
        l_StringFormat.Dispose()
    End Sub

    ''' <summary>
    ''' ItemHeight is only used in OwnerDrawVariable mode, which SetDrawMode selects exactly when
    ''' touchscreen mode is on, so every item becomes 40 pixels high.
    ''' </summary>
    Private Sub MeasureItemHandler(ByVal Sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles Me.MeasureItem
        If Not UsingTouchscreenMode Then Exit Sub

        e.ItemHeight = CInt(Constants.cvTouchScreenItemHeight)
    End Sub

    ''' <summary>
    ''' Sizes the list to show up to MaxDropDownItems rows of the touchscreen height: with Height
    ''' 30, eight maximum and five items, the total is 30 + 2 + 5 * 40 = 232, and SetWindowPos turns
    ''' that into a drop-down height of 202. An empty list still reserves one row.
    ''' </summary>
    Private Sub AdjustDropDown()
        Dim l_iMaxItemsToShow As Integer
        Dim l_ilDropDownHeight As Integer
        Dim l_ilDropDownWidth As Integer

        l_iMaxItemsToShow = Math.Min(Me.MaxDropDownItems, Items.Count)

		l_ilDropDownWidth = Me.Width

        'Need extra two pixels for border
		l_ilDropDownHeight = Me.Height + 2 + Math.Max(1, l_iMaxItemsToShow) * CInt(Constants.cvTouchScreenItemHeight)
		SetWindowPos(Handle.ToInt32, 0, 0, 0, l_ilDropDownWidth, l_ilDropDownHeight, SetWindowPosFlags.SWP_NOMOVE Or SetWindowPosFlags.SWP_NOZORDER Or SetWindowPosFlags.SWP_NOREDRAW Or SetWindowPosFlags.SWP_NOACTIVATE)
	End Sub

	''' <summary>
	''' The base call must come first; the touchscreen resize is applied afterwards.
	''' </summary>
	Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)

		'Need to call MyBase.OnDropDown otherwise listbox does not appear
		MyBase.OnDropDown(e)

		If UsingTouchscreenMode Then
			AdjustDropDown()
		End If

	End Sub

    ''' <summary>
    ''' Clears the cache so RequireBrushes rebuilds the background brush before the next item is
    ''' drawn.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)

        m_BrushesValid = False
        MyBase.OnBackColorChanged(e)

    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)

        m_BrushesValid = False
        MyBase.OnForeColorChanged(e)

    End Sub

    ''' <summary>
    ''' Re-applies the draw mode each time the control is shown, so a change to HasTouchScreen takes
    ''' effect from then on.
    ''' </summary>
    Private Sub RALVONOComboBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            'Make sure that we are correctly configured when we become visible - this is to work around
            'a .NET bug that can cause the measure item event to have no effect until called with .ItemHeight
            'set to a larger value.
            UpdateTouchscreenMode()

        End If
    End Sub
#End Region

#Region "Nested Classes"
    ''' <summary>
    ''' Filters the messages of the child edit window, whose handle the outer constructor assigns.
    ''' </summary>
    Private Class ComboBoxNativeWindow
        Inherits NativeWindow

        Private m_ReadOnly As Boolean

        Protected Overrides Sub WndProc(ByRef m As Message)
            Const WM_KEYDOWN As Integer = 256

            Select Case m.Msg
                Case WM_KEYDOWN
                    If Not m_ReadOnly Then
                        MyBase.WndProc(m)
                        Exit Sub
                    End If

                    ' While read-only, the only key press passed on is Escape, and it reaches the
                    ' base handler at the end; every other key press is dropped.
                    If Not m.WParam.ToInt32 = Keys.Escape Then
                        Exit Sub
                    End If

                Case Else
                    MyBase.WndProc(m)
                    Exit Sub
            End Select

            MyBase.WndProc(m)
        End Sub

        Public Sub SetReadOnly(ByVal i_Value As Boolean)
            m_ReadOnly = i_Value
        End Sub
    End Class
#End Region

End Class
