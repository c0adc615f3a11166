' COM-visible editor module that shows frmTaskEditor to the host as a modal dialog.
' StartTaskCreator opens the dialog on a new task, while StartTaskEditor first loads the host's
' last task version. In both cases an OK result serializes the dialog's Task into a memory stream
' and passes it to SetTaskVersionForCurrentTask. The dialog is created on demand and disposed
' after each command, so m_Dialog is Nothing between commands.
Imports System.Runtime.InteropServices
Imports RALVONO.Common.Core
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base.Streams.StreamMethods

<Guid("F7B86D7C-1170-4751-9102-53C0A1F0F957"), ComVisible(True)> _
Public Class TaskEditorInterfaceObject

    Inherits TaskModuleInterfaceObject

    Private m_Dialog As frmTaskEditor

    Public Sub New()

    End Sub

    Protected Overrides Function GetHandle() As IntPtr
        ' Returns 0 while no dialog exists.
        Dim l_Retval As IntPtr = IntPtr.Zero

        If m_Dialog IsNot Nothing Then
            l_Retval = m_Dialog.Handle

        End If
        Return l_Retval
    End Function

    Protected Overrides Function GetPresentationType() As TaskModuleInterface.PresentationType

        Return TaskModuleInterface.PresentationType.Dialog

    End Function

    Protected Overrides Sub CreateTaskModuleIfNotCreated()

        If m_Dialog Is Nothing Then
            m_Dialog = New frmTaskEditor
        End If

    End Sub

    Protected Overrides Sub StartTaskCreator()

        Try
            CreateTaskModuleIfNotCreated()

            Try
                'Wait for close
                'If OK then save the task to stream.
                'dispose of the form
                m_Dialog.SetCaption("Task Creator", TaskName)
                Dim l_Window As New RALVONO.Common.Base.Win32Window(ParentWindowHandle)

                If m_Dialog.Go(l_Window) = Windows.Forms.DialogResult.OK Then

                    SaveTaskToHost(m_Dialog.Task)

                End If

            Finally
                ' A later command creates a new dialog.
                m_Dialog.Dispose()
                m_Dialog = Nothing
            End Try

        Catch ex As Exception
            ' Only the creator path stores the message in ErrorString before rethrowing; failures
            ' in the editor path propagate without it.
            ErrorString = ex.Message
            Throw ex
        End Try

    End Sub

    Protected Overrides Sub StartTaskEditor(ByVal i_CommandData As System.IO.Stream)

        CreateTaskModuleIfNotCreated()

        Try
            LoadLastTaskVersionFromHost()
            m_Dialog.SetCaption("Task Editor", TaskName)
            Dim l_Window As New RALVONO.Common.Base.Win32Window(ParentWindowHandle)

            'Wait for close
            'If OK then save the task to stream.
            'dispose of the form
            If m_Dialog.Go(l_Window) = Windows.Forms.DialogResult.OK Then

                SaveTaskToHost(m_Dialog.Task)

            End If

        Finally
            ' A later command creates a new dialog.
            m_Dialog.Dispose()
            m_Dialog = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' m_Dialog is used without a check, so the dialog must already exist when a load arrives.
    ''' StartTaskEditor creates it before calling LoadLastTaskVersionFromHost.
    ''' </summary>
    Protected Overrides Sub LoadTaskFromStream(ByVal i_Stream As System.IO.Stream)
        m_Dialog.Clear()

        ' The busy cursor is hidden in Finally, so a failing load does not leave it showing.
        SetBusyCursor()
        Try
            m_Dialog.LoadTaskFromStream(i_Stream)
        Finally
            HideBusyCursor()
        End Try
    End Sub

    Private Sub SaveTaskToHost(ByVal i_Task As Task)
        Dim l_Stream As IO.Stream

        l_Stream = New IO.MemoryStream

        Try
            i_Task.SaveToStream(l_Stream)
            ' Rewinding after the write lets the host read the task from the start of the stream.
            RewindStream(l_Stream)
            SetTaskVersionForCurrentTask(l_Stream, String.Empty, False, False, Nothing)

        Finally
            l_Stream = Nothing
        End Try

    End Sub

    Protected Overrides Sub DestroyTaskModule()
        If (m_Dialog IsNot Nothing) Then
            m_Dialog.Dispose()
            m_Dialog = Nothing
        End If
    End Sub

End Class
