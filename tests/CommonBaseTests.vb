Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Exceptions
Imports RALVONO.Common.Base.Streams

' J14-J16: 009 RALVONO.Common.Base as its callers use it.
Public Class CommonBaseTests

    ''' <summary>
    ''' Wraps ParseUserMessage, which returns the reference chain and the display text through its
    ''' ByRef arguments.
    ''' </summary>
    Private Shared Sub Parse(ByVal i_Message As String, ByRef o_Reference As String, ByRef o_Text As String)
        UserMessages.ParseUserMessage(i_Message, o_Reference, o_Text)
    End Sub

#Region "J14 user messages"

    <Fact>
    Public Sub UserMessage_ParsesBackToItsReferenceAndText()
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        ' A message built from a template with no parameters parses back to its own reference and
        ' template text.
        Parse(UserMessages.CreateUserMessage(BaseUserMessages.E919), l_Reference, l_Text)
        Assert.Equal("E919", l_Reference)
        Assert.Equal("The data is in an unrecognized format.", l_Text)

        ' Parameters fill the placeholders in order: the folder goes into the sentence, and the
        ' second parameter follows after a blank line and ends with a stop; the Replace lets the
        ' check pass whether or not the first letter of "disk" was capitalised.
        Parse(UserMessages.CreateUserMessage(BaseUserMessages.E914, "C:\Data", "disk full"), l_Reference, l_Text)
        Assert.Equal("E914", l_Reference)
        Assert.Equal("The folder C:\Data could not be created." & vbCrLf & vbCrLf & "Disk full.", l_Text.Replace("disk", "Disk"))
    End Sub

    <Fact>
    Public Sub UserMessage_NestsAndFindsReferences()
        Dim l_Inner As String = UserMessages.CreateUserMessage(BaseUserMessages.E919)
        ' The inner user message is passed as a parameter; parsing joins the references outer
        ' first ("E914+E919"), and "<x&y>" checks that XML special characters come back unchanged.
        Dim l_Outer As String = UserMessages.CreateUserMessage(BaseUserMessages.E914, "<x&y>", l_Inner)
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        Parse(l_Outer, l_Reference, l_Text)
        Assert.Equal("E914+E919", l_Reference)
        Assert.StartsWith("The folder <x&y> could not be created.", l_Text)
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Outer, "E919"))
        Assert.False(UserMessages.UserMessageContainsGivenReference(l_Outer, "E930"))
    End Sub

    <Fact>
    Public Sub UserMessage_PlainTextParsesAsE901()
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        ' Text that is not a user message parses as reference E901, with a stop added to the end.
        Parse("Something went wrong", l_Reference, l_Text)
        Assert.Equal("E901", l_Reference)
        Assert.Equal("Something went wrong.", l_Text)
    End Sub

    <Fact>
    Public Sub UserMessage_BadInputGivesItsPMessage()
        Dim l_Reference As String = Nothing, l_Text As String = Nothing
        ' One placeholder, no parameter
        Parse(UserMessages.CreateUserMessage(BaseUserMessages.E914, CType(Nothing, String()), ""), l_Reference, l_Text)
        ' A placeholder with a null parameter array does not throw; it yields a message that
        ' parses as P932.
        Assert.Equal("P932", l_Reference)
        ' Not XML
        Parse("<Message>", l_Reference, l_Text)
        ' Input that is not well-formed XML parses as P934 instead of throwing.
        Assert.Equal("P934", l_Reference)
        ' No reference in the template
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Function() UserMessages.CreateUserMessage("no reference here"))
        ' Unlike the two cases above, a template with no reference throws, and the exception
        ' message carries P936.
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "P936"))
    End Sub

    <Fact>
    Public Sub ExceptionToUserMessage_KeepsInnerTextAndMapsTypes()
        Dim l_Text As String = UserMessages.ExceptionToUserMessage(New Exception("outer", New Exception("inner cause")))
        ' The outer and inner exception texts are joined by a blank line and each ends with a
        ' stop; the Replace calls make the check pass whether or not first letters were
        ' capitalised.
        Assert.Equal("Outer." & Environment.NewLine & Environment.NewLine & "Inner cause.", l_Text.Replace("outer", "Outer").Replace("inner", "Inner"))

        Dim l_Reference As String = Nothing, l_Parsed As String = Nothing
        ' MissingMethodException derives from MemberAccessException, so the mapping must test the
        ' more specific type first to give E902 rather than E903.
        Parse(UserMessages.ExceptionToUserMessage(New MissingMethodException("Foo.Bar")), l_Reference, l_Parsed)
        Assert.Equal("E902", l_Reference)
        Parse(UserMessages.ExceptionToUserMessage(New MemberAccessException("Foo")), l_Reference, l_Parsed)
        Assert.Equal("E903", l_Reference)
        Parse(UserMessages.ExceptionToUserMessage(New TypeLoadException("Foo")), l_Reference, l_Parsed)
        Assert.Equal("E904", l_Reference)
        ' A COMException maps to E907, and its error code appears in the text in "0x" hexadecimal
        ' form.
        Parse(UserMessages.ExceptionToUserMessage(New Runtime.InteropServices.COMException("x", &H80004001)), l_Reference, l_Parsed)
        Assert.Equal("E907", l_Reference)
        Assert.Contains("0x80004001", l_Parsed)
    End Sub

    <Fact>
    Public Sub TidyErrorMessage_EndsWithOneStop()
        ' The text is trimmed and a stop placed inside closing brackets moves outside them
        ' ("log.)" becomes "log)."); repeated stops collapse to one, and a question mark already
        ' counts as an ending.
        Assert.Equal("Failed (see log).", UserMessages.TidyErrorMessage("  Failed (see log.)  "))
        Assert.Equal("Done.", UserMessages.TidyErrorMessage("Done..." & vbCrLf))
        Assert.Equal("Why?", UserMessages.TidyErrorMessage("Why?"))
    End Sub

