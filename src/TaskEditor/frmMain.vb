Imports System.IO
Imports RALVONO.Common.TouchscreenControls.Types

Public Class frmMain

    Private m_Task As Task
    Private m_InterfaceObject As TaskEditorInterfaceObject
    Private m_TerminateCalled As Boolean = False
    Private m_SaveNotNeeded As Boolean
    Friend Event RequestTerminate()

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    Public Property Task() As Task
        Get
            Return m_Task
        End Get
        Set(ByVal Value As Task)
            m_Task = Value
        End Set
    End Property

    Public Property InterfaceObject() As TaskEditorInterfaceObject
        Get
            Return m_InterfaceObject
        End Get
        Set(ByVal Value As TaskEditorInterfaceObject)
            m_InterfaceObject = Value
        End Set
    End Property

    Private ReadOnly Property IsHosted() As Boolean
        Get
            Return Not (m_InterfaceObject Is Nothing)
        End Get
    End Property

    Public Sub Initialize(ByVal i_InterfaceObject As TaskEditorInterfaceObject)
        ' A fresh task with RequiredInputValue 0 that a later load fills in.
        m_Task = New Task()
        m_InterfaceObject = i_InterfaceObject
        Text = "Task Editor [" & InterfaceObject.TaskName & "]"
        SetPage()
    End Sub
    Public Sub Clear()
        m_Task.Clear()
    End Sub

    Private Sub SetPage()
        ' Setting Text raises TextChanged, which marks the page unsaved; Go resets the flag
        ' afterwards for that reason.
        ctlRequiredInputValue.Text = m_Task.RequiredInputValue
    End Sub

    Private Function ValidatePage() As Boolean
        Return True
    End Function

    Private Sub GetPage()
        If ValidatePage() = False Then
            Exit Sub
        End If

        ' Text that is not a whole number in Integer range throws here, before anything reaches
        ' the host.
        m_Task.RequiredInputValue = CType(ctlRequiredInputValue.Text, Integer)

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'OK button means save changes.
        GetPage()
        ' m_InterfaceObject must be set before OK is pressed.
        m_InterfaceObject.SaveTaskToHost(Me.Task)
        m_SaveNotNeeded = True
        ' Once saved, the button only closes, so its label changes to match.
        btnCancel.Text = "Close"

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        'Just close the form
        Me.Close()
    End Sub

    Friend Sub Terminate()
        ' Set before Close so FormClosing lets the window close instead of asking the host again.
        ' The task and interface object are cleared after Close, whose save prompt still uses them.
        m_TerminateCalled = True
        Me.Close()
        m_Task = Nothing
        m_InterfaceObject = Nothing
    End Sub

    ''' <summary>
    ''' This is called when the X is pressed to close the window.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The prompt comes first so the user can still save. Setting the flag afterwards keeps a
        ' later Close, such as the one in Terminate, from prompting a second time.
        SaveChangesIfRequested()
        m_SaveNotNeeded = True

        ' While hosted, the window stays open, and the host decides whether to call Terminate.
        If IsHosted And Not (m_TerminateCalled) Then
            'Let's not actually close.  Let's still let them configure.
            'We'll tell the host that the close button was pressed so they can decide what to do.
            RaiseEvent RequestTerminate()
            'Set e.cancel = true so the window isn't closed
            e.Cancel = True
        Else
            'By allowing the window to close we will let the task editor terminate
        End If
    End Sub

    Private Sub ctlRequiredInputValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRequiredInputValue.TextChanged
        ' Any edit, including one made from code, marks the page unsaved.
        m_SaveNotNeeded = False
    End Sub

    Private Sub SaveChangesIfRequested()
        If m_SaveNotNeeded = False Then
            'Ask them if they want to save.
            Using lMsgBox As New RALVONO.Common.TouchscreenControls.frmCustomMsgBox
                With lMsgBox
                    .Title = "Warning"
                    .MessageText = "Task not saved. Do you want to save the task?"
                    .Buttons = enmMessageBoxButtons.Yes_No
                    .Icons = MessageBoxIcon.Warning
                    ' Only Yes saves. After No, FormClosing still sets the flag, so the edits
                    ' count as declined.
                    If .ShowDialog() = enmMessageBoxResult.Yes Then
                        GetPage()
                        m_InterfaceObject.SaveTaskToHost(Me.Task)
                        m_SaveNotNeeded = True
                    End If
                End With
            End Using
        End If
    End Sub

    Public Sub Go()
        SetPage()
        ' Set after SetPage, whose Text change has just cleared it.
        m_SaveNotNeeded = True
        ctlRequiredInputValue.Focus()
    End Sub

    Public Sub LoadTaskFromStream(ByVal i_Stream As Stream)
        Me.Task.LoadFromStream(i_Stream)
    End Sub
End Class
