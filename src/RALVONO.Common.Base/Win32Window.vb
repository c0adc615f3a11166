' Wraps a raw window handle so it can be passed to Windows Forms calls that take an IWin32Window,
' such as an owner window.
Imports System.Windows.Forms

Public Class Win32Window
    Implements IWin32Window

    ' --------- Private Members ---------
    Private m_WindowHandle As IntPtr

    ' --------- Constructor ---------
    <CLSCompliant(False)> _
    Public Sub New(ByVal i_WindowHandle As IntPtr)
        ' The handle is kept exactly as given, with no check for IntPtr.Zero or a live window.
        m_WindowHandle = i_WindowHandle
    End Sub

    ' --------- Implementation ---------
    Public ReadOnly Property Handle() As System.IntPtr Implements IWin32Window.Handle
        Get
            Return m_WindowHandle
        End Get
    End Property

End Class
