Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.TaskModuleInterface

' J1-J3 and J11: 004 TaskCreator, 006 TaskEditor and 007 TaskModuleConfigurator driven through the
' example host, as the user drives them.
Public Class TaskModuleTests

    ''' <summary>
    ''' These are the fixed 16 bytes that every expected task version file starts with.
    ''' </summary>
    Private Shared ReadOnly TaskVersionGuid() As Byte = New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}").ToByteArray()

    ''' <summary>
    ''' An expected version file is the fixed 16 bytes followed by BitConverter's 4 bytes for the
    ''' value. For example, 7 gives 20 bytes ending in 07 00 00 00 on a little-endian machine.
    ''' </summary>
    Private Shared Function TaskVersion(ByVal i_Value As Integer) As Byte()
        Return TaskVersionGuid.Concat(BitConverter.GetBytes(i_Value)).ToArray()
    End Function

    ''' <summary>
    ''' The result is Nothing when the task folder holds no version file.
    ''' </summary>
    Private Shared Function LastVersion(ByVal i_Folder As String, ByVal i_TaskID As Guid) As Byte()
        Dim l_Files() As String = Directory.GetFiles(Path.Combine(i_Folder, "tasks", i_TaskID.ToString()), "version*.bin")
        ' Ordering by path length first puts "version10.bin" after "version9.bin", where a plain
        ' text sort would not. Last() then picks the highest-numbered file.
        Return If(l_Files.Length = 0, Nothing, File.ReadAllBytes(l_Files.OrderBy(Function(i_File) i_File.Length).ThenBy(Function(i_File) i_File).Last()))
    End Function

    ''' <summary>
    ''' This sets up the check and the answer for the next box. It must be called before the action
    ''' that shows the box.
    ''' </summary>
    Private Shared Sub AnswerTaskNotSaved(ByVal i_Answer As String)
        FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                     Assert.Equal("Task not saved. Do you want to save the task?", i_Box.MessageText)
                                                     FormDriver.Find(Of RALVONORoundedButton)(i_Box, i_Answer).Go()
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub CreateThenEdit_TheHostHoldsTheEditedTask()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()

        Using l_Run As New HostedModule(l_Folder, GetType(TaskCreator.TaskCreatorInterfaceObject), TaskModuleCommand.CreateTask, l_TaskID)
            Dim l_Form = l_Run.Form(Of TaskCreator.frmMain)()
            Assert.Equal("Task Creator [Task " & l_TaskID.ToString().Substring(0, 8) & "]", l_Form.Text)
            FormDriver.Find(Of TextBox)(l_Form, "ctlRequiredInputValue").Text = "7"
            FormDriver.Find(Of Button)(l_Form, "btnOK").PerformClick()
            ' Pressing OK writes a version file holding 7 before the module is closed.
            Assert.Equal(TaskVersion(7), LastVersion(l_Folder, l_TaskID))
            ' The host logs the handle of the creator's own form as the window it was given.
            Assert.Contains("host: Go(CreateTask): presentation Application, window " & CUInt(l_Form.Handle.ToInt64()), l_Run.Lines())

            ' Closing asks the host, and the host's Terminate closes the form.
            Assert.True(l_Run.CloseAndWaitForTerminate(l_Form))
            ' The form is disposed only after the host's Terminate.
            Assert.True(l_Form.IsDisposed)
            ' After Terminate, the interface object no longer refers to its host.
            Assert.Null(CType(l_Run.Host.TaskModule, RALVONO.TaskModuleInterfaceObject.TaskModuleInterfaceObject).Host)
        End Using

        Using l_Run As New HostedModule(l_Folder, GetType(TaskEditor.TaskEditorInterfaceObject), TaskModuleCommand.EditTask, l_TaskID)
            Dim l_Form = l_Run.Form(Of TaskEditor.frmMain)()
            Dim l_Value As TextBox = FormDriver.Find(Of TextBox)(l_Form, "ctlRequiredInputValue")
            ' The editor loads the version saved by the creator run above.
            Assert.Equal("7", l_Value.Text)
            l_Value.Text = "8"
            FormDriver.Find(Of Button)(l_Form, "btnOK").PerformClick()
            Assert.True(l_Run.CloseAndWaitForTerminate(l_Form))
        End Using
        ' The edited value shows up as the task's last version after the editor run is disposed.
        Assert.Equal(TaskVersion(8), LastVersion(l_Folder, l_TaskID))
    End Sub

    <Fact>
    Public Sub Creator_CancelAfterAnEditAsksAndYesSaves()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()

        Using l_Run As New HostedModule(l_Folder, GetType(TaskCreator.TaskCreatorInterfaceObject), TaskModuleCommand.CreateTask, l_TaskID)
            Dim l_Form = l_Run.Form(Of TaskCreator.frmMain)()
            FormDriver.Find(Of TextBox)(l_Form, "ctlRequiredInputValue").Text = "5"
            ' The answer is set up before Cancel, because Cancel shows the prompt straight after
            ' the edit.
            AnswerTaskNotSaved("btnYes")
            FormDriver.Find(Of Button)(l_Form, "btnCancel").PerformClick()
            ' Cancel ends the run without any explicit close from the test, so the test waits for
            ' the host to report Terminated.
            Assert.True(FormDriver.WaitFor(Function() l_Run.Host.Terminated))
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
        Assert.Equal(TaskVersion(5), LastVersion(l_Folder, l_TaskID))
    End Sub

    <Fact>
    Public Sub Creator_TextThatIsNotANumberFailsTheSave()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()

        Using l_Run As New HostedModule(l_Folder, GetType(TaskCreator.TaskCreatorInterfaceObject), TaskModuleCommand.CreateTask, l_TaskID)
            Dim l_Form = l_Run.Form(Of TaskCreator.frmMain)()
            FormDriver.Find(Of TextBox)(l_Form, "ctlRequiredInputValue").Text = "seven"
            ' "seven" cannot be converted to a number, so the click throws InvalidCastException
            ' and no version file is written.
            Assert.Throws(Of InvalidCastException)(Sub() FormDriver.Find(Of Button)(l_Form, "btnOK").PerformClick())
            Assert.Null(LastVersion(l_Folder, l_TaskID))
        End Using
    End Sub

    <Fact>
    Public Sub Editor_WithoutATaskVersionSaysSo()
        ' The new folder has no task, so Go fails and the module never starts.
        Using l_Run As New HostedModule(TestFolder.Create(), GetType(TaskEditor.TaskEditorInterfaceObject), TaskModuleCommand.EditTask, Guid.NewGuid())
            Assert.False(l_Run.Started)
            Assert.Contains("host: Go(EditTask) failed: No task version is present.", l_Run.Lines())
            ' Its page was filled before the load failed, so terminating it asks to save.
            AnswerTaskNotSaved("btnNo")
        End Using
    End Sub

    <Fact>
    Public Sub Editor_ClosingAfterAnEditOffersToSave()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        Using l_Run As New HostedModule(l_Folder, GetType(TaskCreator.TaskCreatorInterfaceObject), TaskModuleCommand.CreateTask, l_TaskID)
            ' A creator run that only presses OK gives the editor a saved version to load.
            FormDriver.Find(Of Button)(l_Run.Form(Of TaskCreator.frmMain)(), "btnOK").PerformClick()
        End Using

        Using l_Run As New HostedModule(l_Folder, GetType(TaskEditor.TaskEditorInterfaceObject), TaskModuleCommand.EditTask, l_TaskID)
            Dim l_Form = l_Run.Form(Of TaskEditor.frmMain)()
            ' Changing the text marks the task as unsaved. That is what makes closing show the
            ' prompt.
            FormDriver.Find(Of TextBox)(l_Form, "ctlRequiredInputValue").Text = "12"
            AnswerTaskNotSaved("btnYes")
            Assert.True(l_Run.CloseAndWaitForTerminate(l_Form))
        End Using
        Assert.Equal(TaskVersion(12), LastVersion(l_Folder, l_TaskID))

        ' The host's own Terminate after an edit offers the same, and Yes saves.
        Using l_Run As New HostedModule(l_Folder, GetType(TaskEditor.TaskEditorInterfaceObject), TaskModuleCommand.EditTask, l_TaskID)
            ' The run is not closed by the test. Disposing it at End Using ends the run, and the
            ' prompt comes then, so the answer is set up before it.
            FormDriver.Find(Of TextBox)(l_Run.Form(Of TaskEditor.frmMain)(), "ctlRequiredInputValue").Text = "13"
            AnswerTaskNotSaved("btnYes")
        End Using
        Assert.Equal(TaskVersion(13), LastVersion(l_Folder, l_TaskID))
    End Sub

    <Fact>
    Public Sub Configurator_ClosesOnRequest()
        Using l_Run As New HostedModule(TestFolder.Create(), GetType(TaskModuleConfigurator.TMConfiguratorInterfaceObject), TaskModuleCommand.ConfigureTaskModule, Guid.NewGuid())
            Dim l_Form = l_Run.Form(Of TaskModuleConfigurator.frmMain)()
            Assert.True(l_Form.Visible)
            Assert.True(l_Run.CloseAndWaitForTerminate(l_Form))
            Assert.True(l_Form.IsDisposed)
            ' After the first log line, only RequestTerminate and then Terminate may appear.
            Assert.Equal(New String() {"host: RequestTerminate", "host: Terminate"}, l_Run.Lines().Skip(1).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub UnsupportedCommand_GivesItsMessageThroughGetErrorString()
        ' The configurator's interface object is given the RunTask command, which fails before any
        ' form is shown.
        Using l_Run As New HostedModule(TestFolder.Create(), GetType(TaskModuleConfigurator.TMConfiguratorInterfaceObject), TaskModuleCommand.RunTask, Guid.NewGuid())
            Assert.False(l_Run.Started)
            Assert.Contains("host: Go(RunTask) failed: Task module type is not supported.", l_Run.Lines())
        End Using
    End Sub

End Class
