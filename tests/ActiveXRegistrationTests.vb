Imports System.IO
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.Core
Imports RALVONO.Common.Core.FileTransactionManagement

' A COM DLL as the Windows API stand-in loads one: LoadLibrary takes this test assembly and
' GetProcAddress finds these exports.
Public Class ComServerExports
    ''' <summary>
    ''' Net count of DllRegisterServer calls minus DllUnregisterServer calls; it is shared by every
    ''' test in the run, so tests read it first and assert relative to that value rather than to
    ''' zero.
    ''' </summary>
    Public Shared Registered As Integer
    ''' <summary>
    ''' Value that DllRegisterServer hands back; it starts at zero, is set to a failure code by one
    ''' test and put back to 0 in that test's Finally block so later registrations succeed.
    ''' </summary>
    Public Shared Result As Integer

    ''' <summary>
    ''' The count goes up before Result is returned, so a failing registration is still counted;
    ''' this is why the failure test restores Registered along with Result.
    ''' </summary>
    Public Shared Function DllRegisterServer() As Integer
        Registered += 1
        Return Result
    End Function

    Public Shared Function DllUnregisterServer() As Integer
        Registered -= 1
        Return 0
    End Function
End Class

' J21, J24: 002 ActiveXRegistration and WindowsShutdown through the Windows stand-ins.
Public Class ActiveXRegistrationTests

    ''' <summary>
    ''' Folder where RegAsm writes RegAsm.log; it is built from Win32.GetWindowsDirectory, so it
    ''' moves with whatever that call returns.
    ''' </summary>
    Private Shared ReadOnly FrameworkFolder As String = Path.Combine(Win32.GetWindowsDirectory(), "Microsoft.NET", "Framework", "v2.0.50727")

    ''' <summary>
    ''' User messages nest, and their references join with "+" (for example "E930+E925"), so the
    ''' tests check for a reference inside the chain rather than comparing whole message text.
    ''' </summary>
    Private Shared Function HasReference(ByVal i_Exception As Exception, ByVal i_Reference As String) As Boolean
        Return UserMessages.UserMessageContainsGivenReference(i_Exception.Message, i_Reference)
    End Function

    <Fact>
    Public Sub ComDll_RegistersThroughItsExports()
        ' ComServerExports is compiled into this test assembly, so the assembly's own file is the
        ' DLL whose exports get called.
        Dim l_Dll As String = GetType(ComServerExports).Assembly.Location
        Dim l_Before As Integer = ComServerExports.Registered

        ActiveXRegistration.Register(l_Dll, enmActiveXRegistrationModuleType.COM)
        Assert.Equal(l_Before + 1, ComServerExports.Registered)
        ActiveXRegistration.Unregister(l_Dll, enmActiveXRegistrationModuleType.COM)
        Assert.Equal(l_Before, ComServerExports.Registered)

        ' A routine that returns a failure code fails the registration.
        ComServerExports.Result = &H80004005
        Try
            ' A non-zero return from DllRegisterServer must become an ApplicationException that
            ' carries reference E930 and the returned code in hexadecimal.
            Dim l_Ex = Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.Register(l_Dll, enmActiveXRegistrationModuleType.COM))
            Assert.True(HasReference(l_Ex, "E930"))
            Assert.Contains("0x80004005", l_Ex.Message)
        Finally
            ComServerExports.Result = 0
            ComServerExports.Registered = l_Before
        End Try
    End Sub

    <Fact>
    Public Sub ComExe_RunsWithRegserver()
        ' A shell script named server.exe appends each run's arguments to server.log; chmod makes
        ' it executable, and the log then shows Register passing "/regserver" and Unregister
        ' passing "/unregserver", each as the only argument.
        Dim l_Folder As String = TestFolder.Create()
        Dim l_Exe As String = Path.Combine(l_Folder, "server.exe")
        File.WriteAllText(l_Exe, "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & l_Folder & "/server.log""" & vbLf)
        Process.Start("chmod", "+x " & l_Exe).WaitForExit()

        ActiveXRegistration.Register(l_Exe, enmActiveXRegistrationModuleType.COM)
        ActiveXRegistration.Unregister(l_Exe, enmActiveXRegistrationModuleType.COM)
        Assert.Equal(New String() {"/regserver", "/unregserver"}, File.ReadAllLines(Path.Combine(l_Folder, "server.log")))
    End Sub

    <Fact>
    Public Sub DotNetAssembly_GoesToRegAsm()
        Dim l_Dll As String = GetType(ActiveXRegistrationTests).Assembly.Location
        Dim l_Log As String = Path.Combine(FrameworkFolder, "RegAsm.log")
        File.Delete(l_Log)

        ActiveXRegistration.Register(l_Dll, enmActiveXRegistrationModuleType.DotNet)
        ActiveXRegistration.Unregister(l_Dll, enmActiveXRegistrationModuleType.DotNet)
        Dim l_Lines() As String = File.ReadAllLines(l_Log)
        Assert.Equal(l_Dll & " /codebase /silent : " & GetType(ActiveXRegistrationTests).Assembly.FullName, l_Lines(0))
        Assert.StartsWith(l_Dll & " /unregister /silent : ", l_Lines(1))
    End Sub

    <Fact>
    Public Sub GAC_InstallsAndUninstallsThroughGacUtil()
        ' RALVONO_GAC_ROOT points gacutil at a fresh folder, so installs land under
        ' root/mono/gac/<name>; the Finally block sets it to Nothing, which removes the variable
        ' so other tests see no root.
        Dim l_Root As String = TestFolder.Create()
        Environment.SetEnvironmentVariable("RALVONO_GAC_ROOT", l_Root)
        Try
            Dim l_Assembly As String = GetType(Xunit.Abstractions.ITest).Assembly.Location
            ActiveXRegistration.InstallAssemblyIntoGAC(l_Assembly)
            Assert.True(Directory.Exists(Path.Combine(l_Root, "mono", "gac", "xunit.abstractions")))
            ' Uninstalling takes the assembly's simple name, not the file path that was installed.
            ActiveXRegistration.UninstallAssemblyFromGAC("xunit.abstractions")
            Assert.False(Directory.Exists(Path.Combine(l_Root, "mono", "gac", "xunit.abstractions")))

            ' A path with no file behind it fails the install with reference E955.
            Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.InstallAssemblyIntoGAC(Path.Combine(l_Root, "none.dll"))), "E955"))
        Finally
            Environment.SetEnvironmentVariable("RALVONO_GAC_ROOT", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MissingOrBlankFiles_GiveTheirMessages()
        ' A missing file fails Register with E930 and Unregister with E931, whichever module type
        ' is given; an empty path to RegisterEXE gives P946.
        Dim l_Missing As String = Path.Combine(TestFolder.Create(), "missing.dll")
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.Register(l_Missing, enmActiveXRegistrationModuleType.COM)), "E930"))
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.Unregister(l_Missing, enmActiveXRegistrationModuleType.DotNet)), "E931"))
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.RegisterEXE("")), "P946"))

        ' A file that is not a .NET assembly: LoadLibrary fails, and RegAsm exits with an error.
        Dim l_Text As String = Path.Combine(TestFolder.Create(), "text.dll")
        File.WriteAllText(l_Text, "not a library")
        ' Plain text cannot be loaded as a library, so RegisterDLL nests E925 under E930 and
        ' includes the Win32Exception text for that error code; RegisterAssemblyWithShell gets
        ' exit code 1 from RegAsm and reports E930+E955.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.RegisterDLL(l_Text))
        Assert.True(HasReference(l_Ex, "E930+E925"))
        Assert.Contains(New ComponentModel.Win32Exception(193).Message, l_Ex.Message)
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() ActiveXRegistration.RegisterAssemblyWithShell(l_Text)), "E930+E955"))
    End Sub

    <Fact>
    Public Sub FileTransaction_RegistersAndInstallsOnProcess()
        Dim l_Root As String = TestFolder.Create()
        Environment.SetEnvironmentVariable("RALVONO_GAC_ROOT", l_Root)
        Try
            ' The manager works in its own test folder; the asserts run only after
            ' CommitTransaction, so they check the result of the committed transaction, not the
            ' point in it where the work is done.
            Dim l_Manager As New FileTransactionManager(TestFolder.Create())
            Dim l_Before As Integer = ComServerExports.Registered
            l_Manager.BeginTransaction()
            l_Manager.RegisterFile(GetType(ComServerExports).Assembly.Location, enmActiveXRegistrationModuleType.COM)
            l_Manager.InstallAssemblyIntoGAC(GetType(Xunit.Abstractions.ITest).Assembly.Location)
            l_Manager.CommitTransaction()
            Assert.Equal(l_Before + 1, ComServerExports.Registered)
            Assert.True(Directory.Exists(Path.Combine(l_Root, "mono", "gac", "xunit.abstractions")))

            ' A second transaction on the same manager undoes the COM registration; the GAC
            ' install is left in place, but it sits in a throwaway root.
            l_Manager.BeginTransaction()
            l_Manager.UnregisterFile(GetType(ComServerExports).Assembly.Location, enmActiveXRegistrationModuleType.COM)
            l_Manager.CommitTransaction()
            Assert.Equal(l_Before, ComServerExports.Registered)
        Finally
            Environment.SetEnvironmentVariable("RALVONO_GAC_ROOT", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub WindowsShutdown_HandsOverTheFlagsForEachOption()
        ' Win32.ShutdownRequests is shared, so it is cleared before the calls it records are
        ' compared in order.
        Dim l_Shutdown As New WindowsShutdown()
        Win32.ShutdownRequests.Clear()

        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.Logoff, True)
        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.ShutDown, False)
        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.Reboot, True)
        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.PowerOff, False)
        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.Suspend, False)
        l_Shutdown.Shutdown(WindowsShutdown.ShutdownOptions.Hibernate, True)

        ' Every ExitWindowsEx option is preceded by enabling SeShutdownPrivilege, while Suspend
        ' and Hibernate go to SetSuspendState with no privilege step.
        Assert.Equal(New String() {
            "EnableToken SeShutdownPrivilege", "ExitWindowsEx 4",
            "EnableToken SeShutdownPrivilege", "ExitWindowsEx 1",
            "EnableToken SeShutdownPrivilege", "ExitWindowsEx 6",
            "EnableToken SeShutdownPrivilege", "ExitWindowsEx 8",
            "SetSuspendState 0,0,0",
            "SetSuspendState 1,1,0"}, Win32.ShutdownRequests.ToArray())
    End Sub

End Class
