Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams
Imports RALVONO.Common.CSharp
Imports RALVONO.Common.Core.FileTransactionManagement

''' ****************************************************************************
''' <summary>
''' Class for maintaining DB connections, transaction etc
''' </summary>
''' ****************************************************************************
Public Class DataAccessManager
    Implements IDisposable

#Region "member variables section"

#Region "constants section"
#End Region

#Region "fields section"
    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Connection string that is used to connect the DB
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private m_ConnectionString As String = ""

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current connection 
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private m_Connection As SqlConnection

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Current transaction 
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private m_Transaction As SqlTransaction

    ''' ------------------------------------------------------------------------
    ''' <summary>
    '''   Status of current connection
    '''   true: connection status is open.
    '''   false: connection status is close.
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private m_ConnectionOpen As Boolean = False

    ''' ------------------------------------------------------------------------
    ''' <summary>
    '''   Transaction Counter
    '''   Shows amount of nested transactions inside other transactions
    '''   during executing of transaction
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private m_TransactionCount As Integer = 0

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Manager providing file adaptors for file actions during a DB 
    ''' transaction.
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Private WithEvents m_FileTransactionManager As FileTransactionManager

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Optional object that will be passed to the progress event as a parameter
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Public m_ProgressObject As Object
#End Region

#Region "event section"
    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Event raised to indicate progress.
    ''' </summary>
    ''' ------------------------------------------------------------------------
    Public Event Progress(ByVal i_ProgressObject As Object, _
                          ByVal i_Progress As Single, _
                          ByVal i_ProgressMessage As String, _
                          ByRef o_Cancel As Boolean)
#End Region

#End Region

#Region "Constructor"
    ''' ************************************************************************
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="i_ConnectionString">connection string</param>
    ''' <param name="i_TempFolderName">Name of folder for temporary files</param>
    ''' <remarks></remarks>
    ''' ************************************************************************
    Public Sub New(ByVal i_ConnectionString As String, ByVal i_TempFolderName As String)
        ' No connection is opened here; it is created on first use by OpenConnection,
        ' BeginTransaction or a query.
        m_ConnectionString = i_ConnectionString

        ' Initialize the file transaction manager
        m_FileTransactionManager = New FileTransactionManager(i_TempFolderName)
    End Sub

#End Region

