''' <summary>
''' Holds shared constants: single-character separator strings, two event log category numbers,
''' integer event log IDs, the event log source name and a size limit for logged messages. Because
''' these are Const values, they are compiled into every assembly that references them, so changing
''' one means rebuilding those callers.
''' </summary>
Public Class Constants
    Public Const cvTILDA_SEPARATOR As String = "~"
    Public Const cvCOMMA_SEPARATOR As String = ","
    Public Const cvSEMIC_SEPARATOR As String = ";"
    Public Const cvMISSING_SEPARATOR As String = "-"
    Public Const cvSPACE_SEPARATOR As String = " "
    Public Const cvDOT_SEPARATOR As String = "."

    Public Const cvApplicationEventLogCategorySystem As Short = 1
    Public Const cvApplicationEventLogCategorySQL As Short = 2

    Public Const cvApplicationEventLogSystemNonSequentialMatchFile As Integer = 2001
    Public Const cvApplicationEventLogSystemFileWatcherMissedFile As Integer = 2002
    Public Const cvApplicationEventLogSystemFatalError As Integer = 3003
    Public Const cvApplicationEventLogSQLOperation As Integer = 3004
    Public Const cvApplicationEventLogModMainError As Integer = 4001

    Public Const cvApplicationEventLogSource As String = "RALVONO"
    Public Const cvApplicationEventLogMaxMessageSize As Integer = 16834
End Class
