Imports System.IO
Imports System.Resources
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Exceptions

Partial Public Class Common

    Private Shared m_WindowLockCount As Integer = 0
    Private Shared m_BusyCursorCount As Integer = 0

    ''' Common.ObjectToGUID-What it is:  Converts an object to a Guid
    ''' Parameters: o  The Object to change to a Guid
    ''' Return Value: The Guid
    Public Shared Function ObjectToGUID(ByVal o As Object) As Guid
        If o Is Nothing Then
            Dim ret As Guid
            Return ret
        Else
            Return CType(o, Guid)
        End If
    End Function

    Public Shared Function ConvertUTCDateToLocalDisplayDate(i_Value As DateTime) As String
        If Not Base.Common.DateIsSet(i_Value) Then Return String.Empty
        Return i_Value.ToLocalTime.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern)
    End Function

    Public Shared Function ConvertDateTimeToDisplayDateTime(i_Value As DateTime) As String
        If Not Base.Common.DateIsSet(i_Value) Then Return String.Empty

        Dim strDate As String = i_Value.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern)
        Dim strTime As String = i_Value.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongTimePattern)
        Return strDate & " " & strTime
    End Function

    Public Shared Function ConvertUTCDateTimeToLocalDisplayDateTime(i_Value As DateTime) As String
        If Not Base.Common.DateIsSet(i_Value) Then Return String.Empty

        Dim LocalDateTime As DateTime = i_Value.ToLocalTime
        Return ConvertDateTimeToDisplayDateTime(LocalDateTime)
    End Function

    Public Shared Function IsValidDate(ByVal i_Date As String) As Boolean
        Try
            DateTime.Parse(i_Date)
        Catch
            Return False
        End Try
        Return True
    End Function

    Public Shared Function CompareDates(i_dteDateX As DateTime, i_dteDateY As DateTime) As Integer

        'Note: This method created because the dates recorded on Server A differ from
        'Laptop B and remove the milliseconds for comparing.
        i_dteDateX = Convert.ToDateTime(i_dteDateX.ToString("yyyy-MM-dd HH:mm:ss"))
        i_dteDateY = Convert.ToDateTime(i_dteDateY.ToString("yyyy-MM-dd HH:mm:ss"))
        If i_dteDateX = i_dteDateY Then
            Return 0
        ElseIf i_dteDateX < i_dteDateY Then
            Return -1
        ElseIf i_dteDateX > i_dteDateY Then
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Determines whether or not a filename will be acceptable as a valid
    ''' Windows filename.
    ''' </summary>
    ''' <param name="i_FileName">Filename to be evaluated.</param>
    ''' <returns>Boolean flag indicating whether or not the filename is valid</returns>
    ''' <remarks></remarks>
    Public Shared Function IsValidFileName(ByVal i_FileName As String) As Boolean
        If i_FileName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String

        Dim sb As New StringBuilder(arrInput.Length)
        Dim i As Integer
        For i = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString()
    End Function

    Public Shared Function GetMD5(ByVal i_UnhashedVal As String) As String
        If i_UnhashedVal = Nothing Then
            i_UnhashedVal = ""
        End If
        Dim cvtdVal As Byte() = Encoding.ASCII.GetBytes(i_UnhashedVal)
        Dim lobjMD5 As New MD5CryptoServiceProvider
        cvtdVal = lobjMD5.ComputeHash(cvtdVal)
        Return UCase(ByteArrayToString(cvtdVal))
    End Function

    Public Shared Function CompareMD5(ByVal i_HashedVal As String, ByVal i_UnhashedVal As String) As Boolean
        If UCase(i_HashedVal) = UCase(GetMD5(i_UnhashedVal)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Determines whether the existing Windows user (the Thread.CurrentPrincipal)
    ''' is a member of the Windows Local Administrators Group
    ''' </summary>
    ''' <returns>Boolean flag indicating whether or not the Windows user is a 
    ''' member of the Administrators Group.</returns>
    ''' <remarks></remarks>
    Public Shared Function IsRunningAccountAnAdministrator() As Boolean
        Dim wp As WindowsPrincipal
        Try
            AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)
            wp = CType(Thread.CurrentPrincipal, WindowsPrincipal)
            Return wp.IsInRole(WindowsBuiltInRole.Administrator)
        Finally
            wp = Nothing
        End Try
    End Function

    Public Enum Direction
        None
        Horizontal
        Vertical
    End Enum

    Public Interface IControlWantsToBeVisible
        ReadOnly Property WantsToBeVisible() As Boolean
    End Interface

    ''' Common.CreateStringArray-
    ''' Common.CreateStringArray-What it is:  Initializes an array of strings
    ''' Common.CreateStringArray-Parameters: Items-Variable-number
    Public Shared Function CreateStringArray(ByVal ParamArray Items() As String) As String()
        Return Items
    End Function

    ''' Common.CreateGUIDObjectArray-
    ''' Common.CreateGUIDObjectArray-What it is:  Initializes an array of Guids
    ''' Common.CreateGUIDObjectArray-Parameters: Items-Variable-number
    Public Shared Function CreateGUIDObjectArray(ByVal ParamArray Items() As Guid) As Object()
        Dim i As Integer
        Dim ReturnList() As Object = New Object(Items.Length - 1) {}
        For i = 0 To Items.Length - 1
            ReturnList(i) = Items(i)
        Next
        Return ReturnList
    End Function

    ''' Common.RemoveTrailingCRLF-
    ''' Common.RemoveTrailingCRLF-What it is:  Removes a trailing carriage return-line feed if one exists
    ''' Common.RemoveTrailingCRLF-Parameters: i_Value as string
    Public Shared Function RemoveTrailingCRLF(ByVal i_Value As String) As String
        If i_Value.EndsWith(ControlChars.CrLf) Then
            Return i_Value.Substring(0, i_Value.Length - 2)
        Else
            Return i_Value
        End If
    End Function

    ''' Common.ValidateNumeric-
    ''' Common.ValidateNumeric-Parameters: i_Text as string, i_MaxSDs as short, i_MaxDps as short, i_SignValid as boolean
    Public Shared Function ValidateNumeric(ByVal i_Text As String, ByVal i_MaxSDs As Short, ByVal i_MaxDPs As Short, ByVal i_SignValid As Boolean) As Boolean

        Dim lintInLen As Integer        'length of input string
        Dim lintDecPos As Integer       'position of the decimal point
        Dim lstringInput As String      'input string

        lstringInput = Trim(i_Text)
        lintInLen = Len(lstringInput)

        If lintInLen > 0 Then
            'Sign checks
            If InStr(1, lstringInput, "+") = 1 _
                    Or InStr(1, lstringInput, "-") = 1 Then
                'sign found
                If i_SignValid Then
                    If lintInLen = 1 Then
                        'string consists of a sign only
                        Return False
                    End If

                    'strip sign and adjust length
                    lstringInput = Mid(lstringInput, 2, lintInLen - 1)
                    lintInLen -= 1
                Else
                    'sign not permitted
                    Return False
                End If
            End If

            'Check for presence of decimal point
            lintDecPos = InStr(1, lstringInput, ".")

            If lintDecPos > 0 Then
                'Decimal point present
                If (lintInLen = 1) Or (i_MaxDPs = 0) Then
                    'Decimal point only, or no decimal places permitted
                    Return False
                End If

                'Check for acceptable number of significant digits before dec. point
                If lintDecPos > (i_MaxSDs + 1) Then
                    Return False
                End If

                'Check for acceptable number of decimal places
                If (lintInLen - lintDecPos) > i_MaxDPs Then
                    Return False
                End If

                'Check for the presence of a second decimal point
                If InStr(lintDecPos + 1, lstringInput, ".") > 0 Then
                    Return False
                End If

            Else
                'No decimal point - check number of sig digits.
                If lintInLen > i_MaxSDs Then
                    Return False
                End If
            End If

        End If

        'Check for the presence of alphabetic chars.
        If lstringInput Like "*[!0-9.]*" Then
            Return False
        End If

        Return True
    End Function

    ''' Common.CreateApplicationEventMessage-
    ''' Common.CreateApplicationEventMessage-What it is:  Writes a message to the Windows System Event Log
    ''' Common.CreateApplicationEventMessage-Parameters: i_enuEventLogType-EventLogEntryType, i_EventCategoryType as short, i_EventNumber as integer, values as string-array
    Public Shared Sub CreateApplicationEventMessage(ByVal i_enuEventLogType As EventLogEntryType, _
            ByVal i_EventCategoryType As Short, _
            ByVal i_EventNumber As Integer, _
            ByVal ParamArray i_astrEventTokens() As String)

        Dim lstrMessage As String

        If Not EventLog.SourceExists(Constants.cvApplicationEventLogSource) Then
            EventLog.CreateEventSource(Constants.cvApplicationEventLogSource, "Application")
        End If
        lstrMessage = FormatEventMessage(CStr(i_EventNumber), i_astrEventTokens)
        If lstrMessage.Length > Constants.cvApplicationEventLogMaxMessageSize Then
            lstrMessage = lstrMessage.Substring(0, Constants.cvApplicationEventLogMaxMessageSize)
        End If

        EventLog.WriteEntry(Constants.cvApplicationEventLogSource, lstrMessage, i_enuEventLogType, i_EventNumber, i_EventCategoryType)
    End Sub

    ''' <summary>
    ''' Converts all zero Guids to Nothing
    ''' </summary>
    ''' <param name="i_Value">The Guid to be evaluated</param>
    ''' <returns>Nothing if the Guid was the zero Guid, otherwise
    ''' the Guid value.</returns>
    ''' <remarks></remarks>
    Public Shared Function GUIDToNullableGUID(ByVal i_Value As Guid) As Guid?
        If i_Value = Base.Common.ZeroGUID() Then
            Dim ret As Guid?
            Return ret
        Else
            Return i_Value
        End If
    End Function

    ''' <summary>
    ''' Converts an array of GUIDs to a string of GUIDs
    ''' </summary>
    ''' <param name="i_Value">Array of GUIDs</param>
    ''' <returns>String of GUIDs</returns>
    ''' <remarks></remarks>
    Public Shared Function GUIDsToString(ByVal i_Value() As Guid) As String
        Dim i As Integer
        Dim lstrClause As New StringBuilder
        lstrClause.Append("(")
        If i_Value Is Nothing = False Then
            For i = 0 To i_Value.Length - 1
                If i <> 0 Then
                    lstrClause.Append(",")
                End If
                lstrClause.Append(i_Value(i).ToString("B"))
            Next
        End If
        lstrClause.Append(")")
        GUIDsToString = lstrClause.ToString
    End Function

    ''' <summary>
    ''' Converts the ids of a datatable to an array of GUIDs
    ''' </summary>
    ''' <param name="dt">The datatable containing the ids</param>
    ''' <param name="IDColumnName">The name of the column containing the ids</param>
    ''' <returns>Array of GUIDs</returns>
    ''' <remarks></remarks>
    Public Shared Function DataTableIDsToGUIDs(dt As DataTable, Optional ByVal IDColumnName As String = "ID") As Guid()
        Dim dr As DataRow
        Dim ReturnArray() As Guid = New Guid(dt.Rows.Count - 1) {}
        For i As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(i)
            ReturnArray(i) = Base.Common.DBNullToGUID(dr(IDColumnName))
        Next
        Return ReturnArray
    End Function

    ''' <summary>
    ''' Converts an array of integers from a datatable to an array of integers
    ''' </summary>
    ''' <param name="dt">The datatable containing the integers</param>
    ''' <returns>Array of Integers</returns>
    ''' <remarks></remarks>
    Public Shared Function DataTableIDsToIntegers(dt As DataTable) As Integer()
        Dim dr As DataRow
        Dim ReturnArray() As Integer = New Integer(dt.Rows.Count - 1) {}
        For i As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(i)
            ReturnArray(i) = Base.Common.DBNullToInteger(dr("ID"))
        Next
        Return ReturnArray
    End Function

    ''' <summary>
    ''' Converts a datatable of names into an array of names.
    ''' </summary>
    ''' <param name="dt">The datatable containing the names</param>
    ''' <returns>Array of string names</returns>
    ''' <remarks></remarks>
    Public Shared Function DataTableNamesToStrings(dt As DataTable) As String()
        Dim dr As DataRow
        Dim ReturnArray() As String = New String(dt.Rows.Count - 1) {}
        For i As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(i)
            ReturnArray(i) = Base.Common.DBNullToString(dr("Name"))
        Next
        Return ReturnArray
    End Function

    ''' <summary>
    ''' Suspends the drawing on a control.
    ''' </summary>
    ''' <param name="Control">Control to be locked</param>
    ''' <remarks>Gets paired with "UnlockControlUpdate"</remarks>
    Public Shared Sub LockControlUpdate(ByVal Control As Control)
        If m_WindowLockCount = 0 Then
            Control.SuspendLayout()
            Win32.LockWindowUpdate(Control.Handle)
        End If
        m_WindowLockCount = m_WindowLockCount + 1
    End Sub

    ''' <summary>
    ''' Sets the unlocking of a control if both:
    ''' 1) the count of how many controls have "LockControlUpdate" called on them is
    '''    back to zero
    ''' 2) the control.ResumeLayout is called.
    ''' 
    ''' Also ensures that the number of calls to LockControlUpdate is the same as
    ''' the number of calls to UnlockControlUpdate
    ''' </summary>
    ''' <param name="Control"></param>
    ''' <remarks></remarks>
    Public Shared Function UnlockControlUpdate(ByVal Control As Control) As Boolean
        If m_WindowLockCount = 0 Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P912))
        Else
            m_WindowLockCount = m_WindowLockCount - 1
            If m_WindowLockCount = 0 Then
                Win32.LockWindowUpdate(IntPtr.Zero)
                Control.ResumeLayout()
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Kills all processes that match the provided filename
    ''' </summary>
    ''' <param name="i_ProcessFileName">Name of the processes to kill</param>
    ''' <remarks></remarks>
    Public Shared Sub KillProcessesByFileName( _
            ByVal i_ProcessFileName As String)

        Dim lintSnapshot As Integer = -1
        Dim res As Integer, entry As Win32.ProcessEntry32, processHandle As Integer

        '  First create a snapshot of the running processes.
        lintSnapshot = Win32.CreateToolhelp32Snapshot( _
            Win32.Scope.AllProcesses, 0)

        If lintSnapshot = -1 Then
            Return
        End If

        Try
            '  Initialize the process entry.
            entry.Size = Marshal.SizeOf(GetType( _
               Win32.ProcessEntry32))

            ' Get the first process' information.
            res = Win32.ProcessFirst(lintSnapshot, entry)

            '  While there are processes, get info about them.
            Do While (res <> 0)
                If (Not entry.FileName Is Nothing) Then
                    If entry.FileName = i_ProcessFileName Then
                        processHandle = Win32.OpenProcess( _
                            Win32.ProcessAccess.AllAccess, _
                            0, entry.ProcessID)

                        '  If the handle is valid, kill the process with TerminateProcess.
                        If processHandle <> 0 Then
                            Win32.TerminateProcess(processHandle, 0)
                        End If

                        Win32.CloseHandle(processHandle)
                    End If
                End If

                ' Get the next process.
                res = Win32.ProcessNext(lintSnapshot, entry)
            Loop

        Finally
            Win32.CloseHandle(lintSnapshot)
        End Try

    End Sub

    ''' <summary>
    ''' Splits a text string into an array of lines, removing any line terminations in the process.
    ''' </summary>
    ''' <param name="i_Value">The string to be processed</param>
    ''' <returns>An array of lines without carriage returns or linefeeds</returns>
    ''' <remarks></remarks>
    Public Shared Function StringToLines(ByVal i_Value As String) As String()

        i_Value = i_Value.Replace(vbCr, String.Empty)
        If i_Value.Length > 0 AndAlso i_Value(i_Value.Length - 1) = vbLf Then
            i_Value = i_Value.Substring(0, i_Value.Length - 1)
        End If
        Return i_Value.Split(CChar(vbLf))

    End Function

    ''' <summary>
    ''' Creates a number of spaces used for indenting multi-line text
    ''' </summary>
    ''' <param name="i_NumSpaces">Number of spaces to produce</param>
    ''' <returns>String consisting of i_NumSpaces space characters</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateSpaces(ByVal i_NumSpaces As Integer) As String
        Return New String(CChar(" "), i_NumSpaces)
    End Function

    ''' <summary>
    ''' Create a string where each line of a multi-line string is preceded by the specified
    ''' number of spaces
    ''' </summary>
    ''' <param name="i_Text">The string to be indented</param>
    ''' <param name="i_NumSpaces">The number of characters to indent the string</param>
    ''' <returns>Indented version of the original string</returns>
    ''' <remarks></remarks>
    Public Shared Function Indent(ByVal i_Text As String, _
            ByVal i_NumSpaces As Integer) As String

        Dim i As Integer
        Dim lstrResult As New StringBuilder
        Dim larrLines() As String

        larrLines = StringToLines(i_Text)
        For i = 0 To larrLines.Length - 1
            lstrResult.AppendLine(CreateSpaces(i_NumSpaces) & larrLines(i))
        Next

        Return lstrResult.ToString
    End Function

    ''' <summary>
    ''' Gets the space on the hard drive available to the current user in bytes.
    ''' </summary>
    ''' <param name="Drive">drive that the space is required for. Format e.g. D:\</param>
    ''' <returns>Space available on the drive (as string, not to be used in calculations)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFreeSpace(ByVal Drive As String) As String
        Dim reslFree As Long, reslTotal As Long, reslAvailable As Long, reslRet As Long

        reslRet = Win32.GetDiskFreeSpaceEx(Drive, reslAvailable, reslTotal, reslFree)

        If reslRet > 0 Then
            Return FileSizeToDisplayString(reslFree)
        Else
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E960))
        End If
    End Function

    ''' <summary>
    ''' Gets the total space on the hard drive available to the current user in bytes.
    ''' </summary>
    ''' <param name="Drive">Drive that the space is required for. Format e.g. D:\</param>
    ''' <returns>Total space on the drive (as string, not to be used in calculations)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTotalSpace(ByVal Drive As String) As String
        Dim reslFree As Long, reslTotal As Long, reslAvailable As Long, reslRet As Long

        reslRet = Win32.GetDiskFreeSpaceEx(Drive, reslAvailable, reslTotal, reslFree)

        If reslRet > 0 Then
            Return FileSizeToDisplayString(reslTotal)
        Else
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E960))
        End If
    End Function

    Public Shared Function FileSizeToDisplayString(ByVal i_NumBytes As Long) As String

        If i_NumBytes < 0 Then
            ThrowInvalidParameter("NumBytes")

        ElseIf i_NumBytes = 1 Then
            Return "1 byte"

        ElseIf i_NumBytes < 1024 Then
            Return String.Format("{0:#,##0}", i_NumBytes) + " bytes"

        ElseIf i_NumBytes < 1048576 Then
            Dim ldblSize As Double = CDbl(i_NumBytes) / 1024
            Return String.Format("{0:#,##0.0}", ldblSize) + " KB"

        ElseIf i_NumBytes < 1073741824 Then
            Dim ldblSize As Double = CDbl(i_NumBytes) / 1048576
            Return String.Format("{0:#,##0.00}", ldblSize) + " MB"

        Else
            Dim ldblSize As Double = CDbl(i_NumBytes) / 1073741824
            Return String.Format("{0:#,##0.00}", ldblSize) + " GB"
        End If

        Return ""
    End Function

    Public Shared Function DisplayStringToFileSize(ByVal i_FileSize As String) As Long

        Dim larrComponents() As String
        Dim llngFactor As Long
        Dim lstrFactor As String
        Dim ldblFileSize As Double

        i_FileSize = i_FileSize.Trim
        larrComponents = i_FileSize.Split(CChar(" "))

        If larrComponents.Length < 2 Then
            Return 0
        End If

        ldblFileSize = CDbl(larrComponents(0))
        lstrFactor = larrComponents(1)

        'Obtain a "factor" which will convert the number into a file size in bytes.
        If lstrFactor = "byte" Then
            llngFactor = 1
        ElseIf lstrFactor = "bytes" Then
            llngFactor = 1
        ElseIf lstrFactor = "KB" Then
            llngFactor = 1024
        ElseIf lstrFactor = "MB" Then
            llngFactor = 1048576
        ElseIf lstrFactor = "GB" Then
            llngFactor = 1073741824
        Else
            ThrowInvalidParameter("FileSize")
        End If

        Return CLng(llngFactor * ldblFileSize)

    End Function

    'Get the name of the application's executable
    Private Shared Function GetApplicationExeName() As String
        Try
            Return Assembly.GetEntryAssembly.GetName.Name
        Catch ex As Exception
            Return "Unknown"
        End Try
    End Function

    'Get the version of the application's executable
    Public Shared Function GetApplicationVersion() As String
        Try
            Return Assembly.GetEntryAssembly.GetName.Version.ToString
        Catch ex As Exception
            Return "Unknown"
        End Try
    End Function

    Public Shared Function FormatFileSize(ByVal lSize As Long) As String
        If lSize < 1024 Then
            Return CStr(lSize) & " bytes"
        ElseIf lSize < 1048576 Then
            Return CSng(lSize / 1024).ToString("F1") & " KB"
        Else
            Return CSng(lSize / 1048576).ToString("F1") & " MB"
        End If
    End Function

    ''' <summary>
    ''' Retrieves an event message
    ''' </summary>
    ''' <param name="i_MessageNumber">Id of the error message to be returned.</param>
    ''' <param name="i_MessageParameters">Array of parameter tokens to be inserted into the error message.</param>
    ''' <returns>Event message string</returns>
    ''' <remarks></remarks>
    Private Shared Function FormatEventMessage(ByVal i_MessageNumber As String, _
            ByVal ParamArray i_MessageParameters() As String) As String

        Dim lstrMessage As String
        Dim larrArgs As String()

        Try
            'Get the message template
            lstrMessage = GetEventMessageTemplate(i_MessageNumber)

            'Insert the tokens
            If Not i_MessageParameters Is Nothing Then
                'Note: the application name and version are placed before the tokens.
                ReDim larrArgs(i_MessageParameters.Length)
                i_MessageParameters.CopyTo(larrArgs, 1)
            Else
                ReDim larrArgs(0)
            End If

            'Add in the name of the executable
            larrArgs(0) = GetApplicationExeName() + " v" + GetApplicationVersion()

            ' insert the event tokens into the message also
            lstrMessage = String.Format(lstrMessage, larrArgs)

            Return lstrMessage

        Catch ex As FormatException
            Throw New ApplicationFatalException( _
                "Insufficient number of event tokens supplied for event message " _
                + i_MessageNumber)

        Catch ex As ArgumentNullException
            Throw New ApplicationFatalException( _
                "No event tokens supplied for event message " _
                + i_MessageNumber)

        Catch ex As NullReferenceException
            Throw New ApplicationFatalException( _
                "No message text for event " _
                + i_MessageNumber)
        End Try

    End Function

    Private Shared m_EventMessageResources As ResourceManager

    Private Shared Function GetEventMessageTemplate( _
            ByVal i_ResourceKey As String) As String

        Dim lstrResult As String
        Dim lobjResourceAssembly As Assembly

        'Note: if the project name is updated, the location of the string table
        'must also be updated.
        If m_EventMessageResources Is Nothing Then
            lobjResourceAssembly = Assembly.GetExecutingAssembly
            m_EventMessageResources = New ResourceManager("RALVONO.Common.Core.EventMessages", _
                    lobjResourceAssembly)
        End If

        lstrResult = m_EventMessageResources.GetString(i_ResourceKey)
        If lstrResult = String.Empty Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P938, i_ResourceKey))
        End If

        'Remove the \n and \t's and replace them with a CRLF and a tab
        'otherwise the text won't be formatted correctly.
        lstrResult = lstrResult.Replace("\n", vbCrLf)
        lstrResult = lstrResult.Replace("\t", vbTab)

        Return lstrResult

    End Function

    ''' <summary>
    ''' Clears the errors for the current control and all child controls.
    ''' </summary>
    ''' <param name="ErrorProvider"></param>
    ''' <param name="Control"></param>
    ''' <remarks></remarks>
    Public Shared Sub ClearErrors(ByVal ErrorProvider As ErrorProvider, ByVal Control As Control)
        ' SetError may add its error window to Control's own controls, so a copy of them is walked.
        Dim lVCntrls(Control.Controls.Count - 1) As Control
        Control.Controls.CopyTo(lVCntrls, 0)
        For Each lVCntrl As Control In lVCntrls
            ClearErrors(ErrorProvider, lVCntrl)
            ErrorProvider.SetError(lVCntrl, "")
        Next
    End Sub

    ''' <summary>
    ''' Marks a control as containing invalid information on the screen
    ''' Note: The error will not be set if an error is already set
    ''' </summary>
    ''' <param name="ErrorProvider">"Global" ErrorProvider component</param>
    ''' <param name="Control">Control that contains the invalid information</param>
    ''' <param name="Message">Error message to be flagged next to the incorrect control</param>
    ''' <remarks></remarks>
    Public Shared Sub SetErrorIfNotAlreadySet(ByVal ErrorProvider As ErrorProvider, ByVal Control As Control, ByVal Message As String)
        If ErrorProvider.GetError(Control) = String.Empty Then
            ErrorProvider.SetError(Control, Message)
        End If
    End Sub

    Public Shared Sub ThrowUnrecognizedDataFormat()
        Throw New ApplicationException(Base.UserMessages.CreateUserMessage(Base.BaseUserMessages.E919))
    End Sub

    Public Shared Sub ThrowNotImplemented()
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P920))
    End Sub

    Public Shared Sub ThrowInvalidCall(ByVal i_Value As String)
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P945, i_Value))
    End Sub

    Public Shared Sub ThrowInvalidParameter(ByVal i_Value As String)
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P946, i_Value))
    End Sub

    Public Shared Function Capitalize(ByVal i_Value As String) As String

        Dim i As Integer
        Dim lstrResult As New StringBuilder
        Dim lblnCapitalize As Boolean = True
        Dim lchrResult As Char

        For i = 0 To i_Value.Length - 1
            If lblnCapitalize Then
                lchrResult = Char.ToUpper(i_Value.Chars(i))
                lblnCapitalize = False
            Else
                lchrResult = i_Value.Chars(i)
            End If
            lstrResult.Append(lchrResult)
            If lchrResult = " " Then
                lblnCapitalize = True
            End If
        Next

        Return lstrResult.ToString
    End Function

    Public Shared Function DateTimeToTimeStampString(ByVal i_Value As DateTime) As String
        Dim strDate(5) As String
        strDate(0) = i_Value.Year.ToString("D4")
        strDate(1) = i_Value.Month.ToString("D2")
        strDate(2) = i_Value.Day.ToString("D2")
        strDate(3) = " "
        strDate(4) = i_Value.Hour.ToString("D2")
        strDate(5) = i_Value.Minute.ToString("D2")
        Return String.Concat(strDate)
    End Function

    Public Shared Function GetLocalTimeStampString() As String
        Return DateTimeToTimeStampString(Now)
    End Function

    ''' <summary>
    ''' Modifies a string to make it suitable for a folder or file name
    ''' </summary>
    ''' <param name="i_FolderAndFileName">Name of the folder and/or file</param>
    ''' <returns>Original name of the folder and/or file with the invalid
    ''' characters replaced with more suitable characters.</returns>
    ''' <remarks></remarks>
    Public Shared Function MakeFileNameLegal(ByVal i_FolderAndFileName As String) As String
        'The following characters cause problems in filenames

        'backslash
        'forward slash
        'colon
        'asterisk
        'question mark
        'speech marks
        'less than
        'more than
        'vertical bar or pipe

        'From a user experience standpoint it would be most desirable
        'to have filenames exactly the same as the name column. This 
        'would require an appropriate replacement character for each
        'of these characters.

        'Also note that the filename must be unique. If e.g. there were
        'two diaries names (Test and Test/) they would both result in
        'the same filename (Test.RALVONO) and the second would overwrite the first.

        'To override this, the fileimport would have to detect the index when
        'creating the name, and insert (1), (2) etc. at the end of the name. This
        'could cause internationalization problems.

        i_FolderAndFileName = i_FolderAndFileName.Replace("\", "-")
        i_FolderAndFileName = i_FolderAndFileName.Replace("/", "-")
        i_FolderAndFileName = i_FolderAndFileName.Replace(":", "-")
        i_FolderAndFileName = i_FolderAndFileName.Replace("*", "")
        i_FolderAndFileName = i_FolderAndFileName.Replace("?", "")
        i_FolderAndFileName = i_FolderAndFileName.Replace("""", "'")
        i_FolderAndFileName = i_FolderAndFileName.Replace("<", "[")
        i_FolderAndFileName = i_FolderAndFileName.Replace(">", "]")
        i_FolderAndFileName = i_FolderAndFileName.Replace("|", "")
        Return i_FolderAndFileName
    End Function

    ''' <summary>
    ''' Converts an array of strings into a string consisting of a user-formatted
    ''' list of numbers and names.
    ''' </summary>
    ''' <param name="i_Names">Array of names to be converted</param>
    ''' <param name="i_MaxNumItems">Optional: maximum number of strings to be
    ''' transferred. Default is 10</param>
    ''' <param name="i_UseDoubleSpacing">Optional: if true, any lines beyond the
    ''' first will be double-spaced. Default is false.</param>
    ''' <returns>String of numbered (1, 2, 3...) strings.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringsToNumberedStrings(ByVal i_Names As String(), _
            Optional ByVal i_MaxNumItems As Integer = 10, Optional ByVal i_UseDoubleSpacing As Boolean = False) As String

        Dim i As Integer
        Dim lstrName As String
        Dim lstrResult As New StringBuilder()

        For i = 0 To i_Names.Count - 1
            lstrName = i_Names(i).ToString
            If i_UseDoubleSpacing And i <> 0 Then
                lstrResult.Append(vbCrLf)
            End If
            If i < i_MaxNumItems Then
                lstrResult.Append(i + 1 & ") " & lstrName & vbCrLf)
            ElseIf i = i_MaxNumItems Then
                lstrResult.Append("..." & vbCrLf)
            End If
        Next

        Return lstrResult.ToString
    End Function

    ''' Common.SetBusyCursor-
    ''' Common.SetBusyCursor-What it is:  Sets the cursor to a busy/hourglass icon
    Public Shared Sub SetBusyCursor()

        If m_BusyCursorCount = 0 Then
            Cursor.Current = Cursors.WaitCursor
        End If
        m_BusyCursorCount += 1
        Win32.ShowCursor(1)
    End Sub

    ''' Common.UpdateBusyCursor-
    ''' Common.UpdateBusyCursor-What it is:  Sets the cursor to a busy/hourglass icon without altering the current counter value
    Public Shared Sub UpdateBusyCursor()

        If m_BusyCursorCount <> 0 Then
            Cursor.Current = Cursors.WaitCursor
        End If
    End Sub

    ''' Common.HideBusyCursor-
    ''' Common.HideBusyCursor-What it is:  Restores the default cursor once all busy requests are released
    Public Shared Sub HideBusyCursor()

        If m_BusyCursorCount <= 0 Then
            ThrowInvalidCall("HideBusyCursor")
        End If

        m_BusyCursorCount -= 1
        If m_BusyCursorCount = 0 Then
            Cursor.Current = Cursors.Default
        End If
        Win32.ShowCursor(0)
    End Sub

    ''' <summary>
    ''' Copies the contents of a folder to a new location
    ''' </summary>
    ''' <param name="i_FromFolderName">Source folder</param>
    ''' <param name="i_ToFolderName">Destination folder</param>
    ''' <remarks>FB1060</remarks>
    Public Shared Sub CopyFolder(ByVal i_FromFolderName As String, _
            ByVal i_ToFolderName As String)

        Dim strAllFiles As String()

        'Create the "To" folder if it doesn't already exist
        If Right(i_ToFolderName, 1) <> Path.DirectorySeparatorChar Then
            i_ToFolderName += Path.DirectorySeparatorChar
        End If
        If Not Directory.Exists(i_ToFolderName) Then Directory.CreateDirectory(i_ToFolderName)

        'Copy all files and subfolders into the "To" folder
        strAllFiles = Directory.GetFileSystemEntries(i_FromFolderName)
        For Each strFile As String In strAllFiles
            If Directory.Exists(strFile) Then
                CopyFolder(strFile, i_ToFolderName & Path.GetFileName(strFile))
            Else
                File.Copy(strFile, i_ToFolderName & Path.GetFileName(strFile), True)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Will remove all files and subfolders from a folder
    ''' </summary>
    ''' <param name="i_FolderInfo"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteFolderContents(ByVal i_FolderInfo As DirectoryInfo)
        Dim l_FileInfo As FileInfo
        Dim l_DirectoryInfo As DirectoryInfo

        'Recurse through each directory, deleting everything
        For Each l_DirectoryInfo In i_FolderInfo.GetDirectories()
            DeleteFolderContents(l_DirectoryInfo)
            l_DirectoryInfo.Delete(True)
        Next

        'Now with just files, unset their readonly flag and delete them
        For Each l_FileInfo In i_FolderInfo.GetFiles()
            If (l_FileInfo.Attributes And FileAttributes.ReadOnly) <> 0 Then
                l_FileInfo.Attributes = l_FileInfo.Attributes Xor FileAttributes.ReadOnly
            End If
            l_FileInfo.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Deletes all contents within a root folder that can be identified,
    ''' except the folder itself.
    ''' </summary>
    ''' <param name="i_FolderName">Root folder name</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteFolderContents(ByVal i_FolderName As String)
        DeleteFolderContents(New DirectoryInfo(i_FolderName))
    End Sub

    ''' <summary>
    ''' Returns whether or not a Guid is one of the specified
    ''' Guid elements in an array of Guids.
    ''' </summary>
    ''' <param name="i_ID">Guid to be evaluated</param>
    ''' <param name="i_Guids">Array Guids</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsGuidInArray(ByVal i_ID As Guid, ByVal i_Guids As Guid()) As Boolean
        Dim i As Integer
        If i_Guids Is Nothing Then
            Return False
        End If
        For i = 0 To i_Guids.Length - 1
            If i_ID = i_Guids(i) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sorts the controls on a panel by the control.Tabindex values
    ''' </summary>
    ''' <param name="Controls">Collection of panel Controls</param>
    ''' <remarks></remarks>
    Public Shared Sub SortControlsByTabIndex(ByVal Controls As Control.ControlCollection)
        Dim DoAnotherPass As Boolean ' When no swaps are required
        Dim i As Integer

        Do
            DoAnotherPass = False
            For i = 0 To Controls.Count - 2
                If Controls.Item(i).TabIndex > Controls.Item(i + 1).TabIndex Then
                    Controls.SetChildIndex(Controls.Item(i + 1), i)
                    DoAnotherPass = True
                End If
            Next
        Loop Until Not DoAnotherPass
    End Sub

    ''' <summary>
    ''' Determines whether a control wants to be visible or not, also taking
    ''' into account whether or not it implements the "IControlWantsToBeVisible" interface
    ''' </summary>
    ''' <param name="i_Control">Control to be examined</param>
    ''' <returns>Whether or not the control wants to be visible.</returns>
    ''' <remarks></remarks>
    Public Shared Function WantsToBeVisible(ByVal i_Control As Control) As Boolean

        If TypeOf i_Control Is IControlWantsToBeVisible Then
            Dim lcontVisible As IControlWantsToBeVisible = CType(i_Control, IControlWantsToBeVisible)
            Return lcontVisible.WantsToBeVisible
        Else
            Return i_Control.Visible
        End If
    End Function

    ''' <summary>
    ''' Returns the total number of Visible Controls
    ''' </summary>
    ''' <returns>Number of Visible Control</returns>
    ''' <remarks></remarks>
    Public Shared Function GetNumVisibleControls(ByVal i_Control As Control) As Integer
        Dim lintVisibleControls As Integer = 0

        For Each lVCntrl As Control In i_Control.Controls
            If WantsToBeVisible(lVCntrl) Then
                lintVisibleControls += 1
            End If
        Next

        Return lintVisibleControls
    End Function

    ''' <summary>
    ''' Sets the sizes of all visible controls in a panel to fit within the panel
    ''' (Horizontal - they are the same width, Vertical - they are the same height)
    ''' </summary>
    ''' <param name="i_Control">The currently selected control</param>
    ''' <param name="i_Direction">The direction to set (Horizontal/Vertical only)</param>
    ''' <param name="i_DefaultSize">The default size to be set if the controls can
    ''' be expanded within the available area while retaining the sizes</param>
    ''' <remarks></remarks>
    Public Shared Sub SizeVisibleControlsToFit(ByVal i_Control As Control, ByVal i_Direction As Direction, ByVal i_DefaultSize As Integer)

        Dim lpnlVControl As Control
        Dim lintHeight As Integer
        Dim lintNumControls As Integer
        Dim lintWidth As Integer
        Dim lintSpaceLeft As Integer
        Dim lintSpaceWide As Integer

        lintNumControls = GetNumVisibleControls(i_Control)

        Select Case i_Direction
            Case Common.Direction.Horizontal

                'Get the width
                lintSpaceWide = lintNumControls * i_DefaultSize + ((lintNumControls - 1) * 8) ' 8 is width of separator
                If lintSpaceWide > i_Control.Width Then
                    lintWidth = Math.Max(0, CInt((i_Control.Width - ((lintNumControls - 1) * 8)) / lintNumControls))
                Else
                    lintWidth = i_DefaultSize
                End If

                'Width all horizontal controls
                For Each lpnlVControl In i_Control.Controls
                    If WantsToBeVisible(lpnlVControl) Then
                        lpnlVControl.Width = lintWidth
                    End If
                Next

            Case Common.Direction.Vertical

                'Get the height
                lintSpaceLeft = lintNumControls * i_DefaultSize + ((lintNumControls - 1) * 8)
                If lintSpaceLeft > i_Control.Height Then
                    lintHeight = Math.Max(0, CInt((i_Control.Height - ((lintNumControls - 1) * 8)) / lintNumControls))
                Else
                    lintHeight = i_DefaultSize
                End If

                'Height all vertical controls
                For Each lpnlVControl In i_Control.Controls
                    If WantsToBeVisible(lpnlVControl) Then
                        lpnlVControl.Height = lintHeight
                    End If
                Next

            Case Else
                Throw New ApplicationException(Base.UserMessages.CreateUserMessage(Base.BaseUserMessages.P915))
        End Select

    End Sub

    ''' <summary>
    ''' Positions visible controls based on their tab order, as specified by Controls.TabIndex.
    ''' </summary>
    ''' <param name="i_Panel">Panel containing the visible controls</param>
    ''' <param name="i_Alignment">Where the controls are to be aligned to</param>
    ''' <param name="i_Direction">Directions the controls are to be lined up</param>
    ''' <remarks></remarks>
    Public Shared Sub PositionVisibleControlsByTabIndex(ByVal i_Panel As Control, ByVal i_Alignment As ContentAlignment, ByVal i_Direction As Common.Direction)

        Dim lintWidthTotal As Integer
        Dim lintHeightTotal As Integer
        Dim lpnlVControl As Control
        Dim lblnFirst As Boolean

        'Sort the controls by tab index
        SortControlsByTabIndex(i_Panel.Controls)

        Select Case i_Direction
            Case Common.Direction.Horizontal
                Select Case i_Alignment
                    Case ContentAlignment.TopLeft
                        lintWidthTotal = 0
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = 0
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case ContentAlignment.TopCenter

                        lintWidthTotal = 0
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintWidthTotal += 8 ' 8 is width of separator
                                End If

                                lintWidthTotal += lpnlVControl.Width
                            End If
                        Next

                        lintWidthTotal = Math.Max(((i_Panel.ClientSize.Width - lintWidthTotal) \ 2), 0)
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = 0
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case ContentAlignment.TopRight

                        lintWidthTotal = i_Panel.ClientSize.Width
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintWidthTotal -= 8 ' 8 is width of separator
                                End If
                                lintWidthTotal -= lpnlVControl.Width
                            End If
                        Next

                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = 0
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case ContentAlignment.BottomLeft
                        lintWidthTotal = 0
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = i_Panel.Height - lpnlVControl.Height
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case ContentAlignment.BottomCenter

                        lintWidthTotal = 0
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintWidthTotal += 8 ' 8 is width of separator
                                End If

                                lintWidthTotal += lpnlVControl.Width
                            End If
                        Next

                        lintWidthTotal = Math.Max(((i_Panel.ClientSize.Width - lintWidthTotal) \ 2), 0)
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = i_Panel.Height - lpnlVControl.Height
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case ContentAlignment.BottomRight

                        lintWidthTotal = i_Panel.ClientSize.Width
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintWidthTotal -= 8 ' 8 is width of separator
                                End If
                                lintWidthTotal -= lpnlVControl.Width
                            End If
                        Next

                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = lintWidthTotal
                                lpnlVControl.Top = i_Panel.ClientSize.Height - lpnlVControl.Height
                                lintWidthTotal += lpnlVControl.Width + 8 ' 8 is width of separator
                            End If
                        Next

                    Case Else
                        Throw New ApplicationException(Base.UserMessages.CreateUserMessage(Base.BaseUserMessages.P915))
                End Select

            Case Common.Direction.Vertical
                Select Case i_Alignment
                    Case ContentAlignment.TopLeft
                        lintHeightTotal = 0
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = 0
                                lpnlVControl.Top = lintHeightTotal
                                lintHeightTotal += lpnlVControl.Height + 8 ' 8 is height of separator
                            End If
                        Next

                    Case ContentAlignment.TopRight
                        lintHeightTotal = 0
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = i_Panel.ClientSize.Width - lpnlVControl.Width
                                lpnlVControl.Top = lintHeightTotal
                                lintHeightTotal += lpnlVControl.Height + 8 ' 8 is height of separator
                            End If
                        Next

                    Case ContentAlignment.BottomLeft

                        lintHeightTotal = i_Panel.ClientSize.Height
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintHeightTotal -= 8 ' 8 is height of separator
                                End If
                                lintHeightTotal -= lpnlVControl.Height
                            End If
                        Next

                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = 0
                                lpnlVControl.Top = lintHeightTotal
                                lintHeightTotal += lpnlVControl.Height + 8 ' 8 is height of separator
                            End If
                        Next

                    Case ContentAlignment.BottomRight

                        lintHeightTotal = i_Panel.ClientSize.Height
                        lblnFirst = True ' we don't want the first control to have a separator
                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                If lblnFirst Then
                                    lblnFirst = False
                                Else
                                    lintHeightTotal -= 8 ' 8 is height of separator
                                End If
                                lintHeightTotal -= lpnlVControl.Height
                            End If
                        Next

                        For Each lpnlVControl In i_Panel.Controls
                            If WantsToBeVisible(lpnlVControl) Then
                                lpnlVControl.Left = i_Panel.ClientSize.Width - lpnlVControl.Width
                                lpnlVControl.Top = lintHeightTotal
                                lintHeightTotal += lpnlVControl.Height + 8 ' 8 is height of separator
                            End If
                        Next

                    Case Else
                        Throw New ApplicationException(Base.UserMessages.CreateUserMessage(Base.BaseUserMessages.P915))
                End Select

            Case Else
                Throw New ApplicationException(Base.UserMessages.CreateUserMessage(Base.BaseUserMessages.P915))

        End Select
    End Sub

    ''' <summary>
    ''' Calculate the total width of the visible controls in a panel
    ''' </summary>
    ''' <param name="i_Control">Panel control containing the visible controls</param>
    ''' <returns>The total width of the visible controls in the panel</returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateWidthOfContents(ByVal i_Control As Control) As Integer
        Dim l_Rectangle As Rectangle
        If CalculateEnclosingRectangle(i_Control.Controls, l_Rectangle) Then
            Return l_Rectangle.Width
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Calculate the total height of the visible controls in a panel
    ''' </summary>
    ''' <param name="i_Control">Panel control containing the visible controls</param>
    ''' <returns>The total height of the visible controls in the panel</returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateHeightOfContents(ByVal i_Control As Control) As Integer
        Dim l_Rectangle As Rectangle
        If CalculateEnclosingRectangle(i_Control.Controls, l_Rectangle) Then
            Return l_Rectangle.Height
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns the enclosing rectangle of all the visible controls
    ''' </summary>
    ''' <param name="Controls">Collection of controls to evaluate</param>
    ''' <param name="EnclosingRectangle">The entire space occupied by the visible controls</param>
    ''' <returns>True if at least one control was visible.</returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateEnclosingRectangle(ByVal Controls As Control.ControlCollection, ByRef EnclosingRectangle As Rectangle) As Boolean

        Dim lblnFirst As Boolean = True
        Dim lintLeft As Integer = 0
        Dim lintRight As Integer = 0
        Dim lintTop As Integer = 0
        Dim lintBottom As Integer = 0

        For Each lVisiblePanel As Control In Controls

            If lVisiblePanel.Visible Then
                If lblnFirst Then
                    lintLeft = lVisiblePanel.Left
                    lintRight = lVisiblePanel.Left + lVisiblePanel.Width
                    lintTop = lVisiblePanel.Top
                    lintBottom = lVisiblePanel.Top + lVisiblePanel.Height
                    lblnFirst = False
                Else
                    lintLeft = Math.Min(lintLeft, lVisiblePanel.Left)
                    lintRight = Math.Max(lintRight, lVisiblePanel.Left + lVisiblePanel.Width)
                    lintTop = Math.Min(lintTop, lVisiblePanel.Top)
                    lintBottom = Math.Max(lintBottom, lVisiblePanel.Top + lVisiblePanel.Height)
                End If
            End If

        Next

        EnclosingRectangle.X = lintLeft
        EnclosingRectangle.Y = lintTop
        EnclosingRectangle.Width = lintRight - lintLeft
        EnclosingRectangle.Height = lintBottom - lintTop

        Return Not lblnFirst
    End Function

    ''' <summary>
    ''' Set up a communications channel to IsolatedStorage.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub InitializeRemotingChannel(ByVal i_PortNumber As Integer, ByVal i_PortName As String)

        Dim local_Properties As IDictionary = New Hashtable()
        local_Properties("port") = i_PortNumber
        local_Properties("name") = i_PortName
        local_Properties("machineName") = "localhost"
        local_Properties("bindTo") = Net.IPAddress.Loopback.ToString()
        local_Properties("typeFilterLevel") = Runtime.Serialization.Formatters.TypeFilterLevel.Low

        Dim l_ClientProvider As Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
        Dim l_ServerProvider As Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
        Dim l_TcpChannel As Runtime.Remoting.Channels.Tcp.TcpChannel

        Dim l_ComponentText As String
        Dim l_Message As String

        Do
            l_ClientProvider = New Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider()
            l_ServerProvider = New Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider()
            l_ServerProvider.TypeFilterLevel = _
              Runtime.Serialization.Formatters.TypeFilterLevel.Low

            Try
                l_TcpChannel = New Runtime.Remoting.Channels.Tcp.TcpChannel(local_Properties, _
                  l_ClientProvider, l_ServerProvider)
            Catch
                UserMessages.ParseUserMessage( _
                    UserMessages.CreateUserMessage(BaseUserMessages.E980), _
                    l_ComponentText, l_Message)
                If MsgBox(l_Message, MsgBoxStyle.RetryCancel, _
                        l_ComponentText) = MsgBoxResult.Cancel Then
                    Throw New ApplicationException( _
                        UserMessages.CreateUserMessage(BaseUserMessages.E980))
                End If

                'if retry, execution will proceed one more
                '  time through this Try block.
                Continue Do
            End Try

            'break out of loop if successful
            Exit Do
        Loop

        '  Make sure the channel has not already been registered
        '  with another, so that you don't get errors in the log.
        If Runtime.Remoting.Channels.ChannelServices. _
            GetChannel(l_TcpChannel.ChannelName) Is Nothing Then
            Runtime.Remoting.Channels.ChannelServices.RegisterChannel(l_TcpChannel, TypeOf l_TcpChannel Is Runtime.Remoting.Channels.ISecurableChannel)
        End If ' If ChannelServices...

        If Not Runtime.Remoting.Lifetime.LifetimeServices.LeaseTime = TimeSpan.Zero Then
            Runtime.Remoting.Lifetime.LifetimeServices.LeaseTime = TimeSpan.Zero
        End If

    End Sub

    Public Shared Function ConvertToCSV(ByVal i_Strings As List(Of String)) As String
        Dim i As Integer
        Dim l_Result As New StringBuilder
        For i = 0 To i_Strings.Count - 1
            If i <> 0 Then
                l_Result.Append(",")
            End If
            l_Result.Append(i_Strings.Item(i).Replace(",", ""))
        Next
        Return l_Result.ToString
    End Function

    Public Shared Function ConvertFromCSV(ByVal i_Value As String) As String()
        Dim l_Separators(0) As String
        l_Separators(0) = ","
        Return i_Value.Split(l_Separators, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Parses a comma delimited string into a list of strings.
    ''' </summary>
    ''' <param name="i_Value"></param>
    ''' <param name="i_Strings"></param>
    ''' <remarks></remarks>
    Public Shared Sub ConvertFromCSV(ByVal i_Value As String, ByVal i_Strings As List(Of String))
        i_Strings.Clear()
        i_Strings.AddRange(ConvertFromCSV(i_Value))
    End Sub

End Class
