''' <summary>
''' A user control whose native window is created as a child of an outside window handle. SetParent
''' stores the handle and then forces window creation, and the CreateParams override reads it during
''' that creation, so the handle must be stored before the window exists. Every repaint beeps before
''' base painting runs.
''' </summary>
Public Class ResultViewer

    Inherits System.Windows.Forms.UserControl
    '*****************************************************************************
    ' Fields
    '*****************************************************************************
    Private m_ParentHandle As IntPtr

    '*****************************************************************************
    ' Constructor
    '*****************************************************************************
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    '*****************************************************************************
    ' Methods
    '*****************************************************************************
    Public Sub SetParent(ByVal i_ParentHandle As IntPtr)

        m_ParentHandle = i_ParentHandle
        ' CreateControl builds no window when one already exists, so later calls keep the first
        ' parent.
        Me.CreateControl()

    End Sub
    '*****************************************************************************
    ' Overrides
    '*****************************************************************************
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.Parent = m_ParentHandle
            Return cp
        End Get
    End Property

    Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Beep()

        MyBase.OnPaint(e)
    End Sub

End Class
