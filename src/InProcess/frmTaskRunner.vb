' Windows Form that runs a guess-the-number task for the host through its InterfaceObject, which
' must be set before StartRunning. StartRunning asks the host for the last task version, resets
' the run state and shows the form modally. Each valid guess records a frame, starting the host
' recording on first use, and counts as an attempt. A matching guess sets Completed and closes the
' form. Closing runs EndTask, which, after at least one attempt, finishes the recording, sends two
' results and reports the completion status.
Imports System.IO
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base.Streams.StreamMethods

Public Class frmTaskRunner
    Private m_Task As Task
    Public Property Task() As Task
        Get
            Return m_Task
        End Get
        Set(ByVal value As Task)
            m_Task = value
        End Set
    End Property

    Private m_TaskRecording As TaskRecording
    Private m_TaskResults As Collection
    Private m_InterfaceObject As TaskRunnerInterfaceObject
    Public Property InterfaceObject() As TaskRunnerInterfaceObject
        Get
            Return m_InterfaceObject
        End Get
        Set(ByVal value As TaskRunnerInterfaceObject)
            m_InterfaceObject = value
        End Set
    End Property

    Private m_TaskCompletionStatus As TaskModuleInterface.TaskCompletionStatus
    Private m_StartTime As Date
    Private m_NumAttempts As Integer

    Private m_RunState As TaskRecording.RunStateFrame

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Task = New Task
        m_TaskRecording = New TaskRecording
        If m_TaskResults Is Nothing Then
            m_TaskResults = New Collection
        Else
            m_TaskResults.Clear()
        End If

    End Sub

    Private Sub frmTaskRunner_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        EndTask()
    End Sub

    Private Sub btnGuess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuess.Click

        ' Empty or non-numeric text is rejected before the attempt is recorded or counted.
        If Not GetIntegerFromString(Me.ctlEnteredValue.Text, m_RunState.EnteredDigit) Then
            DisplayCustomMessageBox("Information", "Please enter a number.")
            ctlEnteredValue.Focus()
            Exit Sub
        End If
        GetPage()
        AddFrameToRecording()
        m_NumAttempts += 1

        If (m_RunState.EnteredDigit = Me.Task.RequiredInputValue) Then
            m_TaskCompletionStatus = TaskModuleInterface.TaskCompletionStatus.Completed
            ' Close raises FormClosing, so EndTask sends Completed to the host.
            Close()
        Else
            DisplayCustomMessageBox("Information", "Incorrect guess.")
            ctlEnteredValue.Focus()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub GetPage()

        ' Frame time is measured from m_StartTime, which InitializeTaskRun sets.
        ' AddFrameToRecording calls GetPage again, so the recorded frame carries a fresh time.
        m_RunState.FrameTimeInMilliseconds = MilliSecondsBetween(m_StartTime, Now)

        m_RunState.EnteredDigit = CInt(Me.ctlEnteredValue.Text)

    End Sub

    Private Sub SetPage()

    End Sub

    Private Sub ClearTask()
        Me.Task.Clear()
        m_TaskRecording.Clear()
        m_TaskResults.Clear()
    End Sub

    Private Sub InitializeTaskRun()
        ' The status stays Started unless a guess matches, so Cancel reports Started.
        m_TaskCompletionStatus = TaskModuleInterface.TaskCompletionStatus.Started
        m_NumAttempts = 0
        m_StartTime = Now
    End Sub

    Private Sub StartRecording()

        ' When the host cannot create recordings, nothing starts, and AddFrameToRecording repeats
        ' this check on every guess.
        If (Me.InterfaceObject.HostSupportsCreatingTaskRecordingForCurrentTask) Then
            Dim l_Stream As Stream = Me.InterfaceObject.CreateTaskRecordingForCurrentTask(GlobalConstants.TaskRecordingType_GuessTheDigit)
            m_TaskRecording.StartRecording(l_Stream, Task)
        End If

    End Sub

    Private Sub AddFrameToRecording()

        If (Not m_TaskRecording.IsRecording) Then
            StartRecording()
        End If

        If (m_TaskRecording.IsRecording) Then
            GetPage()
            m_TaskRecording.AddFrame(m_RunState)
        End If

    End Sub

    Private Sub EndTask()

        ' With no attempts, for example Cancel before any guess, nothing is recorded, sent or
        ' reported, not even the Started status.
        If (m_NumAttempts = 0) Then Exit Sub

        If m_TaskRecording.IsRecording Then
            m_TaskRecording.EndRecording()
            ' The duration is the last frame's time in seconds: 4500 ms becomes 4.5.
            Me.InterfaceObject.SetCurrentTaskRecordingDuration(CSng(m_RunState.FrameTimeInMilliseconds / 1000.0))
            SetHostedTaskRecordingImage()
            Me.InterfaceObject.CloseCurrentTaskRecording()
        End If

        If (Me.InterfaceObject.HostSupportsSavingTaskResults) Then
            GetTaskResults()
            SendTaskResultsToHost()
        End If

        Me.InterfaceObject.SetTaskCompletionStatus(m_TaskCompletionStatus)

    End Sub

    ''' <summary>
    ''' Builds two results: the attempt count as an integer, then a text based on that count. Two
    ''' attempts give "You were quick"; three or more give "You were slow".
    ''' </summary>
    Private Sub GetTaskResults()

        Dim l_TaskResult As TaskResult

        l_TaskResult = New TaskResult
        m_TaskResults.Add(l_TaskResult)
        l_TaskResult.TypeID = GlobalConstants.TaskResultType_GuessTheDigit
        StreamSave_Integer(l_TaskResult.Stream, m_NumAttempts)

        l_TaskResult = New TaskResult
        m_TaskResults.Add(l_TaskResult)
        l_TaskResult.TypeID = GlobalConstants.TaskResultType_CustomResult
        If m_NumAttempts < 3 Then
            StreamSave_AnsiString(l_TaskResult.Stream, "You were quick")
        Else
            StreamSave_AnsiString(l_TaskResult.Stream, "You were slow")
        End If
    End Sub

    Private Sub SendTaskResultsToHost()
        Dim l_TaskResult As TaskResult
        Dim l_TaskResultItem As TaskResultItem
        Dim index As Integer

        ' The VB Collection is 1-based, so the loop runs from 1 to Count. Each stream is rewound
        ' because GetTaskResults left it positioned after the written data.
        For index = 1 To m_TaskResults.Count

            l_TaskResult = CType(m_TaskResults.Item(index), TaskResult)
            RewindStream(l_TaskResult.Stream)
            l_TaskResultItem = New TaskResultItem
            l_TaskResultItem.TypeID = l_TaskResult.TypeID
            l_TaskResultItem.Stream = l_TaskResult.Stream
            l_TaskResultItem.WasRun = True
            Me.InterfaceObject.AddTaskResultItem(l_TaskResultItem)

        Next index
    End Sub

    Private Sub SetHostedTaskRecordingImage()
        Dim l_Bitmap As System.Drawing.Bitmap = Nothing
        Dim l_Stream As MemoryStream

        Try
            'This picture is just static in this demo.  You will want to replace it with a shot of
            'the current state of your gui as your task runs.
            l_Bitmap = New System.Drawing.Bitmap(ExampleImageFileName())
            ' The bitmap is encoded as PNG to match the MediaItemFormat_PNG ID sent with it. It is
            ' disposed in Finally even if the save or the host call fails.
            l_Stream = New MemoryStream
            l_Bitmap.Save(l_Stream, System.Drawing.Imaging.ImageFormat.Png)
            RewindStream(l_Stream)

            Me.InterfaceObject.SetCurrentTaskRecordingImage(l_Stream, GlobalConstants.MediaItemFormat_PNG)
        Finally
            If l_Bitmap IsNot Nothing Then
                l_Bitmap.Dispose()
            End If
            l_Stream = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' InitializeTaskRun runs just before ShowDialog, so the run's clock starts when the form
    ''' opens. ShowDialog returns only after the form closes, and by then EndTask has already
    ''' reported to the host.
    ''' </summary>
    Public Sub StartRunning()
        Me.InterfaceObject.LoadLastTaskVersionFromHost()
        SetPage()
        InitializeTaskRun()

        ShowDialog()
    End Sub

    Public Sub SetCaption(ByVal i_TaskName As String)
        Me.Text = "Task Runner [" & i_TaskName & "]"
    End Sub

End Class
