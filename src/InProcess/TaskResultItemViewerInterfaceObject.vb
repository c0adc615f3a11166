' Exposes a ResultViewer control to COM as a task module whose presentation is a control. The
' overrides share one field, m_Control: CreateTaskModuleIfNotCreated builds it once under the
' host's parent window and keeps it hidden, StartTaskResultItemViewer clears, fills and shows it,
' and DestroyTaskModule disposes it. GetHandle and ResizeControl do nothing useful while the
' control does not exist, but StartTaskResultItemViewer needs it to have been created first.
Option Strict On

Imports System.IO
Imports RALVONO.TaskModuleInterface
Imports RALVONO.Common.Base.Streams.StreamMethods

<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.Guid("7A6500C1-EC53-41EE-BB37-BE6958873942")> _
Public Class TaskResultItemViewerInterfaceObject
    Inherits RALVONO.TaskModuleInterfaceObject.TaskModuleInterfaceObject
    Private m_Control As ResultViewer

    Protected Overrides Function GetHandle() As IntPtr
        ' A zero handle is returned while there is no control, before creation or after
        ' destruction.
        Dim l_Handle As IntPtr = New IntPtr(0)

        If (m_Control IsNot Nothing) Then
            l_Handle = m_Control.Handle
        End If

        Return l_Handle
    End Function

    Protected Overrides Function GetPresentationType() As PresentationType
        Return PresentationType.Control
    End Function

    Protected Overrides Sub ResizeControl(ByVal i_Left As Integer, ByVal i_Top As Integer, ByVal i_Width As Integer, ByVal i_Height As Integer)
        If (m_Control IsNot Nothing) Then
            m_Control.ResizeViewer(i_Left, i_Top, i_Width, i_Height)
        End If
    End Sub

    Protected Overrides Sub CreateTaskModuleIfNotCreated()
        If (m_Control Is Nothing) Then
            m_Control = New ResultViewer

            Dim l_ParentHandle As IntPtr
            l_ParentHandle = New IntPtr(ParentWindowHandle)
            m_Control.SetParent(l_ParentHandle)
            ' Kept hidden until StartTaskResultItemViewer has loaded the results.
            m_Control.Hide()
        End If

        ' Runs on every call, not only when the control is first built.
        ResizeDisplay()
    End Sub

    Protected Overrides Sub StartTaskResultItemViewer()
        Dim l_ResultCount As Integer
        Dim l_ResultStream As Stream

        l_ResultStream = New MemoryStream()

        Dim l_ResultText As String
        Dim l_Highlight As Boolean
        Dim l_ResultTypeID As Guid

        CurrentTaskResultItems_GetItemsInfo(l_ResultTypeID, l_ResultCount)

        ' Clearing first keeps repeated starts from piling results on top of earlier ones.
        m_Control.Clear()
        m_Control.ForegroundColor = GetColor(ColorType.Foreground)
        m_Control.BackgroundColor = GetColor(ColorType.Background)

        For l_Index As Integer = 0 To l_ResultCount - 1
            CurrentTaskResultItems_GetItem(l_Index, l_ResultStream, l_ResultText, l_Highlight)
            ' One stream serves every item, so it is rewound after each fetch to let the viewer
            ' read from its start.
            RewindStream(l_ResultStream)
            m_Control.AddTaskResult(l_ResultStream, l_ResultText, l_Highlight)
        Next

        ' Shown only after every item is added; Invalidate then forces a repaint.
        m_Control.Show()
        m_Control.Invalidate()
    End Sub

    Protected Overrides Sub DestroyTaskModule()
        If (m_Control IsNot Nothing) Then
            m_Control.Dispose()
            ' Resetting to Nothing lets a later creation call build a fresh control and makes
            ' GetHandle return zero.
            m_Control = Nothing
        End If
    End Sub

End Class
