' Builds nested XML user messages and turns them back into readable text, with a message reference
' and a chain of references. The CreateUserMessage overloads write a Message element holding a
' Reference, Parameters, Text and one nested Message. ParseUserMessage loads that XML, and
' ParseUserMessage_Internal walks the nesting recursively, looks up each reference as a format
' template in the shared resource manager list and fills in the parameters. Each level's text is
' joined with blank lines, and the references are joined with "+". On any failure the outputs are
' replaced by a P93x reference and its template. RequireInitialized must add the built-in
' resources before lookups can find anything, and ParseUserMessage calls it first.
#Region "Imports statements"

Imports System.Text
Imports System.Xml
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices

#End Region

Public Class UserMessage

#Region "Module level declarations"

    ''' <summary>
    ''' Set only after InitializeUserMessages returns, so a failed initialization is tried again on
    ''' the next call.
    ''' </summary>
    Private Shared m_Initialized As Boolean

    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so the For Each loops run before any manager
    ''' is added. Lookups go through it in the order the managers were registered.
    ''' </summary>
    Private Shared m_UserMessageResourceManagers() As ResourceManager = New ResourceManager() {}

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Only the first character decides this, so leading whitespace makes XML count as plain text.
    ''' </summary>
    Private Shared Function IsUserMessage(ByVal i_Value As String) As Boolean
        Return i_Value.StartsWith("<")
    End Function

    ''' <summary>
    ''' Adds "." unless the text is empty, is XML, or already ends with ".", "?" or "!". For
    ''' example, "Disk full" becomes "Disk full." and "Retry?" is left unchanged.
    ''' </summary>
    Private Shared Function AppendDotAtEndIfRequired(ByVal i_Value As String) As String

        Dim l_strLocal As String

        l_strLocal = i_Value

        If (Not IsUserMessage(l_strLocal)) And _
            (l_strLocal <> String.Empty) And _
            (Not (l_strLocal.EndsWith(".") Or l_strLocal.EndsWith("?") Or l_strLocal.EndsWith("!"))) Then

            l_strLocal &= "."

        End If

        Return l_strLocal

    End Function

    ''' <summary>
    ''' Walks the inner exception chain to its end, adding each non-empty message, tidied, after a
    ''' blank line. "Failed." with an inner "Disk full" gives "Failed.\r\n\r\nDisk full.". XML user
    ''' messages are returned untouched so they still parse.
    ''' </summary>
    Private Shared Function AppendInnerExceptions(ByVal i_Message As String, _
        ByVal i_InnerException As Exception) As String

        Dim l_strLocal As String

        l_strLocal = i_Message

        If IsUserMessage(i_Message) = True Then
            'Only append inner exceptions if not a user message
            Return l_strLocal
        End If

        If i_InnerException Is Nothing Then Return l_strLocal

        If i_InnerException.Message <> String.Empty Then
            l_strLocal &= Environment.NewLine & _
                Environment.NewLine & _
                TidyErrorMessage(i_InnerException.Message)
        End If

        l_strLocal = AppendInnerExceptions(l_strLocal, _
            i_InnerException.InnerException)

        Return l_strLocal

    End Function

    ''' <summary>
    ''' The first manager that returns a non-empty string wins. Because VB compares Nothing as equal
    ''' to String.Empty, a missing key falls through to the next manager. If every manager misses,
    ''' the Replace below throws NullReferenceException, which the caller treats as a bad reference.
    ''' With no managers registered, the result is String.Empty and nothing is thrown.
    ''' </summary>
    Private Shared Function GetUserMessageTemplate(ByVal i_ResourceKey As String) As String

        Dim l_strLocal As String

        l_strLocal = String.Empty

        Dim l_udtResourceManager As ResourceManager
        For Each l_udtResourceManager In m_UserMessageResourceManagers
            l_strLocal = l_udtResourceManager.GetString(i_ResourceKey.Trim())
            If l_strLocal <> String.Empty Then Exit For
        Next

        ' A literal two-character "\n" or "\t" in the resource text becomes a real line break or
        ' tab.
        l_strLocal = l_strLocal.Replace("\n", vbNewLine)
        l_strLocal = l_strLocal.Replace("\t", vbTab)

        Return l_strLocal

    End Function

    ''' <summary>
    ''' Reads the children by position only: 0 Reference, 1 Parameters, 2 Text, 3 nested Message,
    ''' which is the layout CreateUserMessage writes. A missing child is Nothing and ends in the
    ''' outer Catch. The outputs are appended to rather than replaced, which lets each recursion
    ''' level add its part.
    ''' </summary>
    Private Shared Function ParseUserMessage_Internal(ByVal MessageElement As XmlElement, _
ByRef o_strReference As String, _
ByRef o_strMessage As String) As Boolean

        Dim TextNodes() As String
        Dim Reference As XmlNode
        Dim Message As XmlNodeList
        Dim ThisParameter As Integer

        Try
            Dim strLocalMessage As String = String.Empty
            Message = MessageElement.ChildNodes
            Reference = Message.Item(0)
            Dim xmlNodeParameters As XmlNode = Message.Item(1)
            Dim xmlNodeTextItem As XmlNode = Message.Item(2)
            Dim xmlNodeInnerMessage As XmlNode = Message.Item(3)

            Dim userMessageTemplate As String
            Dim userMessageReference As String = Reference.InnerText()

            ' get message parameters
            ReDim TextNodes((xmlNodeParameters.ChildNodes.Count - 1))
            For ThisParameter = 0 To (xmlNodeParameters.ChildNodes.Count - 1)
                TextNodes(ThisParameter) = _
                    xmlNodeParameters.ChildNodes.Item(ThisParameter).InnerText()
            Next

            ' parse parameters and message reference in place of the template
            If userMessageReference <> String.Empty Then
                Try
                    userMessageTemplate = GetUserMessageTemplate(userMessageReference)
                Catch eTemplateNullPointer As NullReferenceException
                    ' Bad Message Reference
                    o_strReference = "P931"
                    o_strMessage = String.Format(GetUserMessageTemplate(o_strReference), userMessageReference)
                    Return False
                End Try

                ' get parameter count
                ' check number of parameters matches number expected by user message
                Dim parameterNumbers As New List(Of String)
                ' Each placeholder number counts once, and an escaped "{{" not at all. "File {0} in
                ' {1}" and "{0} and {1} or {0}" need exactly two parameters.
                For Each placeholder As RegularExpressions.Match In RegularExpressions.Regex.Matches(userMessageTemplate.Replace("{{", ""), "\{(\d+)")

                    If Not parameterNumbers.Contains(placeholder.Groups(1).Value) Then
                        parameterNumbers.Add(placeholder.Groups(1).Value)
                    End If

                Next

                ' Distinct numbers are counted, not the highest index. A template using {0} and
                ' {2} counts two, so two parameters pass here and then fail in String.Format
                ' below, which reports P933.
                If parameterNumbers.Count <> TextNodes.Length Then

                    ' User Message Argument Mismatch Exception

                    o_strReference = "P932"

                    o_strMessage = String.Format(GetUserMessageTemplate(o_strReference), userMessageReference)

                    Return False

                End If

                ' parse User Message with Parameters still unresolved.

                Try
                    ' The String array binds to the ParamArray, so element n fills {n}.
                    strLocalMessage = String.Format(userMessageTemplate, TextNodes)
                Catch ex As Exception

                    ' Parameter Mismatch Exception

                    o_strReference = "P933"

                    o_strMessage = String.Format(GetUserMessageTemplate(o_strReference), userMessageReference)

                    Return False

                End Try

                ' tidy
                strLocalMessage = TidyErrorMessage(strLocalMessage)
            End If

            ' build up new reference
            If userMessageReference <> String.Empty Then
                ' Nested references chain in order: an outer E907 with an inner E902 gives
                ' "E907+E902". A caller's Nothing compares equal to String.Empty here.
                If o_strReference = String.Empty Then
                    ' first time reference is used
                    o_strReference = userMessageReference
                Else
                    o_strReference = o_strReference & "+" & userMessageReference
                End If
            End If

            ' add inner message to new message
            If xmlNodeTextItem.InnerText <> String.Empty Then
                If strLocalMessage <> String.Empty Then
                    strLocalMessage = strLocalMessage & " "
                End If
                Dim strText As String = TidyErrorMessage(xmlNodeTextItem.InnerText)
                strLocalMessage = strLocalMessage & strText
            End If

            ' add new message to total message
            If o_strMessage <> String.Empty Then
                o_strMessage = o_strMessage & _
                    vbNewLine & vbNewLine
            End If
            o_strMessage = o_strMessage & strLocalMessage

            ' check if there is an inner message
            If xmlNodeInnerMessage.ChildNodes.Count <> 0 Then
                ' recursively call parse user message
                Dim messageInnerElement As XmlElement = xmlNodeInnerMessage
                ' A failed inner level has already overwritten both outputs with its error, so
                ' that result is passed up unchanged.
                If Not ParseUserMessage_Internal(messageInnerElement, o_strReference, o_strMessage) Then Return False
            End If

            Return True


        Catch ex As Exception

            ' User Message Parsing Error

            o_strReference = "P935"
            ' The template is used as it is, with no parameter filled in.
            o_strMessage = GetUserMessageTemplate(o_strReference)

            Return False

        End Try
    End Function

