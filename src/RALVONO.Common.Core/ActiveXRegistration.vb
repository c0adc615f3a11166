' Registers and unregisters COM servers and .NET assemblies, and installs or removes assemblies in
' the GAC. Register and Unregister pick a route from the module type and the file extension. A COM
' DLL is loaded into this process, and its DllRegisterServer or DllUnregisterServer export is run
' on a native thread. A COM EXE is run with /regserver or /unregserver, and an assembly is passed
' to RegAsm.exe or GacUtil.exe in the framework folder under the Windows directory. Every thread
' wait, process wait and lock-polling loop is limited by the same 15000 ms constant.
Option Explicit On
Option Strict On

Imports RALVONO.Common.Base
Imports System.Threading
Imports System.Diagnostics
Imports System.IO
Imports RALVONO.Common.Base.Win32

Public Class ActiveXRegistration

    ''' <summary>
    ''' Selects which export RegisterComponent looks up; the numeric values only matter to its
    ''' Select Case, which rejects anything other than 1 or 2.
    ''' </summary>
    Public Enum REGISTER_FUNCTIONS
        DllRegisterServer = 1
        DllUnRegisterServer = 2
    End Enum

    Private Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    Private Const STATUS_WAIT_0 As Integer = &H0
    ''' <summary>
    ''' WaitForSingleObject returns this value (0) when the thread handle is signalled, that is,
    ''' when the registration thread has finished.
    ''' </summary>
    Private Const WAIT_OBJECT_0 As Integer = ((STATUS_WAIT_0) + 0)
    ''' <summary>
    ''' This single limit of 15 seconds bounds the native thread wait, each shelled process, and the
    ''' wait for a file to become unlocked.
    ''' </summary>
    Private Const cvFileOperationTimeoutInMilliseconds As Integer = 15000

    ''' <summary>
    ''' Computed once, when the class is first used; RegAsm.exe and GacUtil.exe are both expected in
    ''' this one folder.
    ''' </summary>
    Private Shared RegAsmPath As String = _
        Path.Combine(Base.Win32.GetWindowsDirectory, _
                     "Microsoft.NET\Framework\v2.0.50727")

    ''' <summary>
    ''' Private so no instance can be made; every member is Shared.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The extension test is case-insensitive, so "X.DLL" takes the DLL route, while any other
    ''' extension, or none, is treated as an EXE; a module type other than COM or DotNet does
    ''' nothing.
    ''' </summary>
    Public Overloads Shared Sub Register(ByVal i_FileName As String, _
                           ByVal i_ModuleType As enmActiveXRegistrationModuleType)

        Select Case i_ModuleType
            Case enmActiveXRegistrationModuleType.COM
                If Path.GetExtension(i_FileName).ToLower = ".dll" Then
                    RegisterDLL(i_FileName)
                Else
                    RegisterEXE(i_FileName)
                End If
            Case enmActiveXRegistrationModuleType.DotNet
                RegisterAssemblyWithShell(i_FileName)
        End Select

    End Sub

    ''' <summary>
    ''' Mirrors Register, with the same extension and module-type rules, but calls the unregistering
    ''' routes.
    ''' </summary>
    Public Overloads Shared Sub Unregister(ByVal i_FileName As String, _
                                ByVal i_ModuleType As enmActiveXRegistrationModuleType)

        Select Case i_ModuleType
            Case enmActiveXRegistrationModuleType.COM
                If Path.GetExtension(i_FileName).ToLower = ".dll" Then
                    UnRegisterDLL(i_FileName)
                Else
                    UnRegisterEXE(i_FileName)
                End If
            Case enmActiveXRegistrationModuleType.DotNet
                UnRegisterAssemblyWithShell(i_FileName)
        End Select

    End Sub

    ''' <summary>
    ''' A Nothing name also fails the blank check, because VB string equality treats Nothing as "".
    ''' Any failure in RegisterComponent is rewrapped under E930 with the original as inner
    ''' exception.
    ''' </summary>
    Public Shared Sub RegisterDLL(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E930, _
                    i_FileName, _
                    ""))
        End If

        Try
            RegisterComponent(i_FileName, REGISTER_FUNCTIONS.DllRegisterServer)
        Catch ex As Exception
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E930, _
                    i_FileName, _
                    ex))
        End Try

    End Sub

    ''' <summary>
    ''' Same checks as RegisterDLL, but every error is reported with E931 rather than E930.
    ''' </summary>
    Public Shared Sub UnRegisterDLL(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E931, _
                    i_FileName, _
                    ""))
        End If

        Try
            RegisterComponent(i_FileName, REGISTER_FUNCTIONS.DllUnRegisterServer)
        Catch ex As Exception
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E931, _
                    i_FileName, _
                    ex))
        End Try

    End Sub

    <DebuggerStepThrough()>
    Private Shared Function IsFileLocked(ByVal i_FileName As String) As Boolean
        Try
            ' Try and open the file for read/write and ensure any other access is blocked. If the file opened correctly, close
            ' again and return False (not locked).
            Dim FS As Stream = IO.File.Open(i_FileName, FileMode.Open, FileAccess.ReadWrite)
            FS.Close()
            Return False
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Polls every 50 ms until the file opens or the timeout passes. For example, 15000 ms allows
    ''' at most about 300 attempts. Returns False on timeout rather than throwing.
    ''' </summary>
    Private Shared Function WaitForFileToBecomeUnlocked(ByVal i_FileName As String, _
                                                        ByVal i_TimeoutInMilliseconds As Integer) _
                                                        As Boolean

        Dim StartTime As DateTime = Now

        While Now.Subtract(StartTime).TotalMilliseconds < i_TimeoutInMilliseconds
            If Not IsFileLocked(i_FileName) Then Return True
            Base.Common.PCM("Waiting for file '" & i_FileName & "' to become unlocked.")
            Thread.Sleep(50)
        End While

        Base.Common.PCM("File '" & i_FileName & "' did not become unlocked within timeout period.")

        Return False

    End Function

    ''' <summary>
    ''' Loads the library, finds the export and runs it as a thread start routine, so the HRESULT it
    ''' returns becomes the thread's exit code.
    ''' </summary>
    Private Shared Sub RegisterComponent(ByVal i_FileName As String, _
                                         ByVal i_RegFunction As REGISTER_FUNCTIONS)

        Dim success As Integer
        Dim threadhandle As Integer
        Dim threadid As Integer
        Dim threadresult As Boolean
        Dim procaddress As Integer
        Dim libraryhandle As Integer
        Dim exitcode As Integer
        Dim functionname As String
        Dim SecAttr As Base.Win32.SECURITY_ATTRIBUTES

        Try

            ''LoadLibrary
            libraryhandle = LoadLibrary(i_FileName)

            ''Expect non-zero library handle if successful
            If libraryhandle = 0 Then
                Throw New ApplicationException( _
                    Base.UserMessages.CreateUserMessage( _
                        Base.BaseUserMessages.E925, _
                        i_FileName, _
                        Base.Common.GetLastErrorMessage()))
            End If

            ''Get proc address for required function
            Select Case i_RegFunction

                Case REGISTER_FUNCTIONS.DllRegisterServer
                    functionname = "DllRegisterServer"
                    procaddress = GetProcAddress(libraryhandle, functionname)
                    If procaddress = 0 Then
                        Throw New ApplicationException( _
                            "DllRegisterServer not found in library '" & i_FileName & "'.")
                    End If

                Case REGISTER_FUNCTIONS.DllUnRegisterServer
                    ' GetProcAddress matches names case-sensitively, so the exported name uses a
                    ' lower-case "r" unlike the enum member.
                    functionname = "DllUnregisterServer"
                    procaddress = GetProcAddress(libraryhandle, functionname)
                    If procaddress = 0 Then
                        Throw New ApplicationException( _
                            "DllUnregisterServer not found in library '" & i_FileName & "'.")
                    End If

                ' Reached only for an enum value cast from some other number; the Finally still
                ' frees the already loaded library.
                Case Else
                    Throw New ArgumentException( _
                        Base.UserMessages.CreateUserMessage( _
                            Base.BaseUserMessages.P918, _
                            "RegFunction", _
                            ""))

            End Select

            ''create thread - specifying address of dll function to be executed
            threadhandle = CreateThread(SecAttr, 0, procaddress, 0, 0, threadid)

            If threadhandle = 0 Then
                Throw New ApplicationException( _
                    "Failed to create thread for library '" & i_FileName & "'.")
            End If

            ''wait for thread to terminate
            success = WaitForSingleObject(threadhandle, cvFileOperationTimeoutInMilliseconds)

            ' Any result other than 0, including a timeout or a failed wait, is treated as the
            ' export not having finished.
            threadresult = (success = WAIT_OBJECT_0)
            If Not threadresult Then
                ''the expected response is wait_object_0 > indicates execution of
                ''thread taken too long

                ''not sure if thread will terminate if routine aborted

                ''get atomic return code of thread's execution
                GetExitCodeThread(threadhandle, exitcode)

                ''end the worker thread that has not finished
                TerminateThread(threadhandle, exitcode)

                Throw New ApplicationException( _
                    "Timeout waiting for library '" & i_FileName & "'.")

            End If

            ''the routine returns S_OK (0) as the thread's exit code when it succeeds
            GetExitCodeThread(threadhandle, exitcode)
            ' Exit code 0 is S_OK; any other code is shown as text by HResultToString.
            If Not exitcode = 0 Then
                Throw New ApplicationException( _
                    functionname & " failed in library '" & i_FileName & "': " & _
                    Win32.CommonHResults.HResultToString(exitcode))
            End If

        Finally
            ' Only handles actually obtained are released, so a failure before CreateThread still
            ' frees the library, and a failure before LoadLibrary frees nothing.
            If Not threadhandle = 0 Then CloseHandle(threadhandle)
            If Not libraryhandle = 0 Then FreeLibrary(libraryhandle)
        End Try

    End Sub

    Public Shared Sub RegisterEXE(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E930, _
                    i_FileName, _
                    ""))
        End If

        ' RunShell throws on a timeout or an unexpected exit code; its error is rewrapped under
        ' E930 with the EXE path.
        Try
            RunShell(i_FileName, "/regserver")
        Catch ex As Exception
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E930, _
                    i_FileName, _
                    ex))
        End Try

        ' After the process exits, this waits until the EXE can be opened for read/write; the
        ' result is ignored, so a still-locked file raises nothing.
        WaitForFileToBecomeUnlocked(i_FileName, cvFileOperationTimeoutInMilliseconds)
    End Sub

    ''' <summary>
    ''' Same flow as RegisterEXE with /unregserver and E931 messages.
    ''' </summary>
    Public Shared Sub UnRegisterEXE(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E931, _
                    i_FileName, _
                    ""))
        End If

        Try
            RunShell(i_FileName, "/unregserver")
        Catch ex As Exception
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E931, _
                    i_FileName, _
                    ex))
        End Try

        WaitForFileToBecomeUnlocked(i_FileName, cvFileOperationTimeoutInMilliseconds)
    End Sub

    Public Shared Sub RegisterAssemblyWithShell(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E930, _
                    i_FileName, _
                    ""))
        End If

        ' The path is quoted so spaces survive; /codebase records the assembly's file location,
        ' and /silent suppresses RegAsm's output.
        Dim Args As String = " """ & i_FileName & """ " _
                           & "/codebase " _
                           & "/silent "
        Dim RegAsmFileName As String = Path.Combine(RegAsmPath, "RegAsm.exe")
        Try
            RunShell(RegAsmFileName, Args)
        Catch ex As Exception
            ' The message names RegAsm.exe, not the assembly, since it was the tool run that
            ' failed.
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E930, _
                    RegAsmFileName, _
                    ex))
        End Try

    End Sub

    Public Shared Sub UnRegisterAssemblyWithShell(ByVal i_FileName As String)
        If i_FileName = "" Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.P946, _
                    "file name blank", _
                    ""))
        End If

        If Not IO.File.Exists(i_FileName) Then
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    Base.BaseUserMessages.E931, _
                    i_FileName, _
                    ""))
        End If

        ' /unregister removes what RegisterAssemblyWithShell added; unlike the EXE routes, neither
        ' assembly route waits for a file lock afterwards.
        Dim Args As String = " """ & i_FileName & """ " _
                           & "/unregister " _
                           & "/silent "
        Dim RegAsmFileName As String = Path.Combine(RegAsmPath, "RegAsm.exe")
        Try
            RunShell(RegAsmFileName, Args)
        Catch ex As Exception
            Throw New ApplicationException( _
                Base.UserMessages.CreateUserMessage( _
                    BaseUserMessages.E931, _
                    RegAsmFileName, _
                    ex))
        End Try

    End Sub

    ''' <summary>
    ''' No blank or existence check is made here, and errors from RunShell reach the caller without
    ''' being rewrapped.
    ''' </summary>
    Public Shared Sub InstallAssemblyIntoGAC(ByVal i_FileName As String)
        Dim GacUtilFileName As String = Path.Combine(RegAsmPath, "GacUtil.exe")
        RunShell(GacUtilFileName, "/i """ & i_FileName & """")
    End Sub

    ''' <summary>
    ''' Takes an assembly name, which GacUtil /u resolves from the GAC, rather than a file path.
    ''' </summary>
    Public Shared Sub UninstallAssemblyFromGAC(ByVal i_AssemblyName As String)
        Dim GacUtilFileName As String = Path.Combine(RegAsmPath, "GacUtil.exe")
        RunShell(GacUtilFileName, "/u """ & i_AssemblyName & """")
    End Sub

    ''' <summary>
    ''' Starts the program with a hidden window and waits up to 15 seconds. On timeout the process
    ''' is killed and E955 raised. Exit codes 0 and 100 are accepted, and any other code raises
    ''' E955.
    ''' </summary>
    Private Shared Sub RunShell(ByVal i_FileName As String, ByVal i_Arguments As String)
        Dim oStartInfo As New ProcessStartInfo(i_FileName)
        oStartInfo.Arguments = i_Arguments
        oStartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Dim oProcess As System.Diagnostics.Process _
            = System.Diagnostics.Process.Start(oStartInfo)

        Try
            If Not oProcess.WaitForExit(cvFileOperationTimeoutInMilliseconds) Then
                oProcess.Kill()
                Throw New ApplicationException( _
                    Base.UserMessages.CreateUserMessage( _
                        BaseUserMessages.E955, _
                        i_FileName, _
                        ""))
            ElseIf oProcess.ExitCode <> 0 AndAlso oProcess.ExitCode <> 100 Then
                Throw New ApplicationException( _
                    Base.UserMessages.CreateUserMessage( _
                        BaseUserMessages.E955, _
                        i_FileName, _
                        ""))
            End If
        Finally
            ' Runs even when an exception is thrown above, so the process handle is always
            ' released.
            oProcess.Dispose()
        End Try

    End Sub
End Class
