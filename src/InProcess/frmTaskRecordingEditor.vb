Imports RALVONO.Common.Core
Imports RALVONO.Common.TouchscreenControls
Imports System.IO
Imports RALVONO.Common.Core.Constants
Imports RALVONO.Common.Core.ErrorHandler
Imports RALVONO.Common.Core.Types
Imports RALVONO.Common.Core.Common

Public Class frmTaskRecordingEditor
    Inherits RALVONO.Common.TouchscreenControls.frmBase

    Public Property InterfaceObject() As TaskRecordingEditorInterfaceObject
        Get
            Return m_InterfaceObject
        End Get
        Set(ByVal Value As TaskRecordingEditorInterfaceObject)
            m_InterfaceObject = Value
        End Set
    End Property
    Private m_InterfaceObject As TaskRecordingEditorInterfaceObject

    Private m_FrameNumberString As String
    Private m_FrameNumber As Integer
    ''' <summary>
    ''' True from a successful frame removal until a save or clear; it decides whether closing asks
    ''' to save.
    ''' </summary>
    Private m_Edited As Boolean
    Public TaskRecording As TaskRecording

    Public Sub New()
        InitializeComponent()

        TaskRecording = New TaskRecording()
        m_Edited = False
    End Sub
    Private Sub frmTaskRecordingEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If m_Edited Then ' if we made a change ask them if the want to save

            Dim Dialog As New RALVONO.Common.TouchscreenControls.frmCustomMsgBox
            Dim Result As System.Windows.Forms.DialogResult

            Dialog.Title = "Question"
            Dialog.MessageText = "Do you want to save the recording?"
            Dialog.Buttons = RALVONO.Common.TouchscreenControls.Types.enmMessageBoxButtons.Yes_No_Cancel

            Result = Dialog.ShowDialog()

            If Result = System.Windows.Forms.DialogResult.Yes Then

                SaveRecording()

            ElseIf Result = System.Windows.Forms.DialogResult.Cancel Then

                ' Cancel keeps the dialog open and skips CloseTaskRecording below, so the loaded
                ' recording stays usable.
                e.Cancel = True
                Return

            End If

        End If

        ' Any action should erase the recording and close it
        CloseTaskRecording()
        ' After closing, the form cannot be reused because SetPage and the buttons all dereference
        ' TaskRecording.
        TaskRecording = Nothing

    End Sub
    Private Sub btnRemoveFrame_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFrame.Click

        ' ValidatePage runs first and fills m_FrameNumber, so the bound check sees the number just
        ' typed. Only frames below NumFrames pass.
        If (ValidatePage() And m_FrameNumber < TaskRecording.NumFrames) Then

            TaskRecording.RemoveFrame(m_FrameNumber)
            m_Edited = True

        Else

            ' Text that is not a number, or a frame that is not there, is rejected.
            DisplayCustomMessageBox("Information", "Invalid frame index.")

        End If

    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' the save method will first save then set the page
        SaveRecording()
        ' This runs after the save has reopened the recording, so the total shows the saved frame
        ' count. If SaveRecording throws, these lines are skipped.
        SetPage()

        m_Edited = False

    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub
    Public Sub GetPage()

        m_FrameNumberString = ctlFrameNumber.Text

    End Sub
    Public Sub SetPage()

        ctlTotalFrames.Text = CStr(TaskRecording.NumFrames)

    End Sub
    Public Function ValidatePage() As Boolean

        GetPage()

        Return GetIntegerFromString(m_FrameNumberString, m_FrameNumber)

    End Function
    Private Sub SaveRecording()

        ' Save the task recording, then reopen it so the result can be further edited.

        SetBusyCursor()

        Dim RecordingStream As Stream
        Dim RecordingLength As Integer

        Try
            ' this stream will be Written to by this function
            RecordingStream = InterfaceObject.BeginCurrentTaskRecordingUpdate()

            ' The Finally ends the update even when the write fails, before the outer handler
            ' clears memory.
            Try
                ' write the new task recording
                TaskRecording.SaveEditedTaskRecording(RecordingStream, RecordingLength)

                ' Release the reference to the old stream
                RecordingStream = Nothing

                ' clean out the memory stream so the new task recording can be further edited before being saved.
                TaskRecording.Clear()

                ' Close the recording (and the stream in memory is not used any more)
                InterfaceObject.CloseCurrentTaskRecording()

                ' task recording at this point:
                ' Memory: is empty
                ' disk: has task recording

                ' Set the duration of the newly recorded TR
                InterfaceObject.SetCurrentTaskRecordingDuration(CSng(RecordingLength / 1000))

            Finally
                ' Make sure to end the update even if TR save fails
                InterfaceObject.EndCurrentTaskRecordingUpdate()
            End Try

            ' Open the newly saved task recording, ready for editing
            RecordingStream = InterfaceObject.OpenCurrentTaskRecording()

            ' Prepare the task recording for playback or editing. i.e. Open the Header and Table of Contents
            TaskRecording.PrepareToPlayOrEdit(RecordingStream)
            ' task recording at this point:
            ' Memory: contains a task recording with only header and ToC
            ' disk: has editing task recording

        Catch ex As Exception
            ' A failed save or reopen leaves no usable recording in memory, so it is cleared and
            ' m_Edited reset before rethrowing.
            ClearTaskRecording()
            Throw ex

        Finally
            HideBusyCursor()

        End Try

    End Sub
    Public Sub CloseTaskRecording()

        InterfaceObject.CloseCurrentTaskRecording()

    End Sub
    Public Sub ClearTaskRecording()

        ' Releases the recording in memory
        TaskRecording.Clear()

        ' this resets the Edited variable
        m_Edited = False

    End Sub
    Public Sub LoadTaskRecordingFromStream(ByVal i_Stream As Stream)

        ' Will set the Task Recording to view.

        Try
            ' this will get the header and the ToC
            TaskRecording.PrepareToPlayOrEdit(i_Stream)

            ' This will update the page with the totals.
            SetPage()

        Catch ex As Exception
            ClearTaskRecording()
            Throw ex

        End Try

    End Sub
    Public Sub SetCaption()

        ' InterfaceObject must be set before this is called.
        RoundedAreaBackdrop.Caption = "Task Recording Editor [" + InterfaceObject.TaskRecordingName + "]"

    End Sub
    Public Function Go(ByVal i_Win32 As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult

        ' The total is filled before showing, so a recording should already be loaded through
        ' LoadTaskRecordingFromStream.
        SetPage()
        Return MyBase.ShowDialog(i_Win32)

    End Function

End Class
