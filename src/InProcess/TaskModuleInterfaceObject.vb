Imports RALVONO.Common.TouchscreenControls
Imports System.IO

''' <summary>
''' Base for in-process task modules. SetHost must be called before any member that uses m_Host. A
''' derived class overrides only the Start methods for the roles it supports, and the remaining ones
''' throw when Go selects them.
''' </summary>
Public MustInherit Class TaskModuleInterfaceObject
    Implements TaskModuleInterface.ITaskModule

    ''' <summary>
    ''' Filled by reference in LoadTaskInfoFromHost, which Go calls before the creator, editor and
    ''' runner Start methods, so those methods can read TaskName and TaskDescription. For other
    ''' roles they keep whatever an earlier call left, or Nothing.
    ''' </summary>
    Private m_TaskName As String
    Private m_TaskDescription As String
    ''' <summary>
    ''' Filled by reference in LoadTaskRecordingInfoFromHost, which Go calls only before the
    ''' recording player and recording editor Start methods.
    ''' </summary>
    Private m_TaskRecordingName As String
    Private m_TaskRecordingDescription As String
    ''' <summary>
    ''' Set in Go from the host's dialog or control display info. ResizeDisplay reads it for Control
    ''' modules, and derived classes wrap it as the owner of their dialog. It stays zero until a Go
    ''' call with Dialog or Control presentation sets it.
    ''' </summary>
    Private m_ParentWindowHandle As UInt32

    ''' <summary>
    ''' Set only through SetHost. Almost every method below dereferences it without a check, so any
    ''' of them called before SetHost fails with NullReferenceException.
    ''' </summary>
    Private m_Host As TaskModuleInterface.ITaskModuleHost

    ''' <summary>
    ''' Returned to the host by GetErrorString. No shown path resets it after a successful call, so
    ''' it can still hold the message of an earlier failure.
    ''' </summary>
    Private m_ErrorString As String = ""

    ''' <summary>
    ''' The GetHandle interface wrapper catches whatever this throws and records a fixed message
    ''' instead.
    ''' </summary>
    Protected MustOverride Function GetHandle() As UInt32
    ''' <summary>
    ''' Go and ResizeDisplay each call this and branch on the result, so it should give the same
    ''' value every time for one module.
    ''' </summary>
    Protected MustOverride Function GetPresentationType() As TaskModuleInterface.PresentationType
    ''' <summary>
    ''' Derived classes create their form here on demand, and their Start methods call it before
    ''' using the form.
    ''' </summary>
    Protected MustOverride Sub CreateTaskModuleIfNotCreated()

    Public ReadOnly Property Host() As TaskModuleInterface.ITaskModuleHost
        Get
            Return m_Host
        End Get
    End Property

    ''' <summary>
    ''' Public so derived classes can store a failure message before rethrowing, as their Start
    ''' methods do.
    ''' </summary>
    Public Property ErrorString() As String
        Get
            Return m_ErrorString
        End Get
        Set(ByVal Value As String)
            m_ErrorString = Value
        End Set
    End Property

    Public ReadOnly Property ParentWindowHandle() As UInt32
        Get
            Return m_ParentWindowHandle
        End Get
    End Property

    Public ReadOnly Property TaskName() As String
        Get
            Return m_TaskName
        End Get
    End Property

    Public ReadOnly Property TaskDescription() As String
        Get
            Return m_TaskDescription
        End Get
    End Property

    Public ReadOnly Property TaskRecordingName() As String
        Get
            Return m_TaskRecordingName
        End Get
    End Property

    Public ReadOnly Property TaskRecordingDescription() As String
        Get
            Return m_TaskRecordingDescription
        End Get
    End Property

    ''' <summary>
    ''' Two host calls are needed: the current task ID first, then GetTaskInfo for that ID, which
    ''' writes the name and description straight into the fields. The type and runner IDs it also
    ''' returns are dropped when the method ends.
    ''' </summary>
    Private Sub LoadTaskInfoFromHost()
        Dim TaskID As Guid
        Dim TaskTypeID As Guid
        Dim RunnerID As Guid

        m_Host.CurrentTask_GetID(TaskID)
        m_Host.GetTaskInfo(TaskID, TaskTypeID, m_TaskName, m_TaskDescription, RunnerID)
    End Sub

    ''' <summary>
    ''' Same two-step lookup for the current recording. Only the name and description are kept;
    ''' format, task ID, creation time, result ID and duration are local and dropped.
    ''' </summary>
    Private Sub LoadTaskRecordingInfoFromHost()
        Dim TaskRecordingID As Guid

        m_Host.CurrentTaskRecording_GetID(TaskRecordingID)

        Dim TaskRecordingFormatID As Guid
        Dim TaskID As Guid
        Dim TimeCreated As Date
        Dim TaskResultID As UInt32
        Dim Duration As Single

        m_Host.GetTaskRecordingInfo(TaskRecordingID, TaskRecordingFormatID, m_TaskRecordingName, m_TaskRecordingDescription, TaskID, TimeCreated, TaskResultID, Duration)
    End Sub

    ''' <summary>
    ''' Go stores this value as m_ParentWindowHandle when the presentation type is Dialog.
    ''' </summary>
    Private Function GetDialogDisplayInfo() As UInt32
        Dim DialogDisplayInfo As UInt32
        m_Host.GetDialogDisplayInfo(DialogDisplayInfo)
        Return DialogDisplayInfo
    End Function

    ''' <summary>
    ''' Go stores this value as m_ParentWindowHandle for Control presentation, and ResizeDisplay
    ''' then measures that window's client area.
    ''' </summary>
    Private Function GetControlDisplayInfo() As UInt32
        Dim ControlDisplayInfo As UInt32
        m_Host.GetControlDisplayInfo(ControlDisplayInfo)
        Return ControlDisplayInfo
    End Function

#Region "ITaskModule implementation"

    ''' <summary>
    ''' CType throws InvalidCastException when the object does not implement ITaskModuleHost, and
    ''' m_Host then keeps its previous value. Passing Nothing sets it to Nothing.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_SetHost(ByVal Value As Object) Implements TaskModuleInterface.ITaskModule.SetHost
        m_Host = CType(Value, TaskModuleInterface.ITaskModuleHost)
    End Sub

    ''' <summary>
    ''' Convert.ToUInt32 turns the Int32 process ID into the interface's unsigned type. A process ID
    ''' is never negative, so it cannot overflow here.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_GetProcessID(ByRef o_ID As UInt32) Implements TaskModuleInterface.ITaskModule.GetProcessID
        o_ID = Convert.ToUInt32(System.Diagnostics.Process.GetCurrentProcess().Id)
    End Sub

    ''' <summary>
    ''' A failure does not throw. It leaves Handle as the caller passed it and records the reason
    ''' for GetErrorString.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_GetHandle(ByRef Handle As UInteger) Implements TaskModuleInterface.ITaskModule.GetHandle
        Try
            Handle = GetHandle()
        Catch
            m_ErrorString = "Failed to get task module handle."
        End Try
    End Sub

    Private Sub TaskModuleInterface_ITaskModule_GetPresentationType(ByRef Value As TaskModuleInterface.PresentationType) Implements TaskModuleInterface.ITaskModule.GetPresentationType
        Try
            ' As with GetHandle, a failure is recorded instead of thrown, and Value keeps what the
            ' caller passed.
            Value = GetPresentationType()
        Catch
            m_ErrorString = "Failed to get task module presentation type."
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: pick the parent handle by presentation type, resize, load task
    ''' or recording info for the role, call that role's Start method, then Update. Any failure on
    ''' the way stores its message and goes back to the host.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_Go(ByVal i_TaskModuleType As TaskModuleInterface.TaskModuleType) Implements TaskModuleInterface.ITaskModule.Go
        Try
            Dim PresentationType As TaskModuleInterface.PresentationType
            PresentationType = GetPresentationType()
            Select Case PresentationType
                Case (TaskModuleInterface.PresentationType.Window)
                Case (TaskModuleInterface.PresentationType.Dialog)
                    ' Dialog and Control modules get their parent handle before ResizeDisplay,
                    ' which uses it for Control. Window modules keep the handle unchanged.
                    m_ParentWindowHandle = GetDialogDisplayInfo()
                Case (TaskModuleInterface.PresentationType.Control)
                    m_ParentWindowHandle = GetControlDisplayInfo()
                ' Reached only for a value outside the three named presentation types.
                Case Else
                    Throw New Exception("Invalid presentation type.")
            End Select

            ' A resize failure ends Go here, before any info is loaded or any Start method runs.
            Try
                ResizeDisplay()
            Catch e As Exception
                m_ErrorString = e.Message
                Throw New Exception("Failed to resize task module. " & e.Message)
            End Try

            Select Case i_TaskModuleType
                Case TaskModuleInterface.TaskModuleType.eTaskCreator
                    ' Task name and description are loaded before the Start method so the derived
                    ' class can read them there. The result viewer and the configurator load
                    ' neither task nor recording info.
                    LoadTaskInfoFromHost()
                    ' A role the derived class does not override throws from its base Start
                    ' method, and the outer Catch records that message.
                    StartTaskCreator()
                    ' Update runs only when Start returns normally. For a modal dialog module,
                    ' that is after the dialog has closed.
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskEditor
                    LoadTaskInfoFromHost()
                    StartTaskEditor()
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskRunner
                    LoadTaskInfoFromHost()
                    StartTaskRunner()
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskResultViewer
                    StartTaskResultViewer()
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskRecordingPlayer
                    LoadTaskRecordingInfoFromHost()
                    StartTaskRecordingPlayer()
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskRecordingEditor
                    LoadTaskRecordingInfoFromHost()
                    StartTaskRecordingEditor()
                    Update()

                Case TaskModuleInterface.TaskModuleType.eTaskModuleConfigurator
                    StartTaskModuleConfigurator()
                    Update()

                ' Any role value outside the seven handled above ends here.
                Case Else
                    Throw New Exception("Task module type not supported.")
            End Select
        Catch e As Exception
            ' The message is kept for GetErrorString before the exception is passed back to the
            ' host.
            m_ErrorString = e.Message
            ' Throw e rethrows the same exception object, but its stack trace now starts at this
            ' line.
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here, so an exception from DestroyTaskModule, including the base version's,
    ''' reaches the host without being stored in m_ErrorString.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_Terminate(ByVal ForceTerminate As Boolean) Implements TaskModuleInterface.ITaskModule.Terminate
        ' ForceTerminate is not consulted, so both cases run DestroyTaskModule.
        DestroyTaskModule()
    End Sub

    ''' <summary>
    ''' Only Control presentation does any work. Go calls this during startup, and the host can call
    ''' it later through the ResizeDisplay interface method.
    ''' </summary>
    Protected Sub ResizeDisplay()
        Try
            Select Case GetPresentationType()
                Case (TaskModuleInterface.PresentationType.Window)
                    Exit Sub
                Case (TaskModuleInterface.PresentationType.Dialog)
                    Exit Sub
                Case (TaskModuleInterface.PresentationType.Control)
                    ' Convert.ToInt32 throws OverflowException for handle values above
                    ' Int32.MaxValue. That exception is caught below and wrapped.
                    Dim Handle As New System.IntPtr(Convert.ToInt32(ParentWindowHandle))
                    ' A Win32 client rectangle always has Left and Top at 0. So for a 640 by 480
                    ' client area, ResizeControl receives 0, 0, 640, 480.
                    Dim ClientRect As Drawing.Rectangle
                    RALVONO.Common.Core.Win32.GetClientRect(Handle, ClientRect)
                    ' GetClientRect returns client coordinates, so the width and height are Right
                    ' - Left and Bottom - Top.
                    ResizeControl(ClientRect.Left, ClientRect.Top, ClientRect.Right - ClientRect.Left, ClientRect.Bottom - ClientRect.Top)
                Case Else
                    Throw New Exception("Invalid presentation type.")
            End Select
        Catch e As Exception
            ' The new exception carries only the prefixed text, so the original exception's type
            ' and stack are not attached.
            m_ErrorString = "Failed to resize task module. " & e.Message
            Throw New Exception(m_ErrorString)
        End Try
    End Sub

    Private Sub TaskModuleInterface_ITaskModule_ResizeDisplay() Implements TaskModuleInterface.ITaskModule.ResizeDisplay
        ResizeDisplay()
    End Sub

    Private Sub TaskModuleInterface_ITaskModule_BringToFront() Implements TaskModuleInterface.ITaskModule.BringToFront
        ' Do nothing...
    End Sub

    ''' <summary>
    ''' Empty until some failure or a derived class sets ErrorString.
    ''' </summary>
    Private Sub TaskModuleInterface_ITaskModule_GetErrorString(ByRef Value As String) Implements TaskModuleInterface.ITaskModule.GetErrorString
        Value = m_ErrorString
    End Sub

    ''' <summary>
    ''' The default throws, so every module that can be terminated must override this.
    ''' </summary>
    Protected Overridable Sub DestroyTaskModule()
        Throw New Exception("Required method 'DestroyTaskModule' is not implemented by the task module.")
    End Sub

    ''' <summary>
    ''' ResizeDisplay calls this only for Control presentation. The default ignores the size, so
    ''' Control modules override it to fit their control to the parent.
    ''' </summary>
    Protected Overridable Sub ResizeControl(ByVal i_Left As Int32, ByVal i_Top As Int32, ByVal i_Width As Int32, ByVal i_Height As Int32)
    End Sub

#End Region

#Region "Task module startup/shutdown"

    ''' <summary>
    ''' Each Start default throws the same message. A derived class overrides only the ones for
    ''' roles it serves, as the task editor object does for creator and editor.
    ''' </summary>
    Protected Overridable Sub StartTaskCreator()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskEditor()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskRunner()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskRecordingPlayer()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskRecordingEditor()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskResultViewer()
        Throw New Exception("Task module type is not supported.")
    End Sub

    Protected Overridable Sub StartTaskModuleConfigurator()
        Throw New Exception("Task module type is not supported.")
    End Sub

#End Region

#Region "Update display"

    ''' <summary>
    ''' Go calls this after every Start method that returns normally. The default does nothing.
    ''' </summary>
    Protected Overridable Sub Update()
    End Sub

