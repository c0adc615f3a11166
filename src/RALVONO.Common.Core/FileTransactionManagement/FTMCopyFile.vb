' Copies one file as a step of a file transaction: Process makes the copy, Rollback deletes it,
' and Commit has nothing left to do.
Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Common

Namespace FileTransactionManagement
  Friend Class FTMCopyFile
    Inherits FileTransactionAction

#Region "Member Vars"
    Private m_FileTransactionManager As FileTransactionManager
    Private m_FromFolderAndFileName As String
    Private m_ToFolderAndFileName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                   ByVal i_FromFolderAndFileName As String, _
                   ByVal i_ToFolderAndFileName As String)

      ' The progress weight is the source size from the manager, which follows earlier queued
      ' copies, moves and stream loads back to their source and throws if the file is deleted or
      ' missing.
      MyBase.New(i_FileTransactionManager.GetFileSize(i_FromFolderAndFileName), _
                 String.Format(TextTranslation.FTM_CopyingFile, Path.GetFileName(i_FromFolderAndFileName)))

      m_FileTransactionManager = i_FileTransactionManager
      m_FromFolderAndFileName = i_FromFolderAndFileName
      m_ToFolderAndFileName = i_ToFolderAndFileName

    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property FromFolderAndFileName() As String
      Get
        Return m_FromFolderAndFileName
      End Get
    End Property

    Public ReadOnly Property ToFolderAndFileName() As String
      Get
        Return m_ToFolderAndFileName
      End Get
    End Property
#End Region

#Region "Overrides"

    Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

      m_FileTransactionManager.DebugFTM("FTMCopyFile - Process: Copying '" & m_FromFolderAndFileName & "' to '" & m_ToFolderAndFileName & "'")

      ' No overwrite is allowed here, so the manager's CopyFile first queues a move of any
      ' existing target to the temp folder.
      File.Copy(m_FromFolderAndFileName, m_ToFolderAndFileName)

    End Sub

    Public Overrides Sub Commit()
      ' Nothing to commit

    End Sub

    ''' <summary>
    ''' Rollback runs only for actions whose Process completed, latest first. The copy therefore
    ''' exists here, and it is removed before an earlier queued move restores the old target.
    ''' </summary>
    Public Overrides Sub Rollback()

      m_FileTransactionManager.DebugFTM("FTMCopyFile - Rollback: Deleting '" & m_ToFolderAndFileName & "'")

      Base.Common.SetFileReadWrite(m_ToFolderAndFileName)
      File.Delete(m_ToFolderAndFileName)

    End Sub

#End Region

  End Class

End Namespace
