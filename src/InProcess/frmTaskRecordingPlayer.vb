' Plays back a loaded task recording in a modal form, stepping through its frames on a background
' thread while the form shows the guess count, the entered value and the elapsed time. The host
' hands over the recording with LoadTaskRecordingFromStream and then calls StartPlaying, and the
' Play button starts Engine_Go through an asynchronous delegate. The engine loop polls the clock,
' moves to the next frame when that frame's time is reached, and sends each update to the UI
' thread with Invoke into UpdateForm. It finishes through Completed, which resets the play state
' and the buttons. Stop and close requests are flags set on the UI thread and read by the engine
' after each update.
Imports InProcess.TaskRecording
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports RALVONO.Common
Imports RALVONO.Common.Core
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.TouchscreenControls
Imports TaskModuleInterface.Net
Imports TaskModuleInterface.Net.TaskObjectFactory

Public Class frmTaskRecordingPlayer
#Region "Data Types"
    ''' <summary>
    ''' Value type holding what the form displays, so each pass into the engine or into UpdateForm
    ''' hands over a copy rather than shared state.
    ''' </summary>
    Public Structure TaskRecordingFrameDisplayData
        Public GuessNumber As Integer
        Public GuessedValueString As String
        Public PlayTimeInMilliseconds As Integer
    End Structure
#End Region

#Region "Enums"
    Public Enum enmPlayState
        None
        Playback
    End Enum
#End Region

#Region "Delegates"
    Private Delegate Sub Engine_Go_Delegate(ByVal i_DisplayFrame As TaskRecordingFrameDisplayData)
    Private Delegate Sub UpdateForm_Delegate(ByVal i_RequiresFrameUpdate As Boolean, ByVal i_RequiresButtonStateUpdate As Boolean, ByVal i_DisplayFrame As TaskRecordingFrameDisplayData, ByRef o_Stop As Boolean)
    Private Delegate Sub Completed_Delegate()
#End Region

#Region "Member variables - Form"
    Private m_Form As Form
    Private m_StopRequested As Boolean
    Private m_CloseRequested As Boolean
    Private m_InterfaceObject As TaskRecordingPlayerInterfaceObject

    ''' <summary>
    ''' UI-thread copy of the display data, replaced on each UpdateForm; the engine works on its own
    ''' copy in Engine_DisplayFrame.
    ''' </summary>
    Private m_DisplayFrame As TaskRecordingFrameDisplayData    ' The current data, including the current time.
#End Region