#End Region

#Region "Load task"

    ''' <summary>
    ''' LoadLastTaskVersionFromHost calls this with the host's stream while the task version is
    ''' open. Modules that edit stored tasks override it.
    ''' </summary>
    Protected Overridable Sub LoadTaskFromStream(ByVal i_Stream As IO.Stream)
        Throw New Exception("Required method 'LoadTaskFromStream' is not implemented by the task module.")
    End Sub

    ''' <summary>
    ''' LoadCurrentTaskRecordingFromHost and LoadGivenTaskRecordingFromHost call this with a
    ''' buffered stream over the recording.
    ''' </summary>
    Protected Overridable Sub LoadTaskRecordingFromStream(ByVal TaskRecordingID As Guid, ByVal Stream As System.IO.Stream)
        Throw New Exception("Required method 'LoadTaskRecordingFromStream' is not implemented by the task module.")
    End Sub

#End Region

#Region "Load task results"

    ''' <summary>
    ''' Clears the viewer, then gets each result from the host into one shared stream. Each result
    ''' goes to the viewer with its text and highlight flag.
    ''' </summary>
    Protected Sub LoadTaskResultFromHost()
        Dim Highlight As Boolean
        Dim NumResults As Integer
        Dim TaskResultStream As IO.Stream = New IO.MemoryStream()
        Dim TaskResultID As Guid

        m_Host.CurrentTaskRuns_GetTaskResultType(TaskResultID)
        ' With NumResults 3 the loop asks for indexes 0, 1 and 2. A count of zero or less skips
        ' the loop.
        m_Host.CurrentTaskRuns_GetNumTaskResults(NumResults)

        ClearTaskResultViewerResults()

        ' The same MemoryStream is passed for every result, so AddTaskResultToTaskResultViewer
        ' must read what it needs before returning. With zero results the viewer is only cleared.
        For i As Int32 = 0 To NumResults - 1
            Dim ResultText As String
            ' Highlight is declared outside the loop and is filled again by every call.
            m_Host.CurrentTaskRuns_GetTaskResult(i, TaskResultStream, ResultText, Highlight)
            ' The host leaves the stream positioned after its write. Rewinding lets the viewer
            ' read from the start.
            RALVONO.Common.Core.Streams.StreamMethods.RewindStream(TaskResultStream)
            AddTaskResultToTaskResultViewer(TaskResultStream, ResultText, Highlight)
        Next
    End Sub

    ''' <summary>
    ''' Always returns True, so LoadCurrentTaskRecordingFromHost always opens the current recording.
    ''' </summary>
    Private Function LoadStreamAtStartup() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Called once before results are added. Viewer modules override this and the method below, and
    ''' the defaults do nothing.
    ''' </summary>
    Protected Overridable Sub ClearTaskResultViewerResults()
    End Sub

    Protected Overridable Sub AddTaskResultToTaskResultViewer(ByVal i_Stream As IO.Stream, ByVal i_Text As String, ByVal i_Highlight As Boolean)
    End Sub

#End Region

#Region "CurrentTaskRuns"

    Public Sub CloseTaskRecording(ByVal TaskRecordingID As Guid)
        m_Host.CloseTaskRecording(TaskRecordingID)
    End Sub

#End Region

#Region "CurrentTask"

    ''' <summary>
    ''' Asks the host to end this module. A host failure is rethrown wrapped, with the original as
    ''' InnerException.
    ''' </summary>
    Public Sub RequestTerminate()
        Try
            m_Host.RequestTerminate()
        Catch e As Exception
            If (Host Is Nothing) Then
                m_Host.RequestTerminate()
            Else
                Throw New Exception("Error calling host with RequestTerminate.", e)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same two host calls that LoadLastTaskVersionFromHost starts with. That method
    ''' throws when no version exists, and this one returns False.
    ''' </summary>
    Public Function IsLastTaskVersionPresent() As Boolean
        Dim TaskID As Guid
        m_Host.CurrentTask_GetID(TaskID)

        Dim Present As Boolean
        m_Host.GetLastTaskVersionPresent(TaskID, Present)

        Return Present
    End Function

    Public Sub LoadLastTaskVersionFromHost()
        Dim TaskID As Guid
        m_Host.CurrentTask_GetID(TaskID)

        Dim Present As Boolean
        m_Host.GetLastTaskVersionPresent(TaskID, Present)

        If Present Then
            Dim TaskVersionObject As Object

            Dim TaskVersionID As Guid
            ' The host returns both a version ID and a stream object. The ID is kept because
            ' CloseTaskVersion needs it.
            m_Host.OpenLastTaskVersion(TaskID, TaskVersionID, TaskVersionObject)

            Dim TaskStream As IO.Stream
            ' The version is closed even when LoadTaskFromStream throws.
            Try
                ' Converts the host object to Stream. If the object is not a Stream, the cast
                ' throws inside the Try, so the version is still closed.
                TaskStream = TaskVersionObject
                LoadTaskFromStream(TaskStream)
            Finally
                m_Host.CloseTaskVersion(TaskVersionID)
            End Try
        Else
            ' Callers that can work with no stored task should check IsLastTaskVersionPresent
            ' first instead of catching this.
            Throw New Exception("No task version is present.")
        End If
    End Sub

    ''' <summary>
    ''' Opens the current recording as a buffered stream, gets its ID and passes both to
    ''' LoadTaskRecordingFromStream. The stream is not closed here; CloseCurrentTaskRecording
    ''' releases the recording on the host.
    ''' </summary>
    Public Sub LoadCurrentTaskRecordingFromHost()
        Dim Stream As IO.Stream

        If LoadStreamAtStartup() Then
            Stream = OpenCurrentTaskRecording()
        End If

        Dim TaskRecordingID As Guid
        m_Host.CurrentTaskRecording_GetID(TaskRecordingID)


        LoadTaskRecordingFromStream(TaskRecordingID, Stream)
    End Sub

    Public Sub SetTaskVersionForCurrentTask(ByVal i_Stream As IO.Stream)
        ' Goes through the Host property, which returns the same object as m_Host.
        Host.CurrentTask_SetLastVersion(i_Stream)
    End Sub

    Public Sub AddTaskResult(ByVal ResultType As Guid, ByVal i_Stream As IO.Stream)
        m_Host.CurrentTask_AddResult(ResultType, i_Stream)
    End Sub

    Public Sub SetTaskCompletionStatus(ByVal Value As TaskModuleInterface.TaskCompletionStatus)
        m_Host.CurrentTask_SetCompletionStatus(Value)
    End Sub

    Public Function CreateTaskRecordingForCurrentTask(ByVal TaskRecordingType As Guid) As IO.Stream
        Dim TaskRecordingID As Guid
        Dim TaskRecordingStream As Object

        ' The host creates the recording and returns its ID and stream. The ID is not returned to
        ' the caller, so later calls reach the recording through the current-recording methods.
        m_Host.CurrentTask_CreateRecording(TaskRecordingType, TaskRecordingID, TaskRecordingStream)

        ' Writes stay in a 64 KB buffer until they are flushed. TaskRecording flushes after every
        ' frame and at the end.
        Return New IO.BufferedStream(CType(TaskRecordingStream, IO.Stream), 65536)
    End Function

    Public Sub SetCurrentTaskRecordingDuration(ByVal Duration As Single)
        Dim TaskRecordingID As Guid
        ' The recording ID is fetched again on every call instead of being kept.
        m_Host.CurrentTaskRecording_GetID(TaskRecordingID)

        m_Host.SetTaskRecordingDuration(TaskRecordingID, Duration)
    End Sub

    Public Sub SetCurrentTaskRecordingImage(ByVal Image As IO.Stream, ByVal MediaItemFormatID As Guid)
        Dim TaskRecordingID As Guid
        m_Host.CurrentTaskRecording_GetID(TaskRecordingID)

        m_Host.SetTaskRecordingImage(TaskRecordingID, MediaItemFormatID, Image)
    End Sub

    Public Sub CreateUserTask(ByVal TaskTypeID As Guid, ByVal Name As String, ByVal Description As String, ByVal RunnerID As Guid, ByRef TaskID As Guid, ByVal Stream As IO.Stream)
        m_Host.CreateUserTask(TaskTypeID, Name, Description, RunnerID, TaskID, Stream)
    End Sub

