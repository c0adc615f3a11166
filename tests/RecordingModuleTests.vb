Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject

' J8-J10: 011 InProcess's recording player, recording editor and result item viewer, through the
' example host, on the recording and results that a task run left there.
Public Class RecordingModuleTests

    ' A task with 5 and one run of it; returns the run's recording id.
    Private Shared Function RunOnce(ByVal i_Folder As String, ByVal i_TaskID As Guid, ByVal i_PauseMilliseconds As Integer, ByVal ParamArray i_Guesses() As String) As Guid
        ' RunTask's result is disposed at once, so only what the run left in the folder is used.
        ' Single() needs exactly one .bin under recordings, which holds only in a fresh folder,
        ' and that file's name is the recording id.
        InProcessTests.CreateTask(i_Folder, i_TaskID, "5")
        InProcessTests.RunTask(i_Folder, i_TaskID, i_PauseMilliseconds, i_Guesses).Dispose()
        Return New Guid(Path.GetFileNameWithoutExtension(Directory.GetFiles(Path.Combine(i_Folder, "recordings"), "*.bin").Single()))
    End Function

    ' The frames of a recording as (time, digit) pairs.
    Private Shared Function Frames(ByVal i_Folder As String, ByVal i_RecordingID As Guid) As Integer()()
        ' The reader goes in file order. It skips 16 bytes, then reads an Int32 length and skips
        ' that many bytes, then reads an Int32 frame count. For each frame it skips 16 bytes and
        ' reads two Int32s, time first and digit second.
        Using l_Reader As New BinaryReader(File.OpenRead(Path.Combine(i_Folder, "recordings", i_RecordingID.ToString() & ".bin")))
            l_Reader.ReadBytes(16)
            l_Reader.ReadBytes(l_Reader.ReadInt32())
            ' Select is lazy, so ToArray must run inside the Using. Otherwise the reads would
            ' happen after the reader is closed.
            Return Enumerable.Range(0, l_Reader.ReadInt32()).Select(Function(i_Index)
                                                                         l_Reader.ReadBytes(16)
                                                                         Return New Integer() {l_Reader.ReadInt32(), l_Reader.ReadInt32()}
                                                                     End Function).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' This only sets up a check for the next frmCustomMsgBox, so callers set it before the click
    ''' that shows the box. It asserts the message text and then presses the named button.
    ''' </summary>
    Private Shared Sub AnswerMessage(ByVal i_Text As String, ByVal i_Button As String)
        FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                     Assert.Equal(i_Text, i_Box.MessageText)
                                                     FormDriver.Find(Of RALVONORoundedButton)(i_Box, i_Button).Go()
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub Player_ShowsPlaysStopsAndCreatesATaskAndAnImage()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        ' A 1000 ms pause between the guesses "3" and "5" gives two frames about a second apart.
        ' Stop can then act between them.
        Dim l_RecordingID As Guid = RunOnce(l_Folder, l_TaskID, 1000, "3", "5")
        Dim l_Seen As New List(Of String)

        FormDriver.WhenShown(Of InProcess.frmTaskRecordingPlayer)(
            Sub(i_Form)
                Dim l_Number As TextBox = FormDriver.Find(Of TextBox)(i_Form, "ctlGuessNumber"), l_Value As TextBox = FormDriver.Find(Of TextBox)(i_Form, "ctlEnteredValue")
                Dim l_Play As Button = FormDriver.Find(Of Button)(i_Form, "btnPlay")
                l_Seen.Add(i_Form.Text)
                ' "Duration (seconds): " is 20 characters, so 21 keeps only the whole-seconds
                ' digit. Later digits could differ by rounding.
                l_Seen.Add(FormDriver.Find(Of Label)(i_Form, "ctlDuration").Text.Substring(0, 21))
                l_Seen.Add(FormDriver.Find(Of Label)(i_Form, "ctlTotalFrames").Text)

                ' Stop before the second frame, a second after the first.
                l_Play.PerformClick()
                ' Frame 1 is shown here. Play becoming enabled again after Stop is the sign that
                ' playback has ended.
                Assert.True(FormDriver.WaitFor(Function() l_Number.Text = "1"))
                FormDriver.Find(Of Button)(i_Form, "btnStop").PerformClick()
                Assert.True(FormDriver.WaitFor(Function() l_Play.Enabled))
                l_Seen.Add(l_Number.Text & "=" & l_Value.Text)

                ' Played through, both frames in turn.
                l_Play.PerformClick()
                ' Frame number 2 together with an enabled Play button means playback reached the
                ' end by itself.
                Assert.True(FormDriver.WaitFor(Function() l_Number.Text = "2" AndAlso l_Play.Enabled))
                l_Seen.Add(l_Number.Text & "=" & l_Value.Text)

                ' Each box gets its own check, set before the button that raises it.
                AnswerMessage("Task created.", "btnOK")
                FormDriver.Find(Of Button)(i_Form, "btnCreateTask").PerformClick()
                AnswerMessage("Image saved.", "btnOK")
                FormDriver.Find(Of Button)(i_Form, "btnSaveImage").PerformClick()
                FormDriver.Find(Of Button)(i_Form, "btnClose").PerformClick()
            End Sub)
        ' The handlers above are already set up, so they run while the host drives
        ' PlayTaskRecording. Closing the form makes the host log CloseTaskRecording for this id,
        ' then Terminate.
        Using l_Run As New HostedModule(l_Folder, GetType(InProcess.TaskRecordingPlayerInterfaceObject), TaskModuleCommand.PlayTaskRecording, l_RecordingID)
            Assert.Contains(l_Run.Lines(), Function(i_Line) i_Line.StartsWith("host: CloseTaskRecording " & l_RecordingID.ToString()))
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
        ' The same command is run again through InProcessTests.GoTwice, with Close as the only
        ' action on the form.
        InProcessTests.GoTwice(Of InProcess.frmTaskRecordingPlayer)(l_Folder, l_RecordingID, New InProcess.TaskRecordingPlayerInterfaceObject(), TaskModuleCommand.PlayTaskRecording,
                                                                    Sub(i_Form) FormDriver.Find(Of Button)(i_Form, "btnClose").PerformClick())

        ' The second frame's time, in ms, is taken as the duration. For example, 1012 becomes
        ' 1.012, which formats as "1.01", and its first character "1" is compared with the
        ' truncated label.
        Dim l_Duration As Double = Frames(l_Folder, l_RecordingID)(1)(0) / 1000.0
        Assert.Equal(New String() {"Task Recording Player [Recording of Task " & l_TaskID.ToString().Substring(0, 8) & "]",
                                   "Duration (seconds): " & l_Duration.ToString("0.00").Substring(0, 1), "Total frames: 2", "1=3", "2=5"}, l_Seen.ToArray())

        ' The created task holds the recording's task; the image is a PNG.
        Dim l_Created As String = Directory.GetDirectories(Path.Combine(l_Folder, "tasks")).Single(Function(i_Task) Path.GetFileName(i_Task) <> l_TaskID.ToString())
        ' The created task's name is built from the recording name "Recording of Task " plus the
        ' first 8 characters of the task id, the same name shown in the player title.
        Assert.Contains("Name=Created from recording 'Recording of Task " & l_TaskID.ToString().Substring(0, 8) & "'", File.ReadAllLines(Path.Combine(l_Created, "task.txt")))
        ' The new task's version1.bin must equal the original byte for byte.
        Assert.Equal(File.ReadAllBytes(Path.Combine(l_Folder, "tasks", l_TaskID.ToString(), "version1.bin")), File.ReadAllBytes(Path.Combine(l_Created, "version1.bin")))
        ' Only one .bin may be under media, and only its first four bytes are checked.
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, File.ReadAllBytes(Directory.GetFiles(Path.Combine(l_Folder, "media"), "*.bin").Single()).Take(4))
    End Sub

    <Fact>
    Public Sub Editor_RemovesAFrameSavesAndAsksToSaveOnClose()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        ' With no pause, three guesses give three frames whose digits are 1, 3 and 5.
        Dim l_RecordingID As Guid = RunOnce(l_Folder, l_TaskID, 0, "1", "3", "5")
        ' The frame times are captured before editing, so the expected times after the removal can
        ' be worked out from them.
        Dim l_Before()() As Integer = Frames(l_Folder, l_RecordingID)
        Dim l_Totals As New List(Of String)

        FormDriver.WhenShown(Of InProcess.frmTaskRecordingEditor)(
            Sub(i_Form)
                Dim l_Number As RALVONOTextBox = FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlFrameNumber"), l_Total As RALVONOTextBox = FormDriver.Find(Of RALVONOTextBox)(i_Form, "ctlTotalFrames")
                Dim l_Remove As RALVONORoundedButton = FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnRemoveFrame")
                l_Totals.Add(FormDriver.Find(Of RoundedArea)(i_Form, "RoundedAreaBackdrop").Caption)
                l_Totals.Add(l_Total.Text)
                ' A frame that is not there, and text that is not a number, are rejected.
                For Each l_Text As String In {"3", "x"}
                    ' Indices are zero-based, so "3" is past the last of three frames and "x" does
                    ' not parse. A separate message check is set up for each attempt.
                    l_Number.Text = l_Text
                    AnswerMessage("Invalid frame index.", "btnOK")
                    ' The rounded button is clicked by raising its OnClick through
                    ' FormDriver.Raise rather than with PerformClick.
                    FormDriver.Raise(l_Remove, "OnClick", EventArgs.Empty)
                Next
                ' Removing index 1 drops the frame with digit 3. Save then writes the two
                ' remaining frames, and the total shows "2".
                l_Number.Text = "1"
                FormDriver.Raise(l_Remove, "OnClick", EventArgs.Empty)
                FormDriver.Raise(FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnSave"), "OnClick", EventArgs.Empty)
                l_Totals.Add(l_Total.Text)

                ' Another edit, then Close: it asks, and No leaves the saved recording.
                l_Number.Text = "0"
                ' This second removal is never saved. Answering No below keeps the file as it was
                ' at the last Save.
                FormDriver.Raise(l_Remove, "OnClick", EventArgs.Empty)
                AnswerMessage("Do you want to save the recording?", "btnNo")
                FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnClose").Go()
            End Sub)
        Using l_Run As New HostedModule(l_Folder, GetType(InProcess.TaskRecordingEditorInterfaceObject), TaskModuleCommand.EditTaskRecording, l_RecordingID)
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
        InProcessTests.GoTwice(Of InProcess.frmTaskRecordingEditor)(l_Folder, l_RecordingID, New InProcess.TaskRecordingEditorInterfaceObject(), TaskModuleCommand.EditTaskRecording,
                                                                    Sub(i_Form) FormDriver.Find(Of RALVONORoundedButton)(i_Form, "btnClose").Go())

        ' The expected totals are read before the edits ("3") and after Save ("2"). The unsaved
        ' removal does not show in them.
        Assert.Equal(New String() {"Task Recording Editor [Recording of Task " & l_TaskID.ToString().Substring(0, 8) & "]", "3", "2"}, l_Totals.ToArray())
        ' Frame 1 is gone and the last frame moved up by the gap it leaves.
        Dim l_Closed As Integer = l_Before(2)(0) - (l_Before(1)(0) - l_Before(0)(0))
        ' With those example times, the file afterwards holds {0, 1} and {50, 5}.
        Assert.Equal(New Integer()() {New Integer() {l_Before(0)(0), 1}, New Integer() {l_Closed, 5}}, Frames(l_Folder, l_RecordingID))
        ' Duration is the new last time in seconds, as a Single in invariant culture. The example
        ' value 50 gives "Duration=0.05".
        Assert.Contains("Duration=" & (l_Closed / 1000.0F).ToString(Globalization.CultureInfo.InvariantCulture), File.ReadAllLines(Path.Combine(l_Folder, "recordings", l_RecordingID.ToString() & ".txt")))
    End Sub

    <Fact>
    Public Sub Viewer_ShowsTheItemsTextInsideTheHostWindowInItsColours()
        Dim l_Folder As String = TestFolder.Create(), l_TaskID As Guid = Guid.NewGuid()
        ' Only the task's folder is needed here. The returned recording id is not used.
        RunOnce(l_Folder, l_TaskID, 0, "5")
        ' A third item that was not run: the host highlights it.
        Dim l_NotRun As New TaskResultItem With {.Name = "Bonus", .DisplayFormat = TaskResultItemDisplayFormat.UseViewer}
        ' WasRun is left unset, and the host's text for the item reads "Bonus: not run". The
        ' item's own stream carries the text the viewer shows.
        StreamMethods.StreamSave_AnsiString(l_NotRun.Stream, "Not reached")
        Using l_File As Stream = File.Create(Path.Combine(l_Folder, "tasks", l_TaskID.ToString(), "result3.bin"))
            l_NotRun.SaveToStream(l_File)
        End Using

        ' ViewTaskResultItems is given the task id, not a recording id.
        Using l_Run As New HostedModule(l_Folder, GetType(InProcess.TaskResultItemViewerInterfaceObject), TaskModuleCommand.ViewTaskResultItems, l_TaskID)
            Assert.True(l_Run.Started)
            Dim l_Handle As UInteger
            ' GetHandle returns the module's window handle as a UInteger. Control.FromHandle then
            ' finds the viewer, which lives in this same process.
            l_Run.Host.TaskModule.GetHandle(l_Handle)
            Dim l_Viewer As Control = Control.FromHandle(New IntPtr(l_Handle))
            ' The labels are taken in Controls order: the item's text first, then the host's text.
            Dim l_Labels() As RALVONOLabel = l_Viewer.Controls.OfType(Of RALVONOLabel)().ToArray()

            Assert.Equal("Task result text: Not reached", l_Labels(0).Text)
            Assert.Equal("Associated text returned by Task Module Host interface: Bonus: not run", l_Labels(1).Text)
            ' Color.Equals also compares the colour's name, so this checks for the named Red. The
            ' other colours are compared by ARGB only.
            Assert.Equal(Color.Red, l_Labels(0).ForeColor)
            Assert.Equal(Color.White.ToArgb(), l_Labels(1).ForeColor.ToArgb())
            Assert.Equal(Color.FromArgb(9, 16, 123).ToArgb(), l_Viewer.BackColor.ToArgb())
            Assert.Equal(l_Run.Host.Window.ClientSize.Width, l_Viewer.Width)
            ' The second label ends below the first and still inside the viewer's client area.
            Assert.InRange(l_Labels(1).Bottom, l_Labels(0).Bottom, l_Viewer.ClientSize.Height)

            ' Placed inside the host's window: the viewer's colour shows there.
            Assert.True(FormDriver.WaitFor(Function() FormDriver.ScreenPixel(l_Run.Host.Window, New Point(400, 590)) = l_Viewer.BackColor.ToArgb()))
        End Using
    End Sub

End Class
