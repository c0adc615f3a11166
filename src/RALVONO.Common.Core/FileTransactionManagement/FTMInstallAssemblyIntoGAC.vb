' Installs an assembly into the GAC as a transaction step. The install happens during Process, and
' neither Rollback nor Commit changes it.
Imports System.IO
Imports RALVONO.Common.Base
Imports RALVONO.Common.CSharp.GACManagedAccess

Namespace FileTransactionManagement
  Friend Class FTMInstallAssemblyIntoGAC
    Inherits FileTransactionAction

#Region "Constants"
    Private Const cvProgressLength As Long = 50
#End Region

#Region "Member Vars"
    Private m_FileTransactionManager As FileTransactionManager
    Private m_FolderAndFileName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                   ByVal i_FolderAndFileName As String)

      ' The progress weight is a fixed 50. The manager queues this action only when the file
      ' exists in the transaction's view, so it may be a file an earlier step writes; Process runs
      ' in queue order and will find it in place.
      MyBase.New(cvProgressLength, _
                 String.Format(TextTranslation.FTM_InstallingAssemblyIntoGAC, Path.GetFileName(i_FolderAndFileName)))

      m_FileTransactionManager = i_FileTransactionManager
      m_FolderAndFileName = i_FolderAndFileName

    End Sub
#End Region

#Region "Overrides"

    Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

      m_FileTransactionManager.DebugFTM("FTMInstallAssemblyIntoGAC - Process: Installing '" & m_FolderAndFileName & "' into GAC")

      Try
        AssemblyCache.InstallAssembly(m_FolderAndFileName, Nothing, AssemblyCommitFlags.Force)
      Catch ex As Exception
        ' Any failure from the GAC call is rethrown as an ApplicationException with an E905
        ' message built from the file name and the caught exception.
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E905, m_FolderAndFileName, ex))
      End Try

    End Sub

    Public Overrides Sub Commit()
      ' Nothing to commit

    End Sub

    Public Overrides Sub Rollback()

      m_FileTransactionManager.DebugFTM("FTMInstallAssemblyIntoGAC - Rollback: No action")

    End Sub

#End Region

  End Class

End Namespace
