' Stand-in for the Windows API (kernel32, user32, advapi32, powrprof) that the RALVONO parts call
' through RALVONO.Common.Base.Win32. The Windows DLLs can't be had under Mono, so each member here
' does its work by .NET/Mono means. It is compiled into 009 RALVONO.Common.Base.
'
' Kernel handles (libraries, procedures, threads, snapshots, processes) are Integer keys into a
' table of the .NET objects that do the work. A "library" is a .NET assembly; its exported
' procedures are public Shared functions without parameters that return an Integer.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Public Class Win32

#Region "HRESULTs"

  Public Class CommonHResults

    ''' <summary>
    ''' The text of an HRESULT, followed by its code in hex, e.g. "Not implemented (0x80004001)".
    ''' </summary>
    Public Shared Function HResultToString(ByVal i_HResult As Integer) As String
      Dim l_Exception As Exception = Marshal.GetExceptionForHR(i_HResult)
      Dim l_Code As String = "0x" & i_HResult.ToString("X8")

      If l_Exception Is Nothing Then
        Return l_Code
      End If
      Return l_Exception.Message & " (" & l_Code & ")"
    End Function

  End Class

#End Region

#Region "Handles"

  Private Shared m_Handles As New Dictionary(Of Integer, Object)
  Private Shared m_NextHandle As Integer = &H1000

  Private Shared Function AddHandle(ByVal i_Object As Object) As Integer
    SyncLock m_Handles
      m_NextHandle += 4
      m_Handles(m_NextHandle) = i_Object
      Return m_NextHandle
    End SyncLock
  End Function

  Private Shared Function GetHandleObject(ByVal i_Handle As Integer) As Object
    SyncLock m_Handles
      If m_Handles.ContainsKey(i_Handle) Then
        Return m_Handles(i_Handle)
      End If
      Return Nothing
    End SyncLock
  End Function

  Public Shared Function CloseHandle(ByVal i_Handle As Integer) As Integer
    SyncLock m_Handles
      Return If(m_Handles.Remove(i_Handle), 1, 0)
    End SyncLock
  End Function

#End Region

#Region "kernel32"

  Public Const WAIT_OBJECT_0 As Integer = 0
  Public Const WAIT_TIMEOUT As Integer = &H102
  Public Const STILL_ACTIVE As Integer = &H103
  Private Const ERROR_BAD_EXE_FORMAT As Integer = 193

  Public Structure SECURITY_ATTRIBUTES
    Dim nLength As Integer
    Dim lpSecurityDescriptor As Integer
    Dim bInheritHandle As Integer
  End Structure

  ''' <summary>
  ''' A thread started by CreateThread, with the exit code its procedure returned.
  ''' </summary>
  Private Class WorkerThread
    Public Thread As Thread
    Public ExitCode As Integer = STILL_ACTIVE
  End Class

  ''' <summary>
  ''' The Windows folder: the RALVONO_WINDOWS_DIRECTORY environment variable, or else stubs/Windows
  ''' of the checkout that this assembly was built in.
  ''' </summary>
  Public Shared Function GetWindowsDirectory() As String
    Dim l_Folder As String = Environment.GetEnvironmentVariable("RALVONO_WINDOWS_DIRECTORY")

    If l_Folder <> String.Empty Then
      Return l_Folder
    End If

    l_Folder = Path.GetDirectoryName(New Uri(GetType(Win32).Assembly.CodeBase).LocalPath)
    While l_Folder <> String.Empty AndAlso Not Directory.Exists(Path.Combine(l_Folder, "stubs", "Windows"))
      l_Folder = Path.GetDirectoryName(l_Folder)
    End While
    If l_Folder = String.Empty Then
      Return Path.GetTempPath()
    End If
    Return Path.Combine(l_Folder, "stubs", "Windows")
  End Function

  ''' <summary>
  ''' Sets the error that Marshal.GetLastWin32Error answers next, as Windows does for a failed
  ''' call; Mono keeps Marshal's setter for it internal.
  ''' </summary>
  Private Shared Sub SetLastError(ByVal i_Error As Integer)
    GetType(Marshal).GetMethod("SetLastWin32Error", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {i_Error})
  End Sub

  ''' <summary>
  ''' Loads the .NET assembly i_FileName. Returns its module handle, or 0 with the last error
  ''' ERROR_BAD_EXE_FORMAT when it can't be loaded.
  ''' </summary>
  Public Shared Function LoadLibrary(ByVal i_FileName As String) As Integer
    Try
      Return AddHandle(Assembly.LoadFrom(i_FileName))
    Catch ex As Exception
      SetLastError(ERROR_BAD_EXE_FORMAT)
      Return 0
    End Try
  End Function

  Public Shared Function FreeLibrary(ByVal i_Module As Integer) As Integer
    Return CloseHandle(i_Module)
  End Function

  ''' <summary>
  ''' The address (handle) of the public Shared function i_ProcName of the loaded assembly, or 0.
  ''' </summary>
  Public Shared Function GetProcAddress(ByVal i_Module As Integer, ByVal i_ProcName As String) As Integer
    Dim l_Assembly As Assembly = TryCast(GetHandleObject(i_Module), Assembly)

    If l_Assembly Is Nothing Then
      Return 0
    End If
    For Each l_Type As Type In l_Assembly.GetExportedTypes()
      Dim l_Method As MethodInfo = l_Type.GetMethod(i_ProcName, BindingFlags.Public Or BindingFlags.Static, Nothing, Type.EmptyTypes, Nothing)
      If l_Method IsNot Nothing AndAlso l_Method.ReturnType Is GetType(Integer) Then
        Return AddHandle(l_Method)
      End If
    Next
    Return 0
  End Function

  ''' <summary>
  ''' Runs the procedure i_StartAddress (from GetProcAddress) on a new thread. Returns the thread
  ''' handle, or 0 when the address is not a procedure.
  ''' </summary>
  Public Shared Function CreateThread(ByRef i_ThreadAttributes As SECURITY_ATTRIBUTES, ByVal i_StackSize As Integer, _
      ByVal i_StartAddress As Integer, ByVal i_Parameter As Integer, ByVal i_CreationFlags As Integer, ByRef o_ThreadId As Integer) As Integer
    Dim l_Method As MethodInfo = TryCast(GetHandleObject(i_StartAddress), MethodInfo)
    Dim l_Worker As New WorkerThread

    If l_Method Is Nothing Then
      Return 0
    End If
    l_Worker.Thread = New Thread(Sub() l_Worker.ExitCode = CInt(l_Method.Invoke(Nothing, Nothing)))
    l_Worker.Thread.IsBackground = True
    l_Worker.Thread.Start()
    o_ThreadId = l_Worker.Thread.ManagedThreadId
    Return AddHandle(l_Worker)
  End Function

  Public Shared Function WaitForSingleObject(ByVal i_Handle As Integer, ByVal i_Milliseconds As Integer) As Integer
    Dim l_Worker As WorkerThread = TryCast(GetHandleObject(i_Handle), WorkerThread)

    If l_Worker Is Nothing Then
      Return -1
    End If
    Return If(l_Worker.Thread.Join(i_Milliseconds), WAIT_OBJECT_0, WAIT_TIMEOUT)
  End Function

  Public Shared Function GetExitCodeThread(ByVal i_Handle As Integer, ByRef o_ExitCode As Integer) As Integer
    Dim l_Worker As WorkerThread = TryCast(GetHandleObject(i_Handle), WorkerThread)

    If l_Worker Is Nothing Then
      Return 0
    End If
    o_ExitCode = l_Worker.ExitCode
    Return 1
  End Function

  Public Shared Function TerminateThread(ByVal i_Handle As Integer, ByVal i_ExitCode As Integer) As Integer
    Dim l_Worker As WorkerThread = TryCast(GetHandleObject(i_Handle), WorkerThread)

    If l_Worker Is Nothing Then
      Return 0
    End If
    l_Worker.ExitCode = i_ExitCode
    l_Worker.Thread.Abort()
    Return 1
  End Function


  ''' <summary>
  ''' Free and total bytes of the drive that holds i_DirectoryName. Returns nonzero on success,
  ''' 0 when the drive can't be read, as the Windows call does.
  ''' </summary>
  Public Shared Function GetDiskFreeSpaceEx(ByVal i_DirectoryName As String, ByRef o_FreeBytesAvailableToCaller As Long, _
      ByRef o_TotalNumberOfBytes As Long, ByRef o_TotalNumberOfFreeBytes As Long) As Long
    Try
      Dim l_Drive As New DriveInfo(Path.GetFullPath(i_DirectoryName))
      o_FreeBytesAvailableToCaller = l_Drive.AvailableFreeSpace
      o_TotalNumberOfBytes = l_Drive.TotalSize
      o_TotalNumberOfFreeBytes = l_Drive.TotalFreeSpace
      Return 1
    Catch ex As Exception
      Return 0
    End Try
  End Function

#End Region

#Region "Toolhelp and processes"

  Public Enum Scope As Integer
    AllProcesses = 2
  End Enum

  Public Enum ProcessAccess As Integer
    AllAccess = &H1F0FFF
  End Enum

  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
  Public Structure ProcessEntry32
    Public Size As Integer
    Public ProcessID As Integer
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
    Public FileName As String
  End Structure

  ''' <summary>
  ''' A snapshot of the running processes, read through ProcessFirst and ProcessNext.
  ''' </summary>
  Private Class ProcessSnapshot
    Public Processes As Process()
    Public Index As Integer
  End Class

  Public Shared Function CreateToolhelp32Snapshot(ByVal i_Flags As Scope, ByVal i_ProcessID As Integer) As Integer
    Dim l_Snapshot As New ProcessSnapshot

    l_Snapshot.Processes = Process.GetProcesses()
    Return AddHandle(l_Snapshot)
  End Function

  Public Shared Function ProcessFirst(ByVal i_Snapshot As Integer, ByRef io_Entry As ProcessEntry32) As Integer
    Dim l_Snapshot As ProcessSnapshot = TryCast(GetHandleObject(i_Snapshot), ProcessSnapshot)

    If l_Snapshot Is Nothing Then
      Return 0
    End If
    l_Snapshot.Index = -1
    Return ProcessNext(i_Snapshot, io_Entry)
  End Function

  ''' <summary>
  ''' The next process of the snapshot; FileName is the file name of its program, e.g. sleep or
  ''' notepad.exe. Returns 0 after the last one.
  ''' </summary>
  Public Shared Function ProcessNext(ByVal i_Snapshot As Integer, ByRef io_Entry As ProcessEntry32) As Integer
    Dim l_Snapshot As ProcessSnapshot = TryCast(GetHandleObject(i_Snapshot), ProcessSnapshot)

    If l_Snapshot Is Nothing OrElse l_Snapshot.Index + 1 >= l_Snapshot.Processes.Length Then
      Return 0
    End If
    l_Snapshot.Index += 1

    Dim l_Process As Process = l_Snapshot.Processes(l_Snapshot.Index)
    io_Entry.ProcessID = l_Process.Id
    Try
      io_Entry.FileName = l_Process.MainModule.ModuleName
    Catch ex As Exception
      Try
        io_Entry.FileName = l_Process.ProcessName
      Catch ex2 As InvalidOperationException
        ' A process that has ended since the snapshot has no file name to match.
        io_Entry.FileName = String.Empty
      End Try
    End Try
    Return 1
  End Function

  Public Shared Function OpenProcess(ByVal i_Access As ProcessAccess, ByVal i_InheritHandle As Integer, ByVal i_ProcessID As Integer) As Integer
    Try
      Return AddHandle(Process.GetProcessById(i_ProcessID))
    Catch ex As Exception
      Return 0
    End Try
  End Function

  Public Shared Function TerminateProcess(ByVal i_Process As Integer, ByVal i_ExitCode As Integer) As Integer
    Dim l_Process As Process = TryCast(GetHandleObject(i_Process), Process)

    Try
      l_Process.Kill()
      Return 1
    Catch ex As Exception
      Return 0
    End Try
  End Function

