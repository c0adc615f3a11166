Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject

' J6, J7, J13: 011 InProcess's task creator/editor and task runner through the example host.
Public Class InProcessTests

    ''' <summary>
    ''' Each task keeps its files in a folder named after its ID under "tasks".
    ''' </summary>
    Private Shared Function TaskFolder(ByVal i_DataFolder As String, ByVal i_TaskID As Guid) As String
        Return Path.Combine(i_DataFolder, "tasks", i_TaskID.ToString())
    End Function

    ' Creates a task with the given number through 011's task creator, as the user does.
    Friend Shared Sub CreateTask(ByVal i_DataFolder As String, ByVal i_TaskID As Guid, ByVal i_Value As String)
        ' The handler is registered before the host starts, because the assertions right after
        ' construction show that the constructor returns only when the module has run to its end.
        FormDriver.WhenShown(Of InProcess.frmTaskEditor)(Sub(i_Form)
                                                              Assert.StartsWith("Task Creator [", i_Form.Text)
                                                              FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlRequiredInputValue").Text = i_Value
                                                              FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnOK").Go()
                                                          End Sub)
        Using l_Run As New HostedModule(i_DataFolder, GetType(InProcess.TaskEditorInterfaceObject), TaskModuleCommand.CreateTask, i_TaskID)
            ' The host's output is passed as the failure message, so a failed start shows what the
            ' host logged.
            Assert.True(l_Run.Started, l_Run.Output.ToString())
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
    End Sub

    ' Runs the task, guessing each value in turn, the later ones after the pause; a wrong one is
    ' answered at its message box.
    Friend Shared Function RunTask(ByVal i_DataFolder As String, ByVal i_TaskID As Guid, ByVal i_PauseMilliseconds As Integer, ByVal ParamArray i_Guesses() As String) As HostedModule
        Dim l_Messages As New List(Of String)
        Dim l_Next As Integer = 0
        ' l_Guess is declared first so that the lambda can register itself again for the next
        ' guess.
        Dim l_Guess As Action(Of InProcess.frmTaskRunner) = Nothing
        l_Guess = Sub(i_Form)
                      ' The pause comes before every guess except the first.
                      If l_Next > 0 Then Threading.Thread.Sleep(i_PauseMilliseconds)
                      FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlEnteredValue").Text = i_Guesses(l_Next)
                      l_Next += 1
                      ' A message box is expected only while more guesses remain, because the last
                      ' guess is the one meant to be right.
                      If l_Next < i_Guesses.Length Then
                          ' The box is modal and opens from inside the Guess click, so its handler
                          ' must be registered before that click.
                          FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                                       l_Messages.Add(i_Box.MessageText)
                                                                       FormDriver.Find(Of RALVONORoundedButton)(i_Box, "btnOK").Go()
                                                                       ' After the box closes, the runner is shown again
                                                                       ' and takes the next guess. With "3" and "5", the 3
                                                                       ' gets one "Incorrect guess." box and the 5 ends the
                                                                       ' run.
                                                                       FormDriver.WhenShown(l_Guess)
                                                                   End Sub)
                      End If
                      FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnGuess").Go()
                  End Sub
        FormDriver.WhenShown(l_Guess)
        ' The run is not disposed here, because the caller owns it and disposes it.
        Dim l_Run As New HostedModule(i_DataFolder, GetType(InProcess.TaskRunnerInterfaceObject), TaskModuleCommand.RunTask, i_TaskID)
        ' Every guess but the last must have produced the same message.
        Assert.Equal(Enumerable.Repeat("Incorrect guess.", i_Guesses.Length - 1), l_Messages)
        Return l_Run
    End Function

    ' A host whose window is open on the task or recording runs the command twice on one new
    ' interface object, and i_Answer ends the dialog each time.
    Friend Shared Sub GoTwice(Of T As Form)(ByVal i_DataFolder As String, ByVal i_CurrentID As Guid, ByVal i_Module As ITaskModule, ByVal i_Command As TaskModuleCommand, ByVal i_Answer As Action(Of T))
        ' The editor does not configure: its Go fails and leaves the host's window open.
        Using l_Run As New HostedModule(i_DataFolder, GetType(InProcess.TaskEditorInterfaceObject), TaskModuleCommand.ConfigureTaskModule, i_CurrentID)
            ' The module is attached to the host whose window is still open, and that host
            ' receives both commands.
            i_Module.SetHost(l_Run.Host)
            For l_Time As Integer = 1 To 2
                ' Each Go shows a new modal dialog, so a handler is registered again before each
                ' one.
                FormDriver.WhenShown(i_Answer)
                i_Module.Go(i_Command, Nothing, Nothing)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CreateAndRun_TheHostHoldsTheRecordingResultsAndStatus()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        CreateTask(l_Folder, l_TaskID, "5")
        ' The first version file holds 16 bytes of a fixed GUID followed by the entered value as a
        ' 4-byte integer.
        Assert.Equal(New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}").ToByteArray().Concat(BitConverter.GetBytes(5)),
                     File.ReadAllBytes(Path.Combine(TaskFolder(l_Folder, l_TaskID), "version1.bin")))

        Using l_Run As HostedModule = RunTask(l_Folder, l_TaskID, 0, "3", "5")
            Assert.Contains("host: Terminate", l_Run.Lines())
            Assert.Contains(l_Run.Lines(), Function(i_Line) i_Line.StartsWith("host: SetTaskRecordingImage ") AndAlso i_Line.EndsWith("format cf6dd4d0-34e1-4ad9-bd6d-8e963c451cb9"))
        End Using

        ' The recording: the task, then two frames with their guesses.
        Dim l_Recording As String = Directory.GetFiles(Path.Combine(l_Folder, "recordings"), "*.bin").Single()
        Using l_Reader As New BinaryReader(File.OpenRead(l_Recording))
            ' The task part is skipped: 16 bytes, then a block whose length is given by the Int32
            ' before it.
            l_Reader.ReadBytes(16)
            l_Reader.ReadBytes(l_Reader.ReadInt32())
            Assert.Equal(2, l_Reader.ReadInt32())
            ' Each frame is 16 bytes followed by two Int32 values, and the second of those values
            ' holds the guess, items 2 and 5 here.
            Dim l_Frames = {l_Reader.ReadBytes(16), l_Reader.ReadInt32(), l_Reader.ReadInt32(), l_Reader.ReadBytes(16), l_Reader.ReadInt32(), l_Reader.ReadInt32()}
            Assert.Equal(New Object() {3, 5}, New Object() {l_Frames(2), l_Frames(5)})
        End Using
        Dim l_Info As String() = File.ReadAllLines(Path.ChangeExtension(l_Recording, ".txt"))
        ' The recording's info file has a Duration line with a non-zero value.
        Assert.Contains(l_Info, Function(i_Line) i_Line.StartsWith("Duration=") AndAlso i_Line <> "Duration=0")
        Assert.True(File.Exists(Path.ChangeExtension(l_Recording, ".image")))

        ' The results: 2 attempts, "You were quick", and the task completed.
        Dim l_Items = Directory.GetFiles(TaskFolder(l_Folder, l_TaskID), "result*.bin").OrderBy(Function(i_File) i_File).Select(
            Function(i_File)
                Dim l_Item As New TaskResultItem
                Using l_Stream As Stream = File.OpenRead(i_File)
                    l_Item.LoadFromStream(l_Stream)
                End Using
                ' The item's stream is rewound before its fields are read.
                l_Item.Stream.Position = 0
                Return l_Item
            End Function).ToArray()
        Dim l_Attempts As Integer, l_Text As String = Nothing
        StreamMethods.StreamLoad_Integer(l_Items(0).Stream, l_Attempts)
        StreamMethods.StreamLoad_AnsiString(l_Items(1).Stream, l_Text)
        Assert.Equal(2, l_Attempts)
        Assert.Equal("You were quick", l_Text)
        Assert.Equal("Completed", File.ReadAllText(Path.Combine(TaskFolder(l_Folder, l_TaskID), "status.txt")))
    End Sub

    <Fact>
    Public Sub Edit_ShowsTheLastVersionAndSavesTheNewValueOnOK()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        CreateTask(l_Folder, l_TaskID, "5")
        Dim l_Shown As String = Nothing
        FormDriver.WhenShown(Of InProcess.frmTaskEditor)(Sub(i_Form)
                                                              Dim l_Value As RALVONOTextBox = FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlRequiredInputValue")
                                                              l_Shown = i_Form.Text & " " & l_Value.Text
                                                              l_Value.Text = "7"
                                                              FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnOK").Go()
                                                          End Sub)
        Using l_Run As New HostedModule(l_Folder, GetType(InProcess.TaskEditorInterfaceObject), TaskModuleCommand.EditTask, l_TaskID)
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
        ' Each Go of one interface object shows a new dialog: the second saves 9 as well.
        GoTwice(Of InProcess.frmTaskEditor)(l_Folder, l_TaskID, New InProcess.TaskEditorInterfaceObject(), TaskModuleCommand.EditTask,
                                            Sub(i_Form)
                                                FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlRequiredInputValue").Text = "9"
                                                FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnOK").Go()
                                            End Sub)
        ' The editor caption shows the first 8 characters of the task ID, and the field shows the
        ' stored value 5.
        Assert.Equal("Task Editor [Task " & l_TaskID.ToString().Substring(0, 8) & "] 5", l_Shown)
        ' The edit saved 7 as version 2, after the same 16-byte header.
        Assert.Equal(BitConverter.GetBytes(7), File.ReadAllBytes(Path.Combine(TaskFolder(l_Folder, l_TaskID), "version2.bin")).Skip(16))
        ' The two Go calls of GoTwice save versions 3 and 4, so finding 9 in version 4 shows the
        ' second dialog saved too.
        Assert.Equal(BitConverter.GetBytes(9), File.ReadAllBytes(Path.Combine(TaskFolder(l_Folder, l_TaskID), "version4.bin")).Skip(16))
    End Sub

    <Fact>
    Public Sub EmptyGuess_IsRejectedBeforeAnAttemptIsCounted()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        CreateTask(l_Folder, l_TaskID, "5")
        Dim l_Message As String = Nothing
        FormDriver.WhenShown(Of InProcess.frmTaskRunner)(Sub(i_Form)
                                                              FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                                                                           l_Message = i_Box.MessageText
                                                                                                           FormDriver.Find(Of RALVONORoundedButton)(i_Box, "btnOK").Go()
                                                                                                       End Sub)
                                                              ' The click goes straight to OnClick with the entry
                                                              ' left empty, and the box handler registered above
                                                              ' records the answer.
                                                              FormDriver.Raise(FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnGuess"), "OnClick", EventArgs.Empty)
                                                              ' Cancel then closes the runner, so the run ends
                                                              ' with no valid guess.
                                                              FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnCancel").Go()
                                                          End Sub)
        Using l_Run As New HostedModule(l_Folder, GetType(InProcess.TaskRunnerInterfaceObject), TaskModuleCommand.RunTask, l_TaskID)
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
        Assert.Equal("Please enter a number.", l_Message)
        ' No attempt: nothing reached the host, not even a recording or the status.
        Assert.False(File.Exists(Path.Combine(TaskFolder(l_Folder, l_TaskID), "status.txt")))
        Assert.Empty(Directory.GetFiles(Path.Combine(l_Folder, "recordings")))
    End Sub

    <Fact>
    Public Sub Main_ShowsTheRunnerWithoutAHost()
        Dim l_Shown As String = Nothing
        FormDriver.WhenShown(Of InProcess.frmTaskRunner)(Sub(i_Form)
                                                              l_Shown = i_Form.Text & " [" & FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlEnteredValue").Text & "]"
                                                              FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnCancel").Go()
                                                          End Sub)
        ' Main returns only after the runner is closed by the handler registered above.
        InProcess.clsMain.Main()
        ' The designer's caption and an empty entry: no task was loaded and no caption set.
        Assert.Equal("frmTaskRunner []", l_Shown)
    End Sub

End Class
