' Stand-in for the host program that loads RALVONO task modules, which is not in this tree. It does
' the host's part and no more: it creates a module's interface object by its full type name (as
' CreateObject does by name; there is no COM here), hands it an ApplicationContext when it is
' ITaskModuleRemoteHostable, calls SetHost and Go, and ends the module with Terminate when the
' module asks for it. As ITaskModuleHost1 it keeps task versions, recordings (with info, duration
' and image), result items, completion status and media items in a data folder, so that one run
' can use what another saved, and prints one line for each call that hands it data.
' Capabilities answer True; colours and the user are fixed values; the members that no module
' calls throw NotImplementedException.
Imports System.IO
Imports System.Reflection
Imports RALVONO.Common.Base.Streams
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject

Public Class TaskModuleHost
    Implements ITaskModuleHost1, IDisposable

    ''' <summary>
    ''' The current task when the command line names none.
    ''' </summary>
    Public Shared ReadOnly DefaultTaskID As New Guid("00000000-0000-0000-0000-000000000001")
    Private Shared ReadOnly UserID As New Guid("5F0E8C1A-2D3B-4C5D-8E9F-0A1B2C3D4E5F")

    Private m_DataFolder As String
    Private m_Output As TextWriter
    Private m_Window As Form
    Private m_Context As ApplicationContext
    Private m_Module As ITaskModule
    Private m_CurrentTaskID As Guid
    Private m_CurrentTaskRecordingID As Guid
    Private m_Streams As New Dictionary(Of Guid, Stream)
    Private m_UpdateStream As Stream
    Private m_Terminated As Boolean
    Private m_TerminateRequested As Boolean

    Public Sub New(ByVal i_DataFolder As String, ByVal i_Output As TextWriter)
        m_DataFolder = i_DataFolder
        m_Output = i_Output
        m_Window = New Form With {.Text = "Task Module Host", .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .ClientSize = New Size(800, 600)}
        m_Context = New ApplicationContext(m_Window)
        AddHandler Application.ThreadException, AddressOf ReportException
    End Sub

#Region "Running a module"

    ''' <summary>
    ''' The host's own window; Control modules are placed inside it.
    ''' </summary>
    Public ReadOnly Property Window() As Form
        Get
            Return m_Window
        End Get
    End Property

    Public ReadOnly Property TaskModule() As ITaskModule
        Get
            Return m_Module
        End Get
    End Property

    Public ReadOnly Property Terminated() As Boolean
        Get
            Return m_Terminated
        End Get
    End Property

    ''' <summary>
    ''' Creates the interface object and runs the command. False, after printing the module's error
    ''' string, when the module can't be created or Go fails.
    ''' </summary>
    Public Function Start(ByVal i_AssemblyFileName As String, ByVal i_TypeName As String, ByVal i_Command As TaskModuleCommand, ByVal i_CurrentID As Guid) As Boolean
        SetCurrent(i_CurrentID)
        m_Window.Show()

        Try
            m_Module = CType(Activator.CreateInstance(Assembly.LoadFrom(i_AssemblyFileName).GetType(i_TypeName, True)), ITaskModule)
        Catch ex As Exception
            Print("Cannot create " & i_TypeName & ": " & ex.Message)
            Return False
        End Try

        Try
            If TypeOf m_Module Is ITaskModuleRemoteHostable Then
                CType(m_Module, ITaskModuleRemoteHostable).SetApplicationContext(m_Context)
            End If
            m_Module.SetHost(Me)
            m_Module.Go(i_Command, Nothing, Nothing)

            Dim l_PresentationType As PresentationType
            Dim l_Handle As UInteger
            m_Module.GetPresentationType(l_PresentationType)
            ' A Dialog module's Go is modal: it returns when the module is done, its window gone.
            If l_PresentationType = PresentationType.Dialog Then
                Print("Go(" & i_Command.ToString() & "): presentation Dialog, done")
                TerminateModule()
            Else
                m_Module.GetHandle(l_Handle)
                Print("Go(" & i_Command.ToString() & "): presentation " & l_PresentationType.ToString() & ", window " & l_Handle)
            End If
        Catch ex As Exception
            Dim l_Error As String = Nothing
            m_Module.GetErrorString(l_Error)
            Print("Go(" & i_Command.ToString() & ") failed: " & l_Error)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs the message loop until the module has terminated, or the user has closed the host's
    ''' window (a Control module placed in it never asks to terminate).
    ''' </summary>
    Public Sub Run()
        If Not m_Terminated Then
            Application.Run(m_Context)
        End If
        If Not m_Terminated Then
            TerminateModule()
        End If
    End Sub

    ''' <summary>
    ''' A task id names the current task; a recording id names the current recording and its task.
    ''' </summary>
    Private Sub SetCurrent(ByVal i_ID As Guid)
        Dim l_Info As Dictionary(Of String, String) = ReadInfo(RecordingFile(i_ID, ".txt"))

        m_CurrentTaskID = i_ID
        If l_Info.Count <> 0 Then
            m_CurrentTaskRecordingID = i_ID
            m_CurrentTaskID = New Guid(l_Info("TaskID"))
        End If
    End Sub

    ''' <summary>
    ''' An exception that a module's own event handler lets escape is reported, and the user goes
    ''' on, as a Windows Forms host does. Under Mono the control whose click threw keeps the mouse,
    ''' and every later click would go to it, so the mouse is let go as Windows does.
    ''' </summary>
    Private Sub ReportException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        Print(e.Exception.Message)
        For Each l_Form As Form In Application.OpenForms
            ReleaseMouse(l_Form)
        Next
    End Sub

    Private Shared Sub ReleaseMouse(ByVal i_Control As Control)
        i_Control.Capture = False
        For Each l_Child As Control In i_Control.Controls
            ReleaseMouse(l_Child)
        Next
    End Sub

    Private Sub TerminateModule()
        Try
            m_Module.Terminate(False)
            Print("Terminate")
        Catch ex As Exception
            Dim l_Error As String = Nothing
            m_Module.GetErrorString(l_Error)
            Print("Terminate failed: " & l_Error)
        End Try
        m_Terminated = True
        m_Context.ExitThread()
        m_Window.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.ThreadException, AddressOf ReportException
        For Each l_Stream As Stream In m_Streams.Values
            l_Stream.Dispose()
        Next
        m_Streams.Clear()
        m_Window.Dispose()
    End Sub

