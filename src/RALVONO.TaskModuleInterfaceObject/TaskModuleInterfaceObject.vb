' Base class for task modules that a host drives through the ITaskModule interface, and a wrapper
' over the host's callbacks for derived modules. The host first calls SetHost to store its
' ITaskModuleHost1 reference, then calls Go with a command. Go refreshes display and user info,
' resizes, lets the derived class create itself, and dispatches to an overridable Start method
' followed by Update. Most interface entry points send failures through HandleOutgoingException,
' which stores a message in the shared error string the host reads via GetErrorString and then
' rethrows it. The public helpers forward to m_Host, so they need SetHost to have run and CleanUp
' not yet to have cleared it.
Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Core
Imports RALVONO.TaskModuleInterface

''' <summary>
''' Derived classes must supply a window handle, a presentation type and lazy creation. They opt
''' into commands by overriding the Start methods below, whose defaults throw.
''' </summary>
Public MustInherit Class TaskModuleInterfaceObject
	Implements ITaskModule

#Region "Private class members"
	''' <summary>
	''' The user fields and host display fields are overwritten at the start of every Go call, so
	''' they hold default values until the first Go.
	''' </summary>
	Private m_UserID As Guid
	Private m_UserName As String
	Private m_UserFriendlyName As String
	Private m_IsStudent As Boolean
	Private m_IsTrainer As Boolean
	Private m_IsSystemAdministrator As Boolean
	Private m_IsServiceEngineer As Boolean
	''' <summary>
	''' Task fields are filled only by the create, edit and run commands. Recording fields are
	''' filled only by the play and edit recording commands.
	''' </summary>
	Private m_TaskName As String
	Private m_TaskDescription As String
	Private m_TaskRecordingName As String
	Private m_TaskRecordingDescription As String
	Private m_HostLeft As Integer
	Private m_HostTop As Integer
	Private m_HostWidth As Integer
	Private m_HostHeight As Integer
	Private m_ParentWindowHandle As UInt32
	''' <summary>
	''' Set by SetHost and cleared by CleanUp. Every host helper below dereferences it without a
	''' check.
	''' </summary>
	Private m_Host As ITaskModuleHost1
	''' <summary>
	''' Starts empty. HandleOutgoingException, the resize failure path in Go, or the derived class
	''' through ErrorString write it, and GetErrorString returns it to the host.
	''' </summary>
	Private m_ErrorString As String = ""
#End Region

#Region "Protected abstract methods (that must be implemented by the derived class)"
	' Methods that must be implemented by task module	
	Protected MustOverride Function GetHandle() As IntPtr
	''' <summary>
	''' Read both by the host and by ResizeDisplay, which accepts only Dialog, Application and
	''' Control.
	''' </summary>
	Protected MustOverride Function GetPresentationType() As PresentationType
	''' <summary>
	''' Go calls this before every dispatch, so an implementation must tolerate repeated calls once
	''' the module exists.
	''' </summary>
	Protected MustOverride Sub CreateTaskModuleIfNotCreated()
#End Region