#Region "Member variables - Engine"
    ' We don't want to read from the stream while playing it back (because of the file
    ' I/O), so we read all the stream frames in advance while paused (probably when
    ' the stream is loaded).

    Public TaskRecording As TaskRecording

    ''' <summary>
    ''' Filled by GetFirstFrame and then by GetNextFrameFromCurrentStreamPosition, together with
    ''' Engine_IsLastFrame, which marks that no frame follows this one.
    ''' </summary>
    Private Engine_NextFrame As RunStateFrame      ' Frame we are waiting to be output (based on the time the frame specifies).
    Private Engine_IsLastFrame As Boolean

    Private Engine_DisplayFrame As TaskRecordingFrameDisplayData    ' The current data, including the current time.
    ''' <summary>
    ''' Playback time is measured from this moment, so frame times are relative to when the engine
    ''' started rather than to wall-clock time.
    ''' </summary>
    Private Engine_StartPlayTime As DateTime

    ''' <summary>
    ''' Set to Playback by User_Go on the UI thread and again by the engine, and cleared only in
    ''' Completed; it drives Engine_IsPlaying, which gates the buttons and closing.
    ''' </summary>
    Private m_Engine_PlayState As enmPlayState
    Private m_Engine_ErrorText As String
#End Region

#Region "Properties - Form"
    Public Property InterfaceObject() As TaskRecordingPlayerInterfaceObject
        Get
            Return m_InterfaceObject
        End Get
        Set(ByVal Value As TaskRecordingPlayerInterfaceObject)
            m_InterfaceObject = Value
        End Set
    End Property
#End Region

#Region "Properties - Engine"
    Public ReadOnly Property Engine_IsPlaying() As Boolean
        Get
            Return Engine_PlayState = enmPlayState.Playback
        End Get
    End Property

    Public ReadOnly Property Engine_PlayState() As enmPlayState
        Get
            Return m_Engine_PlayState
        End Get
    End Property

    Public ReadOnly Property Engine_ErrorText() As String
        Get
            Return m_Engine_ErrorText
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Create a new TaskRecording object that this template task will act as a viewer for.
        ' It's tempting to make this a Public member and initialize it in the declarations, 
        ' so it would be a member of the form, but this is a bad 
        ' idea because the objects that are created in-line can be accessed before the InitializeComponent() method
        TaskRecording = New TaskRecording()

        InitializeEngine()
    End Sub
#End Region

#Region "Event handlers"
    ''' <summary>
    ''' While playing, the close is cancelled and turned into a stop request. Completed closes the
    ''' form once the engine thread has finished. Otherwise the recording is closed at the host.
    ''' </summary>
    Private Sub frmTaskRecordingPlayer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' When a close is cancelled here, Completed later calls Close after clearing the play
        ' state, so this check is false the second time and the recording is closed at the host.
        If Engine_IsPlaying Then
            m_StopRequested = True
            m_CloseRequested = True
            e.Cancel = True
        Else
            CloseTaskRecording()
        End If
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        ' Guards against a click arriving while the engine is already running.
        If Engine_IsPlaying Then
            Exit Sub
        End If

        User_Go(Me)
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' Only sets a flag; the engine sees it after its next form update, which happens within
        ' about one loop tick.
        m_StopRequested = True
    End Sub

    Private Sub btnCreateTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateTask.Click
        Dim l_Task As New Task()
        Dim l_TaskRecordingStream As IO.Stream
        Dim l_DisplayName As String
        Dim l_Description As String
        Dim l_TaskID As Guid

        Try
            l_DisplayName = "Created from recording '" & InterfaceObject.TaskRecordingName & "'"
            l_Description = "" ' Keep it simple.
            l_TaskRecordingStream = New MemoryStream

            ' The task is built from the recording, serialized into a memory stream and rewound so
            ' the host reads it from the start.
            TaskRecording.LoadTaskFromTaskRecordingStream(l_Task)
            l_Task.SaveToStream(l_TaskRecordingStream)
            RewindStream(l_TaskRecordingStream)

            InterfaceObject.CreateUserTask(GlobalConstants.TaskTypeID, l_DisplayName, l_Description, GlobalConstants.TaskRunnerTaskModuleID, l_TaskRecordingStream, False, False, Nothing, l_TaskID)
            DisplayCustomMessageBox("Information", "Task created.")

        Finally
            l_Task = Nothing
        End Try
    End Sub

    Private Sub btnSaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveImage.Click
        Dim l_MediaItemStream As IO.Stream
        Dim l_DisplayName As String
        Dim l_Description As String
        Dim l_MediaItemID As Guid
        Dim l_Image As Bitmap

        Try
            l_DisplayName = "Saved image " & Format(Now, "d/M/yyyy")
            l_Description = "Saved from template task recording player"

            Try
                ' The host creates the media item and returns the stream to write into, together
                ' with the item ID that is closed in the Finally below.
                InterfaceObject.CreateUserMediaItem(l_DisplayName, l_Description, GlobalConstants.MediaItemFormat_PNG, l_MediaItemID, l_MediaItemStream)

                l_Image = New Bitmap(ExampleImageFileName())

                ' Save the screen shot directly to this stream:
                l_Image.Save(l_MediaItemStream, ImageFormat.Png)

            Finally
                l_MediaItemStream = Nothing
                ' Runs whether or not the save succeeded, so the media item is always closed once
                ' creation was attempted.
                InterfaceObject.CloseMediaItem(l_MediaItemID)
            End Try
            ' Reached only when the image was saved.
            DisplayCustomMessageBox("Information", "Image saved.")

        Finally
            If l_Image IsNot Nothing Then
                l_Image.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub
#End Region

#Region "Methods - Form"
    ''' <summary>
    ''' Sets up the shared flags and the form used for Invoke, then starts Engine_Go on a thread
    ''' pool thread, passing a copy of the current display data.
    ''' </summary>
    Private Sub User_Go(ByVal i_Form As Form)
        m_Form = i_Form
        m_StopRequested = False
        m_CloseRequested = False
        ' Playing from this click on, so a second click before the engine thread starts does not
        ' start a second engine.
        m_Engine_PlayState = enmPlayState.Playback

        Dim l_Delegate As New Engine_Go_Delegate(AddressOf Engine_Go)
        ' The delegate itself is passed as the async state object; no callback is given, and
        ' completion is signalled through Engine_Completed instead.
        l_Delegate.BeginInvoke(m_DisplayFrame, Nothing, l_Delegate)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke from the engine, so the controls and m_DisplayFrame are
    ''' touched only here.
    ''' </summary>
    Private Sub UpdateForm(ByVal i_RequiresFrameUpdate As Boolean, _
                           ByVal i_RequiresButtonStateUpdate As Boolean, _
                           ByVal i_DisplayFrame As TaskRecordingFrameDisplayData, _
                           ByRef o_Stop As Boolean)
        m_DisplayFrame = i_DisplayFrame
        SetPage(i_RequiresFrameUpdate)

        If (i_RequiresButtonStateUpdate) Then
            SetButtonState()
        End If
        ' Stop is reported for either a Stop click or a pending close.
        o_Stop = m_StopRequested Or m_CloseRequested
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the engine loop ends, whether it stopped, reached the last frame
    ''' or failed.
    ''' </summary>
    Private Sub Completed()
        ' Cleared before Close so that FormClosing no longer cancels and instead closes the
        ' recording.
        Engine_ClearPlayState()

        If m_CloseRequested Then
            Close()
        End If

        SetButtonState()
        btnPlay.Focus()

        ' An error captured on the engine thread is shown only here, on the UI thread.
        If (Engine_ErrorText <> "") Then
            MsgBox(Engine_ErrorText, MsgBoxStyle.OkOnly, "Error")
        End If
    End Sub

    Private Sub SetCaption()
        Text = "Task Recording Player [" & InterfaceObject.TaskRecordingName & "]"
    End Sub

    Private Sub SetPage(ByVal i_RequiresFrameUpdate As Boolean)
        If (i_RequiresFrameUpdate) Then
            ctlGuessNumber.Text = m_DisplayFrame.GuessNumber
            ctlEnteredValue.Text = m_DisplayFrame.GuessedValueString
        End If

        If Engine_IsPlaying Then
            ' Shown in seconds with two decimals, for example 1234 ms becomes "1.23".
            ctlTime.Text = Format(m_DisplayFrame.PlayTimeInMilliseconds / 1000, "0.00")
        End If
    End Sub

    Private Sub SetButtonState()
        ' Play needs a stopped engine, an attached recording and at least one frame; every other
        ' button is simply the opposite of playing, except Stop.
        btnPlay.Enabled = (Not Engine_IsPlaying) And (TaskRecording.IsAttached) And (TaskRecording.NumFrames > 0)
        btnStop.Enabled = Engine_IsPlaying
        btnClose.Enabled = Not Engine_IsPlaying
        btnCreateTask.Enabled = Not Engine_IsPlaying
        btnSaveImage.Enabled = Not Engine_IsPlaying
    End Sub

    Private Sub SetTaskRecordingMetaData()
        If (TaskRecording Is Nothing) Then Return

        ctlDuration.Text = "Duration (seconds): " & Format(TaskRecording.DurationInMilliseconds / 1000, "0.00")
        ctlTotalFrames.Text = "Total frames: " & TaskRecording.NumFrames
    End Sub

    Private Sub CloseTaskRecording()
        ' We are only allowed one recording object open at a time.
        InterfaceObject.CloseCurrentTaskRecording()
    End Sub

    Private Sub SetHostedTaskRecordingImage()
        Dim l_Image As Bitmap = Nothing
        Dim l_ImageStream As MemoryStream

        Try
            l_Image = New Bitmap(ExampleImageFileName())
            l_ImageStream = New MemoryStream
            l_Image.Save(l_ImageStream, ImageFormat.Png)
            RewindStream(l_ImageStream)
            InterfaceObject.SetCurrentTaskRecordingImage(l_ImageStream, GlobalConstants.MediaItemFormat_PNG)

        Finally
            If l_Image IsNot Nothing Then
                l_Image.Dispose()
            End If
            l_ImageStream = Nothing
        End Try
    End Sub
#End Region

#Region "Methods - Engine"
    Private Sub InitializeEngine()
        m_Engine_PlayState = enmPlayState.None
    End Sub

    Public Sub ClearTaskRecording()
        TaskRecording.Clear()
    End Sub

    ''' <summary>
    ''' If preparing the recording fails, it is cleared before the exception is passed on, so no
    ''' partially loaded recording remains.
    ''' </summary>
    Public Sub LoadTaskRecordingFromStream(ByVal i_Stream As IO.Stream)
        Try
            TaskRecording.PrepareToPlayOrEdit(i_Stream)
            SetCaption()
            SetButtonState()
            SetTaskRecordingMetaData()

        Catch l_Exception As Exception
            ClearTaskRecording()
            Throw l_Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the display data to guess 0, no value and time 0, then blocks in ShowDialog until the
    ''' form closes.
    ''' </summary>
    Public Sub StartPlaying(ByVal i_Win32 As IWin32Window)
        m_DisplayFrame.GuessedValueString = ""
        m_DisplayFrame.GuessNumber = 0
        m_DisplayFrame.PlayTimeInMilliseconds = 0
        SetPage(False)
        ShowDialog(i_Win32)
    End Sub

    Private Sub Engine_Go(ByVal i_DisplayFrame As TaskRecordingFrameDisplayData)
        Dim l_Stop As Boolean
        Dim l_RequiresButtonStateChangingOn As Boolean

        ' True only on the first loop pass, so the buttons are refreshed once after playback
        ' starts and not on every tick.
        l_RequiresButtonStateChangingOn = True

        If Engine_InitializePlayback(i_DisplayFrame) Then
            Try
                Do While True
                    Engine_DisplayFrame.PlayTimeInMilliseconds = MilliSecondsBetween(Engine_StartPlayTime, Now)

                    ' At most one frame is consumed per pass, so if several frame times have
                    ' passed, they are shown on consecutive ticks about 16 ms apart.
                    If (Engine_DisplayFrame.PlayTimeInMilliseconds >= Engine_NextFrame.FrameTimeInMilliseconds) Then
                        ' New frame reached, so update form before getting next frame.
                        Engine_DisplayFrame.GuessNumber += 1
                        Engine_DisplayFrame.GuessedValueString = Engine_NextFrame.EnteredDigit

                        If (Engine_IsLastFrame) Then
                            ' On the last frame the shown time is limited to that frame's own
                            ' time, so the clock does not display more than the recording's end.
                            Engine_DisplayFrame.PlayTimeInMilliseconds = Clamp(Engine_DisplayFrame.PlayTimeInMilliseconds, 0, Engine_NextFrame.FrameTimeInMilliseconds)
                            Engine_UpdateForm(True, False, Engine_DisplayFrame, l_Stop)
                            ' Playback ends after the last frame is shown, whatever the stop flag
                            ' says.
                            l_Stop = True
                            Exit Do

                        Else
                            Engine_UpdateForm(True, l_RequiresButtonStateChangingOn, Engine_DisplayFrame, l_Stop)
                            ' Fetched only after the current frame is shown, so the next frame
                            ' time compared above is always that of the frame still to come.
                            TaskRecording.GetNextFrameFromCurrentStreamPosition(Engine_NextFrame, Engine_IsLastFrame)
                        End If

                    Else
                        Engine_UpdateForm(False, l_RequiresButtonStateChangingOn, Engine_DisplayFrame, l_Stop)
                    End If

                    If l_Stop Then
                        Exit Do
                    Else
                        l_RequiresButtonStateChangingOn = False
                        ' Polls roughly every 16 ms between updates.
                        Thread.Sleep(16)
                    End If
                Loop

            Catch l_Exception As Exception
                ' The message is kept for Completed to show, and Engine_Completed still runs
                ' below.
                m_Engine_ErrorText = l_Exception.Message
            End Try
        End If

        Engine_Completed()
    End Sub

    ''' <summary>
    ''' Loads the first frame and resets the engine's clock and counters, then pushes a full frame
    ''' and button update to the form. It returns False with the error text set if the first frame
    ''' cannot be read, in which case the loop is skipped.
    ''' </summary>
    Private Function Engine_InitializePlayback(ByVal i_DisplayFrame As TaskRecordingFrameDisplayData) As Boolean
        Dim l_Stop As Boolean

        m_Engine_ErrorText = ""
        m_Engine_PlayState = enmPlayState.Playback

        Engine_DisplayFrame = i_DisplayFrame

        Try
            TaskRecording.GetFirstFrame(Engine_NextFrame, Engine_IsLastFrame)

            Engine_StartPlayTime = Now
            Engine_DisplayFrame.GuessNumber = 0
            Engine_DisplayFrame.GuessedValueString = ""
            Engine_DisplayFrame.PlayTimeInMilliseconds = 0

            Engine_UpdateForm(True, True, Engine_DisplayFrame, l_Stop)
            Engine_InitializePlayback = True

        Catch l_Exception As Exception
            m_Engine_ErrorText = l_Exception.Message
            Engine_InitializePlayback = False
        End Try
    End Function

    Private Sub Engine_ClearPlayState()
        m_Engine_PlayState = enmPlayState.None
    End Sub

    Private Sub Engine_UpdateForm(ByVal i_RequiresFrameUpdate As Boolean, _
                                  ByVal i_RequiresButtonStateUpdate As Boolean, _
                                  ByVal i_DisplayFrame As TaskRecordingFrameDisplayData, _
                                  ByRef o_Stop As Boolean)
        ' Invoke blocks the engine thread until UpdateForm has run on the UI thread.
        Dim l_Delegate As New UpdateForm_Delegate(AddressOf UpdateForm)

        m_Form.Invoke(l_Delegate, i_RequiresFrameUpdate, i_RequiresButtonStateUpdate, i_DisplayFrame, o_Stop)
        ' The stop result is read from m_StopRequested after the call, and the close path in
        ' FormClosing also sets that flag.
        o_Stop = m_StopRequested
    End Sub

    Private Sub Engine_Completed()
        ' Moves completion onto the UI thread, since Completed touches the controls and may close
        ' the form.
        Dim l_Delegate As New Completed_Delegate(AddressOf Completed)

        m_Form.Invoke(l_Delegate)
    End Sub
#End Region
End Class