#End Region

#Region "user32"

  Private Shared m_LockedWindow As IntPtr = IntPtr.Zero
  Private Shared m_CursorDisplayCount As Integer = 0

  ''' <summary>
  ''' Locks drawing of one window at a time; IntPtr.Zero unlocks it and repaints it. Returns 0
  ''' when another window is locked already.
  ''' </summary>
  Public Shared Function LockWindowUpdate(ByVal i_Window As IntPtr) As Integer
    If i_Window = IntPtr.Zero Then
      Dim l_Control As Control = Control.FromHandle(m_LockedWindow)
      m_LockedWindow = IntPtr.Zero
      If l_Control IsNot Nothing Then
        l_Control.Invalidate(True)
      End If
      Return 1
    End If

    If m_LockedWindow <> IntPtr.Zero Then
      Return 0
    End If
    m_LockedWindow = i_Window
    Return 1
  End Function

  ''' <summary>
  ''' Keeps the cursor display count: the cursor shows while the count is 0 or more.
  ''' </summary>
  Public Shared Function ShowCursor(ByVal i_Show As Integer) As Integer
    If i_Show <> 0 Then
      m_CursorDisplayCount += 1
      If m_CursorDisplayCount = 0 Then Cursor.Show()
    Else
      m_CursorDisplayCount -= 1
      If m_CursorDisplayCount = -1 Then Cursor.Hide()
    End If
    Return m_CursorDisplayCount
  End Function

#End Region

#Region "Windows and messages (user32)"

  Public Enum WindowRelationship As Integer
    CHILD = 5
  End Enum

  Public Enum WindowsMessages As Integer
    EM_SETREADONLY = &HCF
  End Enum

  Private Const LVM_GETCOLUMNWIDTH As Integer = &H1000 + 29

  ''' <summary>
  ''' The client area of the window, at 0, 0. Returns 0 when the window is not a control of this
  ''' process.
  ''' </summary>
  Public Shared Function GetClientRect(ByVal i_Window As IntPtr, ByRef o_Rectangle As Drawing.Rectangle) As Integer
    Dim l_Control As Control = Control.FromHandle(i_Window)

    If l_Control Is Nothing Then
      Return 0
    End If
    o_Rectangle = l_Control.ClientRectangle
    Return 1
  End Function

  ''' <summary>
  ''' The first child control of the window (CHILD), or IntPtr.Zero when it has none.
  ''' </summary>
  Public Shared Function GetWindow(ByVal i_Window As IntPtr, ByVal i_Relationship As WindowRelationship) As IntPtr
    Dim l_Control As Control = Control.FromHandle(i_Window)

    If l_Control Is Nothing OrElse l_Control.Controls.Count = 0 Then
      Return IntPtr.Zero
    End If
    Return l_Control.Controls(0).Handle
  End Function

  ''' <summary>
  ''' Handles EM_SETREADONLY on a text box and LVM_GETCOLUMNWIDTH on a list view; any other
  ''' message goes to the control's WndProc. Returns the message's result.
  ''' </summary>
  Public Shared Function SendMessage(ByVal i_Window As IntPtr, ByVal i_Message As Integer, ByVal i_WParam As Integer, ByVal i_LParam As Integer) As Integer
    Dim l_Control As Control = Control.FromHandle(i_Window)

    If l_Control Is Nothing Then
      Return 0
    ElseIf i_Message = WindowsMessages.EM_SETREADONLY AndAlso TypeOf l_Control Is TextBoxBase Then
      CType(l_Control, TextBoxBase).ReadOnly = (i_WParam <> 0)
      Return 1
    ElseIf i_Message = LVM_GETCOLUMNWIDTH AndAlso TypeOf l_Control Is ListView Then
      Dim l_Columns As ListView.ColumnHeaderCollection = CType(l_Control, ListView).Columns
      Return If(i_WParam < l_Columns.Count, l_Columns(i_WParam).Width, 0)
    End If
    Return DeliverMessage(l_Control, i_Message, i_WParam, i_LParam).ToInt32()
  End Function

  ''' <summary>
  ''' Queues the message for the control's WndProc on its message loop; it is dropped if the
  ''' window is destroyed first. Returns 0 when the window is not a control of this process.
  ''' </summary>
  Public Shared Function PostMessage(ByVal i_Window As IntPtr, ByVal i_Message As Integer, ByVal i_WParam As Integer, ByVal i_LParam As Integer) As Integer
    Dim l_Control As Control = Control.FromHandle(i_Window)

    If l_Control Is Nothing Then
      Return 0
    End If
    l_Control.BeginInvoke(New Action(Sub()
                                       If Not l_Control.IsDisposed Then DeliverMessage(l_Control, i_Message, i_WParam, i_LParam)
                                     End Sub))
    Return 1
  End Function

  Private Shared Function DeliverMessage(ByVal i_Control As Control, ByVal i_Message As Integer, ByVal i_WParam As Integer, ByVal i_LParam As Integer) As IntPtr
    Dim l_Arguments() As Object = {Message.Create(i_Control.Handle, i_Message, New IntPtr(i_WParam), New IntPtr(i_LParam))}

    GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(i_Control, l_Arguments)
    Return CType(l_Arguments(0), Message).Result
  End Function

#End Region

#Region "Shutdown (advapi32, user32, powrprof)"

  ''' <summary>
  ''' Each shutdown request, in order, e.g. "ExitWindowsEx 6". Nothing is shut down.
  ''' </summary>
  Public Shared ReadOnly ShutdownRequests As New List(Of String)

  Public Shared Sub EnableToken(ByVal i_Privilege As String)
    ShutdownRequests.Add("EnableToken " & i_Privilege)
  End Sub

  Public Shared Function ExitWindowsEx(ByVal i_Flags As Integer, ByVal i_Reserved As Integer) As Integer
    ShutdownRequests.Add("ExitWindowsEx " & i_Flags)
    Return 1
  End Function

  Public Shared Function SetSuspendState(ByVal i_Hibernate As Integer, ByVal i_ForceCritical As Integer, ByVal i_DisableWakeEvent As Integer) As Integer
    ShutdownRequests.Add("SetSuspendState " & i_Hibernate & "," & i_ForceCritical & "," & i_DisableWakeEvent)
    Return 1
  End Function

#End Region

End Class