#Region "Public properties"
	' Properties set by host
	Public ReadOnly Property UserID() As System.Guid
		Get
			Return m_UserID
		End Get
	End Property

	Public ReadOnly Property UserName() As String
		Get
			Return m_UserName
		End Get
	End Property

	Public ReadOnly Property UserFriendlyName() As String
		Get
			Return m_UserFriendlyName
		End Get
	End Property

	Public ReadOnly Property IsStudent() As Boolean
		Get
			Return m_IsStudent
		End Get
	End Property

	Public ReadOnly Property IsTrainer() As Boolean
		Get
			Return m_IsTrainer
		End Get
	End Property

	Public ReadOnly Property IsSystemAdministrator() As Boolean
		Get
			Return m_IsSystemAdministrator
		End Get
	End Property

	Public ReadOnly Property IsServiceEngineer() As Boolean
		Get
			Return m_IsServiceEngineer
		End Get
	End Property

	<CLSCompliant(False)> _
	Public ReadOnly Property Host() As ITaskModuleHost1
		Get
			Return m_Host
		End Get
	End Property

	''' <summary>
	''' Writable so a derived module can set a message the host will see through GetErrorString.
	''' HandleOutgoingException overwrites it on the next failure.
	''' </summary>
	Public Property ErrorString() As String
		Get
			Return m_ErrorString
		End Get
		Set(ByVal Value As String)
			m_ErrorString = Value
		End Set
	End Property

	''' <summary>
	''' Host position and size as reported at the last Go. ResizeDisplay sizes from the parent's
	''' client area instead.
	''' </summary>
	Public ReadOnly Property HostLeft() As Integer
		Get
			Return m_HostLeft
		End Get
	End Property

	Public ReadOnly Property HostTop() As Integer
		Get
			Return m_HostTop
		End Get
	End Property

	Public ReadOnly Property HostWidth() As Integer
		Get
			Return m_HostWidth
		End Get
	End Property

	Public ReadOnly Property HostHeight() As Integer
		Get
			Return m_HostHeight
		End Get
	End Property

	''' <summary>
	''' Held as a 32-bit value. ResizeDisplay converts it to Int32, so a value above Int32.MaxValue
	''' raises an overflow that is reported as a resize failure.
	''' </summary>
	<CLSCompliant(False)>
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
#End Region

