' Exposes the task-recording editor dialog to a COM host as a dialog-type task module, driven
' through the overrides of TaskModuleInterfaceObject. CreateTaskModuleIfNotCreated builds the form
' on demand and links it back to this object. StartTaskRecordingEditor loads the host's current
' recording into it and shows it over the host's parent window. LoadTaskRecordingFromStream fills
' the form's recording. Each StartTaskRecordingEditor session ends with the form disposed and the
' field cleared.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports RALVONO.Common.Core


<ComVisible(True), Guid("75BE6568-C79C-40DD-9545-029F0ADA425E")> _
Public Class TaskRecordingEditorInterfaceObject
    Inherits TaskModuleInterfaceObject

#Region "Private Members"

	''' <summary>
	''' Null until CreateTaskModuleIfNotCreated runs, and null again after a session or
	''' DestroyTaskModule; GetHandle then returns IntPtr.Zero.
	''' </summary>
	Private m_Dialog As frmTaskRecordingEditor

#End Region	' Private Members

#Region "Constructors and Destructors"

	'------------------------------------------------------------
	Public Sub New()

		MyBase.New()

	End Sub

#End Region	' Constructors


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

	'------------------------------------------------------------
	Protected Overrides Sub CreateTaskModuleIfNotCreated()

		' The null check keeps a repeated call from replacing a dialog that already exists.
		If m_Dialog Is Nothing Then
			m_Dialog = New frmTaskRecordingEditor
			m_Dialog.InterfaceObject = Me
		End If

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub StartTaskRecordingEditor()

		Try

            CreateTaskModuleIfNotCreated()

			' Using disposes the dialog on normal return and on exceptions alike.
			Using m_Dialog

				' The recording and caption are set before Go so the dialog opens already
				' populated.
				LoadCurrentTaskRecordingFromHost()
				m_Dialog.SetCaption()

				Dim DialogResult As DialogResult = m_Dialog.Go(New RALVONO.Common.Base.Win32Window(ParentWindowHandle))

				If DialogResult = DialogResult.OK Then
					' the task module has finished normally


				Else
					' the task module has finished prematurely

				End If

			End Using

		Catch Ex As Exception

			' The message is kept in ErrorString for the host before the exception is rethrown.
			ErrorString = Ex.Message
			Throw Ex

		Finally

			' The Using block disposed the dialog; a later command creates a new one.
			m_Dialog = Nothing

		End Try

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub LoadTaskRecordingFromStream(ByVal i_TaskRecordingID As Guid, _
														ByVal i_Stream As System.IO.Stream)

		' Requires m_Dialog to exist. Clearing first keeps an earlier recording from mixing with
		' the new one.
		m_Dialog.ClearTaskRecording()

		RALVONO.Common.Core.Common.SetBusyCursor()
		' Finally restores the cursor even when loading throws.
		Try

			m_Dialog.LoadTaskRecordingFromStream(i_Stream)

		Finally

			RALVONO.Common.Core.Common.HideBusyCursor()

		End Try

	End Sub

	''' <summary>
	''' Does nothing when no dialog exists, so a second call has no effect.
	''' </summary>
	Protected Overrides Sub DestroyTaskModule()
		If (m_Dialog IsNot Nothing) Then
			m_Dialog.Dispose()
			m_Dialog = Nothing
		End If
	End Sub

End Class