#End Region

#Region "Public functions"

    ''' <summary>
    ''' A manager whose BaseName is already registered is ignored. ReDim Preserve to the old Length
    ''' grows the array by exactly one, because VB takes the upper bound.
    ''' </summary>
    Public Shared Sub AddUserMessageResourceManager(ByVal i_Value As ResourceManager)

        Dim l_udtResourceManager As ResourceManager

        For Each l_udtResourceManager In m_UserMessageResourceManagers
            If i_Value.BaseName = l_udtResourceManager.BaseName Then
                Return
            End If
        Next

        ReDim Preserve m_UserMessageResourceManagers(m_UserMessageResourceManagers.Length)

        m_UserMessageResourceManagers(m_UserMessageResourceManagers.Length - 1) = i_Value

    End Sub

    ''' <summary>
    ''' The built-in messages come from the executing assembly. Managers registered before the first
    ''' RequireInitialized call are searched ahead of these.
    ''' </summary>
    Private Shared Sub InitializeUserMessages()

        Dim l_Assembly As Assembly
        l_Assembly = Assembly.GetExecutingAssembly()

        AddUserMessageResourceManager(New ResourceManager("RALVONO.Common.Core.UserMessages", l_Assembly))

    End Sub

    ''' <summary>
    ''' Any caller can use this. ParseUserMessage calls it on every parse, and only the first
    ''' successful run does work.
    ''' </summary>
    Public Shared Sub RequireInitialized()

        If Not m_Initialized Then

            InitializeUserMessages()

            m_Initialized = True

        End If

    End Sub

    ''' <summary>
    ''' Only &amp;, &lt; and &gt; are escaped, which is enough for element text. Quotes are left as
    ''' they are.
    ''' </summary>
    Public Shared Function MakeStringXMLCompatible(ByVal i_Value As String) As String

        Dim l_strLocal As String

        l_strLocal = i_Value

        ' The ampersand must be replaced first. Otherwise the "&lt;" and "&gt;" added below would
        ' become "&amp;lt;" and "&amp;gt;".
        l_strLocal = l_strLocal.Replace("&", "&amp;")
        l_strLocal = l_strLocal.Replace("<", "&lt;")
        l_strLocal = l_strLocal.Replace(">", "&gt;")

        Return l_strLocal

    End Function

    ''' <summary>
    ''' Known exception types map to fixed references, with the exception message as the parameter.
    ''' The result is then tidied and gets the inner exception texts appended.
    ''' </summary>
    Public Shared Function ExceptionToUserMessage(ByVal i_Exception As Exception) As String

        Dim l_comexception As COMException
        Dim l_strLocal As String
        Dim l_HResult As Integer

        l_strLocal = String.Empty

        If TypeOf i_Exception Is COMException Then

            l_comexception = i_Exception
            l_HResult = l_comexception.ErrorCode

            ' Only this exact ErrorCode gets E974 with no parameter. Every other COM code gets
            ' E907 with its text from CommonHResults.
            If l_HResult = &H800A0046 Then
                l_strLocal = CreateUserMessage("E974")
            Else
                l_strLocal = CreateUserMessage("E907", CommonHResults.HResultToString(l_comexception.ErrorCode))
            End If

        ElseIf TypeOf i_Exception Is MissingMethodException Then

            l_strLocal = CreateUserMessage("E902", i_Exception.Message)

        ElseIf TypeOf i_Exception Is MemberAccessException Then

            l_strLocal = CreateUserMessage("E903", i_Exception.Message)

        ElseIf TypeOf i_Exception Is TypeLoadException Then

            l_strLocal = CreateUserMessage("E904", i_Exception.Message)

        Else

            l_strLocal = i_Exception.Message

        End If

        l_strLocal = TidyErrorMessage(l_strLocal)

        l_strLocal = AppendInnerExceptions(l_strLocal, i_Exception.InnerException)

        Return l_strLocal

    End Function

    ''' <summary>
    ''' Trims the text, ensures it ends with a full stop, drops a full stop placed just before ")",
    ''' and cuts repeated trailing dots down to one. "Failed (see log.)" becomes "Failed (see
    ''' log).", and "Stopped..." becomes "Stopped.".
    ''' </summary>
    Public Shared Function TidyErrorMessage(ByVal i_Value As String) As String

        Dim l_strLocal As String

        l_strLocal = i_Value

        l_strLocal = l_strLocal.Trim()

        If l_strLocal.EndsWith(vbNewLine) Then
            l_strLocal = l_strLocal.Substring(0, l_strLocal.Length - 2)
            l_strLocal = l_strLocal.Trim()
        End If

        l_strLocal = AppendDotAtEndIfRequired(l_strLocal)

        l_strLocal = l_strLocal.Replace(".)", ")")

        While l_strLocal.EndsWith("..")
            l_strLocal = l_strLocal.Substring(0, l_strLocal.Length - 1)
            l_strLocal = l_strLocal.Trim()
        End While

        Return l_strLocal

    End Function

    ''' <summary>
    ''' Plain text is first wrapped as E901 with the text as its parameter, so every input takes the
    ''' same parsing path. The outputs are appended to, so callers should pass them empty or
    ''' Nothing.
    ''' </summary>
    Public Shared Sub ParseUserMessage(ByVal i_XMLMessage As String, _
ByRef o_strReference As String, _
ByRef o_strMessage As String)

        Try
            ' Initialization errors are swallowed. Template lookups then find nothing and give
            ' empty or error output instead of throwing here.
            RequireInitialized()
        Catch
            ' Do not worry
        End Try

        Try

            If Not IsUserMessage(i_XMLMessage) Then
                i_XMLMessage = CreateUserMessage("E901", i_XMLMessage)
            End If

            Dim xmlUserMessage As XmlDocument
            xmlUserMessage = New XmlDocument()
            ' With no resolver, no external DTD or entity is fetched while loading.
            xmlUserMessage.XmlResolver = Nothing
            xmlUserMessage.LoadXml(i_XMLMessage)

            Dim MessageElement As XmlElement = xmlUserMessage.DocumentElement()

            ' The Boolean result is not used, because a failure already shows up as a P93x
            ' reference in the outputs.
            ParseUserMessage_Internal(MessageElement, o_strReference, o_strMessage)

        Catch

            ' User Message Parse Exception
            o_strReference = "P934"
            o_strMessage = GetUserMessageTemplate(o_strReference)

        End Try

    End Sub

    ''' <summary>
    ''' A plain substring search, so "E90" matches a chain containing "E902". Error references such
    ''' as P934 can match too. The argument is ByRef but is not changed.
    ''' </summary>
    Public Shared Function UserMessageContainsGivenReference(ByVal i_XMLMessage As String, _
        ByRef i_Reference As String) As Boolean

        Dim fullreference As String = Nothing
        Dim fullmessage As String = Nothing
        Dim intstartpos As Integer

        ParseUserMessage(i_XMLMessage, fullreference, fullmessage)

        ' search for init message reference in message
        intstartpos = fullreference.IndexOf(i_Reference)

        ' return whether reference was found
        Return (intstartpos <> -1)

    End Function

    ''' <summary>
    ''' The reference is written into the XML unescaped and must be at most five characters long. A
    ''' longer one throws an ApplicationException whose Message is itself a P936 user message. For
    ''' example, ("E902", {"x"}) gives
    ''' "&lt;Message&gt;&lt;Reference&gt;E902&lt;/Reference&gt;&lt;Parameters&gt;&lt;Parameter&gt;x&lt;/Parameter&gt;&lt;/Parameters&gt;&lt;Text&gt;&lt;/Text&gt;&lt;Message&gt;&lt;/Message&gt;&lt;/Message&gt;".
    ''' </summary>
    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