#End Region

#Region "Data folder"

    Private Sub Print(ByVal i_Text As String)
        m_Output.WriteLine("host: " & i_Text)
    End Sub

    Private Function Folder(ByVal ParamArray i_Parts() As String) As String
        Dim l_Folder As String = Path.Combine(m_DataFolder, Path.Combine(i_Parts))
        Directory.CreateDirectory(l_Folder)
        Return l_Folder
    End Function

    Private Function TaskFile(ByVal i_TaskID As Guid, ByVal i_Name As String) As String
        Return Path.Combine(Folder("tasks", i_TaskID.ToString()), i_Name)
    End Function

    Private Function RecordingFile(ByVal i_RecordingID As Guid, ByVal i_Extension As String) As String
        Return Path.Combine(Folder("recordings"), i_RecordingID.ToString() & i_Extension)
    End Function

    ''' <summary>
    ''' Numbered files of a task, e.g. version1.bin, version2.bin, in order.
    ''' </summary>
    Private Function TaskFiles(ByVal i_TaskID As Guid, ByVal i_Prefix As String) As String()
        Return Directory.GetFiles(Folder("tasks", i_TaskID.ToString()), i_Prefix & "*.bin"). _
            OrderBy(Function(i_File) CInt(Path.GetFileNameWithoutExtension(i_File).Substring(i_Prefix.Length))).ToArray()
    End Function

    Private Shared Function ReadInfo(ByVal i_FileName As String) As Dictionary(Of String, String)
        Dim l_Info As New Dictionary(Of String, String)
        If File.Exists(i_FileName) Then
            For Each l_Line As String In File.ReadAllLines(i_FileName)
                l_Info(l_Line.Substring(0, l_Line.IndexOf("="c))) = l_Line.Substring(l_Line.IndexOf("="c) + 1)
            Next
        End If
        Return l_Info
    End Function

    Private Shared Sub WriteInfo(ByVal i_FileName As String, ByVal i_Info As Dictionary(Of String, String))
        File.WriteAllLines(i_FileName, i_Info.Select(Function(i_Pair) i_Pair.Key & "=" & i_Pair.Value).ToArray())
    End Sub

    Private Shared Function SaveStream(ByVal i_Stream As Object, ByVal i_FileName As String) As Byte()
        Dim l_Bytes() As Byte = New Byte() {}
        If i_Stream IsNot Nothing Then
            Dim l_Copy As New MemoryStream()
            CType(i_Stream, Stream).CopyTo(l_Copy)
            l_Bytes = l_Copy.ToArray()
            File.WriteAllBytes(i_FileName, l_Bytes)
        End If
        Return l_Bytes
    End Function

    Private Function TaskName(ByVal i_TaskID As Guid) As String
        Dim l_Info As Dictionary(Of String, String) = ReadInfo(TaskFile(i_TaskID, "task.txt"))
        Return If(l_Info.ContainsKey("Name"), l_Info("Name"), "Task " & i_TaskID.ToString().Substring(0, 8))
    End Function

    Private Function LoadResultItems(ByVal i_TaskID As Guid) As List(Of TaskResultItem)
        Dim l_Items As New List(Of TaskResultItem)
        For Each l_File As String In TaskFiles(i_TaskID, "result")
            Dim l_Item As New TaskResultItem
            Using l_Stream As Stream = File.OpenRead(l_File)
                l_Item.LoadFromStream(l_Stream)
            End Using
            l_Items.Add(l_Item)
        Next
        Return l_Items
    End Function

    ''' <summary>
    ''' The value of a result item as text, by its display format; a viewer's own format gives its size.
    ''' </summary>
    Private Shared Function ValueText(ByVal i_Item As TaskResultItem) As String
        Dim l_Boolean As Boolean, l_A As Integer, l_B As Integer, l_Float As Single

        If Not i_Item.WasRun Then Return "not run"
        Select Case i_Item.DisplayFormat
            Case TaskResultItemDisplayFormat.BooleanPassFail, TaskResultItemDisplayFormat.BooleanTrueFalse, TaskResultItemDisplayFormat.BooleanYesNo, _
                 TaskResultItemDisplayFormat.Integer, TaskResultItemDisplayFormat.Number, TaskResultItemDisplayFormat.Percentage, _
                 TaskResultItemDisplayFormat.HHMMSS, TaskResultItemDisplayFormat.AOutOfB
                i_Item.Stream.Position = 0
                TaskModuleInterfaceObject.Common.InterceptValueInformation(True, i_Item.Stream, i_Item.DisplayFormat, l_Boolean, l_A, l_B, l_Float)
                Select Case i_Item.DisplayFormat
                    Case TaskResultItemDisplayFormat.Integer : Return l_A.ToString()
                    Case TaskResultItemDisplayFormat.AOutOfB : Return l_A & " of " & l_B
                    Case TaskResultItemDisplayFormat.Number, TaskResultItemDisplayFormat.Percentage, TaskResultItemDisplayFormat.HHMMSS : Return l_Float.ToString(Globalization.CultureInfo.InvariantCulture)
                    Case Else : Return l_Boolean.ToString()
                End Select
        End Select
        Return i_Item.Stream.Length & " bytes for its viewer"
    End Function

