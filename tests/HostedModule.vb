Imports System.IO
Imports System.Windows.Forms
Imports RALVONO.Stubs.TaskModuleHost
Imports RALVONO.TaskModuleInterface

' One run of a task module through the example host, on a data folder that later runs can share.
Public Class HostedModule
    Implements IDisposable

    Public ReadOnly Host As TaskModuleHost
    Public ReadOnly Output As New StringWriter()
    Public ReadOnly Started As Boolean

    Public Sub New(ByVal i_DataFolder As String, ByVal i_InterfaceObjectType As Type, ByVal i_Command As TaskModuleCommand, ByVal i_CurrentID As Guid)
        Host = New TaskModuleHost(i_DataFolder, Output)
        Started = Host.Start(i_InterfaceObjectType.Assembly.Location, i_InterfaceObjectType.FullName, i_Command, i_CurrentID)
    End Sub

    ' The first open form of the module's type.
    Public Function Form(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().First()
    End Function

    Public Function Lines() As String()
        Return Output.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' Closes the module's window as the user does, then waits for the host to terminate it.
    Public Function CloseAndWaitForTerminate(ByVal i_Form As Form) As Boolean
        i_Form.Close()
        Return FormDriver.WaitFor(Function() Host.Terminated)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Host.Terminated AndAlso Host.TaskModule IsNot Nothing Then
            Host.TaskModule.Terminate(True)
        End If
        Host.Dispose()
    End Sub

End Class