Optional ByVal i_MessageParameters As String() = Nothing, _
Optional ByVal i_InnerMessage As String = "") As String


        Dim builderParameters As StringBuilder = New StringBuilder
        Dim xmlMessage As String
        Dim xmlInnerMessage As String

        If i_MessageReference.Length > 5 Then
            Throw New ApplicationException(CreateUserMessage("P936", i_MessageReference))  ' User Message "xml...." not compatible
        End If

        If Not i_MessageParameters Is Nothing Then
            Dim l_udtParameter As String
            For Each l_udtParameter In i_MessageParameters
                builderParameters.Append("<Parameter>" & _
                    MakeStringXMLCompatible(l_udtParameter) & _
                    "</Parameter>")
            Next
        End If

        ' An XML inner message is nested as it is. Plain text is escaped and wrapped in a level
        ' with an empty reference, closed by its own empty terminator.
        If i_InnerMessage.Length <> 0 Then

            If IsUserMessage(i_InnerMessage) = True Then
                xmlInnerMessage = i_InnerMessage
            Else
                i_InnerMessage = MakeStringXMLCompatible(i_InnerMessage)
                xmlInnerMessage = "<Message><Reference></Reference><Parameters></Parameters><Text>" & _
                    i_InnerMessage & _
                    "</Text><Message></Message></Message>"
            End If

        Else

            ' An empty element with no children, which marks the last level for the parser.
            xmlInnerMessage = "<Message></Message>"

        End If

        xmlMessage = "<Message>" & _
            "<Reference>" & i_MessageReference & _
            "</Reference>" & _
            "<Parameters>" & _
            builderParameters.ToString() & _
            "</Parameters>" & _
            "<Text></Text>" & _
            xmlInnerMessage & _
            "</Message>"

        Return xmlMessage

    End Function

    ''' <summary>
    ''' The single parameter becomes a one-element array.
    ''' </summary>
    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
ByVal i_MessageParameter As String, _
Optional ByVal i_InnerMessage As String = "") As String

        Return CreateUserMessage(i_MessageReference, New String() {i_MessageParameter}, i_InnerMessage)

    End Function

    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
ByVal i_MessageParameters As String(), _
ByVal i_Exception As Exception) As String

        ' The exception's text, tidied and with its inner exceptions appended, becomes the inner
        ' message.
        Return CreateUserMessage(i_MessageReference, i_MessageParameters, ExceptionToUserMessage(i_Exception))

    End Function

    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
ByVal i_MessageParameter As String, _
ByVal i_Exception As Exception) As String

        Return CreateUserMessage(i_MessageReference, New String() {i_MessageParameter}, ExceptionToUserMessage(i_Exception))

    End Function


    Public Shared Function CreateUserMessage(ByVal i_MessageReference As String, _
ByVal i_Exception As Exception) As String

        ' CType picks the String() overload. A bare Nothing would match the single String
        ' parameter overload just as well.
        Return CreateUserMessage(i_MessageReference, CType(Nothing, String()), ExceptionToUserMessage(i_Exception))

    End Function

#End Region

End Class
