Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams

Namespace FileTransactionManagement

    ''' <summary>
    ''' Transaction action that rebuilds a file from a stream entry that has a header. The
    ''' constructor reads the header to learn the file's name and length, and moves the stream past
    ''' the entry. Process goes back to the entry and writes the file to disk. Rollback deletes that
    ''' file.
    ''' </summary>
    Friend Class FTMLoadFileFromStreamWithHeader
        Inherits FileTransactionAction

        Private m_FileTransactionManager As FileTransactionManager
        Private m_Stream As System.IO.Stream
        Private m_ActionProgressCallback As ActionProgressCallback
        Private m_FolderAndFileName As String
        ''' <summary>
        ''' Stream position at construction time. Process seeks back here because other actions may
        ''' have moved the shared stream since then.
        ''' </summary>
        Private m_StreamPosition As Long
        Private m_FileLength As Long
        ''' <summary>
        ''' When true, the entry at m_StreamPosition is only an 8-byte offset. The offset is
        ''' relative to m_StreamPosition and points to the header-and-data record written further
        ''' along the stream.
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
                       ByVal i_StoredAtEndOfStream As Boolean)

            MyBase.New(0, String.Empty)

            If i_Stream Is Nothing Then
                Throw New System.ApplicationException( _
                    UserMessages.CreateUserMessage(BaseUserMessages.P946, "i_Stream", ""))
            End If

            m_FileTransactionManager = i_FileTransactionManager
            m_Stream = i_Stream
            m_StreamPosition = i_Stream.Position
            m_StoredAtEndOfStream = i_StoredAtEndOfStream

            Dim lvFolderAndFileName As String
            Dim lvStreamPosition As Long
            Dim lvEndPosition As Long

            lvStreamPosition = i_Stream.Position
            lvFolderAndFileName = String.Empty

            ' Follows the offset to the real record. For example, an entry at position 100 holding
            ' 400 sends the read to position 500.
            If m_StoredAtEndOfStream Then
                StreamMethods.StreamLoad_Long(i_Stream, lvEndPosition)
                i_Stream.Position = m_StreamPosition + lvEndPosition
            End If

            ' Called with True here and with False in Process. Here it only fills
            ' lvFolderAndFileName and m_FileLength from the header. In the inline case it also
            ' leaves the stream after the entry, ready for the next action's data.
            StreamMethods.StreamLoad_FileWithHeader(i_Stream, lvFolderAndFileName, m_FileLength, Nothing, True)

            ' Returns to just past the 8-byte offset, so the next entry is read from there and not
            ' from the end of this file's record.
            If m_StoredAtEndOfStream Then
                i_Stream.Position = lvStreamPosition + 8
            End If

            ' An empty target name falls back to the path stored in the stream's own header.
            If i_FolderAndFileName = String.Empty Then
                m_FolderAndFileName = lvFolderAndFileName
            Else
                m_FolderAndFileName = i_FolderAndFileName
            End If

            ' Progress is measured in bytes, so the total equals the file length read from the
            ' header.
            m_ProgressLength = m_FileLength
            m_ProgressMessage = String.Format(TextTranslation.FTM_ProcessingFile, System.IO.Path.GetFileName(m_FolderAndFileName))
        End Sub

        ''' <summary>
        ''' Re-reads the offset in the same way as the constructor, so the constructor must have run
        ''' on an unchanged stream layout. If writing fails, any partly written file is deleted
        ''' before the exception is rethrown.
        ''' </summary>
        Public Overrides Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)
            Try
                Dim lvEndPosition As Long

                m_ActionProgressCallback = i_ActionProgressCallback
                m_FileTransactionManager.DebugFTM("FTMLoadFileFromStreamWithHeader - Process: Loading from stream to '" & m_FolderAndFileName & "'")
                m_Stream.Position = m_StreamPosition

                If m_StoredAtEndOfStream Then
                    StreamMethods.StreamLoad_Long(m_Stream, lvEndPosition)
                    m_Stream.Position = m_StreamPosition + lvEndPosition
                End If
                StreamMethods.StreamLoad_FileWithHeader(m_Stream, m_FolderAndFileName, Nothing, AddressOf StreamProgress, False)
            Catch
                If System.IO.File.Exists(m_FolderAndFileName) Then
                    System.IO.File.Delete(m_FolderAndFileName)
                End If
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Nothing to do: the file already sits at its final path after Process.
        ''' </summary>
        Public Overrides Sub Commit()
        End Sub

        ''' <summary>
        ''' Removes the file that Process created. SetFileReadWrite runs before the delete.
        ''' </summary>
        Public Overrides Sub Rollback()
            m_FileTransactionManager.DebugFTM("FTMLoadFileFromStreamWithHeader - Rollback: Deleting '" & m_FolderAndFileName & "'")
            Base.Common.SetFileReadWrite(m_FolderAndFileName)
            System.IO.File.Delete(m_FolderAndFileName)
        End Sub

        Private Sub StreamProgress(ByVal i_LengthDone As Long)
            m_ActionProgressCallback.Invoke(i_LengthDone, m_ProgressMessage, True)
        End Sub

        ''' <summary>
        ''' Moves the stream past one entry without building an action. An end-of-stream entry
        ''' occupies just its 8-byte offset inline. An inline entry is read through with the
        ''' header-only mode, as in the constructor.
        ''' </summary>
        Public Shared Sub Skip(ByVal i_Stream As System.IO.Stream, ByVal i_FileStoredAtEndOfStream As Boolean)
            If i_FileStoredAtEndOfStream Then
                i_Stream.Position = i_Stream.Position + 8
            Else
                StreamMethods.StreamLoad_FileWithHeader(i_Stream, "", 0, Nothing, True)
            End If
        End Sub
    End Class

End Namespace
