' Provides a Windows Forms ListView that, in Details view, paints its own rows, stretches
' proportional columns to fill its width, sorts by the clicked column and reports selection and
' change state. CreateParams adds the owner-draw style in Details view, and WndProc intercepts the
' native draw and measure messages and hands them to DrawOwnerDrawItem and MeasureItem, which
' share a lazily built font and brush set that colour changes mark stale. OnLayout and the
' ColumnWidthChanged handler post a private message back to the window, so ResizeColumns runs
' later from WndProc rather than inside those callbacks. Column clicks update the shared
' RALVONOListViewColumnSorter's column and order before calling Sort, and the sorter compares
' subitem text according to the column header's value type. Bursts of selection changes are
' collapsed into one SelectionChanged event queued with BeginInvoke.
Option Strict On
Option Explicit On

Imports RALVONO.Common.TouchscreenControls.ControlChangedManagement
Imports RALVONO.Common.Base
Imports RALVONO.Common.Core
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices

''' <summary>
''' Assumes every column is a RALVONOColumnHeader: ResizeColumns, DrawOwnerDrawItem and the sorter
''' each cast columns to that type, so a plain ColumnHeader makes them throw InvalidCastException.
''' </summary>
Public Class RALVONOListView
    Implements IControlChanged

#Region "Class Declarations"

    ''' <summary>
    ''' The list-view owner-draw style bit, OR'd into the window style by CreateParams only in
    ''' Details view; it makes the native control send the draw and measure messages that WndProc
    ''' handles.
    ''' </summary>
    Private Const LVS_OWNERDRAWFIXED As Integer = &H400

    ''' <summary>
    ''' Private message posted by OnLayout and the ColumnWidthChanged handler; WndProc answers it by
    ''' calling ResizeColumns, but only while View is Details, so in other views it goes to the base
    ''' unhandled.
    ''' </summary>
    Private Const ResizeColumnsMessage As Integer = &H400

    ''' <summary>
    ''' Raised once per burst of SelectedIndexChanged notifications, after the queued delegate runs,
    ''' rather than once per changed item.
    ''' </summary>
    Public Event SelectionChanged(ByVal Sender As Object)

    ''' <summary>
    ''' Smallest width, in pixels, ResizeColumns gives a variable column; also the weight each
    ''' column gets when all variable columns are zero wide.
    ''' </summary>
    Private Const cMINWIDTH As Integer = 3

    ''' <summary>
    ''' Sent by DrawOwnerDrawItem to read each column's width from the native control at draw time.
    ''' </summary>
    Private Const LVM_GETCOLUMNWIDTH As Integer = &H1000 + 29


    ''' <summary>
    ''' Typed wrapper over the base column collection; Item casts each entry to RALVONOColumnHeader,
    ''' so an entry of any other type throws InvalidCastException on access.
    ''' </summary>
    Public Class RALVONOColumnHeaderCollection
        Inherits System.Windows.Forms.ListView.ColumnHeaderCollection

        Public Sub New(ByVal owner As System.Windows.Forms.ListView)
            MyBase.New(owner)
        End Sub

        Public Overloads Function Add(ByVal Value As RALVONOColumnHeader) As Integer
            Return MyBase.Add(Value)
        End Function

        Private Overloads Function Add(ByVal i_Text As String, ByVal i_Width As Integer, ByVal i_TextAlign As HorizontalAlignment) As System.Windows.Forms.ColumnHeader
            Return MyBase.Add(i_Text, i_Width, i_TextAlign)
        End Function

        Private Overloads Function Add(ByVal i_Value As System.Windows.Forms.ColumnHeader) As Integer
            MyBase.Add(i_Value)
        End Function

        Public Overloads Sub AddRange(ByVal values() As RALVONOColumnHeader)
            MyBase.AddRange(values)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As RALVONOColumnHeader
            Get
                Return CType(MyBase.Item(Index), RALVONOColumnHeader)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Limits the designer's Add button to RALVONOColumnHeader, so the casts elsewhere hold.
    ''' </summary>
    Public Class RALVONOCollectionEditor
        Inherits CollectionEditor

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        Protected Overrides Function CreateNewItemTypes() As System.Type()
            Dim types(0) As Type
            types(0) = GetType(RALVONOColumnHeader)
            Return types
        End Function

    End Class

