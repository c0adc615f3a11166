' A Windows Forms control that shows one custom task result as two stacked labels: the result text
' read from a stream, and an associated text supplied by the caller. A host puts it inside a
' foreign window by calling SetParent, which stores the handle that the CreateParams override
' supplies as the window's parent, then creates the window. AddTaskResult reads the stream, stores
' the text and highlight flag, and SetPage refreshes the labels. On a read failure the viewer is
' cleared and shows empty labels.
Imports System.IO
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.Common.Base.Streams.StreamMethods
Public Class ResultViewer

    Private ctlResultText As RALVONO.Common.TouchscreenControls.RALVONOLabel
    Private ctlAssociatedText As RALVONO.Common.TouchscreenControls.RALVONOLabel
    ''' <summary>
    ''' Zero until SetParent runs; CreateParams reads it when the window handle is created.
    ''' </summary>
    Private m_ParentHandle As IntPtr

    Private m_UsePerimeterBorder As Boolean

    Public Property UsePerimeterBorder() As Boolean
        Get
            Return m_UsePerimeterBorder
        End Get
        Set(ByVal value As Boolean)
            m_UsePerimeterBorder = value
        End Set
    End Property

    Private m_ForegroundColor As System.Drawing.Color

    Public Property ForegroundColor() As System.Drawing.Color
        Get
            Return m_ForegroundColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The setter colours the control and both labels together. SetPage still turns the
            ' result label red while a highlighted result is shown.
            m_ForegroundColor = value
            Me.ForeColor = m_ForegroundColor
            ctlResultText.ForeColor = m_ForegroundColor
            ctlAssociatedText.ForeColor = m_ForegroundColor
        End Set
    End Property

    Private m_BackgroundColor As System.Drawing.Color

    Public Property BackgroundColor() As System.Drawing.Color
        Get
            Return m_BackgroundColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_BackgroundColor = value
            Me.BackColor = m_BackgroundColor
            ctlResultText.BackColor = m_BackgroundColor
            ctlAssociatedText.BackColor = m_BackgroundColor
        End Set
    End Property

    Private m_TaskResultLoaded As Boolean
    Private m_HighlightResult As Boolean
    Private m_TaskResultText As String
    Private m_AssociatedText As String
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            ' Set the window's parent 
            cp.Parent = m_ParentHandle

            Return cp
        End Get
    End Property

    Public Sub New()
        Dim l_Font As System.Drawing.Font

        InitializeComponent()

        ' The backing field is written directly because the BackgroundColor setter also colours
        ' the labels, which do not exist yet at this point.
        m_BackgroundColor = System.Drawing.ColorTranslator.FromWin32(5255168)
        Me.BackColor = BackgroundColor
        UsePerimeterBorder = True
        m_TaskResult = New TaskResult

        ctlResultText = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        ctlResultText.Parent = Me
        l_Font = New System.Drawing.Font("Lucida Sans Unicode", 16.0!, System.Drawing.FontStyle.Bold, _
             System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ctlResultText.Font = l_Font
        ctlResultText.Height = 24
        ctlResultText.Width = 60

        ctlAssociatedText = New RALVONO.Common.TouchscreenControls.RALVONOLabel
        ctlAssociatedText.Parent = Me
        ctlAssociatedText.Font = l_Font
        ctlAssociatedText.Height = 24
        ctlAssociatedText.Width = 60

        Me.Controls.Add(ctlResultText)
        Me.Controls.Add(ctlAssociatedText)
    End Sub

    ''' <summary>
    ''' On error, the viewer is cleared, a message box is shown and the exception is rethrown.
    ''' AddTaskResult then clears again and does not store the new text or highlight flag.
    ''' </summary>
    Private Sub LoadCustomTaskResultFromStream(ByVal i_Stream As System.IO.Stream)
        Try
            StreamLoad_AnsiString(i_Stream, m_TaskResultText)
            m_TaskResultLoaded = True
        Catch ex As Exception
            Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
            Throw ex
        End Try
    End Sub

    Private Sub SetPage()

        Me.BackColor = BackgroundColor

        ' When nothing is loaded, the labels are emptied.
        If m_TaskResultLoaded Then
            ctlResultText.Text = "Task result text: "
            ctlAssociatedText.Text = "Associated text returned by Task Module Host interface: "
            ctlResultText.Text &= m_TaskResultText
            ctlAssociatedText.Text &= m_AssociatedText
        Else
            ctlResultText.Text = ""
            ctlAssociatedText.Text = ""
        End If

        If m_HighlightResult Then
            ctlResultText.ForeColor = System.Drawing.Color.Red
        Else
            ctlResultText.ForeColor = ForegroundColor
        End If
    End Sub

    ''' <summary>
    ''' Resets only the loaded state and the result text. The associated text and highlight flag
    ''' keep their old values, but SetPage hides the text while nothing is loaded.
    ''' </summary>
    Public Sub Clear()

        m_TaskResult.Clear()
        m_TaskResultLoaded = False
        m_TaskResultText = ""

    End Sub

    ''' <summary>
    ''' With the border on, the margin is 6. For width 200 and height 100, each label is 188 by 41,
    ''' and the associated label starts at top 6+41+6=53, 6 above the bottom margin.
    ''' </summary>
    Public Sub ResizeViewer(ByVal i_Left As Integer, ByVal i_Top As Integer, ByVal i_Width As Integer, ByVal i_Height As Integer)
        Dim l_Margin As Integer

        Me.Left = i_Left
        Me.Top = i_Top + 24
        Me.Width = i_Width
        Me.Height = i_Height

        If UsePerimeterBorder Then
            l_Margin = 6
        Else
            l_Margin = 0
        End If

        ctlResultText.Left = l_Margin
        ctlResultText.Top = l_Margin
        ctlResultText.Width = Me.Width - (2 * l_Margin)
        ' Integer division drops any odd pixel. With the border on and height 101, (101 - 12 - 6)
        ' \ 2 = 41, which leaves one pixel unused at the bottom.
        ctlResultText.Height = (Me.Height - (2 * l_Margin) - 6) \ 2

        ctlAssociatedText.Left = l_Margin
        ctlAssociatedText.Top = ctlResultText.Top + ctlResultText.Height + 6
        ctlAssociatedText.Width = Me.Width - (2 * l_Margin)
        ctlAssociatedText.Height = ctlResultText.Height

    End Sub

    Public Sub SetParent(ByVal i_ParentHandle As IntPtr)

        m_ParentHandle = i_ParentHandle

        ' CreateParams is read only when the handle is created, so a parent passed after the
        ' window already exists is not applied here.
        Me.CreateControl()

    End Sub

    Private m_TaskResult As TaskResult

    ''' <summary>
    ''' The page is always refreshed, even when the stream fails to load, because SetPage runs after
    ''' the Try block.
    ''' </summary>
    Public Sub AddTaskResult(ByVal i_Stream As System.IO.Stream, ByVal i_Text As String, ByVal i_Highlight As Boolean)

        Try
            LoadCustomTaskResultFromStream(i_Stream)
            m_AssociatedText = i_Text
            m_HighlightResult = i_Highlight
        Catch
            Clear()
        End Try

        SetPage()

    End Sub

End Class