#End Region

#Region "CurrentTaskRecording"

    ''' <summary>
    ''' Wraps the host's current recording in a 64 KB buffered stream. CloseCurrentTaskRecording
    ''' closes it on the host.
    ''' </summary>
    Public Function OpenCurrentTaskRecording() As IO.Stream
        Dim CurrentTaskRecordingID As Guid
        m_Host.CurrentTaskRecording_GetID(CurrentTaskRecordingID)

        Dim TaskRecordingStream As Object
        m_Host.OpenTaskRecording(CurrentTaskRecordingID, TaskRecordingStream)

        Return New IO.BufferedStream(CType(TaskRecordingStream, IO.Stream), 65536)
    End Function

    Public Sub CloseCurrentTaskRecording()
        Dim CurrentTaskRecordingID As Guid
        m_Host.CurrentTaskRecording_GetID(CurrentTaskRecordingID)

        m_Host.CloseTaskRecording(CurrentTaskRecordingID)
    End Sub

    ''' <summary>
    ''' Same 64 KB buffering as OpenCurrentTaskRecording, for an explicit ID. Close it with
    ''' CloseTaskRecording and the same ID.
    ''' </summary>
    Public Function OpenGivenTaskRecording(ByVal TaskRecordingID As Guid) As IO.Stream
        Dim TaskRecordingStream As Object
        m_Host.OpenTaskRecording(TaskRecordingID, TaskRecordingStream)

        Return New IO.BufferedStream(CType(TaskRecordingStream, IO.Stream), 65536)
    End Function

    Public Function BeginCurrentTaskRecordingUpdate() As IO.Stream
        Dim TaskRecordingStream As Object
        ' This stream is returned unbuffered. Pair the call with EndCurrentTaskRecordingUpdate.
        m_Host.CurrentTaskRecording_BeginUpdate(TaskRecordingStream)

        Return CType(TaskRecordingStream, IO.Stream)
    End Function

    Public Sub EndCurrentTaskRecordingUpdate()
        ' Ends the update started by BeginCurrentTaskRecordingUpdate.
        m_Host.CurrentTaskRecording_EndUpdate()
    End Sub

    ''' <summary>
    ''' Opens and loads in one step. The recording stays open on the host until CloseTaskRecording
    ''' is called with the same ID.
    ''' </summary>
    Public Sub LoadGivenTaskRecordingFromHost(ByVal TaskRecordingID As Guid)
        Dim Stream As IO.Stream = OpenGivenTaskRecording(TaskRecordingID)
        LoadTaskRecordingFromStream(TaskRecordingID, Stream)
    End Sub

