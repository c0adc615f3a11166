' Command line of the task module host stand-in (see TaskModuleHost.vb):
'   TaskModuleHost.exe <module assembly> <interface object type> <TaskModuleCommand> [current task or recording id]
' Exit code 0 when the module ran and terminated, 1 when Go failed, 2 on a bad command line.
Imports System.IO
Imports RALVONO.TaskModuleInterface

Module Program

    Function Main(ByVal i_Arguments() As String) As Integer
        Dim l_Command As TaskModuleCommand
        Dim l_CurrentID As Guid = TaskModuleHost.DefaultTaskID

        If i_Arguments.Length < 3 OrElse Not [Enum].TryParse(i_Arguments(2), l_Command) OrElse _
           (i_Arguments.Length > 3 AndAlso Not Guid.TryParse(i_Arguments(3), l_CurrentID)) Then
            Console.Error.WriteLine("Usage: TaskModuleHost.exe <module assembly> <interface object type> <TaskModuleCommand> [current task or recording id]")
            Return 2
        End If

        Dim l_Folder As String = Environment.GetEnvironmentVariable("RALVONO_HOST_DATA")
        If l_Folder = String.Empty Then
            l_Folder = Path.Combine(Environment.CurrentDirectory, "TaskModuleHostData")
        End If

        Application.EnableVisualStyles()
        Using l_Host As New TaskModuleHost(l_Folder, Console.Out)
            If Not l_Host.Start(Path.GetFullPath(i_Arguments(0)), i_Arguments(1), l_Command, l_CurrentID) Then
                Return 1
            End If
            l_Host.Run()
        End Using
        Return 0
    End Function

End Module
