''' <summary>
''' Holds the application's display name as a shared constant.
''' </summary>
Public Class Types

    Public Const cApplicationName As String = "MIVELIA .Net In-proc task creator"

End Class
