' Exposes a COM-visible task module that a host drives through ITaskModule calls. SetHost must
' come first, because Go queries m_Host for display info and the background color before doing
' anything else. For the RunTool command, Go replaces any earlier form with a new one tinted in
' the host color and shows it modally, and GetHandle then reports that form's window handle.
' Failures in Go are stored for GetErrorString and rethrown to the caller.
Imports System.Runtime.InteropServices
Imports RALVONO.TaskModuleInterface

<ComVisible(True)> _
<Guid("81C644DD-13D7-4D8C-AA76-EC43BE08C545")> _
Public Class TestTool
    Implements ITaskModule

    Private m_Host As ITaskModuleHost1
    Private m_ErrorString As String = ""
    Private m_frmTestTool As frmTestTool

    Private Overloads Sub Go(ByVal i_TaskModuleCommand As TaskModuleCommand, ByVal i_InputData As Object, ByVal i_OutputData As Object) Implements ITaskModule.Go

        Dim XPos As Integer
        Dim YPos As Integer
        Dim Width As Integer
        Dim Height As Integer
        Dim WindowHandle As UInteger

        Try
            ' Called before the command check, so a host failure here is recorded even for
            ' unsupported commands.
            m_Host.GetHostDisplayInfo(XPos, YPos, Width, Height, WindowHandle)

            Select Case i_TaskModuleCommand
                ' Only RunTool is handled; any other value throws.
                Case TaskModuleCommand.RunTool
                    Dim hostColor As Integer
                    ' The form that an earlier Go showed is released before a new one takes its place.
                    If m_frmTestTool IsNot Nothing Then m_frmTestTool.Dispose()
                    m_frmTestTool = New frmTestTool
                    m_Host.GetColor(ColorType.Background, hostColor)
                    m_frmTestTool.SetColor(hostColor)
                    ' Blocks until the user closes the form, so Go returns only after the dialog
                    ' is dismissed.
                    m_frmTestTool.ShowDialog()

                Case Else
                    Throw New Exception("TaskModuleCommand not supported")

            End Select

        Catch ex As Exception
            m_ErrorString = ex.Message
            Throw ex
        End Try

    End Sub

    Private Overloads Sub SetHost(ByVal Value As Object) Implements ITaskModule.SetHost
        ' Until this runs m_Host is Nothing and Go fails, recording that error.
        m_Host = Value
    End Sub

    Private Sub GetProcessID(ByRef o_ID As UInteger) Implements ITaskModule.GetProcessID
        o_ID = Process.GetCurrentProcess.Id
    End Sub

    Private Overloads Sub GetHandle(ByRef o_ID As UInteger) Implements ITaskModule.GetHandle
        ' Zero is reported while no form has been created.
        o_ID = 0

        If m_frmTestTool Is Nothing = False Then
            o_ID = m_frmTestTool.Handle
        End If
    End Sub

    Private Overloads Sub GetPresentationType(ByRef Value As PresentationType) Implements ITaskModule.GetPresentationType
        Value = PresentationType.Dialog
    End Sub

    Private Sub ResizeDisplay() Implements ITaskModule.ResizeDisplay
    End Sub

    Private Sub BringToFront() Implements ITaskModule.BringToFront
    End Sub

    Private Sub Terminate(ByVal i_ForceTerminate As Boolean) Implements ITaskModule.Terminate
    End Sub

    Private Sub GetErrorString(ByRef Value As String) Implements ITaskModule.GetErrorString
        Value = m_ErrorString
    End Sub

End Class
