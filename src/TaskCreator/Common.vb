Imports RALVONO.Common.Base.UserMessages
Imports RALVONO.Common.Base.Streams

''' <summary>
''' Holds only shared functions, so callers use it without creating an instance.
''' </summary>
Public Class Common

    ''' <summary>
    ''' Returns the parsed code and description joined as "code: description".
    ''' </summary>
    Public Shared Function UserMessageToErrorString(ByVal i_Value As String) As String
        Dim strDescription As String
        Dim strCode As String
        ParseUserMessage(i_Value, strCode, strDescription)
        UserMessageToErrorString = strCode & ": " & strDescription
    End Function

    Public Shared Function ExceptionToErrorString(ByVal i_Value As Exception) As String
        ' The exception is first turned into a user message, so exceptions and user messages come
        ' out in the same "code: description" form.
        ExceptionToErrorString = UserMessageToErrorString(ExceptionToUserMessage(i_Value))
    End Function

End Class
