' Deletes a folder as a transaction step by first moving it into the temp folder under a new GUID
' name. Rollback can then move it back, and only Commit deletes it for good.
Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Common

Namespace FileTransactionManagement
  Friend Class FTMDeleteFolder
    Inherits FileTransactionAction

#Region "Constants"
    Private Const cvProgressLength As Long = 50
#End Region

#Region "Member Vars"
    Private m_FileTransactionManager As FileTransactionManager
    Private m_OriginalFolderName As String
    Private m_TemporaryFolderName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                   ByVal i_FolderName As String, _
                   ByVal i_TempFolder As String)

      MyBase.New(cvProgressLength, _
                 String.Format(TextTranslation.FTM_DeletingFolder, i_FolderName))

      m_FileTransactionManager = i_FileTransactionManager
      m_OriginalFolderName = i_FolderName
      ' A fresh GUID per action keeps two deleted folders from colliding in the temp folder, since
      ' Directory.Move needs a destination that does not exist.
      m_TemporaryFolderName = Path.Combine(i_TempFolder, GUIDToBracedString(System.Guid.NewGuid) & ".ToBeDeleted")

    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property FolderName() As String
      Get
        Return m_OriginalFolderName
      End Get
    End Property
#End Region

#Region "Overrides"
    Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

      m_FileTransactionManager.DebugFTM("FTMDeleteFolder - Process: Moving '" & m_OriginalFolderName & "' to '" & m_TemporaryFolderName & "'")

      ' Directory.Move cannot cross volumes, so the temp folder must be on the same volume as the
      ' folder being deleted.
      Directory.Move(m_OriginalFolderName, m_TemporaryFolderName)

    End Sub

    Public Overrides Sub Commit()

      m_FileTransactionManager.DebugFTM("FTMDeleteFolder - Commit: Deleting '" & m_TemporaryFolderName & "'")

      ' The delete is recursive because the moved folder still holds all its contents.
      Directory.Delete(m_TemporaryFolderName, True)

    End Sub

    Public Overrides Sub Rollback()

      m_FileTransactionManager.DebugFTM("FTMDeleteFolder - Rollback: Moving '" & m_TemporaryFolderName & "' to '" & m_OriginalFolderName & "'")

      ' This runs only if Process completed, so the GUID-named folder is there to move back.
      Directory.Move(m_TemporaryFolderName, m_OriginalFolderName)

    End Sub

#End Region

  End Class

End Namespace
