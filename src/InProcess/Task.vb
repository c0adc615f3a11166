' Holds the task's one setting, the value the runner expects the user to guess, and serializes it
' as a format Guid followed by an integer. LoadFromStream rejects any other Guid and clears on
' every failure, so a bad stream leaves RequiredInputValue at 0.
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base.Streams.StreamMethods

Public Class Task

    Public RequiredInputValue As Integer

    Public Sub New()

    End Sub

    Public Sub Clear()
        RequiredInputValue = 0
    End Sub


    Public Sub LoadFromStream(ByVal i_Stream As IO.Stream)
        Dim l_TaskGUID As Guid

        Clear()

        Try
            StreamLoad_GUID(i_Stream, l_TaskGUID)

            Select Case l_TaskGUID

                Case New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}")
                    StreamLoad_Integer(i_Stream, RequiredInputValue)
                Case Else
                    ThrowUnrecognizedDataFormat()
            End Select

        Catch ex As Exception
            Clear()
            Throw ex
        End Try

    End Sub

    Public Sub SaveToStream(ByVal i_Stream As IO.Stream)
        StreamSave_GUID(i_Stream, New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}"))
        StreamSave_Integer(i_Stream, RequiredInputValue)

    End Sub

End Class
