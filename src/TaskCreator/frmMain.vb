' Is the form that edits a task's single integer through a text control. Initialize creates a new
' Task, attaches the interface object and copies the value into the control. m_SaveNotNeeded
' tracks unsaved edits: any text change clears it, and initializing or saving sets it again. OK
' and a confirmed Cancel read the control back and save through the interface object. While the
' form is hosted, closing it is cancelled and turned into a RequestTerminate request. Terminate
' clears that state so the close goes through.
Imports RALVONO.Common.TouchscreenControls

Public Class frmMain

    Friend Event RequestTerminate()


    Private m_Task As Task
    Private m_InterfaceObject As TaskCreatorInterfaceObject
    Private m_TerminateCalled As Boolean = False
    Private m_SaveNotNeeded As Boolean


    Public Property Task() As Task
        Get
            Task = m_Task
        End Get

        Set(ByVal Value As Task)
            m_Task = Value
        End Set
    End Property

    Public Property InterfaceObject() As TaskCreatorInterfaceObject
        Get
            InterfaceObject = m_InterfaceObject
        End Get
        Set(ByVal Value As TaskCreatorInterfaceObject)
            m_InterfaceObject = Value
        End Set
    End Property

    Private ReadOnly Property IsHosted() As Boolean
        Get
            IsHosted = Not (m_InterfaceObject Is Nothing)
        End Get
    End Property

    Public Sub Initialize(ByVal i_InterfaceObject As TaskCreatorInterfaceObject)
        m_Task = New Task
        m_InterfaceObject = i_InterfaceObject
        Me.Text = "Task Creator [" & InterfaceObject.TaskName & "]"
        SetPage()
        ctlRequiredInputValue.Focus()
        ' Set after SetPage because filling the control fires TextChanged, which would otherwise
        ' mark the new task as unsaved.
        m_SaveNotNeeded = True
    End Sub

    Public Sub Clear()
        m_Task.Clear()
    End Sub

    Private Sub SetPage()
        ' The Integer is converted implicitly to text, e.g. 0 shows as "0".
        ctlRequiredInputValue.Text = m_Task.RequiredInputValue
    End Sub

    Private Function ValidatePage() As Boolean
        Return True
    End Function

    Private Sub GetPage()
        If Not ValidatePage() Then Exit Sub
        ' CType parses the text, e.g. "42" gives 42; text that is not a number raises an
        ' exception.
        m_Task.RequiredInputValue = CType(ctlRequiredInputValue.Text, Integer)
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetPage()
        m_InterfaceObject.SaveTaskToHost(Task)
        m_SaveNotNeeded = True
        ' Once the task is saved there is nothing left to discard, so the button is relabelled.
        btnCancel.Text = "Close"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim l_frmCustomMsgBox As frmCustomMsgBox
        ' Asks only when the text changed since the last save or initialization.
        If Not m_SaveNotNeeded Then
            l_frmCustomMsgBox = New frmCustomMsgBox()
            Try
                l_frmCustomMsgBox.Title = "Warning"
                l_frmCustomMsgBox.MessageText = "Task not saved. Do you want to save the task?"
                l_frmCustomMsgBox.Buttons = RALVONO.Common.TouchscreenControls.Types.enmMessageBoxButtons.Yes_No
                l_frmCustomMsgBox.Icons = MessageBoxIcon.Exclamation
                If l_frmCustomMsgBox.ShowDialog() = RALVONO.Common.TouchscreenControls.Types.enmMessageBoxResult.Yes Then
                    GetPage()
                    m_InterfaceObject.SaveTaskToHost(Task)
                End If
            Finally
                l_frmCustomMsgBox.Dispose()
                l_frmCustomMsgBox = Nothing
            End Try
        End If

        ' While the form is hosted, FormClosing cancels this close and asks the host to terminate
        ' instead.
        Me.Close()
    End Sub

    Friend Sub Terminate()
        ' Lets FormClosing skip the cancel path for this close.
        m_TerminateCalled = True
        ' Clearing the interface object also makes IsHosted false, so the Close below is not
        ' cancelled.
        m_Task = Nothing
        m_InterfaceObject = Nothing
        Me.Close()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' If the form is hosted, close is processed differently
        If Me.IsHosted And Not m_TerminateCalled Then
            RaiseEvent RequestTerminate()
            e.Cancel = True
        Else
            ' continue with closing
        End If
    End Sub

    Private Sub ctlRequiredInputValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlRequiredInputValue.TextChanged
        m_SaveNotNeeded = False
    End Sub

    Public Sub Go()
        SetPage()
    End Sub

End Class
