' Gathers shared, stateless helpers: parsing checks, GUID, boolean and date conversions, directory
' and file-attribute helpers, readers that turn DBNull column values into defaults or empty
' nullables, and formatters that render values as SQL literal text. The formatters build on each
' other: the date formatters reuse DateIsSet and PrepareStringForDB, and PrepareGUIDsForDB calls
' PrepareGUIDForDB for each element in Null mode. Failures in directory creation and unknown GUID
' modes surface as ApplicationException with a UserMessages text. The logging helpers describe a
' caller from the stack and append that text to a Debug.log file.
Imports System.IO
Imports System.Threading

Public Class Common

#Region "GUID Functions"
  ''' <summary>
  ''' Returning Nothing from a Guid function yields the default Guid, which equals Guid.Empty, so
  ''' IsZeroGUID is True for this result.
  ''' </summary>
  Public Shared Function ZeroGUID() As Guid
    Return Nothing
  End Function

  Public Shared Function IsZeroGUID(ByVal i_Value As Guid) As Boolean
    Return (i_Value.Equals(Guid.Empty))
  End Function

#End Region

#Region "Is- Functions"

  ''' <summary>
  ''' Int32.TryParse accepts surrounding white space by default, so the Trim comparison is what
  ''' makes " 12" return False while "12" returns True; a Nothing input throws at Trim.
  ''' </summary>
  Public Shared Function IsInteger(ByVal i_Value As String) As Boolean
    If i_Value <> i_Value.Trim Then
      Return False
    End If

    Dim idummy As Integer
    Return (Int32.TryParse(i_Value, idummy))
  End Function

  Public Shared Function IsSingle(ByVal i_Value As String) As Boolean
    If i_Value <> i_Value.Trim Then
      Return False
    End If

    Dim dbldummy As Single
    Return (Single.TryParse(i_Value, dbldummy))
  End Function

  Public Shared Function IsDouble(ByVal i_Value As String) As Boolean
    If i_Value <> i_Value.Trim Then
      Return False
    End If

    Dim dblDummy As Double
    Return (Double.TryParse(i_Value, dblDummy))
  End Function

  ''' <summary>
  ''' The Guid constructor throws on null or malformed text, and any such exception is turned into
  ''' False, so braced, hyphenated or plain 32-hex-digit forms return True.
  ''' </summary>
  Public Shared Function IsGUID(ByVal i_Value As String) As Boolean
    Try
      Dim guidValue As New Guid(i_Value)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
#End Region

#Region "String To Type Converters"
  ''' <summary>
  ''' In VB a Nothing string also equals String.Empty, so both give the zero GUID; any other
  ''' malformed text lets the Guid constructor throw.
  ''' </summary>
  Public Shared Function StringToGUID(ByVal i_Value As String) As Guid
    If (i_Value = String.Empty) Then
      Return Common.ZeroGUID
    End If

    Return (New Guid(i_Value))
  End Function

#End Region

#Region "Type To String Converters"

  ''' <summary>
  ''' ToString() gives the 36-character hyphenated form in lowercase, so ToUpper is what makes the
  ''' display uppercase.
  ''' </summary>
  Public Shared Function GUIDToUnbracedString(ByVal i_Value As Guid) As String
    'Display GUIDs on the UI in un-braced uppercase
    Return (i_Value.ToString().ToUpper())
  End Function

  Public Shared Function GUIDToBracedString(ByVal i_Value As Guid) As String
    'The B format specifier tells us to produce a string of the form {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx},
    'where each x is an uppercase hex character (0-9, A-F). 
    Return (i_Value.ToString("B").ToUpper())
  End Function

#End Region

#Region "Boolean Converters"

  ''' <summary>
  ''' Each Boolean converter just chooses between two TextTranslation strings, so the output text
  ''' comes from those members and not from this code.
  ''' </summary>
  Public Shared Function BooleanToTrueFalse(ByVal Value As Boolean) As String
    Return (If(Value = True, TextTranslation.Boolean_True, TextTranslation.Boolean_False))
  End Function

  Public Shared Function BooleanToYesNo(ByVal Value As Boolean) As String
    Return (If(Value = True, TextTranslation.Boolean_Yes, TextTranslation.Boolean_No))
  End Function

  Public Shared Function BooleanToPassFail(ByVal Value As Boolean) As String
    Return (If(Value = True, TextTranslation.Boolean_Pass, TextTranslation.Boolean_Fail))
  End Function

