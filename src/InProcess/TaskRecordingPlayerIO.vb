' Exposes the task-recording player form to a COM host as a dialog-type task module. The base
' class calls the overrides in this order: CreateTaskModuleIfNotCreated builds the form and gives
' it a reference back to this object, then StartTaskRecordingPlayer loads the host's current
' recording and plays it under the host's parent window. LoadTaskRecordingFromStream is the route
' by which recording data reaches the form. When StartTaskRecordingPlayer returns or throws, the
' form has been disposed and the field is null.
Imports System.Runtime.InteropServices
Imports RALVONO.Common.Core


<ComVisible(True), Guid("E5EAD772-E33F-498B-9078-B5B4DA7384C2")> _
Public Class TaskRecordingPlayerInterfaceObject
    Inherits TaskModuleInterfaceObject


#Region "Private Members"

    ''' <summary>
    ''' Holds the player only between creation and the end of a playing session or
    ''' DestroyTaskModule.
    ''' </summary>
    Private m_Dialog As frmTaskRecordingPlayer

#End Region    ' Private Members

#Region "Constructors and Destructors"

    '------------------------------------------------------------
    Public Sub New()

        MyBase.New()

    End Sub

#End Region    ' Constructors


    ''' <summary>
    ''' Returns IntPtr.Zero while no player exists.
    ''' </summary>
    Protected Overrides Function GetHandle() As IntPtr

        Dim Handle As IntPtr = IntPtr.Zero

        If Not m_Dialog Is Nothing Then
            Handle = m_Dialog.Handle
        End If

        Return Handle

    End Function

    Protected Overrides Function GetPresentationType() As TaskModuleInterface.PresentationType
        Return TaskModuleInterface.PresentationType.Dialog
    End Function

    '------------------------------------------------------------
    Protected Overrides Sub CreateTaskModuleIfNotCreated()

        ' The player is created only once per session. The back-reference lets the form reach this
        ' object.
        If m_Dialog Is Nothing Then
            m_Dialog = New frmTaskRecordingPlayer
            m_Dialog.InterfaceObject = Me
        End If

    End Sub

    '------------------------------------------------------------
    Protected Overrides Sub StartTaskRecordingPlayer()

        Try

            CreateTaskModuleIfNotCreated()

            ' Using disposes the player whether StartPlaying returns or throws.
            Using m_Dialog

                LoadCurrentTaskRecordingFromHost()

                ' The recording must be loaded before playback starts, hence the order of these
                ' two calls.
                m_Dialog.StartPlaying(New RALVONO.Common.Base.Win32Window(ParentWindowHandle))

            End Using


        Catch Ex As Exception

            ' ErrorString keeps the failure text for the host, and the exception still propagates.
            ErrorString = Ex.Message

            Throw Ex

        Finally

            ' The Using block disposed the player; a later command creates a new one.
            m_Dialog = Nothing

        End Try

    End Sub

    '------------------------------------------------------------
    Protected Overrides Sub LoadTaskRecordingFromStream(ByVal i_TaskRecordingID As Guid, _
                                                        ByVal i_Stream As System.IO.Stream)

        ' Assumes m_Dialog was created. Clearing before loading means the new stream replaces the
        ' old recording rather than adding to it.
        m_Dialog.ClearTaskRecording()

        RALVONO.Common.Core.Common.SetBusyCursor()
        ' The busy cursor is hidden in Finally so a failed load does not leave it showing.
        Try

            m_Dialog.LoadTaskRecordingFromStream(i_Stream)

        Finally

            RALVONO.Common.Core.Common.HideBusyCursor()

        End Try

    End Sub

    ''' <summary>
    ''' Disposes and clears the player only if one is present.
    ''' </summary>
    Protected Overrides Sub DestroyTaskModule()
        If (m_Dialog IsNot Nothing) Then
            m_Dialog.Dispose()
            m_Dialog = Nothing
        End If
    End Sub

End Class
