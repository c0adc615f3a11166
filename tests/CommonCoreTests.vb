Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Exceptions
Imports RALVONO.Common.Core
Imports RALVONO.Common.Core.FileTransactionManagement

' J18, J20, J22, J23: 002 RALVONO.Common.Core as its callers use it.
Public Class CommonCoreTests

    ''' <summary>
    ''' Tests identify an error by the reference code that UserMessages finds in the exception's
    ''' Message, so they do not depend on the rest of the message text.
    ''' </summary>
    Private Shared Function HasReference(ByVal i_Exception As Exception, ByVal i_Reference As String) As Boolean
        Return UserMessages.UserMessageContainsGivenReference(i_Exception.Message, i_Reference)
    End Function

#Region "J18 Common"

    <Fact>
    Public Sub BusyCursor_NestsAndAnUnmatchedHideGivesP945()
        ' Two Sets followed by one Hide leave the wait cursor in place, which shows that the calls
        ' are counted and not just toggled.
        Common.Core.Common.SetBusyCursor()
        Common.Core.Common.SetBusyCursor()
        Common.Core.Common.HideBusyCursor()
        Assert.Equal(Cursors.WaitCursor, Cursor.Current)
        ' The second Hide matches the first Set, so the count reaches zero and the default cursor
        ' comes back.
        Common.Core.Common.HideBusyCursor()
        Assert.Equal(Cursors.Default, Cursor.Current)
        ' A third Hide has no Set left to match and throws ApplicationException with reference
        ' P945.
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() Common.Core.Common.HideBusyCursor()), "P945"))
    End Sub

    <Fact>
    Public Sub ControlLayout_PositionsSizesAndMeasuresVisibleControls()
        Using l_Panel As New Panel()
            l_Panel.Size = New Size(200, 50)
            Dim l_Buttons() As Button = {New Button(), New Button(), New Button()}
            For l_Index As Integer = 0 To 2
                ' The TabIndex values run opposite to the order the buttons are added: button 2
                ' has TabIndex 0 and button 0 has TabIndex 2, so the layout order is the reverse
                ' of the collection order.
                l_Buttons(l_Index).TabIndex = 2 - l_Index
                l_Panel.Controls.Add(l_Buttons(l_Index))
            Next
            ' The hidden button is left out of sizing and positioning, so only buttons 0 and 2
            ' share the panel.
            l_Buttons(1).Visible = False

            Common.Core.Common.SizeVisibleControlsToFit(l_Panel, Common.Core.Common.Direction.Horizontal, 120)
            ' Each of the two visible buttons becomes 96 wide. The positions checked below show an
            ' 8-pixel gap, so 96 + 8 + 96 fills the 200-pixel panel.
            Assert.Equal(96, l_Buttons(0).Width)
            Common.Core.Common.PositionVisibleControlsByTabIndex(l_Panel, ContentAlignment.TopLeft, Common.Core.Common.Direction.Horizontal)
            Assert.Equal(0, l_Buttons(2).Left)
            ' Button 2 comes first because it has the lower TabIndex, and button 0 starts at 96 +
            ' 8 = 104.
            Assert.Equal(104, l_Buttons(0).Left)
            ' The content width is the right edge of the last visible control: 104 + 96 = 200.
            Assert.Equal(200, Common.Core.Common.CalculateWidthOfContents(l_Panel))
            ' MiddleCenter alignment in the horizontal direction is rejected with P915.
            Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() Common.Core.Common.PositionVisibleControlsByTabIndex(l_Panel, ContentAlignment.MiddleCenter, Common.Core.Common.Direction.Horizontal)), "P915"))
        End Using
    End Sub

    <Fact>
    Public Sub ControlUpdateLock_NestsAndAnUnmatchedUnlockGivesP912()
        Using l_Form As New Form()
            Common.Core.Common.LockControlUpdate(l_Form)
            Common.Core.Common.LockControlUpdate(l_Form)
            ' While another lock is still held, Unlock returns False, and it returns True only
            ' when the outermost lock is released.
            Assert.False(Common.Core.Common.UnlockControlUpdate(l_Form))
            Assert.True(Common.Core.Common.UnlockControlUpdate(l_Form))
            ' A third Unlock, with no lock left, throws ApplicationException with reference P912.
            Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Function() Common.Core.Common.UnlockControlUpdate(l_Form)), "P912"))
        End Using
    End Sub

    <Fact>
    Public Sub ErrorProvider_SetOnlyOnceAndClearedForChildren()
        Using l_Form As New Form(), l_Provider As New ErrorProvider()
            Dim l_Box As New TextBox()
            l_Form.Controls.Add(l_Box)
            Common.Core.Common.SetErrorIfNotAlreadySet(l_Provider, l_Box, "first")
            ' The second message is ignored because the box already has an error set.
            Common.Core.Common.SetErrorIfNotAlreadySet(l_Provider, l_Box, "second")
            Assert.Equal("first", l_Provider.GetError(l_Box))
            ' ClearErrors is given the form and clears the error on the text box inside it, so it
            ' reaches the form's child controls.
            Common.Core.Common.ClearErrors(l_Provider, l_Form)
            Assert.Equal("", l_Provider.GetError(l_Box))
        End Using
    End Sub

    <Fact>
    Public Sub TextHelpers_FileSizesNumbersStringsAndHashes()
        ' A size of one uses the singular word "byte".
        Assert.Equal("1 byte", Common.Core.Common.FileSizeToDisplayString(1))
        ' 1536 is 1.5 × 1024, so KB here means 1024 bytes and the result keeps one decimal place.
        Assert.Equal("1.5 KB", Common.Core.Common.FileSizeToDisplayString(1536))
        Assert.Equal(1536L, Common.Core.Common.DisplayStringToFileSize("1.5 KB"))
        ' Three MB, written as 3 × 1048576, survives the round trip to text and back unchanged.
        Assert.Equal(3L * 1048576, Common.Core.Common.DisplayStringToFileSize(Common.Core.Common.FileSizeToDisplayString(3L * 1048576)))
        ' A "TB" unit is not accepted and gives P946.
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Function() Common.Core.Common.DisplayStringToFileSize("3 TB")), "P946"))

        ' Judging by these cases, the second argument limits the digits before the point, the
        ' third limits the digits after it, and the flag allows a leading minus: "-12.34" passes
        ' only when the flag is True.
        Assert.True(Common.Core.Common.ValidateNumeric("-12.34", 2, 2, True))
        Assert.False(Common.Core.Common.ValidateNumeric("-12.34", 2, 2, False))
        ' "123" fails because it has three whole digits against a limit of 2.
        Assert.False(Common.Core.Common.ValidateNumeric("123", 2, 0, False))
        ' "1.234" fails because it has three decimals against a limit of 2.
        Assert.False(Common.Core.Common.ValidateNumeric("1.234", 2, 2, False))
        Assert.False(Common.Core.Common.ValidateNumeric("1a", 2, 0, False))

        ' The comma inside "b,c" is dropped instead of quoted, so that item cannot be split back
        ' out later.
        Assert.Equal("a,bc,d", Common.Core.Common.ConvertToCSV(New List(Of String) From {"a", "b,c", "d"}))
        ' The empty field between the two commas is dropped, which leaves two items instead of
        ' three.
        Assert.Equal(New String() {"a", "b"}, Common.Core.Common.ConvertFromCSV("a,,b"))
        ' The input uses CRLF, but the expected text uses Environment.NewLine, so Indent rewrites
        ' line endings as it prefixes two spaces to each line. The trailing newline adds no
        ' indented empty line.
        Assert.Equal("  x" & Environment.NewLine & "  y" & Environment.NewLine, Common.Core.Common.Indent("x" & vbCrLf & "y" & vbCrLf, 2))
        ' The backslash and colon become "-", each double quote becomes a single quote, and "?" is
        ' removed.
        Assert.Equal("a-b-c'd'", Common.Core.Common.MakeFileNameLegal("a\b:c""d""?"))
        Assert.Equal("One Two", Common.Core.Common.Capitalize("one two"))
        ' GetMD5 returns uppercase hex, and CompareMD5 accepts the same digest in lowercase.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", Common.Core.Common.GetMD5("abc"))
        Assert.True(Common.Core.Common.CompareMD5("900150983cd24fb0d6963f7d28e17f72", "abc"))
        ' The two times differ only in milliseconds (100 and 900), and CompareDates counts them as
        ' equal.
        Assert.Equal(0, Common.Core.Common.CompareDates(New Date(2024, 1, 1, 10, 0, 0, 100), New Date(2024, 1, 1, 10, 0, 0, 900)))
        ' The stamp is year, month and day, then a space, then hour and minute. The seconds value
        ' of 5 does not appear.
        Assert.Equal("20240102 0304", Common.Core.Common.DateTimeToTimeStampString(New Date(2024, 1, 2, 3, 4, 5)))
    End Sub

    <Fact>
    Public Sub GuidAndDataTableHelpers()
        Dim l_ID As Guid = Guid.NewGuid()
        Dim l_Table As New DataTable()
        l_Table.Columns.Add("ID", GetType(Guid))
        l_Table.Columns.Add("Name", GetType(String))
        l_Table.Rows.Add(l_ID, "one")
        ' The second row is all DBNull, which checks how each helper maps nulls.
        l_Table.Rows.Add(DBNull.Value, DBNull.Value)

        ' A null ID becomes Guid.Empty, so the result keeps one entry per row.
        Assert.Equal(New Guid() {l_ID, Guid.Empty}, Common.Core.Common.DataTableIDsToGUIDs(l_Table))
        ' A null name becomes an empty string.
        Assert.Equal(New String() {"one", ""}, Common.Core.Common.DataTableNamesToStrings(l_Table))
        ' Each GUID is written in braces ("B" format), and the list is wrapped in parentheses.
        Assert.Equal("(" & l_ID.ToString("B") & ")", Common.Core.Common.GUIDsToString(New Guid() {l_ID}))
        ' Guid.Empty maps to a Nullable with no value.
        Assert.False(Common.Core.Common.GUIDToNullableGUID(Guid.Empty).HasValue)
        Assert.True(Common.Core.Common.IsGuidInArray(l_ID, New Guid() {Guid.Empty, l_ID}))
    End Sub

    <Fact>
    Public Sub Folders_CopyAndDeleteContentsAndDiskSpace()
        Dim l_From As String = TestFolder.Create()
        Directory.CreateDirectory(Path.Combine(l_From, "sub"))
        File.WriteAllText(Path.Combine(l_From, "sub", "a.txt"), "a")
        File.WriteAllText(Path.Combine(l_From, "b.txt"), "b")
        ' The read-only file checks that DeleteFolderContents can still remove it.
        File.SetAttributes(Path.Combine(l_From, "b.txt"), FileAttributes.ReadOnly)
        ' The "copy" folder does not exist yet, so CopyFolder must create its target.
        Dim l_To As String = Path.Combine(TestFolder.Create(), "copy")

        Common.Core.Common.CopyFolder(l_From, l_To)
        ' The file in the subfolder arrived, so the copy is recursive.
        Assert.Equal("a", File.ReadAllText(Path.Combine(l_To, "sub", "a.txt")))
        Common.Core.Common.DeleteFolderContents(l_From)
        ' The folder itself remains, but its subfolder and the read-only file are gone.
        Assert.Empty(Directory.GetFileSystemEntries(l_From))

        Assert.EndsWith("B", Common.Core.Common.GetFreeSpace(Path.GetPathRoot(l_To)))
    End Sub

    ''' <summary>
    ''' Copies of sleep under names of the test's own, so that no other program's process is ended.
    ''' </summary>
    Private Shared Function CopyOfSleep(ByVal i_Folder As String) As String
        ' Each call gets 8 hex characters from a new GUID, so two calls give two different names:
        ' one for the processes to be ended and one for the process that must survive.
        Dim l_FileName As String = Path.Combine(i_Folder, "sleep-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        File.Copy("/bin/sleep", l_FileName)
        Return l_FileName
    End Function

    <Fact>
    Public Sub KillProcessesByFileName_EndsThoseOfThatNameOnly()
        Dim l_Folder As String = TestFolder.Create()
        Dim l_Name As String = CopyOfSleep(l_Folder), l_OtherName As String = CopyOfSleep(l_Folder)
        ' Two processes share one file name, so the call below must end more than one process.
        Dim l_Processes() As Process = {Process.Start(l_Name, "60"), Process.Start(l_Name, "60")}
        Dim l_Other As Process = Process.Start(l_OtherName, "60")
        Try
            ' The short pause lets the processes start before they are looked up by name.
            Threading.Thread.Sleep(200)
            Common.Core.Common.KillProcessesByFileName(Path.GetFileName(l_Name))
            ' The plain And runs both waits even if the first one fails. Each wait allows up to
            ' five seconds.
            Assert.True(l_Processes(0).WaitForExit(5000) And l_Processes(1).WaitForExit(5000))
            Assert.False(l_Other.HasExited)
        Finally
            ' Only the surviving process is ended here, because the others have already exited by
            ' this point.
            l_Other.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Because the class derives from MarshalByRefObject, remoting hands out a proxy instead of a
    ''' copy. Adding the process ID to the reply shows which process answered.
    ''' </summary>
    Public Class RemoteEcho
        Inherits MarshalByRefObject
        Public Function Echo(ByVal i_Text As String) As String
            Return i_Text & " from " & Process.GetCurrentProcess().Id
        End Function
    End Class

    <Fact>
    Public Sub RemotingChannel_AnObjectPublishedOnItAnswers()
        ' Binding to port 0 lets the system choose a free port. The listener is stopped again so
        ' the remoting channel can open the same port.
        Dim l_Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l_Listener.Start()
        Dim l_Port As Integer = CType(l_Listener.LocalEndpoint, Net.IPEndPoint).Port
        l_Listener.Stop()

        Common.Core.Common.InitializeRemotingChannel(l_Port, "RALVONO.Tests")
        ' With Singleton mode, one RemoteEcho instance serves every call to the "Echo" URI.
        Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteEcho), "Echo", Runtime.Remoting.WellKnownObjectMode.Singleton)
        Dim l_Echo As RemoteEcho = CType(Activator.GetObject(GetType(RemoteEcho), "tcp://127.0.0.1:" & l_Port & "/Echo"), RemoteEcho)
        ' The object came back as a proxy, so the call below goes over the TCP channel.
        Assert.True(Runtime.Remoting.RemotingServices.IsTransparentProxy(l_Echo))
        ' The call travels through the channel and back, and the reply carries this test's process
        ' ID because the server runs in the same process.
        Assert.Equal("hello from " & Process.GetCurrentProcess().Id, l_Echo.Echo("hello"))
    End Sub

    <Fact>
    Public Sub ControlCrossLinking_NestsAndAnUnmatchedEnableGivesP945()
        Dim l_Linking As New ControlCrossLinking()
        ' Disable calls nest like the busy cursor: the first Enable leaves linking disabled.
        l_Linking.Disable()
        l_Linking.Disable()
        l_Linking.Enable()
        Assert.False(l_Linking.Enabled)
        l_Linking.Enable()
        Assert.True(l_Linking.Enabled)
        ' An Enable with no Disable left to match throws ApplicationException with reference P945.
        Assert.True(HasReference(Assert.Throws(Of ApplicationException)(Sub() l_Linking.Enable()), "P945"))
    End Sub

#End Region

#Region "J20 FileTransactionManager"

    ''' <summary>
    ''' The manager works in a "temp" folder under a new test folder. The root folder is returned
    ''' through o_Folder so the test can place its files beside that folder.
    ''' </summary>
    Private Shared Function CreateManager(ByRef o_Folder As String) As FileTransactionManager
        o_Folder = TestFolder.Create()
        Directory.CreateDirectory(Path.Combine(o_Folder, "temp"))
        Return New FileTransactionManager(Path.Combine(o_Folder, "temp"))
    End Function

    <Fact>
    Public Sub FileTransaction_RollbackRestoresAndCommitKeeps()
        Dim l_Folder As String = Nothing
        Dim l_Manager As FileTransactionManager = CreateManager(l_Folder)
        Dim l_A As String = Path.Combine(l_Folder, "a.txt"), l_B As String = Path.Combine(l_Folder, "b.txt")
        Dim l_Copy As String = Path.Combine(l_Folder, "new", "copy.txt"), l_Moved As String = Path.Combine(l_Folder, "moved.txt")
        File.WriteAllText(l_A, "A")
        File.WriteAllText(l_B, "B")

        ' The rollback pass runs first, and the commit pass then works on the files that the
        ' rollback restored.
        For Each l_Commit As Boolean In {False, True}
            l_Manager.BeginTransaction()
            l_Manager.CopyFile(l_A, l_Copy)
            l_Manager.MoveFile(l_B, l_Moved)
            l_Manager.DeleteFileIfExists(l_A)
            ' Inside the transaction, the manager's FileExists reports the pending result, with
            ' the copy present and a.txt gone.
            Assert.True(l_Manager.FileExists(l_Copy))
            Assert.False(l_Manager.FileExists(l_A))
            ' The copy is not yet on disk, which shows the file work is deferred until commit.
            Assert.False(File.Exists(l_Copy))

            If l_Commit Then
                l_Manager.CommitTransaction()
                Assert.Equal("A", File.ReadAllText(l_Copy))
                Assert.Equal("B", File.ReadAllText(l_Moved))
                Assert.False(File.Exists(l_A))
                Assert.False(File.Exists(l_B))
                ' A successful commit leaves nothing behind in the temp folder.
                Assert.Empty(Directory.GetFiles(Path.Combine(l_Folder, "temp")))
            Else
                Dim l_Processed As Boolean = False
                ' The handler cancels when progress reports index 3, so the commit stops partway
                ' with CancelException and the rollback below has to undo whatever was already
                ' applied.
                AddHandler l_Manager.Progress, Sub(i_Progress As Single, i_Message As String, i_Index As Integer, i_InMid As Boolean, ByRef o_Cancel As Boolean)
                                                   If i_Index = 3 Then o_Cancel = True
                                               End Sub
                Assert.Throws(Of CancelException)(Sub() l_Manager.CommitTransaction())
                l_Manager.RollbackTransaction()
                Assert.Equal("A", File.ReadAllText(l_A))
                Assert.Equal("B", File.ReadAllText(l_B))
                ' Rollback also removes the "new" folder that the copy would have needed.
                Assert.False(Directory.Exists(Path.Combine(l_Folder, "new")))
                Assert.False(File.Exists(l_Moved))
                ' The new manager has no Progress handler, so the cancelling handler does not
                ' affect the commit pass.
                l_Manager = New FileTransactionManager(Path.Combine(l_Folder, "temp"))
            End If
        Next
    End Sub

    <Fact>
    Public Sub FileTransaction_FilesThroughStreamsAndProgress()
        Dim l_Folder As String = Nothing
        Dim l_Manager As FileTransactionManager = CreateManager(l_Folder)
        Dim l_Source As String = Path.Combine(l_Folder, "source.bin"), l_Target As String = Path.Combine(l_Folder, "out", "target.bin")
        File.WriteAllBytes(l_Source, New Byte() {1, 2, 3, 4})
        Dim l_Stream As New MemoryStream()
        Dim l_Messages As New List(Of String)
        AddHandler l_Manager.Progress, Sub(i_Progress As Single, i_Message As String, i_Index As Integer, i_InMid As Boolean, ByRef o_Cancel As Boolean) l_Messages.Add(i_Message)

        l_Manager.BeginTransaction()
        ' Saving the source file into the stream reports progress under the file's name without
        ' its path.
        l_Manager.SaveFileToStreamWithHeader(l_Stream, l_Source, False)
        l_Manager.CommitTransaction()
        Assert.Contains("Processing file source.bin...", l_Messages)

        ' The stream is rewound so the load reads the saved header and bytes from the start.
        l_Stream.Position = 0
        l_Manager.BeginTransaction()
        l_Manager.LoadFileFromStreamWithHeader(l_Stream, l_Target, False)
        ' The "out" folder does not exist on disk yet, but the manager already reports it as
        ' present within the transaction.
        Assert.True(l_Manager.FolderExists(Path.GetDirectoryName(l_Target)))
        l_Manager.CommitTransaction()
        Assert.Equal(New Byte() {1, 2, 3, 4}, File.ReadAllBytes(l_Target))

        l_Manager.BeginTransaction()
        l_Manager.DeleteFolder(Path.GetDirectoryName(l_Target))
        ' After DeleteFolder, the manager reports the file inside as gone as well.
        Assert.False(l_Manager.FileExists(l_Target))
        l_Manager.RollbackTransaction()
        ' Rollback restores the deleted folder together with its file.
        Assert.True(File.Exists(l_Target))
    End Sub

#End Region

#Region "J22 ApplicationErrorLogger"

    <Fact>
    Public Sub LogError_WritesEvent3003AndSkipsHandledExceptions()
        Dim l_LogFolder As String = TestFolder.Create()
        ' This setting makes Mono keep its event log as local files in the test folder, so the
        ' test reads only its own entries.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & l_LogFolder)
        Try
            Dim l_Plain As Exception = New InvalidOperationException("disk on fire")
            Dim l_Cancel As Exception = New CancelException()
            Dim l_Handled As Exception = New ApplicationException("already shown")
            Dim l_Fatal As Exception = New ApplicationFatalException("cannot go on")
            ' CancelException and a plain ApplicationException are not logged, so only two of the
            ' four calls produce entries.
            ApplicationErrorLogger.LogError(l_Cancel)
            ApplicationErrorLogger.LogError(l_Handled)
            ApplicationErrorLogger.LogError(l_Plain)
            ApplicationErrorLogger.LogError(l_Fatal)

            ' Entries are read back in the order they were logged, so the plain exception comes
            ' first and the fatal one second.
            Dim l_Entries = New EventLog("Application").Entries.Cast(Of EventLogEntry)().Where(Function(e) e.Source = "RALVONO").ToList()
            Assert.Equal(2, l_Entries.Count)
            ' Each logged error has event ID 3003 and type Error, and its message gives the
            ' exception type and its message text.
            Assert.Equal(3003L, l_Entries(0).InstanceId)
            Assert.Equal(EventLogEntryType.Error, l_Entries(0).EntryType)
            Assert.Contains("Type: InvalidOperationException", l_Entries(0).Message)
            Assert.Contains("disk on fire", l_Entries(0).Message)
            Assert.Contains("Message: cannot go on", l_Entries(1).Message)
        Finally
            ' Clearing the variable returns later tests to the default event log.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
        End Try
    End Sub

#End Region

#Region "J23 SQLBuilder"

    <Fact>
    Public Sub SQLBuilder_BuildsBlocksAndGuidTests()
        Dim l_ID As New Guid("0a236835-1111-2222-3333-444455556666")
        Dim l_SQL As New SQLBuilder()
        ' Each appended piece is preceded by a space, which is why the expected text starts with
        ' one.
        l_SQL.Append("UPDATE Task")
        l_SQL.BeginSet()
        l_SQL.Append("Name='x'")
        l_SQL.Append("Size=2")
        ' Items inside the SET block are joined with ", ".
        l_SQL.EndSet()
        l_SQL.BeginWhere()
        ' A non-empty GUID is written as a quoted lowercase string with hyphens.
        l_SQL.AppendGUIDEualityTest("ID", l_ID)
        ' Guid.Empty becomes "IS NULL" instead of a quoted value, and WHERE conditions are joined
        ' with AND.
        l_SQL.AppendGUIDEualityTest("ParentID", Guid.Empty)
        l_SQL.EndWhere()
        Assert.Equal(" UPDATE Task SET Name='x', Size=2 WHERE ID='0a236835-1111-2222-3333-444455556666' AND ParentID IS NULL", l_SQL.ToString())

        ' Clear lets the same builder start a new statement.
        l_SQL.Clear()
        l_SQL.Append("INSERT INTO T")
        l_SQL.BeginValues()
        l_SQL.Append("1")
        l_SQL.Append("2")
        ' The VALUES block puts parentheses, separated by spaces, around its comma-joined items.
        l_SQL.EndValues()
        l_SQL.BeginWhere()
        ' A WHERE block with no conditions adds nothing to the statement.
        l_SQL.EndWhere()
        Assert.Equal(" INSERT INTO T VALUES ( 1, 2 )", l_SQL.ToString())
    End Sub

    <Fact>
    Public Sub SQLBuilder_UnclosedOrNestedBlockFails()
        Dim l_SQL As New SQLBuilder()
        l_SQL.BeginWhere()
        l_SQL.Append("A=1")
        ' ToString fails while a block is still open.
        Assert.Throws(Of ApplicationException)(Function() l_SQL.ToString())
        ' Opening another block inside the open WHERE block also fails, so blocks cannot nest.
        Assert.Throws(Of ApplicationException)(Sub() l_SQL.BeginList())
    End Sub

#End Region

End Class
