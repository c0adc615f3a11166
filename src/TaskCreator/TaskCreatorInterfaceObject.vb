' Is the COM-visible object a host uses to drive the task-creator form.
' CreateTaskModuleIfNotCreated builds and shows frmMain once and links the form back to this
' object. StartTaskCreator then fills the form from a new task, so the form must already exist.
' The form saves through SaveTaskToHost, which sends the task's serialized record to the host.
' When the form wants to close, it raises RequestTerminate, which this object passes on to the
' host. DestroyTaskModule ends the form.
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject
Imports System.Runtime.InteropServices
Imports RALVONO.Common.Base.Streams

<Guid("829916C4-3C2E-4D87-8A49-53C86455955E"), ComVisible(True)> _
Public Class TaskCreatorInterfaceObject


    Inherits TaskModuleInterfaceObject
    Implements ITaskModuleRemoteHostable

#Region " Private members "

    Private WithEvents m_Main As frmMain
    Private m_AppContext As ApplicationContext

#End Region

#Region " Overridden implementation of the ITaskModuleInterfaceObject "

    Protected Overrides Function GetHandle() As IntPtr
        ' Returns a zero handle while no form exists.
        GetHandle = New IntPtr(0)
        If Not (m_Main Is Nothing) Then
            GetHandle = m_Main.Handle
        End If
    End Function

    Protected Overrides Function GetPresentationType() As PresentationType
        GetPresentationType = PresentationType.Application
    End Function

    Protected Overrides Sub CreateTaskModuleIfNotCreated()
        If m_Main Is Nothing Then
            CreateHostedMainForm()
            m_Main.InterfaceObject = Me
            ' The context's main form is set only if SetApplicationContext ran before the form was
            ' created; a context set later is stored but never given the form.
            If Not (m_AppContext Is Nothing) Then
                m_AppContext.MainForm = m_Main
            End If
        End If
    End Sub

    Protected Overrides Sub DestroyTaskModule()
        If Not (m_Main Is Nothing) Then
            m_Main.Terminate()
            m_Main = Nothing
        End If
    End Sub
#End Region


    ''' <summary>
    ''' m_Main is Nothing unless CreateTaskModuleIfNotCreated ran first.
    ''' </summary>
    Protected Overrides Sub StartTaskCreator()
        m_Main.Initialize(Me)
        m_Main.Go()
    End Sub


    Private Sub CreateHostedMainForm()
        Try
            m_Main = New frmMain
        Catch ex As Exception
            Throw New Exception("Creation error: " & ex.Message)
        End Try
        ' Show and Update make the form visible and painted before the call returns.
        m_Main.Show()
        m_Main.Update()
    End Sub

    Public Sub SaveTaskToHost(ByVal i_Task As Task)
        Dim l_stream As IO.Stream = New IO.MemoryStream
        Try
            i_Task.SaveToStream(l_stream)
            ' The host reads from the current position, so the stream is rewound to the start of
            ' the record just written.
            RewindStream(l_stream)
            Me.Host.CurrentTask_SetLastVersion(l_stream, String.Empty, False, False, Nothing)
        Finally
            l_stream = Nothing
        End Try
    End Sub

    Private Sub RequestTerminateHandler() Handles m_Main.RequestTerminate
        Try
            ' send command to host to terminate this task module
            RequestTerminate()
        Catch
            ' ignore this exception
            ' (this exception should only be thrown when hosting TaskModuleObject in VB6 app
        End Try
    End Sub


    Public Sub SetApplicationContext(ByVal AppContext As System.Windows.Forms.ApplicationContext) Implements RALVONO.TaskModuleInterface.ITaskModuleRemoteHostable.SetApplicationContext
        m_AppContext = AppContext
    End Sub

End Class