#Region "Owner Drawing of Listview"

    ''' <summary>
    ''' Managed copy of the structure the draw message's LParam points to; field order and types
    ''' must match the native layout exactly, because WndProc copies it with GetLParam.
    ''' </summary>
    Private Structure DrawItemStruct
        Public CtlType As Integer
        Public CtlID As Integer
        Public ItemID As Integer
        Public ItemAction As Integer
        Public ItemState As Integer
        Public hWndItem As IntPtr
        Public hDC As IntPtr
        ''' <summary>
        ''' Item rectangle in device-context coordinates; DrawOwnerDrawItem turns it into a
        ''' Rectangle, e.g. Left 0, Right 300 gives width 300.
        ''' </summary>
        Public RcItem As Rect
        Public ItemData As IntPtr
    End Structure

    Private Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Layout of the measure message's structure; WndProc copies it out, MeasureItem sets
    ''' ItemHeight, and WndProc writes it back to the same pointer.
    ''' </summary>
    Private Structure MeasureItemStruct
        Public CtlType As Integer
        Public CtlID As Integer
        Public ItemID As Integer
        Public ItemWidth As Integer
        Public ItemHeight As Integer
        Public ItemData As IntPtr
    End Structure

#End Region

#End Region

#Region "Class Member Declarations"

    ''' <summary>
    ''' Stored by the HasChanged setter; the getter never returns it directly but passes it, with
    ''' m_IncludeInChangedChecking, to CalculateHasChanged.
    ''' </summary>
    Private m_HasChanged As Boolean = False
    ''' <summary>
    ''' True from the first SelectedIndexChanged until the queued RaiseSelectionChangedEvent runs;
    ''' while set, further notifications queue nothing.
    ''' </summary>
    Private m_SelectionChanged As Boolean

    Private m_IncludeInChangedChecking As Boolean = True

    ''' <summary>
    ''' Only stored and returned through LastSelectedIndex; no code in this class sets it from the
    ''' selection.
    ''' </summary>
    Private m_LastSelectedIndex As Integer

    ''' <summary>
    ''' One sorter for the control's life: UseRALVONOCustomSorting installs or removes it as
    ''' ListViewItemSorter, and the column click handler changes its column and order, so its state
    ''' survives switching sorting off and on.
    ''' </summary>
    Private m_ColumnSorter As RALVONOListViewColumnSorter = New RALVONOListViewColumnSorter

    ' Is a flag indicating whether the RALVONO custom sorter has been installed on the Listview object.
    Private m_UseRALVONOCustomSorting As Boolean = False

    Private m_ColumnHeaders As RALVONOColumnHeaderCollection


    Private m_ClientWidth As Integer = -1

    Private m_SupportTouchscreenMode As Boolean = True

    Private m_UseAlternatingBackgroundColor As Boolean = False
    Private m_AlternateBackgroundColor As Color = RALVONOColours.LightBlue

    ''' <summary>
    ''' With m_PrevWidth and m_PrevHeight, lets OnLayout post a resize only on the first layout
    ''' after the handle exists or when the size differs from the last posted size.
    ''' </summary>
    Private m_FirstLayout As Boolean = True
    Private m_PrevWidth As Integer = 0
    Private m_PrevHeight As Integer = 0

    ''' <summary>
    ''' Only RequireFont sets it and nothing clears it, so the drawing font and the enlarged control
    ''' font are captured on the first draw or measure and kept afterwards.
    ''' </summary>
    Private m_FontValid As Boolean = False
    ''' <summary>
    ''' Cleared by BackColor, ForeColor and AlternateBackgroundColor changes so RequireBrushes
    ''' rebuilds the brushes before the next row is drawn.
    ''' </summary>
    Private m_BrushesValid As Boolean = False

    Private m_ForeColorBrush As Brush
    Private m_BackColorBrush As Brush
    ''' <summary>
    ''' This and m_HighlightTextBrush hold shared system brushes, which is why RequireBrushes
    ''' reassigns them without disposing them.
    ''' </summary>
    Private m_HighlightBrush As Brush
    Private m_HighlightTextBrush As Brush
    Private m_DisabledTextBrush As Brush
    Private m_AlternateBackgroundBrush As Brush

    ''' <summary>
    ''' Text font for DrawOwnerDrawItem: a copy at the original size, taken before RequireFont
    ''' enlarges the control's own Font.
    ''' </summary>
    Private m_Font As Font

    ''' <summary>
    ''' Shared by every instance; UsingTouchscreenMode is True only when this and
    ''' SupportTouchscreenMode are both True, and MeasureItem then uses the taller touchscreen row
    ''' height.
    ''' </summary>
    Public Shared HasTouchScreen As Boolean

#End Region

#Region "Constructors / Destructors"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Created after InitializeComponent; Columns returns the base collection, not this
        ' wrapper.
        m_ColumnHeaders = New RALVONOColumnHeaderCollection(Me)

        'Add any initialization after the InitializeComponent() call
        DoubleBuffered = True
    End Sub


    ''' <summary>
    ''' Setting View calls UpdateStyles so the window styles are reapplied from CreateParams, which
    ''' adds or drops the owner-draw style for Details view.
    ''' </summary>
    Public Overloads Property View() As System.Windows.Forms.View
        Get
            Return MyBase.View
        End Get
        Set(ByVal Value As System.Windows.Forms.View)
            MyBase.View = Value

            Me.UpdateStyles()

        End Set
    End Property