#Region "Private host interaction functions"
	''' <summary>
	''' Turns any exception leaving an interface call into the stored error string and an
	''' ApplicationException carrying the same text. It never returns normally, so a caller's Catch
	''' block ends here.
	''' </summary>
	Private Sub HandleOutgoingException(ByVal ex As Exception)
		Dim EventID As String
		Dim EventDesc As String

		' Only a message that still begins with "<" is decoded. The nested Try blocks in the
		' interface methods replace the inner exception with fixed text, so in those paths the
		' error string is that fixed text.
		If ex.Message.StartsWith("<") Then
			' This is an encoded user message.
			' Decode it and put it in the error string directly
			' since we already have an EventID to accompany it.
			UserMessages.ParseUserMessage(ex.Message, EventID, EventDesc)
			m_ErrorString = EventID & ": " & EventDesc

		Else
			' The passed in exception was unhandled and is
			' probably the result of a bug.
			m_ErrorString = ex.Message
		End If

		Throw New ApplicationException(m_ErrorString)
	End Sub

	<CLSCompliant(False)> _
	Private Sub GetHostDisplayInfo( _
	ByRef o_HostLeft As Integer, _
	ByRef o_HostTop As Integer, _
	ByRef o_HostWidth As Integer, _
	ByRef o_HostHeight As Integer, _
	ByRef o_ParentHandle As UInt32 _
	)
		' The host fills all five values by reference, and Go passes its own fields so they are
		' refreshed in place.
		m_Host.GetHostDisplayInfo( _
		o_HostLeft, _
		o_HostTop, _
		o_HostWidth, _
		o_HostHeight, _
		o_ParentHandle _
		)
	End Sub

	Private Sub GetUserInfo( _
	ByRef o_ID As Guid, _
	ByRef o_Name As String, _
	ByRef o_FriendlyName As String, _
	ByRef o_IsStudent As Boolean, _
	ByRef o_IsTrainer As Boolean, _
	ByRef o_IsSystemAdministrator As Boolean, _
	ByRef o_IsServiceEngineer As Boolean _
	)
		Dim PermissionLevels As Integer

		Host.GetUserInfo( _
		o_ID, _
		o_Name, _
		o_FriendlyName, _
		PermissionLevels _
		)

		' PermissionLevels is a bit set and each test gives True for any nonzero result. For
		' example, 6 makes the user a trainer and a system administrator, but not a student or
		' service engineer.
		o_IsStudent = PermissionLevels And UserPermissionLevel.Student
		o_IsTrainer = PermissionLevels And UserPermissionLevel.Trainer
		o_IsSystemAdministrator = PermissionLevels And UserPermissionLevel.SystemAdministrator
		o_IsServiceEngineer = PermissionLevels And UserPermissionLevel.ServiceEngineer
	End Sub

	Private Sub LoadTaskInfoFromHost()
		Dim TaskID As Guid
		' The host supplies the ID of its current task, which is then used to look up that task's
		' details.
		m_Host.CurrentTask_GetID(TaskID)
		Dim TaskTypeID As Guid
		Dim TaskRunnerID As Guid
		' Only the task name and description are kept. The type and runner IDs are discarded.
		m_Host.GetTaskInfo(TaskID, TaskTypeID, m_TaskName, m_TaskDescription, TaskRunnerID)
	End Sub

	Private Sub LoadTaskRecordingInfoFromHost()
		Dim TaskRecordingID As Guid
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		Dim TaskRecordingTypeID As Guid
		Dim TaskRecordingSize As UInt32
		Dim TaskRecordingDate As DateTime
		Dim TaskRecordingDuration As Single
		' Only the recording name and description are kept. The date, size and duration are
		' discarded.
		m_Host.GetTaskRecordingInfo(TaskRecordingID, TaskRecordingTypeID, m_TaskRecordingName, m_TaskRecordingDescription, TaskRecordingDate, TaskRecordingSize, TaskRecordingDuration)
	End Sub
#End Region

#Region "Class functions"
	' Call to allow the derived class to clean up before
	' losing reference to the host.
	Public Sub CleanUp()
		' Exceptions from DestroyTaskModule are swallowed, including the base version's "not
		' implemented" exception, so the host reference is cleared even when the derived teardown
		' fails.
		Try
			Me.DestroyTaskModule()
		Catch
		End Try
		If Not m_Host Is Nothing Then
			m_Host = Nothing
		End If
	End Sub
#End Region

#Region "ITaskModule implementation"
	Private Sub ITaskModule_SetHost(ByVal Value As Object) Implements ITaskModule.SetHost
		Try
			Try
				' A host object that does not implement ITaskModuleHost1 fails the cast. The inner
				' Catch replaces that error with a fixed message before it reaches
				' HandleOutgoingException.
				m_Host = CType(Value, ITaskModuleHost1)
			Catch
				Throw New ApplicationException("Failed to set task module host in task module.")
			End Try
		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	Private Sub ITaskModule_GetProcessID(ByRef o_ID As UInt32) Implements ITaskModule.GetProcessID
		Try
			Try
				o_ID = Convert.ToUInt32(System.Diagnostics.Process.GetCurrentProcess.Id)
			Catch
				Throw New ApplicationException("Failed to get process ID.")
			End Try
		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	Private Sub ITaskModule_GetHandle(ByRef o_Handle As UInt32) Implements ITaskModule.GetHandle
		Try
			Try
				' The derived handle is narrowed to 32 bits through ToInt32 and then to unsigned.
				' A value outside either range throws and is reported as the fixed failure
				' message.
				o_Handle = Convert.ToUInt32(GetHandle().ToInt32())
			Catch
				Throw New ApplicationException("Failed to get task module handle.")
			End Try
		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	Private Sub ITaskModule_GetPresentationType(ByRef Value As PresentationType) Implements ITaskModule.GetPresentationType
		Try
			Try
				Value = GetPresentationType()
			Catch
				Throw New ApplicationException("Failed to get task module presentation type.")
			End Try
		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	<CLSCompliant(False)> _
	Private Sub ITaskModule_Go(ByVal i_Command As RALVONO.TaskModuleInterface.TaskModuleCommand, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)> ByVal i_InputData As Object, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)> ByVal i_OutputData As Object) Implements ITaskModule.Go
		' Order matters here. Display and user info are fetched before ResizeDisplay, which reads
		' ParentWindowHandle, and before CreateTaskModuleIfNotCreated, so the derived class sees
		' current values both when it is created and when its Start method runs.
		Try
			GetHostDisplayInfo(m_HostLeft, m_HostTop, m_HostWidth, m_HostHeight, m_ParentWindowHandle)

			GetUserInfo(m_UserID, m_UserName, m_UserFriendlyName, m_IsStudent, m_IsTrainer, m_IsSystemAdministrator, m_IsServiceEngineer)

			' ResizeDisplay already reports through HandleOutgoingException and throws. This catch
			' wraps that message with another "Failed to resize task module." prefix, and the
			' outer catch stores the final text as the error string.
			Try
				ResizeDisplay()
			Catch ex As Exception
				m_ErrorString = ex.Message
				Throw New Exception("Failed to resize task module. " & ex.Message)
			End Try

			CreateTaskModuleIfNotCreated()

			' Create, edit and run load the current task's info first, play and edit recording
			' load the current recording's info, and the other commands load neither. Every branch
			' except HandleBroadcast calls Update after its Start method.
			Select Case i_Command
				Case TaskModuleCommand.CreateTask
					LoadTaskInfoFromHost()
					StartTaskCreator()
					Update()
				Case TaskModuleCommand.EditTask
					LoadTaskInfoFromHost()
					' The host's input object is cast to Stream and passed on as the command data.
					StartTaskEditor(CType(i_InputData, Stream))
					Update()
				Case TaskModuleCommand.RunTask
					LoadTaskInfoFromHost()
					StartTaskRunner()
					Update()
				Case TaskModuleCommand.ViewTaskResultItems
					StartTaskResultItemViewer()
					Update()
				Case TaskModuleCommand.PlayTaskRecording
					LoadTaskRecordingInfoFromHost()
					StartTaskRecordingPlayer()
					Update()
				Case TaskModuleCommand.EditTaskRecording
					LoadTaskRecordingInfoFromHost()
					StartTaskRecordingEditor()
					Update()
				Case TaskModuleCommand.ConfigureTaskModule
					StartTaskModuleConfigurator()
					Update()
				Case TaskModuleCommand.RunTool
					StartTool()
					Update()
				Case TaskModuleCommand.AnalyzeTaskRecording
					StartTaskRecordingAnalyzer()
					Update()
				Case TaskModuleCommand.HandleBroadcast
					HandleBroadcast(CType(i_InputData, Stream))
				Case Else
					' A command outside these cases ends, after HandleOutgoingException, with an
					' error string naming the command and "not supported.".
					Throw New Exception("Task module command " & i_Command.ToString & " not supported.")
			End Select

		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	Private Sub ITaskModule_Terminate(ByVal ForceTerminate As Boolean) Implements ITaskModule.Terminate
		Try
			' ForceTerminate is not consulted. Termination always runs CleanUp, which does not let
			' DestroyTaskModule failures escape.
			CleanUp()
		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	''' <summary>
	''' Sizes a Control-style module to fill its parent's client area. Failures become an
	''' ApplicationException through HandleOutgoingException.
	''' </summary>
	Protected Sub ResizeDisplay()
		Try
			Try
				Dim ResizeRect As System.Drawing.Rectangle
				' Only Control modules are sized here. Dialog and Application do nothing, and any
				' other value is reported as a failure.
				Select Case GetPresentationType()
					Case PresentationType.Dialog
					Case PresentationType.Application
					Case PresentationType.Control
						' Get the client area of our parent's window. This is the area that we'll fill.
						Dim parent As System.IntPtr = New System.IntPtr(Convert.ToInt32(ParentWindowHandle))
						Win32.GetClientRect(parent, ResizeRect)

						' Width and height come from the rectangle's edges. For example, a client
						' area from (0, 0) to (800, 600) gives ResizeControl(0, 0, 800, 600).
						ResizeControl(ResizeRect.Left, ResizeRect.Top, ResizeRect.Right - ResizeRect.Left, ResizeRect.Bottom - ResizeRect.Top)
					Case Else
						Throw New Exception("Invalid presentation type.")
				End Select

			Catch ex As Exception
				Throw New ApplicationException("Failed to resize task module. " & ex.Message)
			End Try

		Catch ex As Exception
			HandleOutgoingException(ex)
		End Try
	End Sub

	Private Sub ITaskModule_ResizeDisplay() Implements ITaskModule.ResizeDisplay
		ResizeDisplay()
	End Sub

	Private Sub ITaskModule_BringToFront() Implements ITaskModule.BringToFront
		' Stub
	End Sub

	''' <summary>
	''' Returns whatever was last stored, even after a later successful call, because nothing here
	''' resets the string.
	''' </summary>
	Private Sub ITaskModule_GetErrorString(ByRef Value As String) Implements ITaskModule.GetErrorString
		Value = m_ErrorString
	End Sub
#End Region

#Region "Overridable task module methods"
	''' <summary>
	''' The base throws, but CleanUp swallows the exception, so a module that does not override this
	''' just skips its own teardown.
	''' </summary>
	Protected Overridable Sub DestroyTaskModule()
		Throw New Exception("Required method 'DestroyTaskModule' is not implemented by the task module.")
	End Sub

	''' <summary>
	''' No-op by default. It is only called for the Control presentation, with the parent's client
	''' size.
	''' </summary>
	Protected Overridable Sub ResizeControl(ByVal i_Left As Integer, ByVal i_Top As Integer, ByVal i_Width As Integer, ByVal i_Height As Integer)
	End Sub

	''' <summary>
	''' The Start defaults throw, so Go turns an unsupported command into the error string "Task
	''' module type is not supported." through HandleOutgoingException. A module overrides only the
	''' commands it handles.
	''' </summary>
	Protected Overridable Sub StartTaskCreator()
		Throw New Exception("Task module type is not supported.")
	End Sub

	Protected Overridable Sub StartTaskEditor(ByVal i_CommandData As Stream)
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

	Protected Overridable Sub StartTaskRecordingAnalyzer()
		Throw New Exception("Task module type is not supported.")
	End Sub

	Protected Overridable Sub StartTaskResultItemViewer()
		Throw New Exception("Task module type is not supported.")
	End Sub

	Protected Overridable Sub StartTaskModuleConfigurator()
		Throw New Exception("Task module type is not supported.")
	End Sub

	Protected Overridable Sub StartTool()
		Throw New Exception("Task module type is not supported.")
	End Sub

	''' <summary>
	''' Broadcasts are ignored by default, and HandleBroadcast is the one command that Go does not
	''' follow with Update.
	''' </summary>
	Protected Overridable Sub HandleBroadcast(ByVal i_Stream As Stream)
	End Sub

	''' <summary>
	''' No-op hook that Go calls after each Start method.
	''' </summary>
	Protected Overridable Sub Update()
	End Sub

	''' <summary>
	''' LoadLastTaskVersionFromHost calls this with the host's version stream. The base throws, so a
	''' module using that helper must override it.
	''' </summary>
	Protected Overridable Sub LoadTaskFromStream(ByVal i_Stream As Stream)
		Throw New Exception("Required method 'LoadTaskFromStream' is not implemented by the task module.")
	End Sub

	''' <summary>
	''' LoadCurrentTaskRecordingFromHost and LoadGivenTaskRecordingFromHost call this with a
	''' buffered recording stream.
	''' </summary>
	Protected Overridable Sub LoadTaskRecordingFromStream(ByVal TaskRecordingID As Guid, ByVal Stream As Stream)
		Throw New Exception("Required method 'LoadTaskRecordingFromStream' is not implemented by the task module.")
	End Sub

	''' <summary>
	''' Always True, so LoadCurrentTaskRecordingFromHost always opens the recording before handing
	''' it over.
	''' </summary>
	Private Function LoadStreamAtStartup() As Boolean
		Return True
	End Function
#End Region

#Region "Host interaction functions"
	''' <summary>
	''' Unlike the interface methods, the host helpers from here on call m_Host directly and let
	''' exceptions reach the derived caller without touching the error string.
	''' </summary>
	Public Sub CloseTaskRecording(ByVal TaskRecordingID As Guid)
		m_Host.CloseTaskRecording(TaskRecordingID)
	End Sub

	Public Sub SetTerminationReason(ByVal i_Value As TerminationReason)
		m_Host.SetTerminationReason(i_Value)
	End Sub

	Public Sub RequestTerminate()
		Try
			m_Host.RequestTerminate()
		Catch ex As Exception
			If Me.Host Is Nothing Then
				'The typeLib is not registered so pass to older version
				m_Host.RequestTerminate()
			Else
				Throw New Exception("Error calling host with RequestTerminate.")
			End If
		End Try
	End Sub

	''' <summary>
	''' Only queries whether the current task has a stored version. LoadLastTaskVersionFromHost
	''' makes the same check before opening it.
	''' </summary>
	Public Function IsLastTaskVersionPresent() As Boolean
		Dim CurrentTaskID As Guid
		m_Host.CurrentTask_GetID(CurrentTaskID)
		Dim LastTaskVersion As Boolean
		m_Host.GetLastTaskVersionPresent(CurrentTaskID, LastTaskVersion)
		Return LastTaskVersion
	End Function

	Public Sub LoadLastTaskVersionFromHost()
		Dim CurrentTaskID As Guid
		m_Host.CurrentTask_GetID(CurrentTaskID)
		Dim LastTaskVersion As Boolean
		m_Host.GetLastTaskVersionPresent(CurrentTaskID, LastTaskVersion)
		If LastTaskVersion Then
			Dim TaskVersionID As Guid
			Dim TaskVersionStreamObject As Object
			' The host returns the version ID and an untyped stream object, and the ID is needed
			' to close the version afterwards.
			m_Host.OpenLastTaskVersion(CurrentTaskID, TaskVersionID, TaskVersionStreamObject)
			Try
				Dim TaskVersionStream As Stream = CType(TaskVersionStreamObject, Stream)
				LoadTaskFromStream(TaskVersionStream)
			Finally
				' Finally closes the version even if the Stream cast or LoadTaskFromStream throws,
				' so the host's version is not left open.
				m_Host.CloseTaskVersion(TaskVersionID)
			End Try
		Else
			' Calling this when IsLastTaskVersionPresent would return False throws here.
			Throw New Exception("No task version is present.")
		End If
	End Sub

	Public Sub LoadCurrentTaskRecordingFromHost()
		Dim TaskRecordingStream As Stream
		If LoadStreamAtStartup() = True Then
			' Open stream
			TaskRecordingStream = OpenCurrentTaskRecording()
		End If

		' Give stream to task module (either open or closed depending where LoadStreamAtStartup is set.
		Dim TaskRecordingID As Guid
		' The recording is opened first by OpenCurrentTaskRecording, and the same current ID is
		' then passed along with its stream.
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		LoadTaskRecordingFromStream(TaskRecordingID, TaskRecordingStream)
	End Sub

	Public Sub SetTaskVersionForCurrentTask( _
	ByVal i_TaskVersionData As Stream, _
	ByVal i_TaskVersionDescription As String, _
	ByVal i_RequiresValidation As Boolean, _
	ByVal i_Validated As Boolean, _
	ByVal i_TaskVariants As TaskVariants _
	)
		Dim VariantsStream As Stream
		' Save task variants to a memory stream
		If Not i_TaskVariants Is Nothing Then
			VariantsStream = Streams.StreamMethods.CreateMemoryStream
			i_TaskVariants.SaveToStream(VariantsStream)
			Streams.StreamMethods.RewindStream(VariantsStream)
		Else
			VariantsStream = Nothing
		End If

		Host.CurrentTask_SetLastVersion( _
		i_TaskVersionData, _
		i_TaskVersionDescription, _
		i_RequiresValidation, _
		i_Validated, _
		VariantsStream _
		)
	End Sub

	Public Sub AddTaskResultItem(ByVal i_TaskResultItem As TaskResultItem)
		' Rewinding first means an item whose stream was just written is sent from its beginning
		' rather than from its end.
		Streams.StreamMethods.RewindStream(i_TaskResultItem.Stream)
		m_Host.CurrentTask_AddResultItem(i_TaskResultItem.TypeID, _
		i_TaskResultItem.GroupName, i_TaskResultItem.Name, i_TaskResultItem.Description _
		, i_TaskResultItem.DisplayFormat, i_TaskResultItem.Precision, i_TaskResultItem.Units, _
		i_TaskResultItem.UnitsBeforeAfter, i_TaskResultItem.IncludeSpace, i_TaskResultItem.GoodDirection, _
		i_TaskResultItem.FormatID, i_TaskResultItem.DisplayAtEnd, i_TaskResultItem.WasRun, i_TaskResultItem.Stream _
		)
	End Sub

	Public Sub AddTaskResultItems(ByVal i_TaskResultItems As TaskResultItems)
		Dim ItemIndex As Int32
		' Items are sent in index order. An empty collection sends nothing because the loop runs
		' from 0 to -1.
		For ItemIndex = 0 To i_TaskResultItems.Count - 1
			AddTaskResultItem(i_TaskResultItems(ItemIndex))
		Next
	End Sub

	Public Sub SetTaskCompletionStatus(ByVal Value As TaskCompletionStatus)
		m_Host.CurrentTask_SetCompletionStatus(Value)
	End Sub

	Public Sub TaskRunCompleted()
		m_Host.CurrentTask_TaskRunCompleted()
	End Sub

	Public Function CreateTaskRecordingForCurrentTask(ByVal TaskRecordingType As Guid) As Stream
		Dim TaskRecordingID As Guid
		Dim TaskRecordingStreamObject As Object
		m_Host.CurrentTask_CreateRecording( _
		TaskRecordingType, _
		TaskRecordingID, _
		TaskRecordingStreamObject _
		)
		' The host's stream is wrapped in a 64 KiB BufferedStream, so written bytes can stay in
		' the buffer until the caller flushes or closes it. The recording ID the host returns is
		' not passed to the caller.
		Return New BufferedStream(CType(TaskRecordingStreamObject, Stream), 65536)
	End Function

	Public Sub SetCurrentTaskRecordingDuration(ByVal Duration As Single)
		Dim TaskRecordingID As Guid
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		m_Host.SetTaskRecordingDuration(TaskRecordingID, Duration)
	End Sub

	Public Sub SetCurrentTaskRecordingImage(ByVal Image As Stream, ByVal MediaItemFormatID As Guid)
		Dim TaskRecordingID As Guid
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		m_Host.SetTaskRecordingImage( _
		TaskRecordingID, _
		MediaItemFormatID, _
		Image _
		)
	End Sub

	Public Sub CreateUserTask( _
	ByVal i_TaskTypeID As Guid, _
	ByVal i_Name As String, _
	ByVal i_Description As String, _
	ByVal i_RunnerID As Guid, _
	ByVal i_TaskVersion As Stream, _
	ByVal i_RequiresValidation As Boolean, _
	ByVal i_Validated As Boolean, _
	ByVal i_TaskVariants As Stream, _
	ByRef o_TaskID As Guid _
	)
		m_Host.CreateUserTask(i_TaskTypeID, i_Name, i_Description, i_RunnerID, i_TaskVersion, i_RequiresValidation, i_Validated, i_TaskVariants, o_TaskID)
	End Sub

	Public Overridable Sub CurrentTaskResultItems_GetItemsInfo( _
	ByRef o_TypeID As Guid, _
	ByRef o_NumItems As Integer _
	)
		m_Host.CurrentTaskResultItems_GetItemsInfo(o_TypeID, o_NumItems)
	End Sub

	Public Overridable Sub CurrentTaskResultItems_GetItem(ByVal i_ItemIndex As Integer, ByVal i_Stream As Stream, ByRef o_Text As String, ByRef o_Highlight As Boolean)
		m_Host.CurrentTaskResultItems_GetItem(i_ItemIndex, i_Stream, o_Text, o_Highlight)
	End Sub

	Public Function OpenCurrentTaskRecording() As Stream
		Dim TaskRecordingID As Guid
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		Dim StreamObject As Object
		m_Host.OpenTaskRecording(TaskRecordingID, StreamObject)
		' Reads also go through a 64 KiB buffer over the host's stream.
		Return New BufferedStream(CType(StreamObject, Stream), 65536)
	End Function

	Public Sub CloseCurrentTaskRecording()
		Dim TaskRecordingID As Guid
		m_Host.CurrentTaskRecording_GetID(TaskRecordingID)
		m_Host.CloseTaskRecording(TaskRecordingID)
	End Sub

	Public Function OpenGivenTaskRecording(ByVal TaskRecordingID As Guid) As Stream
		Dim StreamObject As Object
		m_Host.OpenTaskRecording(TaskRecordingID, StreamObject)
		Return New BufferedStream(CType(StreamObject, Stream), 65536)
	End Function

	Public Function BeginCurrentTaskRecordingUpdate() As Stream
		Dim StreamObject As Object
		m_Host.CurrentTaskRecording_BeginUpdate(StreamObject)
		' Returns the host's stream without buffering. Pair it with EndCurrentTaskRecordingUpdate.
		Return CType(StreamObject, Stream)
	End Function

	Public Sub EndCurrentTaskRecordingUpdate()
		m_Host.CurrentTaskRecording_EndUpdate()
	End Sub

	Public Sub LoadGivenTaskRecordingFromHost(ByVal TaskRecordingID As Guid)
		Dim TaskRecordingStream As Stream = OpenGivenTaskRecording(TaskRecordingID)

		' Give stream to task module
		LoadTaskRecordingFromStream(TaskRecordingID, TaskRecordingStream)
	End Sub

	Public Sub CreateUserMediaItem(ByVal Name As String, ByVal Description As String, ByVal MediaItemFormatID As Guid, ByRef MediaItemID As Guid, ByRef Stream As Stream)
		Dim StreamObject As Object
		m_Host.CreateUserMediaItem( _
		Name, _
		Description, _
		MediaItemFormatID, _
		MediaItemID, _
		StreamObject _
		)
		' The host's stream object is cast and returned through the ByRef parameter along with the
		' new item's ID, which CloseMediaItem takes later.
		Stream = CType(StreamObject, Stream)
	End Sub

	Public Sub CloseMediaItem(ByVal MediaItemID As Guid)
		m_Host.CloseMediaItem(MediaItemID)
	End Sub

	''' <summary>
	''' Each capability query passes one TaskModuleHostCapability flag to the host and returns the
	''' Boolean the host fills in.
	''' </summary>
	Public Function HostSupportsSavingTaskResults() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability(TaskModuleHostCapability.SupportsSavingTaskResults, HasCapability)
		Return HasCapability
	End Function

	Public Function HostSupportsCreatingTaskRecordingForCurrentTask() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability( _
		TaskModuleHostCapability.SupportsCreatingTaskRecordingForCurrentTask, _
		HasCapability _
		)
		Return HasCapability
	End Function

	Public Function HostSupportsCreatingUserTasks() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability( _
		TaskModuleHostCapability.SupportsCreatingUserTasks, _
		HasCapability _
		)
		Return HasCapability
	End Function

	Public Function HostSupportsCreatingUserTaskRecordings() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability( _
		TaskModuleHostCapability.SupportsCreatingUserTaskRecordings, _
		HasCapability _
		)
		Return HasCapability
	End Function

	Public Function HostSupportsCreatingUserMediaItems() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability( _
		TaskModuleHostCapability.SupportsCreatingUserMediaItems, _
		HasCapability _
		)
		Return HasCapability
	End Function

	Public Function HasTouchScreen() As Boolean
		Dim HasCapability As Boolean
		m_Host.GetCapability( _
		TaskModuleHostCapability.HasTouchScreen, _
		HasCapability _
		)
		Return HasCapability
	End Function

	Public Function GetUserDataFolderName() As String
		Dim FolderName As String
		m_Host.GetUserDataFolderName(FolderName)
		Return FolderName
	End Function

	Public Function GetTemporaryFolderName() As String
		Dim FolderName As String
		Host.GetTemporaryFolderName(FolderName)
		Return FolderName
	End Function

	Public Function GetErrorReportFolderName() As String
		Dim FolderName As String
		Host.GetErrorReportFolderName(FolderName)
		Return FolderName
	End Function

	Public Function GetColor(ByVal ColorType As ColorType) As System.Drawing.Color
		Dim Color As Int32
		m_Host.GetColor(ColorType, Color)
		' FromWin32 reads the integer as a Win32 COLORREF with red in the low byte, so 255 gives
		' pure red and 16711680 gives pure blue.
		Return System.Drawing.ColorTranslator.FromWin32(Color)
	End Function
#End Region

End Class
