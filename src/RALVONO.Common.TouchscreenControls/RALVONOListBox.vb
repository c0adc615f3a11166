' A list box that uses 40-pixel rows in touchscreen mode and font-height rows otherwise, and draws
' its own items with cached brushes. Touchscreen mode applies only when the instance's
' SupportTouchscreenMode and the shared HasTouchScreen are both True. SetItemHeight reapplies the
' row height whenever that setting or ItemHeight is set and whenever the box becomes visible. Any
' selection change sets the changed flag reported through ControlChangedManagement.
Imports System.ComponentModel

Public Class RALVONOListBox
    Implements IControlChanged

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


    End Sub

    Private m_SupportTouchscreenMode As Boolean = True

    <DefaultValue(True)> Public Property SupportTouchscreenMode() As Boolean
        Get
            Return m_SupportTouchscreenMode
        End Get
        Set(ByVal Value As Boolean)
            m_SupportTouchscreenMode = Value
            ' The new setting takes effect on the row height at once.
            UpdateTouchscreenMode()
        End Set
    End Property

    ''' <summary>
    ''' Shared by every instance; changing it does not resize existing boxes until
    ''' UpdateTouchscreenMode runs or a box becomes visible again.
    ''' </summary>
    Public Shared HasTouchScreen As Boolean

    <Browsable(False)> Public ReadOnly Property UsingTouchscreenMode() As Boolean
        Get
            Return SupportTouchscreenMode AndAlso HasTouchScreen
        End Get
    End Property

#Region "Control Has Changed Code"

    Dim m_HasChanged As Boolean = False

    Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    Dim m_IncludeInChangedChecking As Boolean = True

    <DefaultValue(True)> Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInChangedChecking = Value
        End Set
    End Property

#End Region

#Region "Common Properties"

    ''' <summary>
    ''' SetItemHeight overwrites whatever was assigned with either 40 or the font height, so a value
    ''' set here never stays.
    ''' </summary>
    <Browsable(False)> Public Overrides Property ItemHeight() As Integer
        Get
            Return MyBase.ItemHeight
        End Get
        Set(ByVal Value As Integer)
            MyBase.ItemHeight = Value
            SetItemHeight()
        End Set
    End Property

    Public Sub UpdateTouchscreenMode()
        SetItemHeight()
    End Sub

    Private Sub SetItemHeight()
        If UsingTouchscreenMode Then
            MyBase.ItemHeight = 40
        Else
            ' For example, a font whose Height is 13 gives 13-pixel rows outside touchscreen mode,
            ' against 40 inside it.
            MyBase.ItemHeight = Me.Font.Height
        End If
    End Sub

#End Region

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub

    Private Sub RALVONOListBox_SelectedValueChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged
        ' Every selection change, including one made from code, marks the box as changed.
        HasChanged = True
    End Sub

#Region "Dropdown scrolling colour code"

    Private m_BrushesValid As Boolean = False
    Dim m_ForeColorBrush As Brush
    Dim m_HighlightTextBrush As Brush
    Dim m_DisabledTextBrush As Brush

    ''' <summary>
    ''' Built on first draw, and again after a ForeColor change. The highlight brush is a shared
    ''' system brush and must not be disposed, unlike the other two.
    ''' </summary>
    Private Sub RequireBrushes()
        If m_BrushesValid Then Return

        ' The brushes of the previous colours are released first.
        If m_ForeColorBrush IsNot Nothing Then m_ForeColorBrush.Dispose()
        If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        m_ForeColorBrush = New SolidBrush(Me.ForeColor)
        m_HighlightTextBrush = SystemBrushes.HighlightText
        m_DisabledTextBrush = New SolidBrush(SystemColors.GrayText)

        m_BrushesValid = True
    End Sub

    Private Sub RALVONOListBox_DrawItem(ByVal Sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem

        Dim sf As New StringFormat

        RequireBrushes()

        e.DrawBackground()

        Dim WorkingText As String
        Dim TextBrush As Brush
        ' Selected items use the highlight text colour and unselected items use ForeColor, while a
        ' disabled box uses grey text either way.
        If (e.State And DrawItemState.Selected) <> 0 Then
            If Me.Enabled Then
                TextBrush = m_HighlightTextBrush
            Else
                TextBrush = m_DisabledTextBrush
            End If
        Else
            If Me.Enabled Then
                TextBrush = m_ForeColorBrush
            Else
                TextBrush = m_DisabledTextBrush
            End If
        End If

        sf.LineAlignment = StringAlignment.Center

        ' An index of -1, as when the list is empty, leaves only the background drawn.
        If e.Index > -1 And e.Index < Items.Count Then
            WorkingText = GetItemText(Items(e.Index))
            ' A string is drawn as it is, and a DataRowView uses its DisplayMember column, falling
            ' back to GetItemText when DisplayMember is empty.
            If Items(e.Index).GetType Is GetType(String) Then
                WorkingText = CType(Items(e.Index), String)
            ElseIf Items(e.Index).GetType Is GetType(DataRowView) Then
                Dim DRV As DataRowView = CType(Items(e.Index), DataRowView)

                If Me.DisplayMember <> "" Then
                    WorkingText = DRV.Item(Me.DisplayMember).ToString
                End If

                DRV = Nothing
            Else
                ' For any other type, ToString replaces the GetItemText result, so DisplayMember
                ' has no effect on these items.
                WorkingText = Items(e.Index).ToString
            End If

            ' Centred vertically in the item bounds, so text stays middled in the taller 40-pixel
            ' rows.
            e.Graphics.DrawString(WorkingText, e.Font, TextBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height), sf)

            e.DrawFocusRectangle()
        End If
        sf.Dispose()
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)

        ' Forces RequireBrushes to rebuild the text brush on the next draw.
        m_BrushesValid = False
        MyBase.OnForeColorChanged(e)

    End Sub

#End Region

    Private Sub RALVONOListBox_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Reapplying the mode on becoming visible picks up any HasTouchScreen or font change made
        ' while the box was hidden.
        If Me.Visible Then
            Me.UpdateTouchscreenMode()
        End If
    End Sub
End Class
