'--------------------------------------------------------------------------------
' File Name :   Win32Window.vb
'--------------------------------------------------------------------------------
' Description : This class can be used to wrap API window handles.
'--------------------------------------------------------------------------------

Public Class Win32Window
    Implements System.Windows.Forms.IWin32Window

    ''' <summary>
    ''' Handle given to the constructor and never changed afterwards, so Handle returns that same
    ''' value every time.
    ''' </summary>
    Private m_WindowHandle As IntPtr

    <CLSCompliant(False)> _
    Public Sub New(ByVal i_WindowHandle As IntPtr)
        m_WindowHandle = i_WindowHandle
    End Sub

    ''' <summary>
    ''' Lets a raw window handle be used wherever Windows Forms expects an IWin32Window, such as the
    ''' owner of a dialog.
    ''' </summary>
    Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return m_WindowHandle
        End Get
    End Property

End Class
