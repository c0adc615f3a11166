' Exposes the task-runner dialog to a COM host as a dialog-type task module. Unlike the other
' modules, StartTaskRunner keeps the dialog after it starts running. The form is released only by
' DestroyTaskModule. LoadTaskFromStream loads task data into the form's Task, so the dialog must
' exist before it is called.
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports RALVONO.Common.Core
Imports RALVONO.Common.Base.Streams

<Guid("7E64E276-34A2-4E4A-8F5B-E543E44B6395"), ComVisible(True)> Public Class TaskRunnerInterfaceObject
    Inherits TaskModuleInterfaceObject

#Region "Private Members"

	''' <summary>
	''' Stays set from creation until DestroyTaskModule, across StartTaskRunner calls.
	''' </summary>
	Private m_Dialog As frmTaskRunner

#End Region	' Private Members

	'------------------------------------------------------------
	' function to return the window handle. 
    ' Do not create the window from this function, do it from startTaskrunner.
	'------------------------------------------------------------
	Protected Overrides Function GetHandle() As IntPtr

		Dim Handle As IntPtr = IntPtr.Zero

		If m_Dialog IsNot Nothing Then
			Handle = m_Dialog.Handle
		End If

		Return Handle

	End Function

    Protected Overrides Function GetPresentationType() As TaskModuleInterface.PresentationType
        Return TaskModuleInterface.PresentationType.Dialog
    End Function

    ''' <summary>
    ''' Unlike the other modules, this does not set InterfaceObject; StartTaskRunner sets it.
    ''' </summary>
    Protected Overrides Sub CreateTaskModuleIfNotCreated()
        If m_Dialog Is Nothing Then
            m_Dialog = New frmTaskRunner
        End If
    End Sub

    Protected Overrides Sub StartTaskRunner()
        Try
            CreateTaskModuleIfNotCreated()

            ' The tasks will be loaded by the calling program using 
            ' the LoadTask function

            m_Dialog.SetCaption(TaskName)

			' The back-reference is set after the caption and before StartRunning, so the running
			' form can reach this object.
			m_Dialog.InterfaceObject = Me

            m_Dialog.StartRunning()

        Catch Ex As Exception

            ' On failure the message goes to ErrorString and the exception is rethrown. The dialog
            ' is not cleared here.
            ErrorString = Ex.Message

            Throw Ex

        End Try
    End Sub

    ''' <summary>
    ''' Requires m_Dialog to exist. The cursor is restored in Finally even if loading fails.
    ''' </summary>
    Protected Overrides Sub LoadTaskFromStream(ByVal i_Stream As Stream)
        RALVONO.Common.Core.Common.SetBusyCursor()

        Try
            m_Dialog.Task.LoadFromStream(i_Stream)

        Finally
            RALVONO.Common.Core.Common.HideBusyCursor()

        End Try

    End Sub

    ''' <summary>
    ''' Does nothing if no dialog was created.
    ''' </summary>
    Protected Overrides Sub DestroyTaskModule()
        If (m_Dialog IsNot Nothing) Then
            m_Dialog.Dispose()
            m_Dialog = Nothing
        End If
    End Sub

End Class
