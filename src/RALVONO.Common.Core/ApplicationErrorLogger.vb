' Writes an exception to the application event log, choosing the entry type, category and event
' from the exception's type. The first matching case of a Select Case True decides the route:
' fatal application exceptions are logged as system fatal errors, and other ApplicationExceptions
' are skipped. SQL exceptions are logged in the SQL category with their error number, and anything
' else is logged with fields read one at a time. An outer Try swallows every failure, so logging
' never throws back to the caller.
Option Explicit On
Option Strict On

Imports RALVONO.Common.Base

Public Class ApplicationErrorLogger

    ''' <summary>
    ''' Matched against SqlException.Number below.
    ''' </summary>
    Private Const SQLSERVER_ERROR_TIMEOUT As Integer = -2

    Public Shared Sub LogError(ByRef i_exException As Exception)

        Try
            Dim sEventMessage As String
            Dim oEventLogEntryType As EventLogEntryType
            Dim oSqlException As SqlClient.SqlException
            Dim sExceptionMessage As String, _
                sExceptionSource As String, _
                sExceptionStackTrace As String
            Dim sTargetSite As String

            ' TargetSite can be Nothing, for example when the exception was created but never
            ' thrown.
            If Not i_exException.TargetSite Is Nothing Then
                sTargetSite = i_exException.TargetSite.Name
            End If

            ' Select Case True stops at the first true case, so the fatal exception test must stay
            ' before the general ApplicationException test.
            Select Case True
                Case TypeOf i_exException Is Exceptions.ApplicationFatalException

                    ' The fatal entry is written with an empty target site, discarding the name
                    ' read above.
                    sTargetSite = String.Empty

                    Call Common.CreateApplicationEventMessage( _
                        EventLogEntryType.Error, _
                        Constants.cvApplicationEventLogCategorySystem, _
                        Constants.cvApplicationEventLogSystemFatalError, _
                        TypeName(i_exException), _
                        i_exException.Message, _
                        i_exException.Source, _
                        sTargetSite, _
                        i_exException.StackTrace)

                Case TypeOf i_exException Is ApplicationException
                    ' do nothing for trapped exceptions
                    Exit Sub

                ' The SQL error number, as a string, goes in the slot the other cases fill with
                ' the exception's type name.
                Case TypeOf i_exException Is SqlClient.SqlException

                    oSqlException = CType(i_exException, SqlClient.SqlException)
                    Select Case oSqlException.Number
                        ' SQL error number -2 is a timeout and is logged as a warning. Every other
                        ' number is logged as an error, in the SQL category as a SQL operation event.
                        Case SQLSERVER_ERROR_TIMEOUT
                            oEventLogEntryType = EventLogEntryType.Warning
                            sEventMessage = UserMessages.CreateUserMessage( _
                                BaseUserMessages.E900, _
                                i_exException.Message, _
                                "")
                        Case Else
                            oEventLogEntryType = EventLogEntryType.Error
                            sEventMessage = UserMessages.CreateUserMessage( _
                                BaseUserMessages.E901, _
                                i_exException.Message, _
                                "")
                    End Select

                    Call Common.CreateApplicationEventMessage( _
                        oEventLogEntryType, _
                        Constants.cvApplicationEventLogCategorySQL, _
                        Constants.cvApplicationEventLogSQLOperation, _
                        CStr(oSqlException.Number), _
                        oSqlException.Message, _
                        oSqlException.Source, _
                        oSqlException.StackTrace)

                ' Every remaining exception lands here. Each field is read in its own Try, so one
                ' failing read becomes "Unknown" without losing the others.
                Case TypeOf i_exException Is Exception

                    Try
                        sExceptionMessage = i_exException.ToString
                    Catch
                        sExceptionMessage = "Unknown"
                    End Try

                    Try
                        ' Throws when Source or TargetSite is Nothing; for example, an exception
                        ' with no target site gets the source "Unknown".
                        sExceptionSource = i_exException.Source.ToString + "." + i_exException.TargetSite.Name.ToString
                    Catch
                        sExceptionSource = "Unknown"
                    End Try

                    Try
                        sExceptionStackTrace = i_exException.StackTrace.ToString
                    Catch
                        sExceptionStackTrace = "Unknown"
                    End Try

                    Call Common.CreateApplicationEventMessage( _
                        EventLogEntryType.Error, _
                        Constants.cvApplicationEventLogCategorySystem, _
                        Constants.cvApplicationEventLogSystemFatalError, _
                        TypeName(i_exException), _
                        sExceptionMessage, _
                        sExceptionSource, _
                        sExceptionStackTrace)

            End Select

        Catch
            ' do nothing
        End Try

    End Sub

End Class