#End Region

#Region "Date Functions"

  ''' <summary>
  ''' An uninitialised DateTime holds DateTime.MinValue, so only that exact value counts as unset;
  ''' the DBNullToDate readers return it for DBNull, which the Prepare date functions then write as
  ''' NULL.
  ''' </summary>
  Public Shared Function DateIsSet(ByVal i_Date As DateTime) As Boolean
    Dim dteEmpty As DateTime
    Return (i_Date <> dteEmpty)
  End Function

#End Region

#Region "File and Path Functions"

  ''' <summary>
  ''' Empty or Nothing paths are ignored, which lets callers pass Path.GetDirectoryName results for
  ''' bare file names; drive roots such as C:\ and existing folders are left alone.
  ''' </summary>
  Public Shared Sub RequirePath(ByVal PathName As String)
    If (PathName = String.Empty) Then
      Return
    End If

    Try
      If (PathName = Path.GetPathRoot(PathName)) OrElse (Directory.Exists(PathName)) Then
      Else
        MkDir(PathName)
      End If
    Catch ex As Exception
      ' Any failure, such as access denied or an invalid path, is rethrown with message E914, the
      ' path and the original exception as context.
      Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E914, PathName, ex))
    End Try
  End Sub

  ''' <summary>
  ''' "txt" becomes ".txt", ".txt" is unchanged, and an empty extension stays empty, so
  ''' AppendFileExtension("a", "") gives "a".
  ''' </summary>
  Public Shared Function EnsureFileExtensionStartsWithDot(ByVal i_FileExtension As String) As String
    If (i_FileExtension <> String.Empty) AndAlso (i_FileExtension.StartsWith(".") = False) Then
      i_FileExtension = "." + i_FileExtension
    End If

    Return (i_FileExtension)
  End Function

  ''' <summary>
  ''' Only one leading dot is removed, so "..x" becomes ".x".
  ''' </summary>
  Public Shared Function RemoveDotFromFileExtension(ByVal i_FileName As String) As String
    If (i_FileName.StartsWith(".")) Then
      Return (i_FileName.Substring(1))
    End If

    Return (i_FileName)
  End Function

  Public Shared Function AppendFileExtension(ByVal FileName As String, ByVal FileExtension As String) As String
    Return (FileName + Common.EnsureFileExtensionStartsWithDot(FileExtension))
  End Function

  Public Shared Function GetFileSize(ByVal FolderAndFileName As String) As Int64
    ' Opening for read throws if the file is missing; the Finally closes the stream even if
    ' reading Length fails.
    Dim fs As System.IO.FileStream = IO.File.Open(FolderAndFileName, FileMode.Open, FileAccess.Read)
    Try
      Return (fs.Length)
    Finally
      fs.Close()
    End Try
  End Function

  Public Shared Sub SetFileReadWrite(ByVal sFileName As String)
    'Turn read only attribute off
    'No need to remove archive flag, as it will happen automatically when the file is written
    If ((System.IO.File.GetAttributes(sFileName) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly) Then
      ' Attributes are read again and only the ReadOnly bit is cleared, so Hidden, Archive and the
      ' rest are kept.
      System.IO.File.SetAttributes(sFileName, System.IO.File.GetAttributes(sFileName) And Not System.IO.FileAttributes.ReadOnly)
    End If
  End Sub

  Public Shared Sub SetFileReadOnly(ByVal sFileName As String)
    'Turn read only attribute on
    If ((System.IO.File.GetAttributes(sFileName) And System.IO.FileAttributes.ReadOnly) = 0) Then
      ' The ReadOnly bit is added to the existing attributes, and nothing is written when it is
      ' already set.
      System.IO.File.SetAttributes(sFileName, System.IO.File.GetAttributes(sFileName) Or System.IO.FileAttributes.ReadOnly)
    End If
  End Sub

#End Region

#Region "DBNullTo..."

  ''' <summary>
  ''' The Date readers return DateTime.MinValue for DBNull, while the Nullable variants return an
  ''' empty nullable; a non-date value makes CType throw InvalidCastException.
  ''' </summary>
  Public Shared Function DBNullToDate(ByVal o As Object) As Date
    If (IsDBNull(o) = True) Then
      Return (Nothing)
    End If

    Return (CType(o, DateTime))
  End Function

  Public Shared Function DBNullToNullableDate(ByVal o As Object) As Date?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    Return (CType(o, Date))
  End Function

  Public Shared Function DBNullToDateTime(ByVal o As Object) As DateTime
    If (IsDBNull(o) = True) Then
      Return (Nothing)
    End If

    Return (CType(o, DateTime))
  End Function

  Public Shared Function DBNullToNullableDateTime(ByVal o As Object) As DateTime?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    Return (CType(o, Date))
  End Function

  ''' <summary>
  ''' CInt rounds halves to even, so a Double 2.5 gives 2 and 3.5 gives 4; text such as "12" is
  ''' parsed, and non-numeric text throws.
  ''' </summary>
  Public Shared Function DBNullToInteger(ByVal o As Object) As Integer
    If (IsDBNull(o) = True) Then
      Return 0
    End If

    Return (CInt(o))
  End Function

  Public Shared Function DBNullToNullableInteger(ByVal o As Object) As Integer?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    Return (CInt(o))
  End Function

  Public Shared Function DBNullToNumber(ByVal o As Object) As Double
    If (IsDBNull(o) = True) Then
      Return 0
    End If

    Return (CDbl(o))
  End Function

  Public Shared Function DBNullToNullableNumber(ByVal o As Object) As Double?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    Return (CDbl(o))
  End Function

  ''' <summary>
  ''' IsDBNull is False for Nothing, so a Nothing argument reaches CStr and returns Nothing, not
  ''' String.Empty.
  ''' </summary>
  Public Shared Function DBNullToString(ByVal o As Object) As String
    If (IsDBNull(o) = True) Then
      Return (String.Empty)
    End If

    Return (CStr(o))
  End Function

  Public Shared Function DBNullToSingle(ByVal o As Object) As Single
    If (IsDBNull(o) = True) Then
      Return (0)
    End If

    Return (CSng(o))
  End Function

  Public Shared Function DBNullToNullableSingle(ByVal o As Object) As Single?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    Return (CSng(o))
  End Function

  ''' <summary>
  ''' Any nonzero integer counts as True, so 5 gives True; a stored Boolean True converts to -1 and
  ''' also gives True.
  ''' </summary>
  Public Shared Function DBNullToBoolean(ByVal o As Object) As Boolean
    If (IsDBNull(o) = True) Then
      Return (False)
    End If

    If (CType(o, Integer) = 0) Then
      Return (False)
    Else
      Return (True)
    End If
  End Function

  Public Shared Function DBNullToNullableBoolean(ByVal o As Object) As Boolean?
    If (IsDBNull(o) = True) Then
      Return Nothing
    End If

    If (CType(o, Integer) = 0) Then
      Return (False)
    Else
      Return (True)
    End If
  End Function

  Public Shared Function DBNullToGUID(ByVal o As Object) As Guid
    Dim nullValue As Guid

    If (IsDBNull(o) = True) Then
      Return (nullValue)
    End If

    Return (CType(o, Guid))
  End Function

  ''' <summary>
  ''' The return type is a plain Guid, so DBNull maps to the zero GUID exactly as DBNullToGUID does.
  ''' </summary>
  Public Shared Function DBNullToNullableGUID(ByVal o As Object) As Guid
    Dim nullValue As Guid

    If (IsDBNull(o) = True) Then
      Return (nullValue)
    End If

    Return (CType(o, Guid))
  End Function

#End Region

#Region "Prepare... for DB"

  ''' <summary>
  ''' Empty or Nothing text becomes the unquoted literal NULL; otherwise each quote is doubled, so
  ''' O'Brien becomes 'O''Brien'.
  ''' </summary>
  Public Shared Function PrepareStringForDB(ByVal i_String As String) As String
    If (i_String = String.Empty) Then
      Return ("NULL")
    End If

    i_String = i_String.Replace("'", "''")

    Return ("'" + i_String + "'")
  End Function

  ''' <summary>
  ''' iNullValue is a sentinel: with iNullValue = -1, an input of -1 gives NULL and 5 gives "5".
  ''' </summary>
  Public Shared Function PrepareIntegerForDB(ByVal i As Integer, ByVal iNullValue As Integer) As String
    If (IsNothing(i) = True) Then
      Return ("NULL")
    End If

    If (i = iNullValue) Then
      Return ("NULL")
    End If

    Return (i.ToString())
  End Function

  ''' <summary>
  ''' With invariant culture 1.5 always gives "1.5", even where the process culture would write
  ''' "1,5".
  ''' </summary>
  Public Shared Function PrepareSingleForDB(ByVal i As Single) As String
    If (IsNothing(i) = True) Then
      Return ("NULL")
    End If

    ' SQL takes a point as the decimal separator, whatever the process culture.
    Return (i.ToString(Globalization.CultureInfo.InvariantCulture))
  End Function

  Public Shared Function PrepareIntegerForDB(ByVal i As Integer) As String
    If (IsNothing(i) = True) Then
      Return ("NULL")
    End If

    Return (i.ToString())
  End Function

  Public Shared Function PrepareLongForDB(ByVal l As Long) As String
    If (IsNothing(l) = True) Then
      Return ("NULL")
    End If

    Return (l.ToString())
  End Function

  ''' <summary>
  ''' True is written as 1 and False as 0, never as NULL.
  ''' </summary>
  Public Shared Function PrepareBooleanForDB(ByVal i_Value As Boolean) As String
    If (i_Value) Then
      Return ("1")
    End If

    Return ("0")
  End Function

  ''' <summary>
  ''' Null mode writes the zero GUID as NULL, Zero mode writes it quoted like any other value, and
  ''' None or any undefined value makes PrepareGUIDForDB throw P918.
  ''' </summary>
  Public Enum enmPrepareGUIDForDB
    None = 0
    Null = 1
    Zero = 2
  End Enum

  Public Shared Function PrepareGUIDForDB(ByVal i_Value As Guid, ByVal i_PrepareGUIDForDB As enmPrepareGUIDForDB) As String
    Select Case i_PrepareGUIDForDB
      Case enmPrepareGUIDForDB.Null
        If (IsNothing(i_Value) = True) Then
          Return ("NULL")
        End If

        If (IsZeroGUID(i_Value) = True) Then
          Return ("NULL")
        End If

      ' Zero mode has no checks, so control falls through to the quoted output below.
      Case enmPrepareGUIDForDB.Zero

      Case Else
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "PrepareGUIDForDB", ""))
    End Select

    ' ToString() gives the lowercase hyphenated form, wrapped in single quotes.
    Return ("'" + i_Value.ToString() + "'")
  End Function

  ''' <summary>
  ''' The result is parenthesised and comma-separated: two GUIDs, the second zero, give ('…',NULL),
  ''' and a Nothing or empty array gives (NULL) so the list is never empty.
  ''' </summary>
  Public Shared Function PrepareGUIDsForDB(ByVal Value() As Guid) As String
    Dim sbValues As New System.Text.StringBuilder()

    sbValues.Append("(")
    If (Value Is Nothing) OrElse (Value.Length = 0) Then
      sbValues.Append("NULL")
    Else
      For index As Integer = 0 To Value.Length - 1
        If (index <> 0) Then
          sbValues.Append(",")
        End If
        sbValues.Append(PrepareGUIDForDB(Value(index), enmPrepareGUIDForDB.Null))
      Next
    End If

    sbValues.Append(")")

    Return sbValues.ToString()
  End Function

  ''' <summary>
  ''' An unset date becomes NULL through PrepareStringForDB's empty-string rule; any other date is
  ''' written as quoted yyyy-MM-dd with the time dropped.
  ''' </summary>
  Public Shared Function PrepareDateForDB(ByVal i_dteDate As Date) As String
    Dim str As String
    If (DateIsSet(i_dteDate) = False) Then
      str = String.Empty
    Else
      str = i_dteDate.ToString("yyyy-MM-dd")
    End If

    Return (PrepareStringForDB(str))
  End Function

  ''' <summary>
  ''' HH is the 24-hour clock and milliseconds are dropped, so two values within the same second
  ''' produce the same literal.
  ''' </summary>
  Public Shared Function PrepareDateTimeForDB(ByVal i_dteDateTime As DateTime) As String
    'Standard SQL Server format is yyyy-mm-dd hh:mm:ss
    Dim str As String
    If (DateIsSet(i_dteDateTime) = False) Then
      str = String.Empty
    Else
      str = i_dteDateTime.ToString("yyyy-MM-dd HH:mm:ss")
    End If

    Return (Common.PrepareStringForDB(str))
  End Function

#End Region

#Region "Logging"

  Public Shared Sub WriteStringToDebugLogFile(ByVal i_Value As String)
    ' Appends to Debug.log at the root of the system drive, or in the temp folder where there is
    ' no system folder. The caller needs write access there.
    Dim l_Folder As String = Environment.SystemDirectory
    If l_Folder = String.Empty Then
      l_Folder = System.IO.Path.GetTempPath()
    Else
      ' GetPathRoot reduces the system folder to its drive root, so a system folder on drive C:
      ' puts the log at C:\Debug.log.
      l_Folder = System.IO.Path.GetPathRoot(l_Folder)
    End If
    Dim str As String = System.IO.Path.Combine(l_Folder, "Debug.log")
    ' True opens the file for appending, creating it if needed; each call writes one line stamped
    ' with Now in the current culture's format, and write errors reach the caller.
    Dim sw As New StreamWriter(str, True)
    sw.WriteLine(Now.ToString & ": " & i_Value)
    sw.Flush()
    sw.Close()
    sw.Dispose()
  End Sub

  ''' <summary>
  ''' Frame 2 skips this method and its direct caller, so the frame describes whoever called that
  ''' caller; the text is only written when i_WriteToDebugLogFile is True.
  ''' </summary>
  Public Shared Sub PrintCurrentMethodBaseMethod(ByVal i_OptionalModuleName As String, ByVal i_Message As String, ByVal i_WriteToDebugLogFile As Boolean)
    'Use for quick-and-dirty debug logging
    Dim stkFrame As New System.Diagnostics.StackFrame(2, True)

    Dim sbString As New System.Text.StringBuilder

    ' A given module name replaces the file name; without debug symbols GetFileName returns
    ' Nothing, which VB compares equal to String.Empty, so the File part is omitted.
    If (i_OptionalModuleName <> String.Empty) Then
      sbString.Append("Module=""" + i_OptionalModuleName + """; ")
    ElseIf (stkFrame.GetFileName() <> String.Empty) Then
      sbString.Append("File=""" + stkFrame.GetFileName() + """; ")
    End If

    If (stkFrame.GetFileLineNumber() <> 0) Then
      sbString.Append("Line=" + stkFrame.GetFileLineNumber().ToString() + "; ")
    End If

    sbString.Append("Method=" + stkFrame.GetMethod.Name + "; ")

    If (i_Message <> String.Empty) Then
      sbString.Append("Message=""" + i_Message + """; ")
    End If

    ' Output looks like File="a.vb"; Line=10; Method=Run; ThreadID=7; with each part ending in a
    ' semicolon.
    sbString.Append("ThreadID=" & Thread.CurrentThread.ManagedThreadId & "; ")

    If (i_WriteToDebugLogFile) Then
      WriteStringToDebugLogFile(sbString.ToString())
    End If
  End Sub

  Public Shared Sub PCM(Optional ByVal i_Message As String = "")
    'Logs the caller's file, line and method, two frames up from PrintCurrentMethodBaseMethod
    PrintCurrentMethodBaseMethod(String.Empty, i_Message, True)
  End Sub

#End Region

#Region "Win32"

  Public Shared Function GetLastErrorMessage() As String
    ' The parameterless Win32Exception takes the calling thread's last Win32 error, so this must
    ' run right after the failing call, before another call overwrites that error.
    Dim sMessage As String = UserMessages.TidyErrorMessage(New System.ComponentModel.Win32Exception().Message)

    Return (sMessage)
  End Function


#End Region

End Class
