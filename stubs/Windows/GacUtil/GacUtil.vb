' Stand-in for GacUtil.exe in the Windows folder (Microsoft.NET\Framework\v2.0.50727). It hands
' /i <file> and /u <assembly name> on to Mono's gacutil, under the private GAC root that the
' RALVONO_GAC_ROOT environment variable names (as the GACManagedAccess stand-in does), and exits
' with gacutil's exit code.
Module GacUtil

    Function Main(ByVal i_Arguments() As String) As Integer
        Dim l_Arguments As New List(Of String)

        For Each l_Argument As String In i_Arguments
            If l_Argument = "/i" OrElse l_Argument = "/u" Then
                l_Arguments.Add("-" & l_Argument.Substring(1))
            Else
                l_Arguments.Add("""" & l_Argument & """")
            End If
        Next
        If Environment.GetEnvironmentVariable("RALVONO_GAC_ROOT") <> String.Empty Then
            l_Arguments.Add("-root """ & Environment.GetEnvironmentVariable("RALVONO_GAC_ROOT") & """")
        End If

        Dim l_StartInfo As New ProcessStartInfo("gacutil", String.Join(" ", l_Arguments))
        l_StartInfo.UseShellExecute = False
        Using l_Process As Process = Process.Start(l_StartInfo)
            l_Process.WaitForExit()
            Return l_Process.ExitCode
        End Using
    End Function

End Module