#End Region

#Region "Host window, user, colours, capabilities"

    Public Sub GetHostDisplayInfo(ByRef o_Left As Integer, ByRef o_Top As Integer, ByRef o_Width As Integer, ByRef o_Height As Integer, ByRef o_ParentHandle As UInteger) Implements ITaskModuleHost1.GetHostDisplayInfo
        Dim l_Origin As Point = m_Window.PointToScreen(Point.Empty)
        o_Left = l_Origin.X
        o_Top = l_Origin.Y
        o_Width = m_Window.ClientSize.Width
        o_Height = m_Window.ClientSize.Height
        o_ParentHandle = CUInt(m_Window.Handle.ToInt64())
    End Sub

    Public Sub GetColor(ByVal i_ColorType As ColorType, ByRef o_Color As Integer) Implements ITaskModuleHost1.GetColor
        Select Case i_ColorType
            Case ColorType.Foreground : o_Color = ColorTranslator.ToWin32(Color.White)
            Case ColorType.Border : o_Color = ColorTranslator.ToWin32(Color.FromArgb(255, 180, 19))
            Case Else : o_Color = ColorTranslator.ToWin32(Color.FromArgb(9, 16, 123))
        End Select
    End Sub

    Public Sub GetCapability(ByVal i_CapabilityType As TaskModuleHostCapability, ByRef o_Value As Boolean) Implements ITaskModuleHost1.GetCapability
        o_Value = True
    End Sub

    Public Sub GetUserInfo(ByRef o_ID As Guid, ByRef o_FullName As String, ByRef o_FriendlyName As String, ByRef o_PermissionLevels As Integer) Implements ITaskModuleHost1.GetUserInfo
        o_ID = UserID
        o_FullName = "Test User"
        o_FriendlyName = "Tester"
        o_PermissionLevels = UserPermissionLevel.Trainer
    End Sub

    Public Sub GetErrorString(ByRef o_Value As String) Implements ITaskModuleHost1.GetErrorString
        o_Value = String.Empty
    End Sub

    Public Sub SetTerminationReason(ByVal i_Value As TerminationReason) Implements ITaskModuleHost1.SetTerminationReason
        Print("SetTerminationReason " & i_Value.ToString())
    End Sub

    ''' <summary>
    ''' Terminate is called from the host's message loop once the module's own call has returned.
    ''' </summary>
    Public Sub RequestTerminate() Implements ITaskModuleHost1.RequestTerminate
        Print("RequestTerminate")
        If Not m_TerminateRequested Then
            m_TerminateRequested = True
            m_Window.BeginInvoke(New Action(AddressOf TerminateModule))
        End If
    End Sub

    Public Sub GetTemporaryFolderName(ByRef o_Value As String) Implements ITaskModuleHost1.GetTemporaryFolderName
        o_Value = Folder("temp")
    End Sub

    Public Sub GetErrorReportFolderName(ByRef o_Value As String) Implements ITaskModuleHost1.GetErrorReportFolderName
        o_Value = Folder("errors")
    End Sub

    Public Sub GetUserDataFolderName(ByRef o_Value As String) Implements ITaskModuleHost1.GetUserDataFolderName
        o_Value = Folder("user")
    End Sub

#End Region

#Region "Tasks and task versions"

    Public Sub CurrentTask_GetID(ByRef o_TaskID As Guid) Implements ITaskModuleHost1.CurrentTask_GetID
        o_TaskID = m_CurrentTaskID
    End Sub

    Public Sub GetTaskInfo(ByVal i_TaskID As Guid, ByRef o_TaskTypeID As Guid, ByRef o_Name As String, ByRef o_Description As String, ByRef o_TaskRunnerID As Guid) Implements ITaskModuleHost1.GetTaskInfo
        Dim l_Info As Dictionary(Of String, String) = ReadInfo(TaskFile(i_TaskID, "task.txt"))
        o_Name = TaskName(i_TaskID)
        o_Description = If(l_Info.ContainsKey("Description"), l_Info("Description"), String.Empty)
        o_TaskTypeID = If(l_Info.ContainsKey("TypeID"), New Guid(l_Info("TypeID")), Guid.Empty)
        o_TaskRunnerID = If(l_Info.ContainsKey("RunnerID"), New Guid(l_Info("RunnerID")), Guid.Empty)
    End Sub

    Public Sub GetLastTaskVersionPresent(ByVal i_TaskID As Guid, ByRef o_IsPresent As Boolean) Implements ITaskModuleHost1.GetLastTaskVersionPresent
        o_IsPresent = TaskFiles(i_TaskID, "version").Length <> 0
    End Sub

    Public Sub OpenLastTaskVersion(ByVal i_TaskID As Guid, ByRef o_TaskVersionID As Guid, ByRef TaskVersion As Object) Implements ITaskModuleHost1.OpenLastTaskVersion
        o_TaskVersionID = Guid.NewGuid()
        m_Streams(o_TaskVersionID) = File.OpenRead(TaskFiles(i_TaskID, "version").Last())
        TaskVersion = m_Streams(o_TaskVersionID)
    End Sub

    Public Sub CloseTaskVersion(ByVal i_TaskVersionID As Guid) Implements ITaskModuleHost1.CloseTaskVersion
        m_Streams(i_TaskVersionID).Dispose()
        m_Streams.Remove(i_TaskVersionID)
    End Sub

    Private Sub AddTaskVersion(ByVal i_TaskID As Guid, ByVal i_TaskVersion As Object, ByVal i_TaskVariants As Object, ByVal i_Call As String)
        Dim l_Number As Integer = TaskFiles(i_TaskID, "version").Length + 1
        Dim l_Bytes() As Byte = SaveStream(i_TaskVersion, TaskFile(i_TaskID, "version" & l_Number & ".bin"))
        SaveStream(i_TaskVariants, TaskFile(i_TaskID, "variants" & l_Number & ".bin"))
        Print(i_Call & " task " & i_TaskID.ToString() & " version " & l_Number & ": " & l_Bytes.Length & " bytes " & BitConverter.ToString(l_Bytes))
    End Sub

    Public Sub CurrentTask_SetLastVersion(ByVal i_TaskVersion As Object, ByVal i_TaskVersionDescription As String, ByVal i_RequiresValidation As Boolean, ByVal i_Validated As Boolean, ByVal i_TaskVariants As Object) Implements ITaskModuleHost1.CurrentTask_SetLastVersion
        AddTaskVersion(m_CurrentTaskID, i_TaskVersion, i_TaskVariants, "CurrentTask_SetLastVersion")
    End Sub

    Public Sub CreateUserTask(ByVal i_TaskTypeID As Guid, ByVal i_Name As String, ByVal i_Description As String, ByVal i_TaskRunnerID As Guid, ByVal i_TaskVersion As Object, ByVal i_RequiresValidation As Boolean, ByVal i_Validated As Boolean, ByVal i_TaskVariants As Object, ByRef o_TaskID As Guid) Implements ITaskModuleHost1.CreateUserTask
        o_TaskID = Guid.NewGuid()
        WriteInfo(TaskFile(o_TaskID, "task.txt"), New Dictionary(Of String, String) From {
            {"TypeID", i_TaskTypeID.ToString()}, {"Name", i_Name}, {"Description", i_Description}, {"RunnerID", i_TaskRunnerID.ToString()}})
        AddTaskVersion(o_TaskID, i_TaskVersion, i_TaskVariants, "CreateUserTask """ & i_Name & """:")
    End Sub

#End Region

#Region "Task runs: results and status"

    Public Sub CurrentTask_AddResultItem(ByVal i_TypeID As Guid, ByVal i_GroupName As String, ByVal i_Name As String, ByVal i_Description As String, ByVal i_DisplayFormat As TaskResultItemDisplayFormat, ByVal i_Precision As Integer, ByVal i_Units As String, ByVal i_UnitsBeforeAfter As TaskResultItemUnitsBeforeAfter, ByVal i_IncludeSpace As Boolean, ByVal i_GoodDirection As TaskResultItemGoodDirection, ByVal i_FormatID As Guid, ByVal i_DisplayAtEnd As Boolean, ByVal i_WasRun As Boolean, ByVal i_Stream As Object) Implements ITaskModuleHost1.CurrentTask_AddResultItem
        Dim l_Item As New TaskResultItem With {.TypeID = i_TypeID, .GroupName = i_GroupName, .Name = i_Name, .Description = i_Description,
            .DisplayFormat = i_DisplayFormat, .Precision = i_Precision, .Units = i_Units, .UnitsBeforeAfter = i_UnitsBeforeAfter, .IncludeSpace = i_IncludeSpace,
            .GoodDirection = i_GoodDirection, .FormatID = i_FormatID, .DisplayAtEnd = i_DisplayAtEnd, .WasRun = i_WasRun}
        Dim l_Number As Integer = TaskFiles(m_CurrentTaskID, "result").Length + 1

        If i_Stream IsNot Nothing Then
            CType(i_Stream, Stream).CopyTo(l_Item.Stream)
        End If
        Using l_File As Stream = File.Create(TaskFile(m_CurrentTaskID, "result" & l_Number & ".bin"))
            l_Item.SaveToStream(l_File)
        End Using
        Print("CurrentTask_AddResultItem task " & m_CurrentTaskID.ToString() & " item " & l_Number & " (" & i_TypeID.ToString() & "): " & ValueText(l_Item))
    End Sub

    Public Sub CurrentTask_SetCompletionStatus(ByVal i_Value As TaskCompletionStatus) Implements ITaskModuleHost1.CurrentTask_SetCompletionStatus
        File.WriteAllText(TaskFile(m_CurrentTaskID, "status.txt"), i_Value.ToString())
        Print("CurrentTask_SetCompletionStatus task " & m_CurrentTaskID.ToString() & ": " & i_Value.ToString())
    End Sub

    Public Sub CurrentTask_TaskRunCompleted() Implements ITaskModuleHost1.CurrentTask_TaskRunCompleted
        Print("CurrentTask_TaskRunCompleted task " & m_CurrentTaskID.ToString())
    End Sub

    Public Sub CurrentTaskResultItems_GetItemsInfo(ByRef o_TypeID As Guid, ByRef o_NumItems As Integer) Implements ITaskModuleHost1.CurrentTaskResultItems_GetItemsInfo
        Dim l_Items As List(Of TaskResultItem) = LoadResultItems(m_CurrentTaskID)
        o_NumItems = l_Items.Count
        o_TypeID = If(l_Items.Count = 0, Guid.Empty, l_Items(0).TypeID)
    End Sub

    ''' <summary>
    ''' Writes the item's value into i_Stream. The text is the item's name (or its number) with its
    ''' value as the host shows it, and an item that was not run is highlighted.
    ''' </summary>
    Public Sub CurrentTaskResultItems_GetItem(ByVal i_ItemIndex As Integer, ByVal i_Stream As Object, ByRef o_Text As String, ByRef o_Highlight As Boolean) Implements ITaskModuleHost1.CurrentTaskResultItems_GetItem
        Dim l_Item As TaskResultItem = LoadResultItems(m_CurrentTaskID)(i_ItemIndex)
        Dim l_Stream As Stream = CType(i_Stream, Stream)

        StreamMethods.ClearStream(l_Stream)
        l_Item.Stream.Position = 0
        l_Item.Stream.CopyTo(l_Stream)
        o_Text = If(l_Item.Name <> String.Empty, l_Item.Name, "Result item " & (i_ItemIndex + 1)) & ": " & ValueText(l_Item)
        o_Highlight = Not l_Item.WasRun
    End Sub

#End Region

#Region "Recordings"

    Private Function RecordingInfo(ByVal i_RecordingID As Guid) As Dictionary(Of String, String)
        Return ReadInfo(RecordingFile(i_RecordingID, ".txt"))
    End Function

    Private Sub SetRecordingInfo(ByVal i_RecordingID As Guid, ByVal i_Key As String, ByVal i_Value As String)
        Dim l_Info As Dictionary(Of String, String) = RecordingInfo(i_RecordingID)
        l_Info(i_Key) = i_Value
        WriteInfo(RecordingFile(i_RecordingID, ".txt"), l_Info)
    End Sub

    Public Sub CurrentTask_CreateRecording(ByVal i_TaskRecordingTypeID As Guid, ByRef o_TaskRecordingID As Guid, ByRef i_Stream As Object) Implements ITaskModuleHost1.CurrentTask_CreateRecording
        o_TaskRecordingID = Guid.NewGuid()
        WriteInfo(RecordingFile(o_TaskRecordingID, ".txt"), New Dictionary(Of String, String) From {
            {"TypeID", i_TaskRecordingTypeID.ToString()}, {"Name", "Recording of " & TaskName(m_CurrentTaskID)}, {"Description", String.Empty},
            {"TaskID", m_CurrentTaskID.ToString()}, {"TimeStamp", Date.Now.ToString("o")}, {"Duration", "0"}})
        m_Streams(o_TaskRecordingID) = New FileStream(RecordingFile(o_TaskRecordingID, ".bin"), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
        i_Stream = m_Streams(o_TaskRecordingID)
        m_CurrentTaskRecordingID = o_TaskRecordingID
        Print("CurrentTask_CreateRecording task " & m_CurrentTaskID.ToString() & ": recording " & o_TaskRecordingID.ToString())
    End Sub

    Public Sub CurrentTaskRecording_GetID(ByRef o_TaskRecordingID As Guid) Implements ITaskModuleHost1.CurrentTaskRecording_GetID
        o_TaskRecordingID = m_CurrentTaskRecordingID
    End Sub

    Public Sub OpenTaskRecording(ByVal i_TaskRecordingID As Guid, ByRef Stream As Object) Implements ITaskModuleHost1.OpenTaskRecording
        m_Streams(i_TaskRecordingID) = New FileStream(RecordingFile(i_TaskRecordingID, ".bin"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Stream = m_Streams(i_TaskRecordingID)
    End Sub

    Public Sub CloseTaskRecording(ByVal i_TaskRecordingID As Guid) Implements ITaskModuleHost1.CloseTaskRecording
        If m_Streams.ContainsKey(i_TaskRecordingID) Then
            m_Streams(i_TaskRecordingID).Dispose()
            m_Streams.Remove(i_TaskRecordingID)
        End If
        Print("CloseTaskRecording " & i_TaskRecordingID.ToString() & ": " & New FileInfo(RecordingFile(i_TaskRecordingID, ".bin")).Length & " bytes, duration " & RecordingInfo(i_TaskRecordingID)("Duration") & " s")
    End Sub

    Public Sub GetTaskRecordingInfo(ByVal i_TaskRecordingID As Guid, ByRef o_TaskRecordingTypeID As Guid, ByRef o_Name As String, ByRef o_Description As String, ByRef o_TimeStamp As Date, ByRef o_Size As UInteger, ByRef o_Duration As Single) Implements ITaskModuleHost1.GetTaskRecordingInfo
        Dim l_Info As Dictionary(Of String, String) = RecordingInfo(i_TaskRecordingID)
        o_TaskRecordingTypeID = New Guid(l_Info("TypeID"))
        o_Name = l_Info("Name")
        o_Description = l_Info("Description")
        o_TimeStamp = Date.Parse(l_Info("TimeStamp"), Nothing, Globalization.DateTimeStyles.RoundtripKind)
        o_Size = CUInt(New FileInfo(RecordingFile(i_TaskRecordingID, ".bin")).Length)
        o_Duration = Single.Parse(l_Info("Duration"), Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Sub SetTaskRecordingDuration(ByVal i_TaskRecordingID As Guid, ByVal i_Duration As Single) Implements ITaskModuleHost1.SetTaskRecordingDuration
        SetRecordingInfo(i_TaskRecordingID, "Duration", i_Duration.ToString(Globalization.CultureInfo.InvariantCulture))
        Print("SetTaskRecordingDuration " & i_TaskRecordingID.ToString() & ": " & i_Duration.ToString(Globalization.CultureInfo.InvariantCulture) & " s")
    End Sub

    Public Sub SetTaskRecordingImage(ByVal i_TaskRecordingID As Guid, ByVal i_MediaItemFormatID As Guid, ByVal Stream As Object) Implements ITaskModuleHost1.SetTaskRecordingImage
        Dim l_Bytes() As Byte = SaveStream(Stream, RecordingFile(i_TaskRecordingID, ".image"))
        SetRecordingInfo(i_TaskRecordingID, "ImageFormatID", i_MediaItemFormatID.ToString())
        Print("SetTaskRecordingImage " & i_TaskRecordingID.ToString() & ": " & l_Bytes.Length & " bytes, format " & i_MediaItemFormatID.ToString())
    End Sub

    ''' <summary>
    ''' A new, empty stream for the current recording's new content; EndUpdate makes it the
    ''' recording.
    ''' </summary>
    Public Sub CurrentTaskRecording_BeginUpdate(ByRef i_Stream As Object) Implements ITaskModuleHost1.CurrentTaskRecording_BeginUpdate
        m_UpdateStream = New FileStream(RecordingFile(m_CurrentTaskRecordingID, ".update"), FileMode.Create, FileAccess.ReadWrite)
        i_Stream = m_UpdateStream
    End Sub

    Public Sub CurrentTaskRecording_EndUpdate() Implements ITaskModuleHost1.CurrentTaskRecording_EndUpdate
        m_UpdateStream.Dispose()
        m_UpdateStream = Nothing
        File.Copy(RecordingFile(m_CurrentTaskRecordingID, ".update"), RecordingFile(m_CurrentTaskRecordingID, ".bin"), True)
        File.Delete(RecordingFile(m_CurrentTaskRecordingID, ".update"))
        Print("CurrentTaskRecording_EndUpdate " & m_CurrentTaskRecordingID.ToString() & ": " & New FileInfo(RecordingFile(m_CurrentTaskRecordingID, ".bin")).Length & " bytes")
    End Sub

#End Region

#Region "Media items"

    Public Sub CreateUserMediaItem(ByVal i_Name As String, ByVal i_Description As String, ByVal i_MediaItemFormatID As Guid, ByRef o_MediaItemID As Guid, ByRef i_Stream As Object) Implements ITaskModuleHost1.CreateUserMediaItem
        o_MediaItemID = Guid.NewGuid()
        WriteInfo(Path.Combine(Folder("media"), o_MediaItemID.ToString() & ".txt"), New Dictionary(Of String, String) From {
            {"Name", i_Name}, {"Description", i_Description}, {"FormatID", i_MediaItemFormatID.ToString()}})
        m_Streams(o_MediaItemID) = File.Create(Path.Combine(Folder("media"), o_MediaItemID.ToString() & ".bin"))
        i_Stream = m_Streams(o_MediaItemID)
        Print("CreateUserMediaItem """ & i_Name & """: media item " & o_MediaItemID.ToString())
    End Sub

    Public Sub CloseMediaItem(ByVal i_MediaItemID As Guid) Implements ITaskModuleHost1.CloseMediaItem
        m_Streams(i_MediaItemID).Dispose()
        m_Streams.Remove(i_MediaItemID)
        Print("CloseMediaItem " & i_MediaItemID.ToString() & ": " & New FileInfo(Path.Combine(Folder("media"), i_MediaItemID.ToString() & ".bin")).Length & " bytes")
    End Sub

#End Region

#Region "Members that no module calls"

    Public Sub Broadcast(ByVal i_TaskModuleType As TaskModuleType, ByVal i_Stream As Object) Implements ITaskModuleHost1.Broadcast
        Throw New NotImplementedException()
    End Sub

    Public Sub GetTaskList(ByVal i_TaskTypes As Object, ByVal i_TaskList As Object) Implements ITaskModuleHost1.GetTaskList
        Throw New NotImplementedException()
    End Sub

    Public Sub GetTaskVersionList(ByVal i_TaskID As Guid, ByVal i_Stream As Object) Implements ITaskModuleHost1.GetTaskVersionList
        Throw New NotImplementedException()
    End Sub

    Public Sub GetTaskRecordingList(ByVal TaskRecordingTypes As Object, ByVal TaskRecordingList As Object) Implements ITaskModuleHost1.GetTaskRecordingList
        Throw New NotImplementedException()
    End Sub

    Public Sub OpenTaskVersion(ByVal i_TaskVersionID As Guid, ByRef TaskVersion As Object) Implements ITaskModuleHost1.OpenTaskVersion
        Throw New NotImplementedException()
    End Sub

    Public Sub CreateUserTaskRecording(ByVal TaskRecordingTypeID As Guid, ByVal Name As String, ByVal Description As String, ByRef TaskRecordingID As Guid, ByRef Stream As Object) Implements ITaskModuleHost1.CreateUserTaskRecording
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_GetVariant(ByRef o_TaskVariantName As String) Implements ITaskModuleHost1.CurrentTask_GetVariant
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_GetRunInfo(ByVal i_TaskRunInfoType As TaskRunInfoType, ByRef o_Value As Boolean) Implements ITaskModuleHost1.CurrentTask_GetRunInfo
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_GetNotePages(ByVal i_NotePages As Object) Implements ITaskModuleHost1.CurrentTask_GetNotePages
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_ChangeType(ByVal i_TaskTypeID As Guid) Implements ITaskModuleHost1.CurrentTask_ChangeType
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_SetNewVersion(ByVal i_TaskVersion As Object, ByVal i_TaskVersionDescription As String, ByVal i_RequiresValidation As Boolean, ByVal i_Validated As Boolean, ByVal i_TaskVariants As Object) Implements ITaskModuleHost1.CurrentTask_SetNewVersion
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_DeleteVersion(ByVal i_TaskVersionID As Guid) Implements ITaskModuleHost1.CurrentTask_DeleteVersion
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTask_CheckTaskRunConditions(ByRef o_CanRun As Boolean) Implements ITaskModuleHost1.CurrentTask_CheckTaskRunConditions
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTaskResultItems_SetExportData(ByVal i_ItemIndex As Integer, ByVal i_Stream As Object) Implements ITaskModuleHost1.CurrentTaskResultItems_SetExportData
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTaskRecording_ChangeType(ByVal i_TaskRecordingTypeID As Guid) Implements ITaskModuleHost1.CurrentTaskRecording_ChangeType
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTaskRecording_GetResultItemTypeExists(ByVal i_TypeID As Guid, ByRef o_Exists As Boolean) Implements ITaskModuleHost1.CurrentTaskRecording_GetResultItemTypeExists
        Throw New NotImplementedException()
    End Sub

    Public Sub CurrentTaskRecording_AddResultItem(ByVal i_TypeID As Guid, ByVal i_GroupName As String, ByVal i_Name As String, ByVal i_Description As String, ByVal i_DisplayFormat As TaskResultItemDisplayFormat, ByVal i_Precision As Integer, ByVal i_Units As String, ByVal i_UnitsBeforeAfter As TaskResultItemUnitsBeforeAfter, ByVal i_IncludeSpace As Boolean, ByVal i_GoodDirection As TaskResultItemGoodDirection, ByVal i_FormatID As Guid, ByVal i_DisplayAtEnd As Boolean, ByVal i_WasRun As Boolean, ByVal i_Stream As Object) Implements ITaskModuleHost1.CurrentTaskRecording_AddResultItem
        Throw New NotImplementedException()
    End Sub

    Public Sub GetLanguageName(ByRef o_Value As String) Implements ITaskModuleHost1.GetLanguageName
        Throw New NotImplementedException()
    End Sub

    Public Sub GetConfigurationInfo(ByRef o_Value As String) Implements ITaskModuleHost1.GetConfigurationInfo
        Throw New NotImplementedException()
    End Sub

#End Region

End Class