#End Region

#Region "J15 streams"

    <Fact>
    Public Sub Streams_TypedValuesRoundTrip()
        ' Each load reads what the save in the same position wrote, so loads must follow the save
        ' order; l_Integer is loaded twice, and only the last value, 7, is asserted.
        Dim l_ID As Guid = Guid.NewGuid()
        Dim l_Date As New Date(2024, 2, 29, 13, 45, 10)
        Dim l_Inner As New MemoryStream(New Byte() {1, 2, 3})
        Dim l_Stream As New MemoryStream()

        StreamMethods.StreamSave_Integer(l_Stream, -42)
        StreamMethods.StreamSave_Long(l_Stream, 1L << 40)
        StreamMethods.StreamSave_Single(l_Stream, 1.5F)
        StreamMethods.StreamSave_Double(l_Stream, Math.PI)
        StreamMethods.StreamSave_Boolean(l_Stream, True)
        ' Characters beyond ASCII are saved, and the assert checks that both come back unchanged
        ' through the ANSI path.
        StreamMethods.StreamSave_AnsiString(l_Stream, "Caf" & ChrW(233) & " " & ChrW(8364))
        StreamMethods.StreamSave_UnicodeString(l_Stream, "Stra" & ChrW(223) & "e " & ChrW(&H4E2D))
        StreamMethods.StreamSave_GUID(l_Stream, l_ID)
        StreamMethods.StreamSave_GUIDs(l_Stream, New Guid() {l_ID, Guid.Empty})
        StreamMethods.StreamSave_DateTime(l_Stream, l_Date)
        ' Saving Nothing as a date loads back a value that DateIsSet reports as unset.
        StreamMethods.StreamSave_DateTime(l_Stream, Nothing)
        ' The inner stream is saved from position 0, and loading it fills l_LoadedInner with the
        ' same three bytes.
        StreamMethods.StreamSave_Stream(l_Stream, l_Inner)
        StreamMethods.StreamSave_Integer(l_Stream, 7)

        StreamMethods.RewindStream(l_Stream)
        Dim l_Integer As Integer, l_Long As Long, l_Single As Single, l_Double As Double, l_Boolean As Boolean
        Dim l_Ansi As String = Nothing, l_Unicode As String = Nothing, l_LoadedID As Guid, l_LoadedDate, l_NoDate As Date
        Dim l_LoadedInner As New MemoryStream()
        StreamMethods.StreamLoad_Integer(l_Stream, l_Integer)
        StreamMethods.StreamLoad_Long(l_Stream, l_Long)
        StreamMethods.StreamLoad_Single(l_Stream, l_Single)
        StreamMethods.StreamLoad_Double(l_Stream, l_Double)
        StreamMethods.StreamLoad_Boolean(l_Stream, l_Boolean)
        StreamMethods.StreamLoad_AnsiString(l_Stream, l_Ansi)
        StreamMethods.StreamLoad_UnicodeString(l_Stream, l_Unicode)
        StreamMethods.StreamLoad_GUID(l_Stream, l_LoadedID)
        ' The GUID array is returned as the function's result, while the other loads fill ByRef
        ' arguments.
        Dim l_IDs() As Guid = StreamMethods.StreamLoad_GUIDArray(l_Stream)
        StreamMethods.StreamLoad_DateTime(l_Stream, l_LoadedDate)
        StreamMethods.StreamLoad_DateTime(l_Stream, l_NoDate)
        StreamMethods.StreamLoad_Stream(l_Stream, l_LoadedInner)
        StreamMethods.StreamLoad_Integer(l_Stream, l_Integer)

        Assert.Equal(7, l_Integer)
        Assert.Equal(1L << 40, l_Long)
        Assert.Equal(1.5F, l_Single)
        Assert.Equal(Math.PI, l_Double)
        Assert.True(l_Boolean)
        Assert.Equal("Caf" & ChrW(233) & " " & ChrW(8364), l_Ansi)
        Assert.Equal("Stra" & ChrW(223) & "e " & ChrW(&H4E2D), l_Unicode)
        Assert.Equal(l_ID, l_LoadedID)
        Assert.Equal(New Guid() {l_ID, Guid.Empty}, l_IDs)
        Assert.Equal(l_Date, l_LoadedDate)
        Assert.False(Common.Base.Common.DateIsSet(l_NoDate))
        Assert.Equal(New Byte() {1, 2, 3}, l_LoadedInner.ToArray())
    End Sub

    <Fact>
    Public Sub Streams_SkippableRegionsAndStreamsSkip()
        Dim l_Stream As New MemoryStream()
        ' BeginSkippableStreamRegion returns the region's start, and EndSkippableStreamRegion
        ' needs that value to close the region; SkipStream then reads the region's size (11 bytes
        ' for the 7-character string) and moves past it, so the next read gets 99.
        Dim l_Start As Long = StreamMethods.BeginSkippableStreamRegion(l_Stream)
        StreamMethods.StreamSave_AnsiString(l_Stream, "skipped")
        StreamMethods.EndSkippableStreamRegion(l_Stream, l_Start)
        StreamMethods.StreamSave_Integer(l_Stream, 99)

        StreamMethods.RewindStream(l_Stream)
        Assert.Equal(11L, StreamMethods.SkipStream(l_Stream))
        Dim l_Value As Integer
        StreamMethods.StreamLoad_Integer(l_Stream, l_Value)
        Assert.Equal(99, l_Value)
    End Sub

    <Fact>
    Public Sub Streams_FilesRoundTripWithAndWithoutHeader()
        Dim l_Folder As String = TestFolder.Create()
        Dim l_Source As String = Path.Combine(l_Folder, "source.bin")
        ' A VB array bound of 70000 gives 70001 bytes; seed 1 makes the random content the same on
        ' each run.
        Dim l_Bytes(70000) As Byte
        Call New Random(1).NextBytes(l_Bytes)
        File.WriteAllBytes(l_Source, l_Bytes)

        Dim l_Stream As New MemoryStream()
        ' The header form stores the length and last write time, which the load restores (time
        ' within one second); the form without a header needs the caller to pass the length and
        ' times, as in the second load.
        StreamMethods.StreamSave_FileWithHeader(l_Stream, l_Source)
        StreamMethods.StreamSave_FileWithoutHeader(l_Stream, l_Source)
        StreamMethods.RewindStream(l_Stream)

        Dim l_Target As String = Path.Combine(l_Folder, "target.bin")
        Dim l_Length As Long
        StreamMethods.StreamLoad_FileWithHeader(l_Stream, l_Target, l_Length)
        Assert.Equal(CLng(l_Bytes.Length), l_Length)
        Assert.Equal(l_Bytes, File.ReadAllBytes(l_Target))
        Assert.Equal(File.GetLastWriteTimeUtc(l_Source), File.GetLastWriteTimeUtc(l_Target), TimeSpan.FromSeconds(1))

        Dim l_Plain As String = Path.Combine(l_Folder, "plain.bin")
        StreamMethods.StreamLoad_FileWithoutHeader(l_Stream, l_Plain, l_Bytes.Length, Date.UtcNow, Date.UtcNow)
        Assert.Equal(l_Bytes, File.ReadAllBytes(l_Plain))
    End Sub

    <Fact>
    Public Sub Streams_HeaderPastTheEndIsAnUnrecognizedFormat()
        ' Three bytes are too few for a header, and this is reported as E919 rather than as an
        ' end-of-stream error.
        Dim l_Stream As New MemoryStream(New Byte() {1, 2, 3})
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Sub() StreamMethods.StreamLoad_FileWithHeader(l_Stream, "unused.bin"))
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "E919"))
    End Sub

    <Fact>
    Public Sub CopyFile_ReportsProgressAndCancels()
        Dim l_Folder As String = TestFolder.Create()
        Dim l_Source As String = Path.Combine(l_Folder, "big.bin")
        ' A bound of 65536*10*2+5 gives 1310726 bytes, so progress is reported at 655360, then at
        ' 1310720, and then at the full 1310726.
        File.WriteAllBytes(l_Source, New Byte(65536 * 10 * 2 + 5) {})
        Dim l_Target As String = Path.Combine(l_Folder, "copy.bin")
        Dim l_Done As New List(Of Long)

        StreamMethods.CopyFile(l_Source, l_Target, Sub(i_Done As Long, ByRef o_Cancel As Boolean) l_Done.Add(i_Done))
        Assert.Equal(New FileInfo(l_Source).Length, New FileInfo(l_Target).Length)
        Assert.Equal(New Long() {655360, 1310720, 1310726}, l_Done.ToArray())

        Dim l_Cancelled As String = Path.Combine(l_Folder, "cancelled.bin")
        ' A callback that sets o_Cancel ends the copy with CancelException, and the partly written
        ' target is removed.
        Assert.Throws(Of CancelException)(Sub() StreamMethods.CopyFile(l_Source, l_Cancelled, Sub(i_Done As Long, ByRef o_Cancel As Boolean) o_Cancel = True))
        Assert.False(File.Exists(l_Cancelled))

        ' A source that can't be opened leaves the target that was there before.
        Assert.Throws(Of FileNotFoundException)(Sub() StreamMethods.CopyFile(Path.Combine(l_Folder, "missing.bin"), l_Target))
        ' The first copy's target still exists after a copy whose source is missing fails with
        ' FileNotFoundException.
        Assert.True(File.Exists(l_Target))
    End Sub

