' Creates a folder, including any missing parents, as a transaction step. On rollback it removes
' only the levels that did not exist when the action was queued.
Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Common

Namespace FileTransactionManagement
  Friend Class FTMCreatePath
    Inherits FileTransactionAction

#Region "Constants"
    Private Const cvProgressLength As Long = 50
#End Region

#Region "Member Vars"
    Private m_FileTransactionManager As FileTransactionManager
    Private m_FolderName As String
    Private m_OriginalFolderName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                   ByVal i_FolderName As String)

      MyBase.New(cvProgressLength, _
                 String.Format(TextTranslation.FTM_CreatingPath, i_FolderName))

      m_FileTransactionManager = i_FileTransactionManager
      m_FolderName = i_FolderName
      m_OriginalFolderName = m_FolderName

      ' Walks up to the nearest folder that exists in the transaction's view, counting earlier
      ' queued creates and deletes. For example, for C:\A\B\C with only C:\A present, the original
      ' becomes C:\A.
      While Not m_FileTransactionManager.FolderExists(m_OriginalFolderName)
        m_OriginalFolderName = Path.GetDirectoryName(m_OriginalFolderName)
      End While

    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property FolderName() As String
      Get
        Return m_FolderName
      End Get
    End Property
#End Region

#Region "Overrides"
    Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

      m_FileTransactionManager.DebugFTM("FTMCreatePath - Process: Create '" & m_FolderName & "'")

      Base.Common.RequirePath(m_FolderName)

    End Sub

    Public Overrides Sub Commit()
      ' Nothing to commit

    End Sub

    Public Overrides Sub Rollback()
      Dim l_Folder As String

      m_FileTransactionManager.DebugFTM("FTMCreatePath - Rollback: Reducing '" & m_FolderName & "' to '" & m_OriginalFolderName & "'")

      l_Folder = m_FolderName
      ' Deletes from the deepest level up to, but not including, the original, comparing names
      ' case-insensitively. If the original is a folder that an earlier action creates, that
      ' action's own rollback runs after this one and removes the rest.
      While String.Compare(LCase(l_Folder), LCase(m_OriginalFolderName)) <> 0
        If Not Directory.Exists(l_Folder) Then
          ' Something's gone wrong with our copy; give up
          Exit While
        End If

        Try
          ' This delete is not recursive, so a level that still holds files fails and stops the
          ' rollback with a P913 message naming that folder.
          Directory.Delete(l_Folder)
        Catch ex As Exception
          Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P913, l_Folder, ex))
        End Try

        l_Folder = Path.GetDirectoryName(l_Folder)
      End While

    End Sub

#End Region

  End Class

End Namespace
