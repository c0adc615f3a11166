''' <summary>
''' Modal dialog that edits a Task's RequiredInputValue through one text control. Go copies the task
''' into the control and shows the form. OK copies the control back into the task before closing,
''' while Cancel closes and leaves the task as it was. Set Task, or call Clear or
''' LoadTaskFromStream, before Go so that the control shows the current values.
''' </summary>
Public Class frmTaskEditor
    Private m_Task As Task
    Public Property Task() As Task
        Get
            Return m_Task
        End Get
        Set(ByVal Value As Task)
            m_Task = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_Task = New Task()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetPage()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub GetPage()
        ' ValidatePage returns True, so the copy below always happens.
        If Not ValidatePage() Then
            Exit Sub
        End If

        ' Copy from display control to variable.
        m_Task.RequiredInputValue = ctlRequiredInputValue.Text
    End Sub
    Private Sub SetPage()
        ' Copy from variable to display control.
        ctlRequiredInputValue.Text = m_Task.RequiredInputValue
    End Sub
    Private Function ValidatePage() As Boolean
        Return True
    End Function

    Public Sub SetCaption(ByVal i_TaskModuleName As String, ByVal i_TaskName As String)
        Me.Text = i_TaskModuleName & " [" & i_TaskName & "]"
    End Sub

    Public Function Go(ByVal i_Win32 As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        SetPage()

        Return ShowDialog(i_Win32)
    End Function

    Public Sub Clear()
        m_Task.Clear()
    End Sub
    Public Sub LoadTaskFromStream(ByVal i_Stream As System.IO.Stream)
        ' Loads into the current Task without refreshing the control; Go's SetPage does that.
        Task.LoadFromStream(i_Stream)
    End Sub
End Class
