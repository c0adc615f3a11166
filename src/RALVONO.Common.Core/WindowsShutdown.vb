''' ************************************************************************
''' <summary>
''' Logs off, shuts down, reboots, suspends or hibernates Windows.
''' </summary>
''' ************************************************************************
Public Class WindowsShutdown

    ''' <summary>
    ''' Flag values for ExitWindowsEx; when forcing, EWX_FORCE is ORed onto one of the others.
    ''' </summary>
    Private Const EWX_LOGOFF As Integer = 0
    Private Const EWX_SHUTDOWN As Integer = 1
    Private Const EWX_REBOOT As Integer = 2
    Private Const EWX_FORCE As Integer = 4
    Private Const EWX_POWEROFF As Integer = 8

    ''' <summary>
    ''' These values are only selectors: Shutdown maps each one to an ExitWindowsEx flag or a
    ''' SetSuspendState call, so the numbers themselves never reach Windows.
    ''' </summary>
    Public Enum ShutdownOptions As Integer
        Hibernate = 1
        Logoff = 2
        PowerOff = 3
        Reboot = 4
        ShutDown = 5
        Suspend = 6
    End Enum

    Public Sub Shutdown(ByVal i_enuOption As ShutdownOptions, ByVal i_Force As Boolean)
        ' Windows versions with a major number below 5 are rejected before any system call is
        ' made.
        If Environment.OSVersion.Version.Major < 5 Then
            Throw New ApplicationException("OS version is not supported")
        End If

        ' A value outside the enum matches no case and does nothing.
        Select Case i_enuOption
            Case ShutdownOptions.Hibernate
                SuspendSystem(True, i_Force)
            Case ShutdownOptions.Logoff
                ExitWindows(EWX_LOGOFF, i_Force)
            Case ShutdownOptions.PowerOff
                ExitWindows(EWX_POWEROFF, i_Force)
            Case ShutdownOptions.Suspend
                SuspendSystem(False, i_Force)
            Case ShutdownOptions.Reboot
                ExitWindows(EWX_REBOOT, i_Force)
            Case ShutdownOptions.ShutDown
                ExitWindows(EWX_SHUTDOWN, i_Force)
        End Select
    End Sub

    Private Sub ExitWindows(ByVal i_enuOption As Integer, ByVal i_Force As Boolean)
        ' Shutting down, rebooting or powering off through ExitWindowsEx requires the shutdown
        ' privilege to be enabled on the process token.
        RALVONO.Common.Base.Win32.EnableToken("SeShutdownPrivilege")

        Dim flags As Integer
        If i_Force Then
            ' Example: a forced reboot sends 2 Or 4 = 6.
            flags = i_enuOption Or EWX_FORCE
        Else
            flags = i_enuOption
        End If

        ' ExitWindowsEx returns zero on failure, and the last Win32 error text is put into the
        ' exception.
        If RALVONO.Common.Base.Win32.ExitWindowsEx(flags, 0) = 0 Then
            Throw New ApplicationException("ExitWindowsEx returned error: " & RALVONO.Common.Base.Common.GetLastErrorMessage())
        End If
    End Sub

    Private Sub SuspendSystem(ByVal i_Hibernate As Boolean, ByVal i_Force As Boolean)
        ' The arguments are hibernate, force and a zero for the wake-events flag, with each
        ' Boolean converted to 1 or 0 by ConvertBooleanToInteger.
        If RALVONO.Common.Base.Win32.SetSuspendState(ConvertBooleanToInteger(i_Hibernate), ConvertBooleanToInteger(i_Force), 0) = 0 Then
            Throw New ApplicationException("SetSuspendState returned error: " & RALVONO.Common.Base.Common.GetLastErrorMessage())
        End If
    End Sub

    Private Function ConvertBooleanToInteger(ByVal i_Boolean As Boolean) As Integer
        If i_Boolean Then
            Return 1
        End If
        Return 0
    End Function

End Class
