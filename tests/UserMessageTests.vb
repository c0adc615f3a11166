Imports System.Resources
Imports Xunit
Imports RALVONO.Common.UserMessage

' J17: 010 UserMessage, with resource managers registered by the caller.
Public Class UserMessageTests

    ''' <summary>
    ''' Clears both outputs before parsing so that a test cannot pass on values left over from an
    ''' earlier call.
    ''' </summary>
    Private Shared Sub Parse(ByVal i_Message As String, ByRef o_Reference As String, ByRef o_Text As String)
        o_Reference = Nothing : o_Text = Nothing
        UserMessage.ParseUserMessage(i_Message, o_Reference, o_Text)
    End Sub

    <Fact>
    Public Sub CallerRegisteredMessage_ParsesBack()
        ' Messages are looked up through the resource managers registered here, so T100 comes from
        ' the CallerMessages resources in the test assembly.
        UserMessage.AddUserMessageResourceManager(New ResourceManager("RALVONO.Tests.CallerMessages", GetType(UserMessageTests).Assembly))
        Dim l_Reference As String = Nothing, l_Text As String = Nothing

        Parse(UserMessage.CreateUserMessage("T100", "Alpha", "disk <full>"), l_Reference, l_Text)
        Assert.Equal("T100", l_Reference)
        ' The argument Alpha goes into the message text, and the extra text follows after a blank
        ' line with a period added; the angle brackets come back unchanged.
        Assert.Equal("Task Alpha was saved." & vbNewLine & vbNewLine & "disk <full>.", l_Text)
        Assert.True(UserMessage.UserMessageContainsGivenReference(UserMessage.CreateUserMessage("T100", "x"), "T100"))
    End Sub

    <Fact>
    Public Sub PlainTextAndExceptions_GiveTheirEMessages()
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        ' Text with no reference is wrapped as E901, and a period is added.
        Parse("just text", l_Reference, l_Text)
        Assert.Equal("E901", l_Reference)
        Assert.Equal("just text.", l_Text)

        ' A MissingMethodException becomes E902 with its message, and a TypeLoadException becomes
        ' E904.
        Parse(UserMessage.ExceptionToUserMessage(New MissingMethodException("Foo.Bar")), l_Reference, l_Text)
        Assert.Equal("E902", l_Reference)
        Assert.Equal("A method could not be found: Foo.Bar.", l_Text)
        Parse(UserMessage.ExceptionToUserMessage(New TypeLoadException("T")), l_Reference, l_Text)
        Assert.Equal("E904", l_Reference)
        ' This COMException error code maps to E974.
        Parse(UserMessage.ExceptionToUserMessage(New Runtime.InteropServices.COMException("x", &H800A0046)), l_Reference, l_Text)
        Assert.Equal("E974", l_Reference)
        ' An inner exception's message is added after a blank line, and each part ends with a
        ' period.
        Assert.Equal("outer." & Environment.NewLine & Environment.NewLine & "Inner.", UserMessage.ExceptionToUserMessage(New Exception("outer", New Exception("Inner"))))
    End Sub

    <Fact>
    Public Sub BadReferences_GiveTheirPMessages()
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        ' An unknown reference gives P931, which names the reference that was missing.
        Parse(UserMessage.CreateUserMessage("X999"), l_Reference, l_Text)
        Assert.Equal("P931", l_Reference)
        Assert.Equal("There is no user message X999.", l_Text)

        ' Asking for E902 without its extra text gives P932 in its place.
        Parse(UserMessage.CreateUserMessage("E902"), l_Reference, l_Text)
        Assert.Equal("P932", l_Reference)

        ' A reference that is too long is not turned into a message but thrown, and the exception
        ' text still parses as P936.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Function() UserMessage.CreateUserMessage("TOOLONG"))
        Parse(l_Ex.Message, l_Reference, l_Text)
        Assert.Equal("P936", l_Reference)
    End Sub

End Class
