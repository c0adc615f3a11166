Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Common
Imports RALVONO.Common.Base.Exceptions

Namespace FileTransactionManagement
  ''' <summary>
  ''' Queues file actions, answers existence and size questions against the planned state, and runs
  ''' the actions in order. Afterwards either every action is committed, or the processed ones are
  ''' rolled back in reverse order.
  ''' </summary>
  Public Class FileTransactionManager

#Region "Constants"
    Private Const cARRAY_SIZE_STEP As Integer = 10
#End Region

#Region "Member Vars"
    Private m_Items As New ArrayList
    ''' <summary>
    ''' Sum of the ProgressLength of every queued action; this is the denominator for the progress
    ''' fraction.
    ''' </summary>
    Private m_LengthToDo As Long
    Private m_LengthDone As Long
    ''' <summary>
    ''' Count of actions whose Process finished. Rollback undoes only these, and Commit requires all
    ''' of them.
    ''' </summary>
    Private m_NumItemsDone As Integer
    Private m_TempFolderName As String
    Private m_CurrentActionIndex As Integer
#End Region

#Region "Events"
    ''' <summary>
    ''' i_Progress runs from 0 to 1. A handler that sets o_Cancel to True makes processing throw
    ''' CancelException.
    ''' </summary>
    Public Event Progress(ByVal i_Progress As Single, ByVal i_ProgressMessage As String, ByVal i_ActionIndex As Integer, ByVal i_IsInMidAction As Boolean, ByRef o_Cancel As Boolean)
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_TempFolderName As String)
      m_TempFolderName = i_TempFolderName

    End Sub
#End Region

#Region "Public Methods"

#Region "Transaction handling functions"

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''    This function clears all action items, cancelling any existing transaction.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub Clear()

      ' Forgets the queued actions without undoing any that were already processed.
      m_Items.Clear()
      m_LengthToDo = 0
      m_LengthDone = 0
      m_NumItemsDone = 0

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''    This function starts a new file transaction
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub BeginTransaction()

      Clear()

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''    This function commits the existing file transaction and then starts a new transaction
    ''' </summary>
    ''' <param name="i_CancelOnCompletion">
    ''' Optional: Terminate the transaction thread after commit is complete (if it is a thread)
    ''' </param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub CommitTransaction(Optional ByVal i_CancelOnCompletion As Boolean = False)

      ' If an action fails or is cancelled, the exception leaves here with nothing committed. The
      ' caller must then call RollbackTransaction.
      ProcessActions()

      ' Throws after every action has been processed but before any commit, so a later rollback
      ' undoes them all.
      If i_CancelOnCompletion Then
        Throw New CancelException
      End If

      CommitActions()

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''    This function rolls back a file transaction
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub RollbackTransaction()

      RollbackActions()

    End Sub

#End Region

#Region "Action declaration functions"

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Copies a file from i_FromFolderAndFileName to i_ToFolderAndFileName.
    '''   Both file names must include the extension.
    '''
    '''   If i_ToFolderAndFileName already exists, it will be moved to a temp directory.
    ''' </summary>
    ''' <param name="i_FromFolderAndFileName">The file to be copied</param>
    ''' <param name="i_ToFolderAndFileName">The file to be copied to</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub CopyFile(ByVal i_FromFolderAndFileName As String, ByVal i_ToFolderAndFileName As String)

      ' This is queued, not created now. It is queued ahead of the copy so the folder exists when
      ' the copy runs.
      RequirePath(Path.GetDirectoryName(i_ToFolderAndFileName))

      ' The existing target is moved aside to a unique temp name so that File.Copy, which does not
      ' overwrite, can succeed.
      If FileExists(i_ToFolderAndFileName) Then
        AddAction(New FTMMoveFile(Me, i_ToFolderAndFileName, Path.Combine(m_TempFolderName, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted"), True))
      End If

      AddAction(New FTMCopyFile(Me, i_FromFolderAndFileName, i_ToFolderAndFileName))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Move a file from i_FromFolderAndFileName to i_ToFolderAndFileName.
    '''   Both file names must include the extension.
    '''
    '''   If i_ToFolderAndFileName already exists, it will be moved to a temp directory.
    ''' </summary>
    ''' <param name="i_FromFolderAndFileName">The file to be moved</param>
    ''' <param name="i_ToFolderAndFileName">The file to be moved to</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub MoveFile(ByVal i_FromFolderAndFileName As String, ByVal i_ToFolderAndFileName As String)

      RequirePath(Path.GetDirectoryName(i_ToFolderAndFileName))

      If FileExists(i_ToFolderAndFileName) Then
        AddAction(New FTMMoveFile(Me, i_ToFolderAndFileName, Path.Combine(m_TempFolderName, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted"), True))
      End If

      ' The move-aside must be queued before this move so that the target path is free when the
      ' move runs.
      AddAction(New FTMMoveFile(Me, i_FromFolderAndFileName, i_ToFolderAndFileName, False))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Copy a file from i_Stream
    '''
    '''   If i_FolderAndFileName already exists, it will be moved to a temp directory.
    ''' </summary>
    ''' <param name="i_Stream">The stream to read the file from</param>
    ''' <param name="i_FolderAndFileName">The file to be saved as. Extension required.</param>
    ''' <param name="i_FileLength">The file length to be set in the stream header</param>
    ''' <param name="i_CreationDateTime">The file creation time to be set in the stream header</param>
    ''' <param name="i_LastModifiedDateTime">
    '''   The file last modified time to be set in the stream header.  Note that this must be
    '''   greater than the created date time (or ArgumentOutOfRangeException is thrown).
    ''' </param>
    ''' <param name="i_StoredAtEndOfStream">
    '''   If True, old SLX format in which actual file is stored after the stream header.
    '''   If False, actual file is stored after the stream header.
    ''' </param>
    ''' <remarks>A header must have been read from, or written to, i_Stream before calling this function
    ''' </remarks>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub LoadFileFromStreamWithoutHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_FileLength As Long, ByVal i_CreationDateTime As Date, ByVal i_LastModifiedDateTime As Date, ByVal i_StoredAtEndOfStream As Boolean)

      RequirePath(Path.GetDirectoryName(i_FolderAndFileName))

      If FileExists(i_FolderAndFileName) Then
        AddAction(New FTMMoveFile(Me, i_FolderAndFileName, Path.Combine(m_TempFolderName, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted"), True))
      End If

      ' The declared length becomes this action's progress length and the size that GetFileSize
      ' reports for this path.
      AddAction(New FTMLoadFileFromStreamWithoutHeader(Me, i_Stream, i_FolderAndFileName, i_FileLength, i_CreationDateTime, i_LastModifiedDateTime, i_StoredAtEndOfStream))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Copy a file from i_Stream
    '''
    '''   If i_FolderAndFileName already exists, it will be moved to a temp directory.
    ''' </summary>
    ''' <param name="i_Stream">The stream to read the file from</param>
    ''' <param name="i_FolderAndFileName">The file to be saved as. Extension required.</param>
    ''' <param name="i_StoredAtEndOfStream">
    '''   If True, old SLX format in which actual file is stored after the stream header.
    '''   If False, actual file is stored after the stream header.
    ''' </param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub LoadFileFromStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_StoredAtEndOfStream As Boolean)

      RequirePath(Path.GetDirectoryName(i_FolderAndFileName))

      If FileExists(i_FolderAndFileName) Then
        AddAction(New FTMMoveFile(Me, i_FolderAndFileName, Path.Combine(m_TempFolderName, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted"), True))
      End If

      AddAction(New FTMLoadFileFromStreamWithHeader(Me, i_Stream, i_FolderAndFileName, i_StoredAtEndOfStream))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Skips over a file + stream header from i_Stream
    ''' </summary>
    ''' <param name="i_Stream">The stream to read the file from</param>
    ''' <param name="i_FileStoredAtEndOfStream">
    '''   If True, old SLX format in which actual file is stored after the stream header.
    '''   If False, actual file is stored after the stream header.
    ''' </param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SkipFileInStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FileStoredAtEndOfStream As Boolean)

      ' Unlike the other methods, this reads the stream immediately instead of queuing an action.
      FTMLoadFileFromStreamWithHeader.Skip(i_Stream, i_FileStoredAtEndOfStream)

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Writes a file to the stream (without header)
    ''' </summary>
    ''' <param name="i_Stream">The stream to write the file to</param>
    ''' <param name="i_FolderAndFileName">The file to be written</param>
    ''' <param name="i_StoreAtEndOfStream">
    '''   If True, old SLX format in which actual file is stored after the stream header.
    '''   If False, actual file is stored after the stream header.
    ''' </param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveFileToStreamWithoutHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_StoreAtEndOfStream As Boolean)

      ' Queued, not written now. Several saves to one stream are written in the order they were
      ' queued.
      AddAction(New FTMSaveFileToStreamWithoutHeader(Me, i_Stream, i_FolderAndFileName, i_StoreAtEndOfStream))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Writes a file to the stream (including header)
    ''' </summary>
    ''' <param name="i_Stream">The stream to write the file to</param>
    ''' <param name="i_FolderAndFileName">The file to be written</param>
    ''' <param name="i_StoreAtEndOfStream">
    '''   If True, old SLX format in which actual file is stored after the stream header.
    '''   If False, actual file is stored after the stream header.
    ''' </param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveFileToStreamWithHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, ByVal i_StoreAtEndOfStream As Boolean)

      AddAction(New FTMSaveFileToStreamWithHeader(Me, i_Stream, i_FolderAndFileName, i_StoreAtEndOfStream))

    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Drops the referenced file to a temp folder.  The move is rolled back if the transaction
    '''   is cancelled.
    ''' </summary>
    ''' <param name="i_FolderAndFileName">the name of the file to drop</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub DeleteFileIfExists(ByVal i_FolderAndFileName As String)
      ' A file missing in the transaction's view is a no-op. A file queued to be created earlier
      ' does count as existing.
      If FileExists(i_FolderAndFileName) Then
        AddAction(New FTMDeleteFile(Me, i_FolderAndFileName, m_TempFolderName))
      End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   ActiveX register file
    ''' </summary>
    ''' <param name="i_FileName"></param>
    ''' <param name="i_ModuleType"></param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub RegisterFile(ByVal i_FileName As String, ByVal i_ModuleType As enmActiveXRegistrationModuleType)
      ' Silently skipped when the file does not exist, either on disk or as a planned creation.
      If FileExists(i_FileName) Then
        AddAction(New FTMRegisterFile(Me, i_FileName, i_ModuleType))
      End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   ActiveX unregister file
    ''' </summary>
    ''' <param name="i_FileName"></param>
    ''' <param name="i_ModuleType"></param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub UnregisterFile(ByVal i_FileName As String, ByVal i_ModuleType As enmActiveXRegistrationModuleType)
      If FileExists(i_FileName) Then
        AddAction(New FTMUnregisterFile(Me, i_FileName, i_ModuleType))
      End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Installs a strong named assembly into the GAC
    ''' </summary>
    ''' <param name="i_FileName"></param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub InstallAssemblyIntoGAC(ByVal i_FileName As String)
      If FileExists(i_FileName) Then
        AddAction(New FTMInstallAssemblyIntoGAC(Me, i_FileName))
      End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Creates the folder if it doesn't exist
    ''' </summary>
    ''' <param name="i_FolderName">The folder to require</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub RequirePath(ByVal i_FolderName As String)
      ' The existence test counts planned creations, so requiring the same path twice queues only
      ' one action.
      If Not FolderExists(i_FolderName) Then
        AddAction(New FTMCreatePath(Me, i_FolderName))
      End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Drops the given folder and its contents. It will remain in place until the transaction
    '''   is committed.
    ''' </summary>
    ''' <param name="i_FolderName">The folder to drop</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub DeleteFolder(ByVal i_FolderName As String)
      If FolderExists(i_FolderName) Then
        AddAction(New FTMDeleteFolder(Me, i_FolderName, m_TempFolderName))
      End If
    End Sub

#End Region

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Returns true if the given file exists in the context of this transaction
    ''' </summary>
    ''' <param name="i_FolderAndFileName">File to check</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FileExists(ByVal i_FolderAndFileName As String) As Boolean
      ' Scans from the newest action to the oldest, so the latest action touching the path
      ' decides. The disk is consulted only if no action matches. Names are compared as exact,
      ' case-sensitive strings.
      Dim l_Index As Integer
      Dim l_Item As FileTransactionAction
      Dim l_Copy As FTMCopyFile
      Dim l_SaveFile As FTMLoadFileFromStreamWithHeader
      Dim l_WriteFile As FTMLoadFileFromStreamWithoutHeader
      Dim l_MoveFile As FTMMoveFile
      Dim l_Delete As FTMDeleteFile
      Dim l_DeleteFolder As FTMDeleteFolder

      For l_Index = m_Items.Count - 1 To 0 Step -1
        l_Item = CType(m_Items(l_Index), FileTransactionAction)

        If TypeOf l_Item Is FTMDeleteFile Then
          ' File has been deleted
          l_Delete = CType(m_Items(l_Index), FTMDeleteFile)
          If l_Delete.FolderAndFileName = i_FolderAndFileName Then
            Return False
          End If

        ElseIf TypeOf l_Item Is FTMDeleteFolder Then
          l_DeleteFolder = CType(m_Items(l_Index), FTMDeleteFolder)
          ' A file inside, or equal to, a folder queued for deletion counts as gone.
          If IsPathChildOfPathOrEqualToPath(l_DeleteFolder.FolderName, i_FolderAndFileName) Then
            Return False
          End If

        ElseIf TypeOf l_Item Is FTMMoveFile Then
          l_MoveFile = CType(m_Items(l_Index), FTMMoveFile)
          If l_MoveFile.FromFolderAndFileName = i_FolderAndFileName Then
            Return False
          ElseIf l_MoveFile.ToFolderAndFileName = i_FolderAndFileName Then
            Return True
          End If

        ElseIf TypeOf l_Item Is FTMCopyFile Then
          l_Copy = CType(m_Items(l_Index), FTMCopyFile)
          If l_Copy.ToFolderAndFileName = i_FolderAndFileName Then
            Return True
          End If

        ElseIf TypeOf l_Item Is FTMLoadFileFromStreamWithHeader Then
          l_SaveFile = CType(m_Items(l_Index), FTMLoadFileFromStreamWithHeader)
          If l_SaveFile.FolderAndFileName = i_FolderAndFileName Then
            Return True
          End If

        ElseIf TypeOf l_Item Is FTMLoadFileFromStreamWithoutHeader Then
          l_WriteFile = CType(m_Items(l_Index), FTMLoadFileFromStreamWithoutHeader)
          If l_WriteFile.FolderAndFileName = i_FolderAndFileName Then
            Return True
          End If

        End If
      Next

      Return File.Exists(i_FolderAndFileName)

    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Returns true if the given folder exists in the context of this transaction
    ''' </summary>
    ''' <param name="i_FolderName">Folder to check</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FolderExists(ByVal i_FolderName As String) As Boolean
      ' A folder counts as existing if it equals, or is an ancestor of, a path queued for
      ' creation. Deletion of that folder or of any ancestor makes it count as gone.
      Dim l_Index As Integer
      Dim l_Item As FileTransactionAction
      Dim l_DeleteFolder As FTMDeleteFolder
      Dim l_CreatePath As FTMCreatePath

      For l_Index = m_Items.Count - 1 To 0 Step -1
        l_Item = CType(m_Items(l_Index), FileTransactionAction)

        If TypeOf l_Item Is FTMDeleteFolder Then
          l_DeleteFolder = CType(m_Items(l_Index), FTMDeleteFolder)
          If IsPathChildOfPathOrEqualToPath(l_DeleteFolder.FolderName, i_FolderName) Then
            Return False
          End If

        ElseIf TypeOf l_Item Is FTMCreatePath Then
          l_CreatePath = CType(m_Items(l_Index), FTMCreatePath)
          ' The arguments are reversed from the delete check above. For example, a queued C:\A\B\C
          ' makes C:\A\B report True.
          If IsPathChildOfPathOrEqualToPath(i_FolderName, l_CreatePath.FolderName) Then
            Return True
          End If

        End If
      Next

      Return Directory.Exists(i_FolderName)

    End Function

#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Follows queued copies and moves backwards to the file's source. For example, after queuing a
    ''' copy from X to Y, asking for Y returns X's size on disk. A queued stream load returns its
    ''' declared length. Throws if the file is deleted along the way or does not exist.
    ''' </summary>
    Friend Function GetFileSize(ByVal i_FolderAndFileName As String) As Long

      Dim l_Index As Integer
      Dim l_Item As FileTransactionAction
      Dim l_FolderAndFileName As String

      l_FolderAndFileName = i_FolderAndFileName

      For l_Index = m_Items.Count - 1 To 0 Step -1
        l_Item = CType(m_Items(l_Index), FileTransactionAction)

        If TypeOf l_Item Is FTMCopyFile Then
          ' File has been copied; In following loops iterations we will
          ' take the original file into consideration
          If CType(l_Item, FTMCopyFile).ToFolderAndFileName = l_FolderAndFileName Then
            l_FolderAndFileName = CType(l_Item, FTMCopyFile).FromFolderAndFileName
          End If

        ElseIf TypeOf l_Item Is FTMMoveFile Then
          ' File has been moved; In following loops iterations we will
          ' take the original file into consideration
          If CType(l_Item, FTMMoveFile).ToFolderAndFileName = l_FolderAndFileName Then
            l_FolderAndFileName = CType(l_Item, FTMMoveFile).FromFolderAndFileName
          End If

        ElseIf TypeOf l_Item Is FTMDeleteFile Then
          ' File has been deleted
          If CType(l_Item, FTMDeleteFile).FolderAndFileName = l_FolderAndFileName Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E918, l_FolderAndFileName, ""))
          End If

        ElseIf TypeOf l_Item Is FTMDeleteFolder Then
          ' File may be deleted
          If IsPathChildOfPathOrEqualToPath(CType(l_Item, FTMDeleteFolder).FolderName, Path.GetDirectoryName(l_FolderAndFileName)) Then
            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E918, l_FolderAndFileName, ""))
          End If

        ElseIf TypeOf l_Item Is FTMLoadFileFromStreamWithoutHeader Then
          ' File will be saved
          If CType(l_Item, FTMLoadFileFromStreamWithoutHeader).FolderAndFileName = l_FolderAndFileName Then
            Return CType(l_Item, FTMLoadFileFromStreamWithoutHeader).FileLength
          End If

        ElseIf TypeOf l_Item Is FTMLoadFileFromStreamWithHeader Then
          ' File will be saved
          If CType(l_Item, FTMLoadFileFromStreamWithHeader).FolderAndFileName = l_FolderAndFileName Then
            Return CType(l_Item, FTMLoadFileFromStreamWithHeader).FileLength
          End If

        End If
      Next

      If File.Exists(l_FolderAndFileName) Then
        ' Get file size
        Return Base.Common.GetFileSize(l_FolderAndFileName)
      End If

      Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E918, l_FolderAndFileName, ""))

    End Function
