Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.TaskModuleInterface

' J4, J5: 003 TestTaskModule's TestTool through the example host, and its ResultViewer.
Public Class TestTaskModuleTests

    <Fact>
    Public Sub TestTool_ShowsItsFormInTheHostsBackgroundColour()
        ' The handler given to FormDriver.WhenShown fills this once the tool's form appears, so it
        ' is read only after the hosted run below has finished.
        Dim l_BackColor As Color
        FormDriver.WhenShown(Of TestTaskModule.frmTestTool)(Sub(i_Form)
                                                                 l_BackColor = i_Form.BackColor
                                                                 ' Closing the form inside the handler lets the tool
                                                                 ' return, so the host can go on to terminate and the
                                                                 ' Using block is not left waiting.
                                                                 i_Form.Close()
                                                             End Sub)
        Using l_Run As New HostedModule(TestFolder.Create(), GetType(TestTaskModule.TestTool), TaskModuleCommand.RunTool, Guid.NewGuid())
            Assert.True(l_Run.Started)
            ' The colour is compared through ToArgb because Color equality also compares names,
            ' and a named colour would not equal one made by FromArgb.
            Assert.Equal(Color.FromArgb(9, 16, 123).ToArgb(), l_BackColor.ToArgb())
            ' Lines() is the host's log, and the terminate entry shows the run ended normally
            ' after the form closed.
            Assert.Contains("host: Terminate", l_Run.Lines())
        End Using
    End Sub

    <Fact>
    Public Sub TestTool_OtherCommandsAreNotSupported()
        ' Only RunTool is supported, so asking for CreateTask must stop the start, leave Started
        ' false and log the failure text.
        Using l_Run As New HostedModule(TestFolder.Create(), GetType(TestTaskModule.TestTool), TaskModuleCommand.CreateTask, Guid.NewGuid())
            Assert.False(l_Run.Started)
            Assert.Contains("host: Go(CreateTask) failed: TaskModuleCommand not supported", l_Run.Lines())
        End Using
    End Sub

    <Fact>
    Public Sub ResultViewer_ShowsInsideTheWindowOfTheHandle()
        ' The host window is red at a fixed place and size, so any point well inside its 500 by
        ' 350 client area shows red until the viewer covers it.
        Using l_HostWindow As New Form With {.BackColor = Color.Red, .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .ClientSize = New Size(500, 350)},
              l_Viewer As New TestTaskModule.ResultViewer()
            l_HostWindow.Show()
            ' The viewer is parented by the raw window handle, as a host in another process would
            ' pass it, not through the Controls collection.
            l_Viewer.SetParent(l_HostWindow.Handle)
            l_Viewer.Show()

            ' The viewer's own colour shows where the host window's red was.
            Assert.True(FormDriver.WaitFor(Function() FormDriver.ScreenPixel(l_HostWindow, New Point(300, 200)) = l_Viewer.BackColor.ToArgb()))
        End Using
    End Sub

End Class
