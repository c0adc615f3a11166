Option Strict On
Option Explicit On

Imports System.IO
Imports RALVONO.TaskModuleInterface
Imports RALVONO.TaskModuleInterfaceObject
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.Base.Streams.StreamMethods

''' <summary>
''' COM clients find this class by this GUID.
''' </summary>
<System.Runtime.InteropServices.Guid("3DA48592-5B14-4AFE-B9B9-94E6F75DBE10"), _
System.Runtime.InteropServices.ComVisible(True)>
Public Class TaskEditorInterfaceObject
    Inherits TaskModuleInterfaceObject
    Implements ITaskModuleRemoteHostable

#Region " Member Variables "
    Private WithEvents m_Main As frmMain
    Private m_AppContext As Windows.Forms.ApplicationContext
#End Region

#Region " Interface Methods "

    Public Sub New()
        MyBase.New()
    End Sub

#Region " Interface Host-Implemented Methods "

    Protected Overrides Function GetHandle() As IntPtr
        Dim lIntPtr As IntPtr = New IntPtr(0)
        If m_Main IsNot Nothing Then
            ' Reading Handle creates the window handle if it does not exist yet. Without a form, 0
            ' is returned.
            lIntPtr = m_Main.Handle
        End If
        Return lIntPtr
    End Function

    Protected Overrides Function GetPresentationType() As PresentationType
        Return PresentationType.Application
    End Function
#End Region

#Region " Interface Implemented Methods "

    Protected Overrides Sub CreateTaskModuleIfNotCreated()
        ' Runs once; later calls reuse the existing form.
        If Me.m_Main Is Nothing Then
            'Create the task module if it has not been created
            CreateHostedMainForm()
            m_Main.InterfaceObject = Me
            If Not m_AppContext Is Nothing Then
                ' A context's message loop ends when its MainForm closes. This is only assigned
                ' here, so SetApplicationContext must come before the form is created.
                m_AppContext.MainForm = m_Main
            End If
        End If
    End Sub
    Protected Overrides Sub DestroyTaskModule()
        If Me.m_Main Is Nothing Then
            Exit Sub
        End If
        'Destroy the task module
        m_Main.Terminate()
        m_Main = Nothing
    End Sub

    Protected Overrides Sub StartTaskEditor(ByVal i_CommandData As System.IO.Stream)
        'Start up the task editor for the given task instance

        'Initialize the task
        m_Main.Initialize(Me)
        LoadLastTaskVersionFromHost()

        m_Main.Go()
    End Sub

    Protected Overrides Sub LoadTaskFromStream(ByVal i_Stream As System.IO.Stream)
        'Load the task from the stream
        m_Main.Clear()      'Start out by clearing it

        SetBusyCursor()
        ' The cursor is restored even when the load throws, for example on an unknown tag.
        Try
            m_Main.LoadTaskFromStream(i_Stream)
        Finally
            HideBusyCursor()
        End Try
    End Sub

#End Region

#Region " Public Interface Methods "
    Private Sub CreateHostedMainForm()
        'Create the form

        'NOTE: Do not use the MyClass.Show or .ShowDialog methods to display the form.  These methods run on
        'an unknown thread, whereas by instantiating it normally, we guarantee that the form and all its
        'controls are only USED on the main thread.
        'To display the form, use the Form.Show and Form.ShowDialog (non-MyClass!)

        'This form runs on the main thread.  Subsequent interactions with the form and its controls
        'must be done on the same thread.

        'Instantiate the form.  If we instantiate it via MyClass.New, the stack trace is very misleading
        'and we can't really tell where the form is actually instantiated (in this case, on this main thread)
        Try
            m_Main = New frmMain
        Catch ex As Exception
            Throw New Exception("Creation error: " & ex.Message)
        End Try


        'Force the form to be shown as a hosted window
        m_Main.Show()
        ' Paints the form now instead of waiting for the message loop.
        m_Main.Update()

    End Sub
    Public Sub SaveTaskToHost(ByVal i_Task As Task)
        'Save it in a stream
        Dim lStream As Stream = New MemoryStream  'Doesn't need to be fixed/temp because only we are going to touch it
        Try
            i_Task.SaveToStream(lStream)
            ' SaveToStream leaves the position at the end; the host must read from the start.
            RewindStream(lStream)
            Host.CurrentTask_SetLastVersion(lStream, String.Empty, False, False, Nothing)
        Finally
            lStream = Nothing
        End Try
    End Sub

#End Region

#End Region

    Private Sub RequestTerminateHandler() Handles m_Main.RequestTerminate
        Try
            ' Exceptions from the host are swallowed so they do not escape FormClosing.
            RequestTerminate()
        Catch ex As Exception
            'We ignore it.
        End Try
    End Sub

    Public Sub SetApplicationContext(ByVal AppContext As System.Windows.Forms.ApplicationContext) Implements RALVONO.TaskModuleInterface.ITaskModuleRemoteHostable.SetApplicationContext
        Me.m_AppContext = AppContext
    End Sub


End Class