#End Region

#Region "Private Methods"
    Private Sub ProcessActions()

      Dim l_Index As Integer
      Dim l_Action As FileTransactionAction

      ' Reset so that progress restarts from zero. m_LengthToDo is kept, since it is set only as
      ' actions are queued.
      m_LengthDone = 0
      m_NumItemsDone = 0

      For l_Index = 0 To m_Items.Count - 1
        m_CurrentActionIndex = l_Index
        l_Action = CType(m_Items(l_Index), FileTransactionAction)
        ' Avoid speed calculation error by notifying minimum time period elapsed
        ' beginning at this event notification
        ActionProgress(0, l_Action.ProgressMessage, False)
        l_Action.Process(AddressOf ActionProgress)

        ' If Process throws, this action is not counted, so rollback will not call Rollback on it.
        m_NumItemsDone += 1 ' Increment only if no throw
        ' The following should never reach 100% - It does to avoid rounding issues
        ActionProgress(l_Action.ProgressLength, l_Action.ProgressMessage, False)

        m_LengthDone += l_Action.ProgressLength
      Next

    End Sub

    Private Sub ActionProgress(ByVal i_LengthDone As Long, ByVal i_ProgressMessage As String, ByVal i_IsInMidAction As Boolean)

      Dim l_Cancel As Boolean

      ' A zero total would divide by zero, so 1 is reported instead.
      If m_LengthToDo <> 0 Then
        RaiseEvent Progress(CSng(m_LengthDone + i_LengthDone) / CSng(m_LengthToDo), i_ProgressMessage, m_CurrentActionIndex, i_IsInMidAction, l_Cancel)
      Else
        ' 0 progress should not be sent in this situation
        RaiseEvent Progress(1, i_ProgressMessage, m_CurrentActionIndex, i_IsInMidAction, l_Cancel)
      End If

      If l_Cancel Then
        ' Cancellation surfaces as an exception from inside the current action's progress, or just
        ' before or after its Process call.
        Throw New CancelException
      End If

    End Sub

    Private Sub CommitActions()

      Dim l_Index As Integer

      ' Commit runs only once every queued action has been processed.
      If m_NumItemsDone <> m_Items.Count Then
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P945, "Commit called before all actions processed", ""))
      End If

      Try
        For l_Index = 0 To m_Items.Count - 1
          CType(m_Items(l_Index), FileTransactionAction).Commit()
        Next
      Catch ex As Exception
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E917, ex))
      Finally
        ' The queue is cleared even if a commit step fails. Later commits are then skipped, and
        ' their temp files stay.
        Clear()
      End Try

    End Sub

    Private Sub RollbackActions()

      Dim l_Index As Integer

      Try
        ' Reverse order undoes later steps first. For example, a copied file is deleted before the
        ' created folder that holds it, which FTMCreatePath needs because it deletes only empty
        ' folders.
        For l_Index = m_NumItemsDone - 1 To 0 Step -1
          CType(m_Items(l_Index), FileTransactionAction).Rollback()
        Next
      Catch ex As Exception
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E916, ex))
      Finally
        ' Cleared even when a rollback step fails, so the remaining steps are not undone.
        Clear()
      End Try

    End Sub

    Private Sub AddAction(ByVal i_Action As FileTransactionAction)

      m_Items.Add(i_Action)
      ' Only this adds to the total, and only Clear resets it.
      m_LengthToDo += i_Action.ProgressLength

    End Sub

    ''' <summary>
    ''' True when the child equals the parent or lies beneath it. A trailing separator is dropped
    ''' first, so "C:\A\" matches "C:\A". The comparison is exact and case-sensitive.
    ''' </summary>
    Private Function IsPathChildOfPathOrEqualToPath(ByVal ParentFolderName As String, ByVal ChildFolderName As String) As Boolean

      If Right(ParentFolderName, 1) = Path.DirectorySeparatorChar Then
        ParentFolderName = Left(ParentFolderName, Len(ParentFolderName) - 1)
      End If

      If Right(ChildFolderName, 1) = Path.DirectorySeparatorChar Then
        ChildFolderName = Left(ChildFolderName, Len(ChildFolderName) - 1)
      End If

      If ParentFolderName = ChildFolderName Then
        Return True

      Else
        Dim l_Parent As String

        l_Parent = String.Empty
        ' Walks the child up one level at a time until the root.
        While Me.GetParent(ChildFolderName, l_Parent)
          If ParentFolderName = l_Parent Then
            Return True
          End If

          ChildFolderName = l_Parent
        End While

        Return False
      End If

    End Function

    Private Function GetParent(ByRef Child As String, ByRef Parent As String) As Boolean

      ' Stops at the root, where no further parent exists.
      If Child = Path.GetPathRoot(Child) Then
        Return False
      End If

      Parent = Path.GetDirectoryName(Child)
      Return True

    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Has no body, so every debug message passed here is discarded.
    ''' </summary>
    Friend Sub DebugFTM(ByVal i_Message As String)
      ' Used if we need some debugging inside FTM
    End Sub
#End Region

  End Class

End Namespace