#Region "Properties"
    ''' ************************************************************************
    ''' <summary>
    ''' Return true if this data access manager is executing a transaction.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ************************************************************************
    Public ReadOnly Property InTransaction() As Boolean
        Get
            ' While this is true, queries are bound to the open SQL transaction and file actions
            ' go through the file transaction manager so they can be rolled back with it.
            InTransaction = (m_TransactionCount <> 0)
        End Get
    End Property

    ''' ************************************************************************
    ''' <summary>
    ''' Optional object that will be passed to the progress event as a 
    ''' parameter.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ************************************************************************
    Public Property ProgressObject() As Object
        Get
            ProgressObject = m_ProgressObject
        End Get
        Set(ByVal value As Object)
            ' The object can be set only once; any later assignment, even of Nothing, throws.
            If Not (m_ProgressObject Is Nothing) Then
                Common.ThrowInvalidCall("progress object is already set")
            End If

            m_ProgressObject = value
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Closing the connection also resets the transaction depth to zero; an uncommitted SQL
    ''' transaction is dropped with the connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ''' ================================================================
        ''' <summary>
        ''' Close Connection method: closing base connection
        ''' </summary>
        ''' ================================================================
        CloseConnection()
    End Sub

    ''' ================================================================
    ''' <summary>
    ''' Open Connection method: creating connection with database 
    '''                         and set TransactionCount to zero
    ''' </summary>
    ''' ================================================================
    Public Sub OpenConnection()
        ' only create a connection if one does NOT already exist.
        If Not m_ConnectionOpen Then
            ' Calling this when a connection is already open does nothing, so the transaction
            ' depth is reset only for a fresh connection.
            m_Connection = New SqlConnection(m_ConnectionString)
            m_Connection.Open()
            m_TransactionCount = 0
            m_ConnectionOpen = True
        End If

    End Sub

    ''' ================================================================
    ''' <summary>
    ''' Close Connection method: closing connection with Database 
    '''                          and set TransactionCount to Zero
    ''' </summary>
    ''' ================================================================
    Public Sub CloseConnection()
        ' A connection only exists if connection status is true.
        If m_ConnectionOpen Then
            ' destroy our DBC & set the connection status to CLOSED
            m_Connection.Dispose()
            ' Clearing the depth here means InTransaction is false after any close, including the
            ' close at the end of a commit or rollback.
            m_Connection = Nothing
            m_TransactionCount = 0

            m_ConnectionOpen = False
        End If

    End Sub


    ''' ================================================================
    ''' <summary>
    ''' BeginTrans method: beginning and managing Transaction
    ''' </summary>
    ''' <remarks>
    ''' This function controls transaction. 
    ''' We should call Commit or Rollback after calling this method.
    ''' </remarks>
    ''' ================================================================

    Public Sub BeginTransaction()
        ' only instantiate and begin a Transaction if we are NOT
        ' already in a Transaction.
        If m_TransactionCount = 0 Then
            ' Create connection if one does not exist. Connection status checking 
            ' is encapsulated in the Open Connection method.
            If Not m_ConnectionOpen Then OpenConnection()

            ' Only the outermost call starts the SQL and file transactions; nested calls only
            ' raise the depth. E.g. three BeginTransaction calls need three CommitTransaction
            ' calls before anything is committed.
            m_Transaction = m_Connection.BeginTransaction()
            m_FileTransactionManager.BeginTransaction()
        End If

        m_TransactionCount += 1

    End Sub

    ''' ================================================================
    ''' <summary>
    ''' CommitTrans method: committing and managing Transaction
    ''' </summary>
    ''' <remarks>
    ''' This is called at the end of a successful Transaction. It ends
    ''' the current transaction, closes the connection object to the
    ''' database and resets the TransactionCount to zero.
    ''' </remarks>
    ''' ================================================================
    Public Sub CommitTransaction()

        ' Committing with no open transaction throws P919 instead of letting the depth go
        ' negative.
        If m_TransactionCount = 0 Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P919, CType(Nothing, String()), ""))
        End If

        ' Transaction may be nested 
        m_TransactionCount -= 1

        Try
            ' we have a successful Transaction, so lets commit to the database
            If m_TransactionCount = 0 Then
                ' Files are committed before the SQL transaction, so if the file commit throws,
                ' the SQL transaction is still open and can be rolled back.
                m_FileTransactionManager.CommitTransaction(False)
                m_Transaction.Commit()
                m_Transaction = Nothing
                ' Closing also resets the depth; the next BeginTransaction opens a new connection.
                CloseConnection()
            End If
        Catch
            ' if the commitFunction is failed, we should rollback 
            ' because there is not enough memory or problem in defFilePath
            ' The file transaction manager will be in restricted mode after a failed
            ' commit. A rollback must be done using the RollbackTransaction method. Therefore,
            ' as the commit failed, the call to commit must be rolled back
            m_TransactionCount = 1
            ' The depth is set back to 1 before rethrowing, so a single RollBackTransaction call
            ' by the caller performs the outermost rollback of both the files and the SQL
            ' transaction.
            Throw
        End Try

    End Sub

    ''' ================================================================
    ''' <summary>
    ''' Rollback method: rolling back Transaction
    ''' </summary>
    ''' <remarks>
    ''' This is called when an Error handled and we want to roll back 
    ''' the current transaction, then closes the connection object to the
    ''' database and resets the TransactionCount to zero.
    ''' </remarks>
    ''' ================================================================
    Public Sub RollBackTransaction()
        ' Rolling back with no open transaction throws P919.
        If m_TransactionCount = 0 Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P919, CType(Nothing, String()), ""))
        End If

        ' Transaction may be nested
        m_TransactionCount -= 1
        ' An inner rollback only lowers the depth; nothing is undone until the outermost call, and
        ' a later CommitTransaction at that level would still commit everything.
        If m_TransactionCount = 0 Then
            Try
                m_FileTransactionManager.RollbackTransaction()
            Finally
                ' In Finally so the SQL transaction is rolled back and the connection closed even
                ' if the file rollback throws; that exception still reaches the caller. The
                ' connection is closed even if the SQL rollback throws as well.
                Try
                    m_Transaction.Rollback()
                Finally
                    m_Transaction = Nothing
                    CloseConnection()
                End Try
            End Try
        End If

    End Sub


    ''' ================================================================
    ''' <summary>
    ''' ExecuteReadQuery method: runs a SQL query and returns the corresponding 
    '''     datatable. 
    ''' </summary>
    ''' <param name="i_Query">SQL query to be run against the database</param>
    ''' <remarks>
    ''' This automatically opens a connection to the underlying database
    ''' and closes it following the completion of the query.
    ''' 
    ''' Any exceptions thrown by the database are passed back
    ''' to the caller.
    ''' </remarks>
    ''' ================================================================
    Public Function ExecuteReadQuery(ByVal i_Query As String) As DataTable
        ' True only if this call opened the connection; a connection already open, as during a
        ' transaction, is left open afterwards.
        Dim blnCloseConnection As Boolean = False
        Try
            ' Create a command adapter that will be used to get the results from the query.
            Dim DBCA As New SqlDataAdapter()

            ' Open a database connection if required.
            If Not m_ConnectionOpen Then
                OpenConnection()
                blnCloseConnection = True
            End If

            ' Create a command object as either a part of a transaction
            ' or as a standalone command.
            If InTransaction Then
                ' Inside a transaction the command must carry the transaction, since SqlClient
                ' refuses commands on a connection with a pending local transaction otherwise.
                DBCA.SelectCommand = New SqlCommand(i_Query, m_Connection, m_Transaction)
            Else
                DBCA.SelectCommand = New SqlCommand(i_Query, m_Connection)
            End If

            ' Fill the datatable with the results and then return the 
            ' datatable to the caller.
            ExecuteReadQuery = New DataTable
            ' A query with no rows still returns a table, with its columns but no rows.
            DBCA.Fill(ExecuteReadQuery)

        Finally
            ' close connection if it was opened explicitly in this function.
            If blnCloseConnection Then
                ' Only a connection opened by this call is closed, so the session of a running
                ' transaction is kept.
                CloseConnection()
            End If

        End Try
    End Function

    ''' ================================================================
    ''' <summary>
    ''' ExecuteWriteQuery method: runs a SQL update query against the DB. 
    ''' </summary>
    ''' 
    ''' <param name="psQuery">SQL query to be run against the database</param>
    ''' <remarks>
    ''' This function automatically opens a connection to the underlying database
    ''' and closes it following the completion of the query.
    ''' 
    ''' The number of records that where updated is returned. Any exceptions 
    ''' thrown by the database are passed back to the caller.
    ''' </remarks>
    ''' ================================================================
    Public Function ExecuteWriteQuery(ByVal psQuery As String) As Integer
        ' Same connection handling as ExecuteReadQuery: a connection opened here is closed again
        ' in Finally.
        Dim blnCloseConnection As Boolean = False

        Try
            If Not m_ConnectionOpen Then
                OpenConnection()
                blnCloseConnection = True
            End If
            Dim cmd As SqlCommand
            If (Me.InTransaction = True) Then
                cmd = New SqlCommand(psQuery, m_Connection, m_Transaction)
            Else
                cmd = New SqlCommand(psQuery, m_Connection)
            End If
            ' Returns the number of rows affected; SQL Server reports -1 for statements that
            ' return no row count.
            ExecuteWriteQuery = cmd.ExecuteNonQuery()
            cmd = Nothing
        Finally
            ' close connection if it was opened explicitly in this function.
            If blnCloseConnection Then
                CloseConnection()
            End If
        End Try
    End Function

    ''' ================================================================
    ''' <summary>
    ''' GetLastInsertID method: return the last ID from a database table 
    '''    when an insert operation occurs 
    ''' </summary>
    ''' ================================================================
    Public Function GetLastInsertID() As Integer
        ' No connection is opened here. @@IDENTITY is per session, so the value only reflects an
        ' insert made on a connection still open, such as inside a transaction; outside one,
        ' ExecuteWriteQuery has already closed its connection.
        Dim cmd As SqlCommand
        Try
            If Me.InTransaction = True Then
                cmd = New SqlCommand("SELECT @@IDENTITY AS LastId", m_Connection, m_Transaction)
            Else
                cmd = New SqlCommand("SELECT @@IDENTITY AS LastId", m_Connection)
            End If
            GetLastInsertID = CInt(cmd.ExecuteScalar)

        Catch ex As Exception
            ' Any failure, including no open connection or a NULL identity, returns -1 instead of
            ' throwing.
            GetLastInsertID = -1
        End Try

    End Function

