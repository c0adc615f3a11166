Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams

Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that writes a file from raw stream bytes that have no header. The caller
    ''' supplies the name, length and timestamps, which the stream itself does not carry. The
    ''' constructor skips the entry, Process writes the file, and Rollback deletes it.
    ''' </summary>
    Friend Class FTMLoadFileFromStreamWithoutHeader
        Inherits FileTransactionAction

        Private m_FileTransactionManager As FileTransactionManager
        Private m_Stream As System.IO.Stream
        Private m_ActionProgressCallback As ActionProgressCallback
        Private m_FolderAndFileName As String
        Private m_StreamPosition As Long
        Private m_FileLength As Long
        Private m_CreationDateTime As Date
        Private m_LastModifiedDateTime As Date
        ''' <summary>
        ''' When true, the inline entry is an 8-byte offset from m_StreamPosition to where the raw
        ''' bytes actually start.
        ''' </summary>
        Private m_StoredAtEndOfStream As Boolean

        Public ReadOnly Property FolderAndFileName As String
            Get
                Return m_FolderAndFileName
            End Get
        End Property
        Public ReadOnly Property FileLength As Long
            Get
                Return m_FileLength
            End Get
        End Property

        Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                       ByVal i_Stream As System.IO.Stream, _
                       ByVal i_FolderAndFileName As String, _
                       ByVal i_FileLength As Long, _
                       ByVal i_CreationDateTime As Date, _
                       ByVal i_LastModifiedDateTime As Date, _
                       ByVal i_StoredAtEndOfStream As Boolean)

            ' Progress is counted in bytes of the caller-supplied length.
            MyBase.New(i_FileLength, String.Format(TextTranslation.FTM_ProcessingFile, System.IO.Path.GetFileName(i_FolderAndFileName)))

            If i_Stream Is Nothing Then
                Throw New System.ApplicationException( _
                    UserMessages.CreateUserMessage(BaseUserMessages.P946, "i_Stream", ""))
            End If

            m_FileTransactionManager = i_FileTransactionManager
            m_Stream = i_Stream
            m_FolderAndFileName = i_FolderAndFileName
            m_StreamPosition = i_Stream.Position
            m_FileLength = i_FileLength
            m_CreationDateTime = i_CreationDateTime
            m_LastModifiedDateTime = i_LastModifiedDateTime
            m_StoredAtEndOfStream = i_StoredAtEndOfStream

            ' Leaves the stream after this entry so the next action starts reading at the right
            ' place. For example, inline data of 2048 bytes at position 100 puts the next entry at
            ' 2148. An end-of-stream entry uses only 8 bytes here.
            If m_StoredAtEndOfStream Then
                i_Stream.Seek(8, System.IO.SeekOrigin.Current)
            Else
                i_Stream.Seek(i_FileLength, System.IO.SeekOrigin.Current)
            End If
        End Sub

        ''' <summary>
        ''' Seeks back to the saved position, because the stream is shared with other actions. It
        ''' follows the offset if one is used, then copies m_FileLength bytes to disk and applies
        ''' the given creation and modification dates.
        ''' </summary>
        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            Try
                Dim lvEndPosition As Long

                m_ActionProgressCallback = i_ActionProgressCallback
                m_FileTransactionManager.DebugFTM("FTMLoadFileFromStreamWithoutHeader - Process: Loading from stream to '" & m_FolderAndFileName & "'")
                m_Stream.Position = m_StreamPosition
                If m_StoredAtEndOfStream Then
                    StreamMethods.StreamLoad_Long(m_Stream, lvEndPosition)
                    m_Stream.Position = m_StreamPosition + lvEndPosition
                End If
                ' On failure, the partly written file is removed and the original exception is
                ' rethrown.
                StreamMethods.StreamLoad_FileWithoutHeader(m_Stream, m_FolderAndFileName, m_FileLength, m_CreationDateTime, m_LastModifiedDateTime, AddressOf StreamProgress)
            Catch
                If System.IO.File.Exists(m_FolderAndFileName) Then
                    System.IO.File.Delete(m_FolderAndFileName)
                End If
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Nothing to do: the file stays where Process put it.
        ''' </summary>
        Public Overrides Sub Commit()
        End Sub

        ''' <summary>
        ''' Undoes Process by deleting the written file after SetFileReadWrite.
        ''' </summary>
        Public Overrides Sub Rollback()
            m_FileTransactionManager.DebugFTM("FTMLoadFileFromStreamWithoutHeader - Rollback: Deleting '" & m_FolderAndFileName & "'")
            Base.Common.SetFileReadWrite(m_FolderAndFileName)
            System.IO.File.Delete(m_FolderAndFileName)
        End Sub

        ''' <summary>
        ''' Forwards byte progress to the callback, together with the message built in the
        ''' constructor.
        ''' </summary>
        Private Sub StreamProgress(ByVal i_LengthDone As Long)
            m_ActionProgressCallback.Invoke(i_LengthDone, m_ProgressMessage, True)
        End Sub
    End Class

End Namespace
