Imports System.Data.SqlClient
Imports System.IO
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.Core
Imports RALVONO.Stubs.SqlServer

' J19: 002 DataAccessManager against the SQL Server stand-in, which the test starts itself.
Public Class DataAccessManagerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own server, database file
    ''' and folder from the constructor.
    ''' </summary>
    Private m_Server As TdsServer
    Private m_Folder As String
    Private m_ConnectionString As String

    Public Sub New()
        m_Folder = TestFolder.Create()
        ' Port 0 lets the server choose a free port, which is read back from m_Server.Port below.
        m_Server = New TdsServer(0, Path.Combine(m_Folder, "test.db"))
        m_Server.Start()
        m_ConnectionString = "Data Source=127.0.0.1," & m_Server.Port & ";User ID=sa;Password=unused"
        Using l_Manager As DataAccessManager = CreateManager()
            ' The table is created through a manager that is disposed at once, so each test starts
            ' with an empty Task table.
            l_Manager.ExecuteWriteQuery("CREATE TABLE Task (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT, Size REAL)")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections are closed first, so none is left pointing at the stopped server.
        SqlConnection.ClearAllPools()
        m_Server.Stop()
    End Sub

    Private Function CreateManager() As DataAccessManager
        ' CreateDirectory does nothing when the folder already exists, so this method can be
        ' called for every manager.
        Directory.CreateDirectory(Path.Combine(m_Folder, "temp"))
        Return New DataAccessManager(m_ConnectionString, Path.Combine(m_Folder, "temp"))
    End Function

    Private Function CountTasks() As Integer
        ' A separate manager has its own connection, so it counts only committed rows. The
        ' transaction tests rely on this.
        Using l_Reader As DataAccessManager = CreateManager()
            Return l_Reader.ExecuteReadQuery("SELECT * FROM Task").Rows.Count
        End Using
    End Function

    <Fact>
    Public Sub WrittenRowsComeBackWithTheirIDs()
        Using l_Manager As DataAccessManager = CreateManager()
            ' PrepareStringForDB quotes "it's" so that the apostrophe survives the insert. The
            ' call returns 1, the number of rows written.
            Assert.Equal(1, l_Manager.ExecuteWriteQuery("INSERT INTO Task (Name, Size) VALUES (" & Common.Base.Common.PrepareStringForDB("it's") & ", 2.5)"))
            l_Manager.BeginTransaction()
            l_Manager.ExecuteWriteQuery("INSERT INTO Task (Name) VALUES ('second')")
            ' Inside the transaction, the last insert ID is 2, the value generated for the second
            ' row.
            Assert.Equal(2, l_Manager.GetLastInsertID())
            l_Manager.CommitTransaction()

            Dim l_Table As DataTable = l_Manager.ExecuteReadQuery("SELECT ID, Name, Size FROM Task ORDER BY ID")
            Assert.Equal(2, l_Table.Rows.Count)
            Assert.Equal("it's", l_Table.Rows(0)("Name"))
            Assert.Equal(2.5, Common.Base.Common.DBNullToNumber(l_Table.Rows(0)("Size")))
            Assert.Equal(2, Common.Base.Common.DBNullToInteger(l_Table.Rows(1)("ID")))
            ' The second row's Size was never set, so DBNullToNumber turns its null into 0.0.
            Assert.Equal(0.0, Common.Base.Common.DBNullToNumber(l_Table.Rows(1)("Size")))
            ' A query that matches nothing returns an empty table.
            Assert.Empty(l_Manager.ExecuteReadQuery("SELECT * FROM Task WHERE ID = 99").Rows)
        End Using
    End Sub

    <Fact>
    Public Sub NestedTransactionsCommitOnlyAtTheOutermostCall()
        Using l_Manager As DataAccessManager = CreateManager()
            l_Manager.BeginTransaction()
            l_Manager.BeginTransaction()
            l_Manager.ExecuteWriteQuery("INSERT INTO Task (Name) VALUES ('nested')")
            l_Manager.CommitTransaction()
            Assert.True(l_Manager.InTransaction)
            ' After the inner commit, the row is still invisible from another connection.
            Assert.Equal(0, CountTasks())
            l_Manager.CommitTransaction()
            Assert.False(l_Manager.InTransaction)
            ' Only the outermost commit makes the row visible.
            Assert.Equal(1, CountTasks())
        End Using
    End Sub

    <Fact>
    Public Sub RowsAndFilesRollBackAndCommitTogether()
        Dim l_Source As String = Path.Combine(m_Folder, "source.txt"), l_Copy As String = Path.Combine(m_Folder, "files", "copy.txt")
        File.WriteAllText(l_Source, "data")

        Using l_Manager As DataAccessManager = CreateManager()
            ' The database row and the file copy share one transaction. Rollback removes both, and
            ' the later commit keeps both.
            For Each l_Commit As Boolean In {False, True}
                l_Manager.BeginTransaction()
                l_Manager.ExecuteWriteQuery("INSERT INTO Task (Name) VALUES ('with file')")
                l_Manager.CopyFile(l_Source, l_Copy)
                Assert.True(l_Manager.FileExists(l_Copy))
                If l_Commit Then
                    l_Manager.CommitTransaction()
                    Assert.Equal(1, CountTasks())
                    Assert.Equal("data", File.ReadAllText(l_Copy))
                Else
                    l_Manager.RollBackTransaction()
                    Assert.Equal(0, CountTasks())
                    Assert.False(File.Exists(l_Copy))
                End If
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CommitOrRollbackWithoutATransactionGivesP919()
        Using l_Manager As DataAccessManager = CreateManager()
            ' Outside a transaction, both Commit and RollBack throw with reference P919.
            For Each l_Call As Action In {New Action(AddressOf l_Manager.CommitTransaction), New Action(AddressOf l_Manager.RollBackTransaction)}
                Dim l_Ex = Assert.Throws(Of ApplicationException)(l_Call)
                Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "P919"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SqlErrorsReachTheCallerAsSqlException()
        Using l_Manager As DataAccessManager = CreateManager()
            Dim l_Ex = Assert.Throws(Of SqlException)(Function() l_Manager.ExecuteReadQuery("SELECT * FROM Missing"))
            ' The server's own error text reaches the caller inside the SqlException message.
            Assert.Contains("no such table: Missing", l_Ex.Message)
            Assert.Throws(Of SqlException)(Function() l_Manager.ExecuteWriteQuery("INSERT INTO Task (Nope) VALUES (1)"))
        End Using
    End Sub

End Class