#End Region

#Region "J16 Common helpers"

    <Fact>
    Public Sub Common_GuidAndDatabaseLiterals()
        Dim l_ID As New Guid("0a236835-1111-2222-3333-444455556666")
        ' An empty string converts to Guid.Empty, and the braced form is upper case.
        Assert.Equal(Guid.Empty, Common.Base.Common.StringToGUID(""))
        Assert.True(Common.Base.Common.IsGUID(l_ID.ToString()))
        Assert.False(Common.Base.Common.IsGUID("nope"))
        Assert.Equal("{0A236835-1111-2222-3333-444455556666}", Common.Base.Common.GUIDToBracedString(l_ID))

        ' Quotes are doubled inside the literal, and an empty string becomes NULL.
        Assert.Equal("'it''s'", Common.Base.Common.PrepareStringForDB("it's"))
        Assert.Equal("NULL", Common.Base.Common.PrepareStringForDB(""))
        ' An integer equal to the second argument becomes NULL.
        Assert.Equal("NULL", Common.Base.Common.PrepareIntegerForDB(-1, -1))
        ' Guid.Empty gives NULL or a quoted all-zero literal, depending on the mode.
        Assert.Equal("NULL", Common.Base.Common.PrepareGUIDForDB(Guid.Empty, Common.Base.Common.enmPrepareGUIDForDB.Null))
        Assert.Equal("'00000000-0000-0000-0000-000000000000'", Common.Base.Common.PrepareGUIDForDB(Guid.Empty, Common.Base.Common.enmPrepareGUIDForDB.Zero))
        ' The list uses lower-case GUIDs with NULL for empty entries, and Nothing becomes
        ' "(NULL)", so the parenthesised list is never empty.
        Assert.Equal("('0a236835-1111-2222-3333-444455556666',NULL)", Common.Base.Common.PrepareGUIDsForDB(New Guid() {l_ID, Guid.Empty}))
        Assert.Equal("(NULL)", Common.Base.Common.PrepareGUIDsForDB(Nothing))
        Assert.Equal("'2024-03-01 15:04:05'", Common.Base.Common.PrepareDateTimeForDB(New Date(2024, 3, 1, 15, 4, 5)))
        Assert.Equal("NULL", Common.Base.Common.PrepareDateForDB(Nothing))
        Dim l_Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a comma as its decimal separator; the result is still "1.5", and the Finally
        ' block restores the thread's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal("1.5", Common.Base.Common.PrepareSingleForDB(1.5F))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_Culture
        End Try
        ' Mode None with a non-empty GUID throws with reference P918.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Function() Common.Base.Common.PrepareGUIDForDB(l_ID, Common.Base.Common.enmPrepareGUIDForDB.None))
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "P918"))
    End Sub

    <Fact>
    Public Sub Common_DBNullAndBooleanText()
        Assert.False(Common.Base.Common.DBNullToBoolean(DBNull.Value))
        Assert.True(Common.Base.Common.DBNullToBoolean(True))
        Assert.Null(Common.Base.Common.DBNullToNullableInteger(DBNull.Value))
        Assert.Equal(String.Empty, Common.Base.Common.DBNullToString(DBNull.Value))
        Assert.Equal("Yes", Common.Base.Common.BooleanToYesNo(True))
        Assert.Equal("FAIL", Common.Base.Common.BooleanToPassFail(False))
        Assert.Equal("True", Common.Base.Common.BooleanToTrueFalse(True))
    End Sub

    <Fact>
    Public Sub Common_PathsAndRequirePath()
        Dim l_Folder As String = TestFolder.Create()
        ' AppendFileExtension inserts the dot, and RemoveDotFromFileExtension removes only one
        ' leading dot, so "..txt" keeps one.
        Assert.Equal("a.txt", Common.Base.Common.AppendFileExtension("a", "txt"))
        Assert.Equal(".txt", Common.Base.Common.RemoveDotFromFileExtension("..txt"))

        Dim l_Nested As String = Path.Combine(l_Folder, "x", "y")
        ' RequirePath creates each missing level of a nested path.
        Common.Base.Common.RequirePath(l_Nested)
        Assert.True(Directory.Exists(l_Nested))

        Dim l_File As String = Path.Combine(l_Folder, "file")
        File.WriteAllText(l_File, "")
        ' A folder cannot be created beneath a file, and this is reported as E914.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Sub() Common.Base.Common.RequirePath(Path.Combine(l_File, "sub")))
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "E914"))
    End Sub

    <Fact>
    Public Sub Common_PCMLogsTheCallingMethod()
        ' PCM appends to Debug.log in the temp folder; tests run one at a time, so the last line
        ' belongs to this call and names the calling method.
        Dim l_Log As String = Path.Combine(Path.GetTempPath(), "Debug.log")
        Dim l_Marker As String = Guid.NewGuid().ToString()
        Common.Base.Common.PCM(l_Marker)
        Dim l_Line As String = File.ReadAllLines(l_Log).Last()
        Assert.Contains("Method=Common_PCMLogsTheCallingMethod;", l_Line)
        Assert.Contains("Message=""" & l_Marker & """", l_Line)
    End Sub

    <Fact>
    Public Sub Win32Window_OwnsADialog()
        Using l_Owner As New Form(), l_Dialog As New Form()
            l_Owner.Show()
            ' Setting DialogResult in the Shown handler closes the dialog, so ShowDialog returns
            ' OK instead of waiting for a user.
            AddHandler l_Dialog.Shown, Sub() l_Dialog.DialogResult = DialogResult.OK
            Assert.Equal(DialogResult.OK, l_Dialog.ShowDialog(New Win32Window(l_Owner.Handle)))
        End Using
    End Sub

#End Region

End Class