#End Region

#Region "CurrentMediaItems"

    Public Sub CreateUserMediaItem(ByVal Name As String, ByVal Description As String, ByVal MediaItemFormatID As Guid, ByRef MediaItemID As Guid, ByRef Stream As IO.Stream)
        Dim MediaItemStream As Object

        ' The host returns the new item's ID and stream by reference. Unlike the recording
        ' streams, this one is handed back unbuffered. Release it with CloseMediaItem and the same
        ' ID.
        m_Host.CreateUserMediaItem(Name, Description, MediaItemFormatID, MediaItemID, MediaItemStream)

        Stream = CType(MediaItemStream, IO.Stream)
    End Sub

    Public Sub CloseMediaItem(ByVal MediaItemID As Guid)
        m_Host.CloseMediaItem(MediaItemID)
    End Sub

#End Region

#Region "Capabilities"

    ''' <summary>
    ''' Each capability query follows one pattern: a local Boolean starting False, filled by
    ''' GetCapability for one capability type, then returned.
    ''' </summary>
    Public Function HostSupportsSavingTaskResults() As Boolean
        Dim Flag As Boolean

        ' Flag starts as False, so False is returned if the host does not set it.
        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eSaveTaskResultCapability, Flag)

        Return Flag
    End Function

    Public Function HostSupportsCreatingTaskRecordingForCurrentTask() As Boolean
        Dim Flag As Boolean

        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eCreateCurrentTaskRecordingCapability, Flag)

        Return Flag
    End Function

    Public Function HostSupportsCreatingUserTasks() As Boolean
        Dim Flag As Boolean

        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eCreateUserTaskCapability, Flag)

        Return Flag
    End Function

    Public Function HostSupportsCreatingUserTaskRecordings() As Boolean
        Dim Flag As Boolean

        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eCreateUserTaskRecordingCapability, Flag)

        Return Flag
    End Function

    Public Function HostSupportsCreatingUserMediaItems() As Boolean
        Dim Flag As Boolean

        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eCreateUserMediaItemCapability, Flag)

        Return Flag
    End Function

    Public Function HasTouchScreen() As Boolean
        Dim Flag As Boolean

        m_Host.GetCapability(TaskModuleInterface.TaskModuleHostCapabilityType.eHasTouchScreen, Flag)

        Return Flag
    End Function

    Public Function GetColor(ByVal ColorType As TaskModuleInterface.ColorType) As Drawing.Color
        ' ColorTranslator.FromWin32 sets alpha to 255, so every host color comes back fully
        ' opaque.
        Dim Value As Int32

        m_Host.GetColor(ColorType, Value)

        ' The host value is read as a Win32 COLORREF, 0x00BBGGRR. For example, 0x0000FF is red.
        Return Drawing.ColorTranslator.FromWin32(Value)
    End Function

#End Region

End Class
