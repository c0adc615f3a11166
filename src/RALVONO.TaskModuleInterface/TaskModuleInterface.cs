/*
 * Defines the shared vocabulary between a host and its task modules: enums with explicit values
 * that cross the COM boundary as plain integers, two COM host interfaces, and two plain .NET
 * interfaces for remote hosting. ITaskModuleHost and ITaskModuleHost1 are separate interfaces with
 * their own Guids, not one inheriting from the other, so they share no members at the binary
 * level. Every COM method returns void and hands data back through ref parameters, while bulk data
 * travels as IUnknown objects whose concrete type these interfaces leave open. Because the COM
 * interfaces bind by vtable slot, member order is part of the contract.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace RALVONO.TaskModuleInterface
{
    /// <summary>
    /// Explicit values keep these numbers fixed when Go receives the command as an integer.
    /// CreateTask through ConfigureTaskModule share the values 1 to 8 with TaskModuleType, but from
    /// 9 on the two enums differ: RunTool is 9 here, while 9 in TaskModuleType is
    /// TaskModuleCommandEditor. A cast between them therefore lines up only for 1 to 8, and
    /// HandleBroadcast at 128 stands apart from the sequential run.
    /// </summary>
    public enum TaskModuleCommand
    {
        None = 0,
        CreateTask = 1,
        EditTask = 2,
        RunTask = 3,
        ViewTaskResultItems = 4,
        ExportTaskResultItems = 5,
        PlayTaskRecording = 6,
        EditTaskRecording = 7,
        ConfigureTaskModule = 8,
        RunTool = 9,
        EditTaskModuleCommandData = 10,
        AnalyzeTaskRecording = 11,
        HandleBroadcast = 128
    }

    /// <summary>
    /// This is the type argument of ITaskModuleHost.Broadcast and ITaskModuleHost1.Broadcast, and
    /// its values are explicit so they stay fixed across COM.
    /// </summary>
    public enum TaskModuleType
    {
        None = 0,
        TaskCreator = 1,
        TaskEditor = 2,
        TaskRunner = 3,
        TaskResultItemViewer = 4,
        TaskResultItemExporter = 5,
        TaskRecordingPlayer = 6,
        TaskRecordingEditor = 7,
        TaskModuleConfigurator = 8,
        TaskModuleCommandEditor = 9,
        Tool = 10,
        TaskRecordingAnalyzer = 11
    }

    /// <summary>
    /// The values are distinct powers of two, so several levels fit in one integer, such as the int
    /// o_PermissionLevels of GetUserInfo. For example, Trainer plus SystemAdministrator is 2 | 4 =
    /// 6. There is no zero member.
    /// </summary>
    public enum UserPermissionLevel
    {
        Student = 1,
        Trainer = 2,
        SystemAdministrator = 4,
        ServiceEngineer = 8
    }

    /// <summary>
    /// Unlike UserPermissionLevel, these values are sequential rather than bits. For example, 3 is
    /// 1 plus 2 yet names its own capability. GetCapability therefore takes exactly one member and
    /// answers with one bool. HasTouchScreen at 128 stands apart from the run 1 to 6.
    /// </summary>
    public enum TaskModuleHostCapability
    {
        SupportsSavingTaskResults = 1,
        SupportsCreatingTaskRecordingForCurrentTask = 2,
        SupportsCreatingUserTasks = 3,
        SupportsCreatingUserTaskRecordings = 4,
        SupportsCreatingUserMediaItems = 5,
        SupportsSavingTasks = 6,
        HasTouchScreen = 128
    }

    /// <summary>
    /// Selects which colour GetColor returns; the colour comes back as an int marshalled as a
    /// four-byte unsigned value.
    /// </summary>
    public enum ColorType
    {
        None = 0,
        Background = 1,
        Foreground = 2,
        Border = 3
    }

    public enum TaskCaseType
    {
        None = 0,
        Teaching = 1,
        Practice = 2,
        Assessment = 3
    }

    /// <summary>
    /// CurrentTask_GetRunInfo is queried with one member at a time and answers with a bool, not a
    /// combined set.
    /// </summary>
    public enum TaskRunInfoType
    {
        IsInNote = 1,
        IsRandom = 2
    }

    /// <summary>
    /// This value is passed only to ITaskModuleHost1.SetTerminationReason, because ITaskModuleHost
    /// has no member that accepts it.
    /// </summary>
    public enum TerminationReason
    {
        None = 0,
        CommandFailed = 1
    }

    /// <summary>
    /// Values 1 to 8 are sequential formats. Separator (1024) and UseViewer (16384) are single bits
    /// well clear of that range, so neither collides with a low format value.
    /// </summary>
    public enum TaskResultItemDisplayFormat
    {
        None = 0,
        BooleanTrueFalse = 1,
        BooleanYesNo = 2,
        Integer = 3,
        Number = 4,
        Percentage = 5,
        HHMMSS = 6,
        AOutOfB = 7,
        BooleanPassFail = 8,
        Separator = 1024,
        UseViewer = 16384
    }

    public enum TaskResultItemUnitsBeforeAfter
    {
        None = 0,
        Before = 1,
        After = 2
    }

    public enum TaskResultItemGoodDirection
    {
        None = 0,
        Low = 1,
        High = 2
    }

    public enum TaskCompletionStatus
    {
        None = 0,
        NotStarted = 1,
        Started = 2,
        Completed = 3
    }

    /// <summary>
    /// This host interface's binary layout is fixed by the Guid and the member order below.
    /// ITaskModuleHost1 declares a different member sequence under its own Guid, so an object of
    /// one cannot be cast to the other.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [CLSCompliant(false)]
    [Guid("96BC7416-169C-488A-8789-D1D033E67F51")]
    public interface ITaskModuleHost
    {
        void GetErrorString(ref string o_Value);

        void RequestTerminate();

        /// <summary>
        /// Five values come back in one call; the parent handle is marshalled as a four-byte
        /// unsigned value, like ITaskModule.GetHandle.
        /// </summary>
        void GetHostDisplayInfo(ref int o_Left, ref int o_Top, ref int o_Width, ref int o_Height, [MarshalAs(UnmanagedType.U4)] ref uint o_ParentHandle);

        void GetColor(ColorType i_ColorType, [MarshalAs(UnmanagedType.U4)] ref int o_Color);

        void GetCapability(TaskModuleHostCapability i_CapabilityType, ref bool o_Value);

        void Broadcast(TaskModuleType i_TaskModuleType, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void GetUserInfo(ref Guid o_ID, ref string o_FullName, ref string o_FriendlyName, ref int o_PermissionLevels);

        /// <summary>
        /// Neither object is passed by ref, so the host cannot hand back a new object here. Any
        /// result must be written into the objects the caller passes in. GetTaskRecordingList and
        /// GetTaskNotePages follow the same pattern.
        /// </summary>
        void GetTaskList([MarshalAs(UnmanagedType.IUnknown)] object i_TaskTypes, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskList);

        void GetTaskVersionList(Guid i_TaskID, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void GetTaskRecordingList([MarshalAs(UnmanagedType.IUnknown)] object TaskRecordingTypes, [MarshalAs(UnmanagedType.IUnknown)] object TaskRecordingList);

        void GetTaskInfo(Guid i_TaskID, ref Guid o_TaskTypeID, ref string o_Name, ref string o_OptionalDisplayName, ref string o_Description, ref TaskCaseType o_TaskCaseType, ref Guid o_TaskRunnerID);

        void GetTaskNotePages(Guid i_TaskID, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskNotes);

        /// <summary>
        /// OpenTaskVersion and OpenLastTaskVersion return the version object by ref, and
        /// OpenLastTaskVersion also reports the version's Guid through o_TaskVersionID.
        /// CloseTaskVersion takes a version Guid, not the object.
        /// </summary>
        void OpenTaskVersion(Guid i_TaskVersionID, [MarshalAs(UnmanagedType.IUnknown)] ref object TaskVersion);

        void GetLastTaskVersionPresent(Guid i_TaskID, ref bool o_IsPresent);

        void OpenLastTaskVersion(Guid i_TaskID, ref Guid o_TaskVersionID, [MarshalAs(UnmanagedType.IUnknown)] ref object TaskVersion);

        void CloseTaskVersion(Guid i_TaskVersionID);

        /// <summary>
        /// Task content goes in as a non-ref object, and the new task's Guid comes back through
        /// o_TaskID.
        /// </summary>
        void CreateUserTask(Guid i_TaskTypeID, string i_Name, string i_Description, Guid i_TaskRunnerID, TaskCaseType i_TaskCaseType, [MarshalAs(UnmanagedType.IUnknown)] object Stream, ref Guid o_TaskID);

        void OpenTaskRecording(Guid i_TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object Stream);

        void CloseTaskRecording(Guid i_TaskRecordingID);

        void GetTaskRecordingInfo(Guid i_TaskRecordingID, ref Guid o_TaskRecordingTypeID, ref string o_Name, ref string o_Description, ref DateTime o_TimeStamp, ref uint o_Size, ref float o_Duration);

        void SetTaskRecordingDuration(Guid i_TaskRecordingID, float i_Duration);

        void SetTaskRecordingImage(Guid i_TaskRecordingID, Guid i_MediaItemFormatID, [MarshalAs(UnmanagedType.IUnknown)] object Stream);

        void CreateUserTaskRecording(Guid TaskRecordingTypeID, string Name, string Description, ref Guid TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object Stream);

        void CreateUserMediaItem(string i_Name, string i_Description, Guid i_MediaItemFormatID, ref Guid o_MediaItemID, [MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CloseMediaItem(Guid i_MediaItemID);

        /// <summary>
        /// The CurrentTask_ members take no task Guid, so they act on whichever task the host
        /// treats as current, and the caller never names it.
        /// </summary>
        void CurrentTask_GetID(ref Guid o_TaskID);

        void CurrentTask_GetRunInfo(TaskRunInfoType i_TaskRunInfoType, ref bool o_Value);

        void CurrentTask_ChangeType(Guid i_TaskTypeID);

        void CurrentTask_SetLastVersion([MarshalAs(UnmanagedType.IUnknown)] object i_TaskVersion);

        void CurrentTask_DeleteVersion(Guid i_TaskVersionID);

        void CurrentTask_SetNewVersion([MarshalAs(UnmanagedType.IUnknown)] object i_TaskVersion);

        void CurrentTask_SetVersionInfo(string i_TaskVersionDescription);

        void CurrentTask_SetCompletionStatus(TaskCompletionStatus i_Value);

        /// <summary>
        /// Eleven arguments describe one result item: type Guid, name, description, display format,
        /// precision, units and their placement, good direction, format Guid, i_WasRun and a
        /// stream. The ITaskModuleHost1 version takes fourteen, adding group name, include-space
        /// and display-at-end, which shifts every later argument.
        /// </summary>
        void CurrentTask_AddResultItem(Guid i_TypeID, string i_Name, string i_Description, TaskResultItemDisplayFormat i_DisplayFormat, int i_Precision, string i_Units, TaskResultItemUnitsBeforeAfter i_UnitsBeforeAfter, TaskResultItemGoodDirection i_GoodDirection, Guid i_FormatID, bool i_WasRun, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void CurrentTask_CreateRecording(Guid i_TaskRecordingTypeID, ref Guid o_TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CurrentTask_CheckTaskRunConditions(ref bool o_CanRun);

        void CurrentTask_TaskRunCompleted();

        /// <summary>
        /// Returns one type Guid and a count for the current result items.
        /// CurrentTaskResultItems_GetItem and CurrentTaskResultItems_SetExportData then address
        /// single items by an int index.
        /// </summary>
        void CurrentTaskResultItems_GetItemsInfo(ref Guid o_TypeID, ref int o_NumItems);

        void CurrentTaskResultItems_GetItem(int i_ItemIndex, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream, ref string o_Text, ref bool o_Highlight);

        void CurrentTaskResultItems_SetExportData(int i_ItemIndex, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void CurrentTaskRecording_GetID(ref Guid o_TaskRecordingID);

        void CurrentTaskRecording_ChangeType(Guid i_TaskRecordingTypeID);

        /// <summary>
        /// CurrentTaskRecording_BeginUpdate hands a stream back by ref.
        /// CurrentTaskRecording_EndUpdate takes no arguments, so it names neither a stream nor a
        /// recording.
        /// </summary>
        void CurrentTaskRecording_BeginUpdate([MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CurrentTaskRecording_EndUpdate();

        void GetTemporaryFolderName(ref string o_Value);

        void GetErrorReportFolderName(ref string o_Value);

        void GetUserDataFolderName(ref string o_Value);

        void GetLanguageName(ref string o_Value);

        void GetConfigurationInfo(ref string o_Value);
    }

    /// <summary>
    /// This second host layout has its own Guid. Compared with ITaskModuleHost, it inserts
    /// SetTerminationReason as the second member and drops the optional display name and case type
    /// from GetTaskInfo. It moves note pages onto the current task, adds CurrentTask_GetVariant and
    /// the recording result-item calls, and widens the version and result-item calls. Nearly every
    /// slot therefore differs, so members must stay in this order.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("71AE0B8B-6D36-409D-85D3-3D423F2E69D7")]
    [CLSCompliant(false)]
    public interface ITaskModuleHost1
    {
        void GetErrorString(ref string o_Value);

        /// <summary>
        /// Only this interface has this member; it takes a TerminationReason value such as
        /// CommandFailed.
        /// </summary>
        void SetTerminationReason(TerminationReason i_Value);

        void RequestTerminate();

        void GetHostDisplayInfo(ref int o_Left, ref int o_Top, ref int o_Width, ref int o_Height, [MarshalAs(UnmanagedType.U4)] ref uint o_ParentHandle);

        void GetColor(ColorType i_ColorType, [MarshalAs(UnmanagedType.U4)] ref int o_Color);

        void GetCapability(TaskModuleHostCapability i_CapabilityType, ref bool o_Value);

        void Broadcast(TaskModuleType i_TaskModuleType, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void GetUserInfo(ref Guid o_ID, ref string o_FullName, ref string o_FriendlyName, ref int o_PermissionLevels);

        void GetTaskList([MarshalAs(UnmanagedType.IUnknown)] object i_TaskTypes, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskList);

        void GetTaskVersionList(Guid i_TaskID, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void GetTaskRecordingList([MarshalAs(UnmanagedType.IUnknown)] object TaskRecordingTypes, [MarshalAs(UnmanagedType.IUnknown)] object TaskRecordingList);

        void GetTaskInfo(Guid i_TaskID, ref Guid o_TaskTypeID, ref string o_Name, ref string o_Description, ref Guid o_TaskRunnerID);

        void OpenTaskVersion(Guid i_TaskVersionID, [MarshalAs(UnmanagedType.IUnknown)] ref object TaskVersion);

        void GetLastTaskVersionPresent(Guid i_TaskID, ref bool o_IsPresent);

        void OpenLastTaskVersion(Guid i_TaskID, ref Guid o_TaskVersionID, [MarshalAs(UnmanagedType.IUnknown)] ref object TaskVersion);

        void CloseTaskVersion(Guid i_TaskVersionID);

        /// <summary>
        /// Unlike ITaskModuleHost, content arrives as a task version object plus two validation
        /// flags and a variants object, and there is no TaskCaseType argument.
        /// </summary>
        void CreateUserTask(Guid i_TaskTypeID, string i_Name, string i_Description, Guid i_TaskRunnerID, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskVersion, bool i_RequiresValidation, bool i_Validated, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskVariants, ref Guid o_TaskID);

        void OpenTaskRecording(Guid i_TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object Stream);

        void CloseTaskRecording(Guid i_TaskRecordingID);

        void GetTaskRecordingInfo(Guid i_TaskRecordingID, ref Guid o_TaskRecordingTypeID, ref string o_Name, ref string o_Description, ref DateTime o_TimeStamp, ref uint o_Size, ref float o_Duration);

        void SetTaskRecordingDuration(Guid i_TaskRecordingID, float i_Duration);

        void SetTaskRecordingImage(Guid i_TaskRecordingID, Guid i_MediaItemFormatID, [MarshalAs(UnmanagedType.IUnknown)] object Stream);

        void CreateUserTaskRecording(Guid TaskRecordingTypeID, string Name, string Description, ref Guid TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object Stream);

        void CreateUserMediaItem(string i_Name, string i_Description, Guid i_MediaItemFormatID, ref Guid o_MediaItemID, [MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CloseMediaItem(Guid i_MediaItemID);

        void CurrentTask_GetID(ref Guid o_TaskID);

        void CurrentTask_GetVariant(ref string o_TaskVariantName);

        void CurrentTask_GetRunInfo(TaskRunInfoType i_TaskRunInfoType, ref bool o_Value);

        void CurrentTask_GetNotePages([MarshalAs(UnmanagedType.IUnknown)] object i_NotePages);

        void CurrentTask_ChangeType(Guid i_TaskTypeID);

        /// <summary>
        /// ITaskModuleHost1 has no CurrentTask_SetVersionInfo. The version description is passed
        /// together with the version here and in CurrentTask_SetNewVersion, along with the same
        /// validation flags and variants as CreateUserTask.
        /// </summary>
        void CurrentTask_SetLastVersion([MarshalAs(UnmanagedType.IUnknown)] object i_TaskVersion, string i_TaskVersionDescription, bool i_RequiresValidation, bool i_Validated, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskVariants);

        void CurrentTask_SetNewVersion([MarshalAs(UnmanagedType.IUnknown)] object i_TaskVersion, string i_TaskVersionDescription, bool i_RequiresValidation, bool i_Validated, [MarshalAs(UnmanagedType.IUnknown)] object i_TaskVariants);

        void CurrentTask_DeleteVersion(Guid i_TaskVersionID);

        void CurrentTask_SetCompletionStatus(TaskCompletionStatus i_Value);

        void CurrentTask_AddResultItem(Guid i_TypeID, string i_GroupName, string i_Name, string i_Description, TaskResultItemDisplayFormat i_DisplayFormat, int i_Precision, string i_Units, TaskResultItemUnitsBeforeAfter i_UnitsBeforeAfter, bool i_IncludeSpace, TaskResultItemGoodDirection i_GoodDirection, Guid i_FormatID, bool i_DisplayAtEnd, bool i_WasRun, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void CurrentTask_CreateRecording(Guid i_TaskRecordingTypeID, ref Guid o_TaskRecordingID, [MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CurrentTask_CheckTaskRunConditions(ref bool o_CanRun);

        void CurrentTask_TaskRunCompleted();

        void CurrentTaskResultItems_GetItemsInfo(ref Guid o_TypeID, ref int o_NumItems);

        void CurrentTaskResultItems_GetItem(int i_ItemIndex, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream, ref string o_Text, ref bool o_Highlight);

        void CurrentTaskResultItems_SetExportData(int i_ItemIndex, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        void CurrentTaskRecording_GetID(ref Guid o_TaskRecordingID);

        void CurrentTaskRecording_ChangeType(Guid i_TaskRecordingTypeID);

        void CurrentTaskRecording_BeginUpdate([MarshalAs(UnmanagedType.IUnknown)] ref object i_Stream);

        void CurrentTaskRecording_EndUpdate();

        /// <summary>
        /// Answers with a bool saying whether a result item type exists on the current recording.
        /// CurrentTaskRecording_AddResultItem takes the same fourteen arguments, in the same order,
        /// as CurrentTask_AddResultItem.
        /// </summary>
        void CurrentTaskRecording_GetResultItemTypeExists(Guid i_TypeID, ref bool o_Exists);

        void CurrentTaskRecording_AddResultItem(Guid i_TypeID, string i_GroupName, string i_Name, string i_Description, TaskResultItemDisplayFormat i_DisplayFormat, int i_Precision, string i_Units, TaskResultItemUnitsBeforeAfter i_UnitsBeforeAfter, bool i_IncludeSpace, TaskResultItemGoodDirection i_GoodDirection, Guid i_FormatID, bool i_DisplayAtEnd, bool i_WasRun, [MarshalAs(UnmanagedType.IUnknown)] object i_Stream);

        /// <summary>
        /// Folder, language and configuration values all come back as strings through ref, and the
        /// interface imposes no format on them.
        /// </summary>
        void GetTemporaryFolderName(ref string o_Value);

        void GetErrorReportFolderName(ref string o_Value);

        void GetUserDataFolderName(ref string o_Value);

        void GetLanguageName(ref string o_Value);

        void GetConfigurationInfo(ref string o_Value);
    }

    /// <summary>
    /// This is a plain .NET interface with no COM attributes, so no Guid or vtable layout binds it.
    /// CreateTaskModule takes a class Guid, a file path, a full type name and two flags, and
    /// returns nothing.
    /// </summary>
    public interface ITaskModuleRemoteHost
    {
        void CreateTaskModule(Guid i_ClassID, string i_FolderAndFileName, string i_FullTypeName, bool i_IsRegistered, bool i_UseDirectActivation);

        /// <summary>
        /// With no parameters and no result, this method can signal failure only by throwing.
        /// </summary>
        void TestConnection();
    }

    public interface ITaskModuleRemoteHostable
    {
        /// <summary>
        /// Takes a Windows Forms ApplicationContext, the object Application.Run can use to govern
        /// the lifetime of a message loop.
        /// </summary>
        void SetApplicationContext(ApplicationContext AppContext);
    }
}
