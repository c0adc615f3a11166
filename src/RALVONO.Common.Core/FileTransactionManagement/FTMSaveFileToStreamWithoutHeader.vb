Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams

Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that copies a file's raw bytes into a stream without a header. The
    ''' constructor reserves space, and Process copies the bytes in. The reader needs the length
    ''' from elsewhere.
    ''' </summary>
    Class FTMSaveFileToStreamWithoutHeader
        Inherits FileTransactionAction

        Private m_Stream As System.IO.Stream
        Private m_ActionProgressCallback As ActionProgressCallback
        Private m_FileLength As Long
        Private m_FolderAndFileName As String
        ''' <summary>
        ''' Position reserved for this entry. Process returns here to fill in the data or the
        ''' offset.
        ''' </summary>
        Private m_StreamPosition As Long
        Private m_StoreAtEndOfStream As Boolean

        Public Sub New(ByVal i_FileTransactionManager As FileTransactionManager, _
                       ByVal i_Stream As System.IO.Stream, _
                       ByVal i_FolderAndFileName As String, _
                       ByVal i_StoreAtEndOfStream As Boolean)

            MyBase.New(0, String.Format(TextTranslation.FTM_ProcessingFile, System.IO.Path.GetFileName(i_FolderAndFileName)))

            If i_Stream Is Nothing Then
                Throw New System.ApplicationException( _
                    UserMessages.CreateUserMessage(BaseUserMessages.P946, "i_Stream", ""))
            End If

            m_Stream = i_Stream
            m_StreamPosition = i_Stream.Position
            m_FolderAndFileName = i_FolderAndFileName
            m_StoreAtEndOfStream = i_StoreAtEndOfStream
            ' The length is fixed at construction. Process copies exactly this many bytes, so the
            ' file should not change size in between.
            m_FileLength = i_FileTransactionManager.GetFileSize(i_FolderAndFileName)
            m_ProgressLength = m_FileLength

            ' Reserves either an 8-byte zero placeholder for the offset or a gap as long as the
            ' file. In both cases the next action writes after the reserved region.
            If i_StoreAtEndOfStream Then
                StreamMethods.StreamSave_Long(i_Stream, 0)
            Else
                i_Stream.Seek(m_FileLength, System.IO.SeekOrigin.Current)
            End If
        End Sub

        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            Dim lvTempStream As System.IO.Stream
            Dim lvSavedPosition As Long
            Dim lvEndPosition As Long

            m_ActionProgressCallback = i_ActionProgressCallback

            ' Appends the bytes at the current position and then patches the placeholder with
            ' their distance from it. For example, a placeholder at 40 and data starting at 2000
            ' store 1960. The end position is then restored.
            If m_StoreAtEndOfStream Then
                lvSavedPosition = m_Stream.Position

                ' Opened read-only with FileShare.Read, so other readers of the source file are
                ' not blocked during the copy.
                lvTempStream = New System.IO.FileStream(m_FolderAndFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Try
                    StreamMethods.CopyFromStreamToStream(lvTempStream, m_Stream, m_FileLength, AddressOf StreamProgress)
                Finally
                    lvTempStream.Close()
                End Try

                lvEndPosition = m_Stream.Position

                m_Stream.Position = m_StreamPosition
                StreamMethods.StreamSave_Long(m_Stream, lvSavedPosition - m_StreamPosition)
                m_Stream.Position = lvEndPosition
            Else
                ' Fills the gap the constructor skipped, then returns the stream to where the
                ' caller left it.
                lvSavedPosition = m_Stream.Position

                m_Stream.Position = m_StreamPosition
                lvTempStream = New System.IO.FileStream(m_FolderAndFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Try
                    StreamMethods.CopyFromStreamToStream(lvTempStream, m_Stream, m_FileLength, AddressOf StreamProgress)
                Finally
                    lvTempStream.Close()
                End Try
                m_Stream.Position = lvSavedPosition
            End If
        End Sub

        ''' <summary>
        ''' Nothing to commit or roll back: only the stream was written.
        ''' </summary>
        Public Overrides Sub Commit()
        End Sub

        Public Overrides Sub Rollback()
        End Sub

        ''' <summary>
        ''' Forwards byte progress to the callback with the preset message.
        ''' </summary>
        Private Sub StreamProgress(ByVal i_LengthDone As Long)
            m_ActionProgressCallback.Invoke(i_LengthDone, m_ProgressMessage, True)
        End Sub
    End Class

End Namespace
