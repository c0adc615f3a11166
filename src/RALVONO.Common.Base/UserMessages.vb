Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices

''' <summary>
''' This class contains a set of methods to create or handle user-messages which are expected as input by other methods.
''' The parameter names should indicate whether such a message is expected.
''' </summary>
Public Class UserMessages
#Region "Private methods"
	''' <summary>
	''' Only the first character is checked, so leading whitespace makes XML count as plain text.
	''' </summary>
	Private Shared Function IsUserMessage( _
		ByVal i_Value As String _
		) As Boolean

		Return i_Value.StartsWith("<")

	End Function


    Private Shared Function AppendDotAtEndIfRequired( _
        ByVal i_Value As String _
        ) As String

        Dim strValue As String

        strValue = i_Value

        ' An empty string stays empty, and XML messages are never given a dot.
        If (IsUserMessage(strValue) = False) And _
            (strValue <> String.Empty) And _
            (strValue.EndsWith(".") = False) And _
            (strValue.EndsWith("?") = False) And _
            (strValue.EndsWith("!") = False) _
            Then
            strValue = strValue & "."
        End If

        Return (strValue)

    End Function


	Private Shared Function AppendInnerExceptions( _
		ByVal i_Message As String, _
		ByVal i_InnerException As Exception _
		) As String

		Dim strMessage As String

		strMessage = i_Message

		' Appending text would corrupt an XML message. The accumulated text starts with the
		' original message, so this test gives the same answer at every level.
		If (IsUserMessage(i_Message) = True) Then
			Return (strMessage)
		End If

		If (i_InnerException Is Nothing = True) Then
			Return (strMessage)
		End If

		If (i_InnerException.Message <> String.Empty) Then
			strMessage = strMessage & _
				Environment.NewLine & Environment.NewLine & _
				TidyErrorMessage(i_InnerException.Message)
		End If

		' The recursion continues past exceptions with empty messages, so deeper messages are
		' still collected.
		strMessage = AppendInnerExceptions(strMessage, i_InnerException.InnerException)

		Return (strMessage)

	End Function

	Private Shared Function ParseUserMessage_Internal( _
		ByVal i_MessageElement As XmlElement, _
		ByRef o_strReference As String, _
		ByRef o_strMessage As String _
		) As Boolean

        Dim strMessage As String
        Dim xmlParameterParentNode As XmlNode = Nothing
		Dim xmlReferenceNode As XmlNode = Nothing
        Dim strParameterList() As String
        Dim nPlaceholderCount As Integer
		Dim nParamIndex As Integer

        Dim xmlChildMessage As XmlElement
        Dim xmlChildMessageNode As XmlNode

        Try
            strMessage = String.Empty

            ' GetElementsByTagName searches all descendants, so index 0 only finds this element's
            ' own children because they come before the nested Message in the layout
            ' CreateUserMessage writes.
            xmlReferenceNode = i_MessageElement.GetElementsByTagName("Reference")(0)

            Dim xmlTemplateNode As XmlNode = i_MessageElement.GetElementsByTagName("Template")(0)
            xmlParameterParentNode = i_MessageElement.GetElementsByTagName("Parameters")(0)
            Dim xmlMessageTextNode As XmlNode = i_MessageElement.GetElementsByTagName("Text")(0)
            xmlChildMessageNode = i_MessageElement.GetElementsByTagName("Message")(0)

            Dim strMessageTemplate As String
			Dim strMessageText As String
            Dim strReference As String
            strReference = xmlReferenceNode.InnerText

            ReDim strParameterList(xmlParameterParentNode.ChildNodes.Count - 1)

            For nParamIndex = 0 To xmlParameterParentNode.ChildNodes.Count - 1
                strParameterList(nParamIndex) = xmlParameterParentNode.ChildNodes.Item(nParamIndex).InnerText
            Next

            ' With an empty reference the template is not formatted and only Text is used.
            ' CreateUserMessage relies on this when it wraps plain inner text.
            If (strReference <> String.Empty) Then

                strMessageTemplate = xmlTemplateNode.InnerText

                'Make sure that the placeholders in the message template match the number
                'of parameters specified. Parameter values could contain carriage-return
                'characters so do not allow this value to be used in this count.
                nPlaceholderCount = 0
                ' Only braces in the template are counted, so braces inside parameter values
                ' cannot skew the check. For example, "{0} of {1}" with one parameter goes to
                ' P932.
                For Each chTemplate As Char In strMessageTemplate
                    If chTemplate = "{" Then nPlaceholderCount = nPlaceholderCount + 1
                Next

                If (nPlaceholderCount <> strParameterList.Length) Then
                    SplitUserMessageTemplate( _
                        BaseUserMessages.P932Format(strReference), _
                        o_strReference, _
                        o_strMessage _
                        )
                    Return False
                End If

                Try
                    strMessage = String.Format( _
                        strMessageTemplate, _
                        strParameterList _
                        )
                Catch
                    SplitUserMessageTemplate( _
                        BaseUserMessages.P933Format(strReference), _
                        o_strReference, _
                        o_strMessage _
                        )
                    Return False
                End Try

                ' Tidy error message
                strMessage = TidyErrorMessage(strMessage)
            End If

            If (strReference <> String.Empty) Then
                If (o_strReference = String.Empty) Then
                    o_strReference = strReference
                ElseIf (strReference.Length > 1) Then
                    o_strReference = o_strReference & "+" & strReference
                End If
            End If

            If (xmlMessageTextNode.InnerText <> String.Empty) Then
                If (strMessage <> String.Empty) Then
                    strMessage = strMessage & " "
                End If

                strMessageText = TidyErrorMessage(xmlMessageTextNode.InnerText)
                strMessage = strMessage & strMessageText
            End If

            ' Each nesting level is separated from the previous one by a blank line.
            If (o_strMessage <> String.Empty) Then
                o_strMessage = o_strMessage & vbCrLf & _
                    vbCrLf
            End If

            o_strMessage = o_strMessage & strMessage

            ' The empty "<Message></Message>" placeholder has no children and ends the recursion.
            If (xmlChildMessageNode.ChildNodes.Count <> 0) Then
                xmlChildMessage = CType(xmlChildMessageNode, XmlElement)

                If (ParseUserMessage_Internal( _
                    xmlChildMessage, _
                    o_strReference, _
                    o_strMessage) = False) Then
                    Return False
                End If
            End If

            Return (True)
        Catch
            SplitUserMessageTemplate( _
                BaseUserMessages.P935, _
                o_strReference, _
                o_strMessage _
                )
            Return False
        End Try

    End Function

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Transform certain characters in any string typically used as parameter into equivalent XML escape sequences
    ''' e.g. "<PaneId>23</PaneId>"
    ''' </summary>
    ''' <param name="i_Value">the string to be transformed</param>
    ''' <returns>Same string (of the input parameter) but with certain characters transformed into XML escape sequences</returns>
    Public Shared Function MakeStringXMLCompatible(ByVal i_Value As String) As String
        ' The ampersand has to be replaced first, or the ampersands introduced by &lt; and &gt;
        ' would be escaped a second time.
        i_Value = i_Value.Replace("&", "&amp;")
        i_Value = i_Value.Replace("<", "&lt;")
        i_Value = i_Value.Replace(">", "&gt;")
        Return (i_Value)
    End Function


    ''' <summary>
    ''' MissingMethodException derives from MemberAccessException, so it has to be tested before it;
    ''' otherwise it would be reported with E903 instead of E902.
    ''' </summary>
    Public Shared Function ExceptionToUserMessage( _
        ByVal i_Exception As Exception _
            ) As String
        Dim strMessage As String

		If (TypeOf i_Exception Is System.Runtime.InteropServices.COMException) Then
			Dim comException As COMException
            comException = CType(i_Exception, COMException)

            Select Case comException.ErrorCode
                ' An unsuffixed hex literal with the top bit set is a negative Integer, which is
                ' what lets it equal ErrorCode; a Long suffix would make it positive and never
                ' match.
                Case &H800A0046
                    strMessage = CreateUserMessage(BaseUserMessages.E974)
                Case Else
                    strMessage = CreateUserMessage( _
                        BaseUserMessages.E907, _
                        Win32.CommonHResults.HResultToString( _
                            comException.ErrorCode _
                            ) _
                        )
            End Select

		ElseIf (TypeOf i_Exception Is System.MissingMethodException) Then
			strMessage = CreateUserMessage( _
				BaseUserMessages.E902, i_Exception.Message)

		ElseIf (TypeOf i_Exception Is System.MemberAccessException) Then
			strMessage = CreateUserMessage( _
				BaseUserMessages.E903, i_Exception.Message)

		ElseIf (TypeOf i_Exception Is System.TypeLoadException) Then
			strMessage = CreateUserMessage( _
				BaseUserMessages.E904, i_Exception.Message)

		Else
			strMessage = i_Exception.Message
		End If

		strMessage = TidyErrorMessage(strMessage)

		' Inner exception text is added only when the result is plain text, not an XML user
		' message.
		strMessage = AppendInnerExceptions( _
			strMessage, _
            i_Exception.InnerException)

        Return (strMessage)

    End Function


    ''' <summary>
    ''' A collection of transformations that modify a normal text message into a format more suitable for an error message.
    ''' The string will be tidied so that: 
    '''	- blank space at start or end of message is trimmed
    '''	- The last character is really meant to represent a sentence break so should not be replaced by any other type of terminating character.
    '''	- The string does not contain continuous repeat terminating characters (e.g. ...) since only one is expected.
    ''' </summary>
    ''' <param name="i_Value">the message string to be tidied</param>
    ''' <returns>the tidied message</returns>
    Public Shared Function TidyErrorMessage( _
        ByVal i_Value As String _
        ) As String
        ' tidy the error message
        '
        Dim strValue As String

        strValue = i_Value.Trim()

        If (strValue.EndsWith(vbCrLf)) Then
            strValue = strValue.Substring(0, strValue.Length - 2)
            strValue = strValue.Trim()
        End If

        strValue = AppendDotAtEndIfRequired(strValue)

        ' Runs after the dot is appended, so "Failed (see log.)" becomes "Failed (see log.)." and
        ' then "Failed (see log).".
        strValue = strValue.Replace(".)", ")")

        ' ensure the message ends with only one punctuation character
        '
        While (strValue.EndsWith("..") = True)
            strValue = strValue.Substring(0, strValue.Length - 1)
            strValue = strValue.Trim()
        End While
        ' return the value so far
        '
        Return (strValue)

    End Function


    ''' <summary>
    ''' Interpret an XML-String into a reference and a message
    ''' </summary>
    ''' <param name="i_XMLMessage">a string containing the XML-representation of a message</param>
    ''' <param name="o_MessageReference">returns the message reference first found - or empty when no message could be parsed</param>
    ''' <param name="o_Message">returns the message</param>
    Public Shared Sub ParseUserMessage( _
        ByVal i_XMLMessage As String, _
        ByRef o_MessageReference As String, _
        ByRef o_Message As String _
        )
        Dim xmlMessage As XmlDocument
        Dim xmlMessageRoot As XmlElement

        Try
            o_MessageReference = String.Empty
            o_Message = String.Empty

            ' Plain text becomes the single parameter of E901, so every input is parsed the same
            ' way.
            If (IsUserMessage(i_XMLMessage) = False) Then
                ' wrap the unknown text into an XML message
                i_XMLMessage = CreateUserMessage(BaseUserMessages.E901, i_XMLMessage)
            End If

            xmlMessage = New XmlDocument()
            ' With no resolver, loading never fetches external DTDs or entities.
            xmlMessage.XmlResolver = Nothing
            xmlMessage.LoadXml(i_XMLMessage)

            xmlMessageRoot = xmlMessage.DocumentElement
            ' The return value is not needed, because on failure the outputs already hold a P
            ' reference and text.
            ParseUserMessage_Internal( _
                xmlMessageRoot, _
                o_MessageReference, _
                o_Message _
                )
        Catch
            ' Any load failure replaces both outputs with P934.
            SplitUserMessageTemplate( _
                BaseUserMessages.P934, _
                o_MessageReference, _
                o_Message _
                )
        End Try

    End Sub

    ''' <summary>
    ''' Search for an error reference in an XML-String containing a message
    ''' </summary>
    ''' <param name="i_Reference">Reference to look for - use references from UserMessages like USERMESSAGES.E907.MessageReference</param>
    ''' <returns>True when the reference is found in the message references</returns>
    Public Shared Function UserMessageContainsGivenReference( _
        ByVal i_XMLMessage As String, _
        ByRef i_Reference As String _
        ) As Boolean
        Dim strMessageReference As String = Nothing
        Dim strMessage As String = Nothing

        UserMessages.ParseUserMessage( _
            i_XMLMessage, _
            strMessageReference, _
            strMessage _
            )

        ' This is a substring match over the "+"-joined references, so "E90" also matches "E907".
        Dim foundPos As Integer = strMessageReference.IndexOf(i_Reference)
        Return foundPos <> -1

    End Function

    Private Shared Sub SplitUserMessageTemplate( _
        ByVal i_MessageTemplate As String, _
        ByRef o_MessageReference As String, _
        ByRef o_MessageTemplate As String _
        )
        Dim nPos As Integer
        nPos = i_MessageTemplate.IndexOf(":")

        ' The reference may be at most five characters, e.g. "M0012:..." has its colon at 5. A
        ' colon at 0 gives an empty reference.
        If (nPos < 0 Or nPos > 5) Then
            ' throwing an error inside this routine would be pointless
            ' so we throw an application exception
            Throw New ApplicationException( _
                CreateUserMessage(BaseUserMessages.P936, i_MessageTemplate) _
                )
        End If

        o_MessageReference = i_MessageTemplate.Substring(0, nPos)

        o_MessageTemplate = i_MessageTemplate.Substring(nPos + 1)
        o_MessageTemplate = o_MessageTemplate.Trim()
        ' This matches the two-character sequences backslash-n and backslash-t, not real control
        ' characters.
        o_MessageTemplate = o_MessageTemplate.Replace("\n", vbCrLf)
        o_MessageTemplate = o_MessageTemplate.Replace("\t", vbTab)
    End Sub

    ''' <summary>
    ''' Encapsulates the given text which must be in the form "MessageReference:MessageText..."
    ''' into a user message.
    ''' </summary>
    ''' <param name="i_MessageTemplate">the message template in the format "MessageReference:MessageText..." e.g. "M0012:The application {0} has invalid {1}."</param>
    ''' <param name="i_MessageParameters">the parameters to be inserted into the message template (MUST match the number of parameters used in the message text)</param>
    ''' <param name="i_InnerMessage">supply optional inner message</param>
    ''' <returns>the resulting user message encapsulated in the XML-Schema as a string</returns>
    Public Shared Function CreateUserMessage( _
        ByVal i_MessageTemplate As String, _
        Optional ByVal i_MessageParameters As String() = Nothing, _
        Optional ByVal i_InnerMessage As String = "" _
        ) As String
        Dim strInnerMessage As String
        Dim strParameters As String

        Dim strReference As String = Nothing
        Dim strTemplate As String = Nothing

        Dim sbParameters As New StringBuilder

        SplitUserMessageTemplate( _
            i_MessageTemplate, _
            strReference, _
            strTemplate _
            )


        If (i_MessageParameters IsNot Nothing) Then
            For Each parameter As String In i_MessageParameters
                ' Only parameter values are escaped; the reference and template are inserted as
                ' given.
                sbParameters.Append("<Parameter>" & MakeStringXMLCompatible(parameter) & "</Parameter>")
            Next
        End If

        ' An XML inner message is nested as it is. Plain text is wrapped with an empty reference
        ' so that the parser shows its Text only.
        If (i_InnerMessage.Length <> 0) Then
            If (IsUserMessage(i_InnerMessage)) Then
                strInnerMessage = i_InnerMessage
            Else
                i_InnerMessage = MakeStringXMLCompatible(i_InnerMessage)
                strInnerMessage = "<Message><Reference></Reference><Template></Template><Parameters></Parameters><Text>" & _
                    i_InnerMessage & "</Text><Message></Message></Message>"
            End If
        Else
            ' The parser needs a Message element at every level, so an empty one marks "no inner
            ' message".
            strInnerMessage = "<Message></Message>"
        End If

        strParameters = sbParameters.ToString()

        Return ( _
            "<Message>" & _
            "<Reference>" & strReference & "</Reference>" & _
            "<Template>" & strTemplate & "</Template>" & _
            "<Parameters>" & strParameters & "</Parameters>" & _
            "<Text></Text>" & _
            strInnerMessage & _
            "</Message>" _
            )

    End Function

    Public Shared Function CreateUserMessage( _
        ByVal i_MessageReference As String, _
        ByVal i_MessageParameter As String, _
        Optional ByVal i_InnerMessage As String = "" _
        ) As String

        Return (CreateUserMessage(i_MessageReference, New String() {i_MessageParameter}, i_InnerMessage))

    End Function

    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
    ByVal i_MessageParameters As String(), _
    ByVal i_Exception As Exception _
                   ) As String

        ' The exception becomes the inner message. Plain-text exception messages are then wrapped
        ' by the logic above.
        Return (CreateUserMessage(i_MessageReference, i_MessageParameters, ExceptionToUserMessage(i_Exception)))


    End Function

    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
     ByVal i_MessageParameter As String, _
     ByVal i_Exception As Exception _
                    ) As String
        Return (CreateUserMessage(i_MessageReference, New String() {i_MessageParameter}, ExceptionToUserMessage(i_Exception)))

    End Function

    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
     ByVal i_Exception As Exception _
                    ) As String

        ' The cast picks the String() overload; a bare Nothing could match either the String or
        ' the String() parameter.
        Return (CreateUserMessage(i_MessageReference, CType(Nothing, String()), ExceptionToUserMessage(i_Exception)))

    End Function

#End Region


End Class
