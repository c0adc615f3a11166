Imports RALVONO.TaskModuleInterfaceObject

<System.Runtime.InteropServices.Guid("B3CB66CE-A91F-43F6-85F3-55F899522173"), System.Runtime.InteropServices.ComVisible(True)> Public Class TMConfiguratorInterfaceObject
    Inherits TaskModuleInterfaceObject
    Implements RALVONO.TaskModuleInterface.ITaskModuleRemoteHostable

#Region " Form Globals "

    Private WithEvents m_Main As frmMain
    Private m_AppContext As ApplicationContext

#End Region


#Region " TaskModuleInterfaceObject Overrides "

    Protected Overrides Function GetHandle() As IntPtr
        ' The handle stays zero while no form has been created.
        Dim l_Handle As IntPtr = New IntPtr(0)

        If Not (m_Main Is Nothing) Then
            l_Handle = m_Main.Handle
        End If

        Return l_Handle

    End Function

    Protected Overrides Function GetPresentationType() As RALVONO.TaskModuleInterface.PresentationType
        Return RALVONO.TaskModuleInterface.PresentationType.Application
    End Function

    Protected Overrides Sub CreateTaskModuleIfNotCreated()
        If m_Main Is Nothing Then
            CreateHostedMainForm()
            ' Setting this makes the form count as hosted, so its close requests go to the host.
            m_Main.InterfaceObject = Me

            If Not m_AppContext Is Nothing Then
                m_AppContext.MainForm = m_Main
            End If
        End If
    End Sub

    Protected Overrides Sub DestroyTaskModule()
        If Not m_Main Is Nothing Then
            ' Terminate lets the close go through. Clearing the field means the next create call
            ' builds a new form.
            m_Main.Terminate()
            m_Main = Nothing
        End If
    End Sub

    Protected Overrides Sub StartTaskModuleConfigurator()
        ' This expects the form to exist already, created by CreateTaskModuleIfNotCreated.
        m_Main.Initialize(Me)
        m_Main.Go()
    End Sub

#End Region


#Region " Form Management Procedures "

    Private Sub CreateHostedMainForm()
        Try
            m_Main = New frmMain
        Catch ex As Exception
            'if main is unable to display, a terminating error has occured.  Throwing an exception to the caller
            'of this method should cause it to know it can't proceed & it should clean up objects it had
            'instantiated & fire the TerminateEvent.  
            Throw New Exception("Creation error: " & ex.Message)
        End Try

        ' Update paints the form at once instead of waiting for the message loop.
        m_Main.Show()
        m_Main.Update()
    End Sub

#End Region

#Region " Bubbled Up Events "

    ''' <summary>
    ''' Exceptions from the host are swallowed so none escape into the form's Closing handler.
    ''' </summary>
    Private Sub RequestTerminateHandler() Handles m_Main.RequestTerminate
        Try
            RequestTerminate()
        Catch
            'do nothing.  Could append to some log somewhere instead
            'but outside the scope of this sample (as is ultimately
            'this handler, could rely on status param of TerminateEvent?)
        End Try
    End Sub

#End Region

    Public Sub SetApplicationContext(ByVal AppContext As System.Windows.Forms.ApplicationContext) Implements RALVONO.TaskModuleInterface.ITaskModuleRemoteHostable.SetApplicationContext
        m_AppContext = AppContext
    End Sub


End Class