#End Region

#Region "Class Property Procedures"

    ''' <summary>
    ''' The getter delegates to CalculateHasChanged with this control, the include flag and the
    ''' stored flag; the setter only stores the flag.
    ''' </summary>
    Public Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            Return CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    <DefaultValue(CType(True, Boolean))> _
    Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return Me.m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IncludeInChangedChecking = Value
        End Set
    End Property

    <DefaultValue(CType(True, Boolean))> _
    Public Property SupportTouchscreenMode() As Boolean
        Get
            Return m_SupportTouchscreenMode
        End Get
        Set(ByVal Value As Boolean)
            m_SupportTouchscreenMode = Value
            UpdateTouchscreenMode()
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property UsingTouchscreenMode() As Boolean
        Get
            If (m_SupportTouchscreenMode = False) OrElse (HasTouchScreen = False) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    <DefaultValue(CType(False, Boolean))> _
    Public Property UseRALVONOCustomSorting() As Boolean
        Get
            Return m_UseRALVONOCustomSorting
        End Get
        Set(ByVal Value As Boolean)
            m_UseRALVONOCustomSorting = Value
            If Value Then
                MyBase.ListViewItemSorter = m_ColumnSorter
            Else
                ' Switching off also sets the order to None, so the sorter's Compare returns 0 for
                ' every pair until a column click sets an order again; the sort column index is
                ' kept.
                m_ColumnSorter.SortOrder = SortOrder.None

                MyBase.ListViewItemSorter = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Routes design-time editing to RALVONOCollectionEditor; the getter returns the base
    ''' collection, not the typed wrapper.
    ''' </summary>
    <Editor(GetType(RALVONOCollectionEditor), GetType(UITypeEditor))> _
    Public Overloads ReadOnly Property Columns() As System.Windows.Forms.ListView.ColumnHeaderCollection
        Get
            Return MyBase.Columns
        End Get
    End Property

    Public Property LastSelectedIndex() As Integer
        Get
            Return Me.m_LastSelectedIndex
        End Get
        Set(ByVal Value As Integer)
            Me.m_LastSelectedIndex = Value
        End Set
    End Property

#End Region

