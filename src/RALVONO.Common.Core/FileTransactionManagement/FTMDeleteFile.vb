Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Common

Namespace FileTransactionManagement
  ''' <summary>
  ''' A delete is done as a move into the temp folder so that rollback can restore the file. The
  ''' file is only really deleted on Commit.
  ''' </summary>
  Friend Class FTMDeleteFile
    Inherits FileTransactionAction

#Region "Constants"
    Private Const cvProgressLength As Long = 50
#End Region

#Region "Member Vars"
    Private m_FileTransactionManager As FileTransactionManager
    Private m_OriginalFolderAndFileName As String
    Private m_TemporaryFolderAndFileName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                   ByVal i_FolderAndFileName As String, _
                   ByVal i_TempFolder As String)

      MyBase.New(cvProgressLength, _
                 String.Format(TextTranslation.FTM_DeletingFile, Path.GetFileName(i_FolderAndFileName)))

      m_FileTransactionManager = i_FileTransactionManager
      m_OriginalFolderAndFileName = i_FolderAndFileName
      ' The GUID name keeps several deletions into the same temp folder from colliding.
      m_TemporaryFolderAndFileName = Path.Combine(i_TempFolder, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted")

    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property FolderAndFileName() As String
      Get
        Return m_OriginalFolderAndFileName
      End Get
    End Property
#End Region

#Region "Overrides"
    Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

      m_FileTransactionManager.DebugFTM("FTMDeleteFile - Process: Moving '" & m_OriginalFolderAndFileName & "' to '" & m_TemporaryFolderAndFileName & "'")

      Base.Common.SetFileReadWrite(m_OriginalFolderAndFileName)
      File.Move(m_OriginalFolderAndFileName, m_TemporaryFolderAndFileName)

    End Sub

    Public Overrides Sub Commit()

      m_FileTransactionManager.DebugFTM("FTMDeleteFile - Commit: Deleting '" & m_TemporaryFolderAndFileName & "'")

      Base.Common.SetFileReadWrite(m_TemporaryFolderAndFileName)
      File.Delete(m_TemporaryFolderAndFileName)

    End Sub

    Public Overrides Sub Rollback()

      ' Later actions may have put a new file at the original path. It is removed first because
      ' File.Move does not overwrite, so the move back would otherwise fail. If Process never moved
      ' the file, the original is still in place and is kept.
      If File.Exists(m_TemporaryFolderAndFileName) AndAlso File.Exists(m_OriginalFolderAndFileName) Then
        m_FileTransactionManager.DebugFTM("FTMDeleteFile - Rollback: Deleting '" & m_OriginalFolderAndFileName & "'")

        Base.Common.SetFileReadWrite(m_OriginalFolderAndFileName)
        File.Delete(m_OriginalFolderAndFileName)
      End If

      ' If Process never moved the file, there is nothing in the temp folder to restore.
      If File.Exists(m_TemporaryFolderAndFileName) Then
        m_FileTransactionManager.DebugFTM("FTMDeleteFile - Rollback: Moving '" & m_TemporaryFolderAndFileName & "' to '" & m_OriginalFolderAndFileName & "'")

        Base.Common.SetFileReadWrite(m_TemporaryFolderAndFileName)
        File.Move(m_TemporaryFolderAndFileName, m_OriginalFolderAndFileName)
      End If

    End Sub

#End Region

  End Class

End Namespace
