Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that registers an ActiveX module. Rollback unregisters the same file with
    ''' the same module type.
    ''' </summary>
    Friend Class FTMRegisterFile
        Inherits FileTransactionAction

        ''' <summary>
        ''' Fixed progress weight, since registration has no byte count to report.
        ''' </summary>
        Private Const cvProgressLength As Long = 50

        Private m_FileTransactionManager As FileTransactionManager
        Private m_FileName As String
        Private m_ModuleType As Base.enmActiveXRegistrationModuleType

        Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                       ByVal i_FolderAndFileName As String, _
                       ByVal i_ModuleType As Base.enmActiveXRegistrationModuleType)
            MyBase.New(cvProgressLength, String.Format(TextTranslation.FTM_RegisteringFile, System.IO.Path.GetFileName(i_FolderAndFileName)))

            m_FileTransactionManager = i_FileTransactionManager
            m_FileName = i_FolderAndFileName
            m_ModuleType = i_ModuleType
        End Sub

        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            m_FileTransactionManager.DebugFTM("FTMRegisterFile - Process: Registering '" & m_FileName & "'")
            ' No progress callback is invoked. The fixed weight stands for the whole step.
            ActiveXRegistration.Register(m_FileName, m_ModuleType)
        End Sub

        Public Overrides Sub Commit()
        End Sub

        ''' <summary>
        ''' Reverses Process by unregistering with the module type stored at construction.
        ''' </summary>
        Public Overrides Sub Rollback()
            m_FileTransactionManager.DebugFTM("FTMRegisterFile - Rollback: Unregistering '" & m_FileName & "'")
            ActiveXRegistration.Unregister(m_FileName, m_ModuleType)
        End Sub
    End Class

End Namespace
