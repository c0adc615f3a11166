' Holds a task's one integer setting and stores it as a binary record: a version Guid followed by
' the integer. Loading accepts only that Guid; any other Guid makes the load fail.
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.Core

Public Class Task

    Public RequiredInputValue As Integer


    Public Sub Clear()
        ' Assigning Nothing to an Integer sets it to 0.
        RequiredInputValue = Nothing
    End Sub

    Public Sub LoadFromStream(ByVal i_Stream As IO.Stream)
        Clear()
        Dim l_guidVersion As Guid
        Try
            StreamLoad_Guid(i_Stream, l_guidVersion)
            Select Case l_guidVersion
                Case New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}")
                    StreamLoad_Integer(i_Stream, RequiredInputValue)
                Case Else
                    ThrowUnrecognizedDataFormat()
            End Select
        Catch ex As Exception
            ' Resets the value on any failure, so a stream that was only partly read does not
            ' leave a half-loaded task.
            Clear()
            Throw ex
        End Try
    End Sub

    Public Sub SaveToStream(ByVal i_Stream As IO.Stream)
        ' current version
        StreamSave_Guid(i_Stream, New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}"))
        StreamSave_Integer(i_Stream, RequiredInputValue)
    End Sub

End Class