#Region "Class Procedures"

    Public Sub UpdateTouchscreenMode()

    End Sub

    ''' <summary>
    ''' Index -1 makes Compare report every pair equal, and the next column click counts as a new
    ''' column and sorts it ascending; nothing is re-sorted here.
    ''' </summary>
    Public Sub ResetSortColumn()

        If m_ColumnSorter Is Nothing Then
            Exit Sub
        End If

        m_ColumnSorter.SortColumnIndex = -1
        m_ColumnSorter.SortOrder = SortOrder.Ascending
    End Sub

    ''' <summary>
    ''' Each change of Selected can raise SelectedIndexChanged; the handler below queues only one
    ''' SelectionChanged for the whole loop.
    ''' </summary>
    Public Sub SelectAll()
        Dim anItem As ListViewItem
        For Each anItem In Items
            anItem.Selected = True
        Next
    End Sub


    Public Sub ClearSelection()
        Dim anItem As ListViewItem
        For Each anItem In Items
            anItem.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one item is selected and its Tag is set; a Tag that is not a
    ''' Guid makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Function GetSelectedItemID() As Guid
        Dim oTag As Object
        If SelectedIndices.Count <> 1 Then Return Nothing

        oTag = Me.SelectedItems(0).Tag
        If oTag Is Nothing Then Return Nothing

        Return DirectCast(oTag, Guid)

    End Function
    ''' <summary>
    ''' The array is sized to the selection count, so with nothing selected the upper bound is -1
    ''' and an empty array is returned; IDs follow SelectedItems order.
    ''' </summary>
    Public Function GetSelectedItemIDs() As Guid()
        Dim anItemID(Me.SelectedIndices.Count - 1) As Guid
        Dim iIndex As Integer
        For iIndex = 0 To Me.SelectedIndices.Count - 1
            Dim oTag As Object = Me.SelectedItems(iIndex).Tag
            anItemID(iIndex) = CType(oTag, Guid)
        Next
        Return anItemID

    End Function
    ''' <summary>
    ''' Linear scan that selects only the first item whose Tag equals i_ID and stops; other selected
    ''' items stay selected, and with no match nothing changes.
    ''' </summary>
    Public Sub SelectItemByID(ByVal i_ID As Guid)
        Dim iIndex As Integer
        Dim idThisItem As Guid
        For iIndex = 0 To Me.Items.Count - 1
            Dim anItem As ListViewItem = Me.Items(iIndex)
            Dim oTag As Object = anItem.Tag
            idThisItem = CType(oTag, Guid)
            If idThisItem = i_ID Then
                anItem.Selected = True
                Return
            End If
        Next


    End Sub

    ''' <summary>
    ''' Same scan as SelectItemByID, but the matched item also receives focus.
    ''' </summary>
    Public Sub SelectAndFocusItemByID(ByVal i_ID As Guid)
        Dim iIndex As Integer
        Dim idThisItem As Guid
        For iIndex = 0 To Me.Items.Count - 1
            Dim anItem As ListViewItem = Me.Items(iIndex)
            Dim oTag As Object = anItem.Tag
            idThisItem = CType(oTag, Guid)
            If idThisItem = i_ID Then
                anItem.Selected = True
                anItem.Focused = True
                Return
            End If
        Next


    End Sub
    ''' <summary>
    ''' Adds to the current selection: nothing is deselected first, and IDs with no matching item
    ''' are ignored.
    ''' </summary>
    Public Sub SelectItemsByIDs(ByVal i_IDs() As Guid)
        Dim id As Guid
        For Each id In i_IDs
            SelectItemByID(id)
        Next

    End Sub
    ''' <summary>
    ''' Scrolls only when exactly one item is selected; with none or several it does nothing.
    ''' </summary>
    Public Sub EnsureSelectedItemIsVisible()
        If (Me.SelectedIndices.Count <> 1) Then Return
        EnsureVisible(SelectedIndices(0))
    End Sub

    ''' <summary>
    ''' Makes all columns fill the client width: fixed columns keep their width, and the remaining
    ''' space is split among the variable columns in proportion to their current widths, with the
    ''' last variable column taking the remainder.
    ''' </summary>
    Public Sub ResizeColumns()
        Dim ralvonoColumn As RALVONOColumnHeader

        Dim aVariableColIndex() As Integer

        ' Starts from the client width minus 2 pixels; the first pass then subtracts every fixed
        ' column from it.
        Dim iAreaAvailable As Integer = ClientRectangle.Width
        Dim iSumVariableColWidths As Integer = 0
        Dim iNumVariableCols As Integer = 0

        ' pool of variable width columns
        iAreaAvailable -= 2

        ' first pass, get the set of variable width columns, and take away the fixed width columns
        ' from the available space.
        ' while we're at it, sum the widths of all the variable width columns (to get the "width pool")

        Dim aFactors(Columns.Count - 1) As Single
        Dim aWidths(Columns.Count - 1) As Integer
        ReDim aVariableColIndex(Columns.Count - 1)

        Dim cur_col As Integer
        Dim iLoopCount As Integer

        Dim iWidthsAssigned As Integer = 0
        ' Each column is cast to RALVONOColumnHeader to read its WidthBehaviour; any column not of
        ' that type throws here.
        For iLoopCount = 0 To Columns.Count - 1
            ralvonoColumn = CType(Columns(iLoopCount), RALVONOColumnHeader)
            If ralvonoColumn.WidthBehaviour = RALVONOColumnHeader.enmRALVONOListViewColumnWidthBehaviour.cwbFixed Then
                ' careful here - we're modifying the variable defining the available space
                iAreaAvailable -= ralvonoColumn.Width
            Else
                iSumVariableColWidths += ralvonoColumn.Width
                ' The ratio uses the width clamped up to cMINWIDTH, while the sum above uses the
                ' raw width.
                aWidths(iNumVariableCols) = System.Math.Max(ralvonoColumn.Width, cMINWIDTH)
                ' Maps the position among variable columns back to the real column index for the
                ' writes below.
                aVariableColIndex(iNumVariableCols) = iLoopCount
                iNumVariableCols += 1
            End If
        Next

        ' Variable columns that are all zero wide share the space equally.
        If iSumVariableColWidths = 0 Then iSumVariableColWidths = cMINWIDTH * iNumVariableCols

        ' if we have less space available than the minimum that we want to allocate ourselves, give it 
        ' fix 2010-003-004, 2010-003-005
        If iAreaAvailable <= cMINWIDTH * iNumVariableCols Then
            ' Too little room for the minimum: every variable column is set to cMINWIDTH, e.g. two
            ' variable columns and 6 pixels available give 3 each, and fixed columns may then
            ' overflow the client width.
            For iLoopCount = 0 To iNumVariableCols - 1
                cur_col = aVariableColIndex(iLoopCount)
                If Columns.Item(cur_col).Width <> cMINWIDTH Then
                    Columns.Item(cur_col).Width = cMINWIDTH
                End If
            Next
        Else
            ' evaluate the ratios and set the sizes
            For iLoopCount = 0 To iNumVariableCols - 1
                ' Example: client width 402 gives 400, a fixed column of 100 leaves 300, and
                ' variable widths 50 and 150 (sum 200) give the first column 0.25 × 300 = 75.
                If iLoopCount < iNumVariableCols - 1 Then
                    aFactors(iLoopCount) = CSng(aWidths(iLoopCount)) / CSng(iSumVariableColWidths)
                    aWidths(iLoopCount) = System.Math.Max(CInt(aFactors(iLoopCount) * iAreaAvailable), cMINWIDTH)
                    ' need to be careful here - there might be rounding errors, so we'll fix those
                    ' in the last column
                    iWidthsAssigned = iWidthsAssigned + aWidths(iLoopCount)
                Else
                    ' Continuing the example, the last column gets 300 − 75 = 225, so any rounding
                    ' in the earlier columns ends up here and the total matches the available
                    ' space.
                    aWidths(iLoopCount) = System.Math.Max(iAreaAvailable - iWidthsAssigned, cMINWIDTH)
                End If

            Next

            ' do the drawing
            For iLoopCount = 0 To iNumVariableCols - 1
                cur_col = aVariableColIndex(iLoopCount)
                ' Because the ColumnWidthChanged handler posts another resize, a width is written
                ' only when it differs; a pass that finds every width already right sets nothing.
                If Columns.Item(cur_col).Width <> aWidths(iLoopCount) Then
                    Columns.Item(cur_col).Width = aWidths(iLoopCount)
                End If
            Next
        End If


    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)

        MyBase.OnLayout(levent)

        ' Only the first layout or a real size change posts a resize; otherwise every layout
        ' pass would queue another one. It waits until the window exists.
        If IsHandleCreated AndAlso (m_FirstLayout Or (Not (Me.Width = m_PrevWidth)) Or (Not (Me.Height = m_PrevHeight))) Then

            m_FirstLayout = False
            m_PrevWidth = Me.Width
            m_PrevHeight = Me.Height

            ' Posted instead of calling ResizeColumns directly, so the resize runs after this
            ' layout pass returns.
            Win32.PostMessage(Me.Handle, ResizeColumnsMessage, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' When custom sorting is off or the list is empty, only the wait cursor is shown and restored;
    ''' nothing is sorted.
    ''' </summary>
    Private Sub RALVONOListView_ColumnClick(ByVal Sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Me.ColumnClick

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            ' use RALVONO code
            If m_UseRALVONOCustomSorting AndAlso Items.Count > 0 Then


                ' Same column: Ascending becomes Descending, and any other order, including None,
                ' becomes Ascending.
                If e.Column = m_ColumnSorter.SortColumnIndex Then

                    ' Reverse the current sort direction for this column.
                    If m_ColumnSorter.SortOrder = SortOrder.Ascending Then
                        m_ColumnSorter.SortOrder = SortOrder.Descending
                    Else
                        m_ColumnSorter.SortOrder = SortOrder.Ascending
                    End If
                Else
                    ' Set the column number that is to be sorted; default to ascending.
                    m_ColumnSorter.SortColumnIndex = e.Column
                    m_ColumnSorter.SortOrder = SortOrder.Ascending
                End If

                ' Sort uses the ListViewItemSorter installed by UseRALVONOCustomSorting.
                Sort()

            End If


        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Read when the handle is created and when UpdateStyles runs; the owner-draw style is added
    ''' only in Details view, so other views draw natively.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim aCreateParams As CreateParams = MyBase.CreateParams

            If View = View.Details Then
                aCreateParams.Style = aCreateParams.Style Or LVS_OWNERDRAWFIXED
            End If

            Return aCreateParams

        End Get

    End Property

    ''' <summary>
    ''' On first use keeps m_Font at the current size for drawing, then at run time replaces the
    ''' control's Font with one 0.5 larger (8.25 becomes 8.75), which MeasureItem uses for row
    ''' height.
    ''' </summary>
    Private Sub RequireFont()
        If m_FontValid Then Exit Sub

        Dim fontSize As Single = Font.Size
        m_Font = New Font(Font.FontFamily, fontSize)

        ' increase font size slightly when not in design mode
        If Not DesignMode Then
            Font = New Font(Font.FontFamily, fontSize + 0.5F)
        End If
        m_FontValid = True
    End Sub

    ''' <summary>
    ''' Rebuilds the cached brushes from the current colours whenever m_BrushesValid is False;
    ''' DrawOwnerDrawItem calls it before every row, so colour changes take effect on the next
    ''' paint.
    ''' </summary>
    Private Sub RequireBrushes()
        If m_BrushesValid Then Exit Sub

        ' The brushes of the previous colours are released first.
        If m_ForeColorBrush IsNot Nothing Then m_ForeColorBrush.Dispose()
        If m_BackColorBrush IsNot Nothing Then m_BackColorBrush.Dispose()
        If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        If m_AlternateBackgroundBrush IsNot Nothing Then m_AlternateBackgroundBrush.Dispose()
        m_ForeColorBrush = New SolidBrush(ForeColor)
        m_BackColorBrush = New SolidBrush(BackColor)
        m_HighlightBrush = SystemBrushes.Highlight
        m_HighlightTextBrush = SystemBrushes.HighlightText
        m_DisabledTextBrush = New SolidBrush(SystemColors.GrayText)
        m_AlternateBackgroundBrush = New SolidBrush(AlternateBackgroundColor)

        m_BrushesValid = True
    End Sub

    ''' <summary>
    ''' Paints one Details row from the native draw data: fills the row background, then draws each
    ''' column's subitem text left to right in m_Font, vertically centred and trimmed with an
    ''' ellipsis.
    ''' </summary>
    Private Sub DrawOwnerDrawItem(ByVal DrawItemStruct As DrawItemStruct)
        Dim theGraphics As Graphics

        RequireFont()
        RequireBrushes()

        ' The Graphics wraps the device context from the message and is disposed in Finally even
        ' if drawing throws.
        theGraphics = Graphics.FromHdc(DrawItemStruct.hDC)

        Try
            Dim itemBounds As New Rectangle(DrawItemStruct.RcItem.Left, DrawItemStruct.RcItem.Top, DrawItemStruct.RcItem.Right - DrawItemStruct.RcItem.Left, DrawItemStruct.RcItem.Bottom - DrawItemStruct.RcItem.Top)

            Dim itemIndex As Integer = DrawItemStruct.ItemID
            ' The native item ID is used directly as the index into Items.
            Dim item As ListViewItem = Me.Items(itemIndex)

            Dim backgroundBrush As Brush
            ' Odd rows (IDs 1, 3, 5 and so on) use the alternate colour when it is enabled; a
            ' selected row is highlighted instead, whatever its index.
            If UseAlternatingBackgroundColor And ((itemIndex And 1) <> 0) Then
                backgroundBrush = m_AlternateBackgroundBrush
            Else
                backgroundBrush = m_BackColorBrush
            End If

            If item.Selected Then backgroundBrush = m_HighlightBrush

            ' Selected rows use the highlight text colour and other rows the fore colour, but
            ' every row is grey while the control is disabled.
            Dim textBrush As Brush
            If item.Selected Then
                If Enabled Then
                    textBrush = m_HighlightTextBrush
                Else
                    textBrush = m_DisabledTextBrush
                End If
            Else
                If Enabled Then
                    textBrush = m_ForeColorBrush
                Else
                    textBrush = m_DisabledTextBrush
                End If
            End If

            theGraphics.FillRectangle(backgroundBrush, itemBounds)

            Dim aFormat As New StringFormat()
            aFormat.LineAlignment = StringAlignment.Center
            aFormat.Trimming = StringTrimming.EllipsisCharacter
            aFormat.FormatFlags = StringFormatFlags.LineLimit

            Dim columnIndex As Integer
            Dim x As Integer = itemBounds.Left
            Dim textBounds As New RectangleF(0, itemBounds.Top, 0, itemBounds.Bottom - itemBounds.Top)

            For columnIndex = 0 To Me.Columns.Count - 1
                ' Columns are placed in index order from the row's left edge using the native
                ' widths; zero-width columns are skipped and add nothing to x.
                Dim iWidth As Integer = Win32.SendMessage(Me.Handle, LVM_GETCOLUMNWIDTH, columnIndex, 0)

                If iWidth <> 0 Then
                    textBounds.X = x
                    textBounds.Width = iWidth

                    Dim column As RALVONOColumnHeader = CType(Me.Columns(columnIndex), RALVONOColumnHeader)

                    ' Maps the header's TextAlign to the StringFormat alignment; any other value
                    ' throws.
                    Select Case column.TextAlign
                        Case HorizontalAlignment.Left : aFormat.Alignment = StringAlignment.Near
                        Case HorizontalAlignment.Center : aFormat.Alignment = StringAlignment.Center
                        Case HorizontalAlignment.Right : aFormat.Alignment = StringAlignment.Far
                        Case Else
                            Throw New System.ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "TextAlign", ""))
                    End Select

                    Dim sText As String
                    ' Items with fewer subitems than columns show empty text in the extra columns.
                    If columnIndex < item.SubItems.Count Then
                        sText = item.SubItems(columnIndex).Text
                    Else
                        sText = ""
                    End If

                    theGraphics.DrawString(sText, m_Font, textBrush, textBounds, aFormat)
                    x += iWidth
                End If
            Next
            aFormat.Dispose()

        Finally
            theGraphics.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' RequireFont runs first so Font is already enlarged; real items (ItemID 0 or more) get
    ''' 40-pixel rows in touchscreen mode, otherwise rows are the Font's Height.
    ''' </summary>
    Private Sub MeasureItem(ByRef MeasureItemStruct As MeasureItemStruct)
        RequireFont()
        If UsingTouchscreenMode AndAlso MeasureItemStruct.ItemID >= 0 Then
            MeasureItemStruct.ItemHeight = 40
        Else
            MeasureItemStruct.ItemHeight = Font.Height
        End If
    End Sub

    Public Property UseAlternatingBackgroundColor() As Boolean
        Get
            Return m_UseAlternatingBackgroundColor
        End Get
        Set(ByVal Value As Boolean)
            m_UseAlternatingBackgroundColor = Value
        End Set
    End Property

    Public Property AlternateBackgroundColor() As Color
        Get
            Return m_AlternateBackgroundColor
        End Get
        Set(ByVal Value As Color)
            m_AlternateBackgroundColor = Value
            m_BrushesValid = False
        End Set
    End Property

    ''' <summary>
    ''' The brushes are marked stale before the base raises BackColorChanged, so any repaint it
    ''' triggers rebuilds them.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        m_BrushesValid = False
        MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
        m_BrushesValid = False
        MyBase.OnForeColorChanged(e)
    End Sub

    ''' <summary>
    ''' Only in Details view, three messages are answered here with result 1 and never reach the
    ''' base: the draw message, the measure message and ResizeColumnsMessage; all other messages,
    ''' and every message in other views, go to the base.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim aDrawItemStruct As DrawItemStruct
        Dim aMeasureItemStruct As MeasureItemStruct

        If (View = View.Details) Then
            If m.Msg = &H202B Then
                aDrawItemStruct = CType(m.GetLParam(GetType(DrawItemStruct)), DrawItemStruct)
                DrawOwnerDrawItem(aDrawItemStruct)
                m.Result = New IntPtr(1)
                Return

            ElseIf m.Msg = &H202C Then
                aMeasureItemStruct = CType(m.GetLParam(GetType(MeasureItemStruct)), MeasureItemStruct)
                MeasureItem(aMeasureItemStruct)
                ' GetLParam returned a copy, so the new height reaches the native control only
                ' through this write back to the same pointer.
                Marshal.StructureToPtr(aMeasureItemStruct, m.LParam, False)
                m.Result = New IntPtr(1)
                Return

            ElseIf m.Msg = ResizeColumnsMessage Then
                ResizeColumns()
                m.Result = New IntPtr(1)
                Return
            End If
        End If
        MyBase.WndProc(m)
    End Sub

    Private Delegate Sub ListViewSelectionChangedDelegate()

    Private Sub RaiseSelectionChangedEvent()
        ' The flag is cleared before raising, so a handler that changes the selection queues a
        ' fresh event instead of being ignored.
        m_SelectionChanged = False

        RaiseEvent SelectionChanged(Me)
    End Sub

    Private Sub RALVONOListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SelectedIndexChanged
        ' This code has been taken from ListBox.SelectedIndexChanged.
        ' It avoids multiple events being generated which could have a significant 
        ' impact on performance.


        If m_SelectionChanged = True Then Exit Sub

        m_SelectionChanged = True

        Dim theDelegate As New ListViewSelectionChangedDelegate(AddressOf RaiseSelectionChangedEvent)
        ' BeginInvoke posts the call to the control's message queue, so SelectionChanged fires
        ' after the current run of selection changes ends.
        BeginInvoke(theDelegate)

    End Sub

    Private Sub RALVONOListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Ctrl + A Enables selecting ALL.  This is needed to replace the explorer environment with our
        ' own ListView control.

        If e.KeyCode = Keys.A And e.Control = True And e.Alt = False And e.Shift = False Then
            SelectAll()
        End If

        ' Ctrl+D, without Alt or Shift, clears every item's selection.
        If e.KeyCode = Keys.D And e.Control = True And e.Alt = False And e.Shift = False Then
            ClearSelection()
        End If
    End Sub

    Private Sub RALVONOListView_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles Me.ColumnWidthChanged

        ' This gets posted in case the ListView state is changed during a Paint event.
        ' (Dangerous in .NET to call things like Invalidate during OnPaint).  However, posting
        ' is fine in most cases.
        Win32.PostMessage(Me.Handle, ResizeColumnsMessage, 0, 0)
    End Sub

    Private Sub RALVONOListView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Visible Then
            UpdateTouchscreenMode()
        End If
    End Sub

#End Region

End Class


#Region "Class RALVONOListViewColumnSorter"
''' <summary>
''' Compares two ListViewItems by the text in one subitem, choosing date, numeric, string or
''' file-size comparison from the column header's ValueType, and then applies SortOrder.
''' </summary>
Public Class RALVONOListViewColumnSorter
    Implements System.Collections.IComparer

    ''' <summary>
    ''' -1 means no sort column; Compare then reports every pair equal.
    ''' </summary>
    Private m_SortColumnIndex As Integer

    ' The order of sorting to use
    ' (Ascending or Descending)

    Private m_SortOrder As SortOrder

    Public Property SortColumnIndex() As Integer
        Get
            Return Me.m_SortColumnIndex
        End Get
        Set(ByVal Value As Integer)
            m_SortColumnIndex = Value
        End Set
    End Property

    Public Property SortOrder() As SortOrder
        Get
            Return Me.m_SortOrder
        End Get
        Set(ByVal Value As SortOrder)
            Me.m_SortOrder = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Initialize the column to '-1'.
        SortColumnIndex = -1

        ' Initialize the sort order to 'none'.
        SortOrder = SortOrder.None
    End Sub

    ' This method is inherited from the IComparer interface.  It compares the two objects passed
    ' according to the value type of the sort column.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' Returns before any cast or column lookup, so the -1 state works even before any column
        ' is chosen.
        If SortColumnIndex = -1 Then
            Return 0
        End If

        Dim lReturnVal As Integer
        Dim selHdr As RALVONOColumnHeader


        ' Cast the objects to be compared to ListViewItem objects
        Dim listviewX As ListViewItem = CType(x, ListViewItem)
        Dim listviewY As ListViewItem = CType(y, ListViewItem)

        Dim iColType As Types.enmColType

        ' An item with fewer subitems than the sort column has empty text there, as it is drawn.
        Dim textX As String = ""
        Dim textY As String = ""
        If SortColumnIndex < listviewX.SubItems.Count Then textX = listviewX.SubItems(SortColumnIndex).Text
        If SortColumnIndex < listviewY.SubItems.Count Then textY = listviewY.SubItems(SortColumnIndex).Text

        ' Compare the two items according to the col and colType info

        selHdr = CType(listviewX.ListView.Columns(SortColumnIndex), RALVONOColumnHeader)

        ' The header is taken from x's owning ListView, so both items must already belong to a
        ' list.
        iColType = DetermineColumnType(selHdr)

        If iColType = Types.enmColType.ctDate Then

            Dim dtA As Date
            Dim dtB As Date
            Try
                ' Empty text becomes Date.MinValue and sorts first ascending; if either text is
                ' not a date, the Catch falls back to string comparison for this pair.
                dtA = TextToDate(textX)
                dtB = TextToDate(textY)

                lReturnVal = Date.Compare(dtA, dtB)
            Catch
                lReturnVal = String.Compare(textX, _
                    textY)


            End Try

        ElseIf iColType = Types.enmColType.ctNumeric Then

            ' Val reads the leading number and stops at the first character it cannot use, so "12
            ' items" gives 12, text with no leading number gives 0, and "9" sorts before "10".
            Dim iX As Double = Val(textX)
            Dim iY As Double = Val(textY)

            ' fix 2011-022-019 - sort by number rather than as string
            lReturnVal = iX.CompareTo(iY)

        ElseIf iColType = Types.enmColType.ctString Then

            lReturnVal = String.Compare(textX, _
                textY)
        ElseIf iColType = Types.enmColType.ctFormattedFileSize Then
            ' Sizes are compared as the Long values the shared helper returns for the display
            ' text.
            Dim SizeX As Long = Core.Common.DisplayStringToFileSize(textX)
            Dim SizeY As Long = Core.Common.DisplayStringToFileSize(textY)

            lReturnVal = SizeX.CompareTo(SizeY)

        ElseIf iColType = Types.enmColType.ctOther Then

            lReturnVal = String.Compare(textX, _
                textY)

        Else
            Throw New System.ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "Column sorter", ""))
        End If

        ' Calculate correct return value based on object comparison
        If Me.m_SortOrder = SortOrder.Ascending Then
            ' Ascending sort is selected, return typical result of compare operation
            Return lReturnVal
        ElseIf Me.m_SortOrder = SortOrder.Descending Then
            ' Descending sort is selected, return negative result of compare operation
            lReturnVal *= -1
            Return lReturnVal
        End If

        ' Any other order, such as None, treats every pair as equal.
        Return 0
    End Function

    ''' <summary>
    ''' Nothing and empty text map to Date.MinValue; other text goes to Convert.ToDateTime, which
    ''' uses the current culture and throws if the text is not a date.
    ''' </summary>
    Private Function TextToDate(ByVal sDate As String) As Date

        If sDate Is Nothing Then
            Return Date.MinValue
        End If
        If sDate = String.Empty Then
            Return Date.MinValue
        End If

        Return Convert.ToDateTime(sDate)

    End Function

    ''' <summary>
    ''' Maps the header's value type to a comparison kind; any value type without a case here
    ''' throws, so a new value type needs one added.
    ''' </summary>
    Private Function DetermineColumnType(ByVal i_Column As RALVONOColumnHeader) As Types.enmColType
        Select Case i_Column.ValueType
            Case RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtDate
                Return Types.enmColType.ctDate
            Case RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtNumber
                Return Types.enmColType.ctNumeric
            Case RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtString
                Return Types.enmColType.ctString
            Case RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtFormattedFileSize
                Return Types.enmColType.ctFormattedFileSize
            Case Else
                Throw New System.ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "ListView column type", ""))
        End Select
    End Function

End Class
#End Region
