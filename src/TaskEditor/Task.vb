' Holds one integer setting and persists it as a GUID-tagged record: SaveToStream writes the
' format GUID then the integer, and LoadFromStream expects that same order. On any load failure
' the value is reset to zero before the exception propagates.
Imports System.IO
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.Core.Common

Public Class Task
    Public RequiredInputValue As Integer

    ''' <summary>
    ''' Sets the Task to a null state.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        RequiredInputValue = 0
    End Sub

    Public Sub LoadFromStream(ByVal i_Stream As Stream)
        Clear()
        Try
            Dim lTypeGUID As Guid
            StreamMethods.StreamLoad_GUID(i_Stream, lTypeGUID)
            ' Only the GUID that SaveToStream writes is accepted; any other tag throws before the
            ' integer is read.
            Select Case lTypeGUID
                Case New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}")
                    StreamMethods.StreamLoad_Integer(i_Stream, RequiredInputValue)
                Case Else
                    ThrowUnrecognizedDataFormat()
            End Select
        Catch ex As Exception
            'Clear the task, then rethrow
            Clear()
            Throw ex
        End Try
    End Sub

    Public Sub SaveToStream(ByVal i_Stream As Stream)
        StreamMethods.StreamSave_GUID(i_Stream, New Guid("{0A236835-F5C5-4E5D-8A93-3B6359439B99}"))
        StreamMethods.StreamSave_Integer(i_Stream, RequiredInputValue)
    End Sub

End Class
