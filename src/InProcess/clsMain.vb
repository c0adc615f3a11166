''' <summary>
''' Entry point: shows the task runner modally, reporting any escaping exception in a message box.
''' </summary>
Public Module clsMain
    <STAThread()> Public Sub Main()
        Try
            Dim frmTaskRunner As frmTaskRunner = New frmTaskRunner()
            frmTaskRunner.ShowDialog()
        Catch objException As Exception
            MsgBox("Error: " + objException.Message)
        End Try
    End Sub
End Module
