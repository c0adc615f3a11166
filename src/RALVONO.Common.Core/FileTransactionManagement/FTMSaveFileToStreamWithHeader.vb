Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams

Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that saves a file, with header, into a stream. The constructor reserves
    ''' this entry's place in the stream, and Process later fills it in. Nothing on disk changes, so
    ''' Commit and Rollback do nothing.
    ''' </summary>
    Class FTMSaveFileToStreamWithHeader
        Inherits FileTransactionAction

        Private m_Stream As System.IO.Stream
        Private m_FolderAndFileName As String
        ''' <summary>
        ''' Position of this entry's reserved place. Process writes or patches here.
        ''' </summary>
        Private m_StreamPosition As Long
        Private m_FileLength As Long
        Private m_ActionProgressCallback As ActionProgressCallback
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
            ' Progress total is the file's size on disk at construction time.
            m_ProgressLength = i_FileTransactionManager.GetFileSize(i_FolderAndFileName)
            m_FolderAndFileName = i_FolderAndFileName
            m_StoreAtEndOfStream = i_StoreAtEndOfStream

            ' The end-of-stream form reserves an 8-byte zero placeholder for the offset. The
            ' inline form writes the header in the True mode at this position, which Process then
            ' overwrites in the False mode.
            If i_StoreAtEndOfStream Then
                StreamMethods.StreamSave_Long(i_Stream, 0)
            Else
                StreamMethods.StreamSave_FileWithHeader(i_Stream, i_FolderAndFileName, Nothing, True)
            End If
        End Sub

        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            Dim lvLocalStartPosition As Long
            Dim lvLocalEndPosition As Long

            m_ActionProgressCallback = i_ActionProgressCallback
            ' Writes the full record at the stream's current end position. It then returns to the
            ' placeholder and stores the record's distance from it. For example, a placeholder at
            ' 100 and a record starting at 900 store 800, which the loader adds back to 100.
            ' Finally it restores the end position so later writes append after the record.
            If m_StoreAtEndOfStream Then
                lvLocalStartPosition = m_Stream.Position
                StreamMethods.StreamSave_FileWithHeader(m_Stream, m_FolderAndFileName, AddressOf StreamProgress, False)
                lvLocalEndPosition = m_Stream.Position

                m_Stream.Position = m_StreamPosition
                StreamMethods.StreamSave_Long(m_Stream, lvLocalStartPosition - m_StreamPosition)
                m_Stream.Position = lvLocalEndPosition
            Else
                ' Rewrites the entry in place at the reserved position, then puts the stream back
                ' where it was so later actions keep their positions.
                lvLocalStartPosition = m_Stream.Position
                m_Stream.Position = m_StreamPosition
                StreamMethods.StreamSave_FileWithHeader(m_Stream, m_FolderAndFileName, AddressOf StreamProgress, False)
                m_Stream.Position = lvLocalStartPosition
            End If
        End Sub

        Public Overrides Sub Commit()
        End Sub

        Public Overrides Sub Rollback()
        End Sub

        ''' <summary>
        ''' Forwards byte progress to the callback with the message from the constructor.
        ''' </summary>
        Private Sub StreamProgress(ByVal i_LengthDone As Long)
            m_ActionProgressCallback.Invoke(i_LengthDone, m_ProgressMessage, True)
        End Sub
    End Class

End Namespace
