Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that moves a file. Commit deletes the moved copy only when the target is
    ''' a temporary folder. Rollback puts the file back at its source path.
    ''' </summary>
    Friend Class FTMMoveFile
        Inherits FileTransactionAction

        Private m_FileTransactionManager As FileTransactionManager
        Private m_FromFolderAndFileName As String
        Private m_ToFolderAndFileName As String
        ''' <summary>
        ''' True when the target is a holding location whose contents Commit discards.
        ''' </summary>
        Private m_TargetIsTempFolder As Boolean

        Public ReadOnly Property FromFolderAndFileName As String
            Get
                Return m_FromFolderAndFileName
            End Get
        End Property
        Public ReadOnly Property ToFolderAndFileName As String
            Get
                Return m_ToFolderAndFileName
            End Get
        End Property

        Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                       ByVal i_FromFolderAndFileName As String, _
                       ByVal i_ToFolderAndFileName As String, _
                       ByVal i_TargetIsTempFolder As Boolean)

            ' The source file's size is read during construction, so the source must exist when
            ' the action is created.
            MyBase.New(i_FileTransactionManager.GetFileSize(i_FromFolderAndFileName), String.Format(TextTranslation.FTM_MovingFile, System.IO.Path.GetFileName(i_FromFolderAndFileName)))

            m_FileTransactionManager = i_FileTransactionManager
            m_FromFolderAndFileName = i_FromFolderAndFileName
            m_ToFolderAndFileName = i_ToFolderAndFileName
            m_TargetIsTempFolder = i_TargetIsTempFolder
        End Sub

        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            m_FileTransactionManager.DebugFTM("FTMMoveFile - Process: Moving '" & m_FromFolderAndFileName & "' to '" & m_ToFolderAndFileName & "'")
            ' File.Move with two arguments throws if the target path already exists, so no
            ' existing file is overwritten here.
            System.IO.File.Move(m_FromFolderAndFileName, m_ToFolderAndFileName)
        End Sub

        ''' <summary>
        ''' For a temporary target, a committed move means the file is discarded.
        ''' </summary>
        Public Overrides Sub Commit()
            If m_TargetIsTempFolder Then
                System.IO.File.Delete(m_ToFolderAndFileName)
            End If
        End Sub

        ''' <summary>
        ''' Anything at the source path is cleared first, because File.Move will not overwrite. Then
        ''' the moved file is returned there. Each step runs only if its file exists, so Rollback
        ''' also copes with a Process that never ran or failed part way.
        ''' </summary>
        Public Overrides Sub Rollback()
            If System.IO.File.Exists(m_FromFolderAndFileName) Then
                m_FileTransactionManager.DebugFTM("FTMMoveFile - Rollback: Deleting '" & m_FromFolderAndFileName & "'")
                Base.Common.SetFileReadWrite(m_FromFolderAndFileName)
                System.IO.File.Delete(m_FromFolderAndFileName)
            End If
            If System.IO.File.Exists(m_ToFolderAndFileName) Then
                m_FileTransactionManager.DebugFTM("FTMMoveFile - Rollback: Moving '" & m_ToFolderAndFileName & "' to '" & m_FromFolderAndFileName & "'")
                Base.Common.SetFileReadWrite(m_ToFolderAndFileName)
                System.IO.File.Move(m_ToFolderAndFileName, m_FromFolderAndFileName)
            End If
        End Sub

    End Class

End Namespace