#End Region

#Region "Public Functions - File actions"
    ''' ========================================================================
    ''' <summary>
    ''' Check for the existence of a file.
    ''' </summary>
    ''' <param name="i_FolderAndFileName"></param>
    ''' <returns>True if the file exists, else false</returns>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Function FileExists(ByVal i_FolderAndFileName As String) As Boolean
        ' All file methods below follow the same rule: inside a transaction the action goes to the
        ' file transaction manager, otherwise it is done on disk at once.
        If InTransaction Then
            FileExists = m_FileTransactionManager.FileExists(i_FolderAndFileName)
        Else
            FileExists = IO.File.Exists(i_FolderAndFileName)
        End If
    End Function

    ''' ========================================================================
    ''' <summary>
    ''' Check for the existence of a folder.
    ''' </summary>
    ''' <param name="i_FolderAndFileName"></param>
    ''' <returns>True if the folder exists, else false</returns>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Function FolderExists(ByVal i_FolderAndFileName As String) As Boolean
        If InTransaction Then
            FolderExists = m_FileTransactionManager.FolderExists(i_FolderAndFileName)
        Else
            FolderExists = IO.Directory.Exists(i_FolderAndFileName)
        End If
    End Function
    ''' ========================================================================
    ''' <summary>
    ''' Copy a file.
    ''' </summary>
    ''' <param name="FromFolderAndFileName">Current location of file</param>
    ''' <param name="ToFolderAndFileName">New location for the file</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub CopyFile(ByVal FromFolderAndFileName As String, ByVal ToFolderAndFileName As String)
        If InTransaction Then
            m_FileTransactionManager.CopyFile(FromFolderAndFileName, ToFolderAndFileName)
        Else
            ' Outside a transaction File.Copy throws if the target already exists.
            IO.File.Copy(FromFolderAndFileName, ToFolderAndFileName)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Move a file.
    ''' </summary>
    ''' <param name="FromFolderAndFileName">Current location of file</param>
    ''' <param name="ToFolderAndFileName">New location for the file</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub MoveFile(ByVal FromFolderAndFileName As String, ByVal ToFolderAndFileName As String)
        If InTransaction Then
            m_FileTransactionManager.MoveFile(FromFolderAndFileName, ToFolderAndFileName)
        Else
            ' Outside a transaction File.Move throws if the target already exists.
            IO.File.Move(FromFolderAndFileName, ToFolderAndFileName)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Delete a file if it exists. This method does not raise an error if the
    ''' file does not exist.
    ''' </summary>
    ''' <param name="FolderAndFileName"></param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub DeleteFileIfExists(ByVal FolderAndFileName As String)
        If InTransaction Then
            m_FileTransactionManager.DeleteFileIfExists(FolderAndFileName)
        Else
            ' The existence check keeps a missing file from being an error.
            If IO.File.Exists(FolderAndFileName) Then
                IO.File.Delete(FolderAndFileName)
            End If
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' If it does not already exist, create the specified folder and ensure that
    ''' the path to the folder also exists.
    ''' </summary>
    ''' <param name="i_FolderName"></param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub RequirePath(ByVal i_FolderName As String)
        If InTransaction Then
            m_FileTransactionManager.RequirePath(i_FolderName)
        Else
            RALVONO.Common.Base.Common.RequirePath(i_FolderName)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Delete the specified folder and its contents if it exists.
    ''' </summary>
    ''' <param name="FolderName"></param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub DeleteFolder(ByVal FolderName As String)
        If InTransaction Then
            m_FileTransactionManager.DeleteFolder(FolderName)
        Else
            ' Deletes the folder with all its contents; a missing folder is ignored.
            If IO.Directory.Exists(FolderName) Then
                IO.Directory.Delete(FolderName, True)
            End If
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Load a file that is stored without a file header.
    ''' </summary>
    ''' <param name="i_Stream">Stream containing file to load</param>
    ''' <param name="i_FolderAndFileName">Name of new file to create</param>
    ''' <param name="i_FileLength">Length of file to load from stream</param>
    ''' <param name="i_CreationDateTime">Original creation time of file. This
    ''' will be applied to the new file</param>
    ''' <param name="i_LastModifiedDateTime">Original last modified time of
    ''' file. This will be applied to the new file</param>
    ''' <param name="i_StoredAtEndOfStream">Indicates if the file is stored at
    ''' the end of the stream. Can only be true if a transaction is active.
    ''' </param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub LoadFileFromStreamWithoutHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, _
            ByVal i_FileLength As Long, _
            ByVal i_CreationDateTime As DateTime, _
            ByVal i_LastModifiedDateTime As DateTime, _
            ByVal i_StoredAtEndOfStream As Boolean)
        If InTransaction Then
            m_FileTransactionManager.LoadFileFromStreamWithoutHeader(i_Stream, i_FolderAndFileName, _
                i_FileLength, i_CreationDateTime, i_LastModifiedDateTime, i_StoredAtEndOfStream)
        Else
            ' Storing at the end of the stream is accepted only inside a transaction; without one
            ' it throws P902. The other stream methods below apply the same rule.
            If i_StoredAtEndOfStream Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P902, _
                    "A file may not be stored at the end of the stream unless a transaction is used.", ""))
            End If

            StreamMethods.StreamLoad_FileWithoutHeader(i_Stream, i_FolderAndFileName, i_FileLength, _
                i_CreationDateTime, i_LastModifiedDateTime, Nothing)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Store a file into a stream without including file header information.
    ''' </summary>
    ''' <param name="i_Stream">Stream to store the file in</param>
    ''' <param name="i_FolderAndFileName">Name of file to be stored</param>
    ''' <param name="i_StoreAtEndOfStream">Indicates if the file is stored at
    ''' the end of the stream. Can only be true if a transaction is active.
    ''' </param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub SaveFileToStreamWithoutHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, _
            ByVal i_StoreAtEndOfStream As Boolean)
        If InTransaction Then
            m_FileTransactionManager.SaveFileToStreamWithoutHeader(i_Stream, i_FolderAndFileName, i_StoreAtEndOfStream)
        Else
            If i_StoreAtEndOfStream Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P902, _
                    "A file may not be stored at the end of the stream unless a transaction is used.", ""))
            End If

            StreamMethods.StreamSave_FileWithoutHeader(i_Stream, i_FolderAndFileName, Nothing)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Load a file that is stored with a file header.
    ''' </summary>
    ''' <param name="i_Stream">Stream containing file to load</param>
    ''' <param name="i_FolderAndFileName">Name of file to be loaded</param>
    ''' <param name="i_StoredAtEndOfStream">Indicates if the file is stored at
    ''' the end of the stream. Can only be true if a transaction is active.
    ''' </param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub LoadFileFromStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_StoredAtEndOfStream As Boolean)
        If InTransaction Then
            m_FileTransactionManager.LoadFileFromStreamWithHeader(i_Stream, i_FolderAndFileName, i_StoredAtEndOfStream)
        Else
            If i_StoredAtEndOfStream Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P902, _
                    "A file may not be stored at the end of the stream unless a transaction is used.", ""))
            End If

            StreamMethods.StreamLoad_FileWithHeader(i_Stream, i_FolderAndFileName, 0, Nothing, False)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Skip a file that is stored with a file header.
    ''' </summary>
    ''' <param name="i_Stream">Stream containing file to skip</param>
    ''' <param name="i_FileStoredAtEndOfStream">True if the file is stored at
    ''' the end of the stream</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub SkipFileInStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FileStoredAtEndOfStream As Boolean)
        ' Skipping always goes through the file transaction manager, inside a transaction or not.
        m_FileTransactionManager.SkipFileInStreamWithHeader(i_Stream, i_FileStoredAtEndOfStream)
    End Sub

    ''' <summary>
    ''' Store a file to a stream with a file header
    ''' </summary>
    ''' <param name="i_Stream">Stream to store file to</param>
    ''' <param name="i_FolderAndFileName">Name of file to be stored</param>
    ''' <param name="i_StoreAtEndOfStream">Indicates if the length of the file is stored at
    ''' the end of the stream. Can only be true if a transaction is active.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub SaveFileToStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_StoreAtEndOfStream As Boolean)
        If InTransaction Then
            m_FileTransactionManager.SaveFileToStreamWithHeader(i_Stream, i_FolderAndFileName, i_StoreAtEndOfStream)
        Else
            If i_StoreAtEndOfStream Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P902, _
                    "A file may not be stored at the end of the stream unless a transaction is used.", ""))
            End If

            StreamMethods.StreamSave_FileWithHeader(i_Stream, i_FolderAndFileName, Nothing, False)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Register an ActiveX module.
    ''' </summary>
    ''' <param name="i_FolderAndFileName"></param>
    ''' <param name="i_ModuleType">Type of ActiveX module</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub RegisterFile(ByVal i_FolderAndFileName As String, ByVal i_ModuleType As enmActiveXRegistrationModuleType)
        If InTransaction Then
            m_FileTransactionManager.RegisterFile(i_FolderAndFileName, i_ModuleType)
        Else
            ActiveXRegistration.Register(i_FolderAndFileName, i_ModuleType)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Unregister an ActiveX module.
    ''' </summary>
    ''' <param name="i_FolderAndFileName"></param>
    ''' <param name="i_ModuleType">Type of ActiveX module</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub UnregisterFile(ByVal i_FolderAndFileName As String, ByVal i_ModuleType As enmActiveXRegistrationModuleType)
        If InTransaction Then
            m_FileTransactionManager.UnregisterFile(i_FolderAndFileName, i_ModuleType)
        Else
            ActiveXRegistration.Unregister(i_FolderAndFileName, i_ModuleType)
        End If
    End Sub

    ''' ========================================================================
    ''' <summary>
    ''' Install a .NET assembly into the GAC (Global Assembly Cache).
    ''' </summary>
    ''' <param name="i_FolderAndFileName">Name of the assembly</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Public Sub InstallAssemblyIntoGAC(ByVal i_FolderAndFileName As String)
        If InTransaction Then
            m_FileTransactionManager.InstallAssemblyIntoGAC(i_FolderAndFileName)
        Else
            Try
                GACManagedAccess.AssemblyCache.InstallAssembly(i_FolderAndFileName, Nothing, GACManagedAccess.AssemblyCommitFlags.Default)
            Catch ex As Exception
                ' Any install failure is rethrown as E905 naming the assembly file, with the
                ' original exception attached.
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E905, i_FolderAndFileName, ex))
            End Try
        End If
    End Sub
#End Region

#Region "Private Functions"
    ''' ========================================================================
    ''' <summary>
    ''' Raise an event to indicate progress of the file transaction manager.
    ''' </summary>
    ''' <param name="i_Progress">Current stage of progress</param>
    ''' <param name="i_ProgressMessage">Current progress message</param>
    ''' <param name="i_ActionIndex">Current action index</param>
    ''' <param name="i_IsInMidAction">Indicates if progress in mid-action</param>
    ''' <param name="o_Cancel">Set to true to cancel the operation</param>
    ''' <remarks></remarks>
    ''' ========================================================================
    Private Sub FileTransactionManager_Progress(ByVal i_Progress As Single, ByVal i_ProgressMessage As String, _
            ByVal i_ActionIndex As Integer, _
            ByVal i_IsInMidAction As Boolean, _
            ByRef o_Cancel As Boolean) Handles m_FileTransactionManager.Progress

        ' Action index and mid-action flag are not passed on. Cancel is passed by reference, so a
        ' handler that sets it passes the cancel back to the file transaction manager.
        RaiseEvent Progress(ProgressObject, i_Progress, i_ProgressMessage, o_Cancel)
    End Sub
#End Region

End Class
