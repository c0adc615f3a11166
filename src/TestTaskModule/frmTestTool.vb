''' <summary>
''' The test tool's window: a plain form in the host's background colour, shown modally by
''' TestTool.Go.
''' </summary>
Public Class frmTestTool
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Me.Text = "Test Tool"
    End Sub

    ''' <summary>
    ''' Takes a colour as the host gives it, a Win32 COLORREF (0x00BBGGRR).
    ''' </summary>
    Public Sub SetColor(ByVal i_Color As Integer)
        Me.BackColor = System.Drawing.ColorTranslator.FromWin32(i_Color)
    End Sub

End Class
