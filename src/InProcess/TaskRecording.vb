' Writes and reads a recording stream made of a format GUID, a length-prefixed serialized Task, a
' frame count and then fixed-size frames of a frame GUID, a time in milliseconds and an entered
' digit. StartRecording writes the header with placeholder lengths, AddFrame appends frames, and
' EndRecording patches in the frame count. PrepareToPlayOrEdit attaches to an existing stream, and
' ExtractTaskRecordingMetaData finds the frame block and the duration. Frames are then read
' sequentially or by index. RemoveFrame marks frames, and SaveEditedTaskRecording writes a copy
' without them, shifting later frame times to close the gaps.
Imports System.IO
Imports RALVONO.Common.Base.Streams.StreamMethods

Public Class TaskRecording

    Private Const m_TaskRecordingFormatString As String = "{3BC293EF-ED30-4D88-8295-9D98158A562B}"
    Private Const m_TaskRecordingFrameFormatString As String = "{41976281-3FB7-449C-842E-C3581E8BC21B}"

    Private ReadOnly Property TaskRecordingFormat() As Guid
        Get
            Return New Guid(m_TaskRecordingFormatString)
        End Get
    End Property

    Private ReadOnly Property TaskRecordingFrameFormat() As Guid
        Get
            Return New Guid(m_TaskRecordingFrameFormatString)
        End Get
    End Property

    ''' <summary>
    ''' Size of one frame on the stream, used for all index arithmetic; 24 matches the frame layout
    ''' if the GUID takes 16 bytes and each integer 4.
    ''' </summary>
    Private ReadOnly Property LengthOfFrameInStream() As Long
        Get
            Return 24
        End Get
    End Property

    Public Structure RunStateFrame
        Public FrameTimeInMilliseconds As Int32
        Public EnteredDigit As Int32
    End Structure

    Private m_TaskRecordingStream As IO.Stream
    ''' <summary>
    ''' Drives which operations are allowed: None after Clear or EndRecording, IsRecording between
    ''' StartRecording and EndRecording, and IsAttached after PrepareToPlayOrEdit.
    ''' </summary>
    Private m_TaskRecordingState As enmTaskRecordingState
    ''' <summary>
    ''' Absolute stream position of the 4-byte task-length field that precedes the task bytes.
    ''' </summary>
    Private m_StreamPosition_BeginTask As Int64
    ''' <summary>
    ''' Absolute stream position of the 4-byte frame-count field; frames start 4 bytes after it.
    ''' </summary>
    Private m_StreamPosition_BeginTaskRecording As Int64
    ''' <summary>
    ''' Frame count read back from the stream while attached, whereas m_NextFrameIndex counts frames
    ''' written while recording.
    ''' </summary>
    Private m_NumFrames As Int32
    Private m_NextFrameIndex As Int32
    Private m_TaskRecordingDurationInMilliseconds As Int32

    ''' <summary>
    ''' Indexed by frame index and sized in PrepareToPlayOrEdit; RemoveFrame sets entries, and only
    ''' SaveEditedTaskRecording acts on them.
    ''' </summary>
    Private m_DeleteFrameFlags() As Boolean

    Public ReadOnly Property TaskRecordingStream() As IO.Stream
        Get
            Return m_TaskRecordingStream
        End Get
    End Property

    Enum enmTaskRecordingState
        None
        IsRecording
        IsAttached
    End Enum

    Public ReadOnly Property IsRecording() As Boolean
        Get
            Return (m_TaskRecordingState = enmTaskRecordingState.IsRecording)
        End Get
    End Property

    Public ReadOnly Property IsAttached() As Boolean
        Get
            Return (m_TaskRecordingState = enmTaskRecordingState.IsAttached)
        End Get
    End Property

    ''' <summary>
    ''' While recording this is the number of frames added so far, so EndRecording can read it
    ''' before resetting the state.
    ''' </summary>
    Public ReadOnly Property NumFrames() As Int32
        Get
            Select Case m_TaskRecordingState
                Case enmTaskRecordingState.None
                    Throw New Exception("No current recording.")
                Case enmTaskRecordingState.IsRecording
                    Return m_NextFrameIndex
                Case enmTaskRecordingState.IsAttached
                    Return m_NumFrames
                Case Else
                    Throw New Exception("Invalid enumeration value.")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The duration is only known once ExtractTaskRecordingMetaData has read the last frame, so it
    ''' is unavailable except when attached.
    ''' </summary>
    Public ReadOnly Property DurationInMilliseconds() As Int32
        Get
            Select Case m_TaskRecordingState
                Case enmTaskRecordingState.None
                    Throw New Exception("No current recording.")
                Case enmTaskRecordingState.IsRecording
                    Throw New Exception("Cannot get recording duration while recording.")
                Case enmTaskRecordingState.IsAttached
                    Return m_TaskRecordingDurationInMilliseconds
                Case Else
                    Throw New Exception("Invalid enumeration value.")
            End Select
        End Get
    End Property

    Public Sub New()
        Me.Clear()
    End Sub

    ''' <summary>
    ''' Drops the stream reference without closing or flushing it and returns to the None state.
    ''' </summary>
    Public Sub Clear()
        m_TaskRecordingStream = Nothing
        m_TaskRecordingState = enmTaskRecordingState.None

        m_StreamPosition_BeginTask = 0
        m_StreamPosition_BeginTaskRecording = 0
    End Sub

    ''' <summary>
    ''' Leaves the state at None, so frame reads still fail until PrepareToPlayOrEdit sets
    ''' IsAttached.
    ''' </summary>
    Public Sub AttachToStream(ByVal i_HostStream As IO.Stream)
        If (m_TaskRecordingState = enmTaskRecordingState.IsRecording) Then
            Throw New Exception("Cannot attach to a recording stream while recording.")
        End If

        Clear()
        m_TaskRecordingStream = i_HostStream
    End Sub

    ''' <summary>
    ''' Writes at the stream's current position, but reading back rewinds to the start, so the
    ''' layout is expected to begin at position zero.
    ''' </summary>
    Public Sub StartRecording(ByVal i_HostStream As IO.Stream, ByVal i_Task As Task)
        If (m_TaskRecordingState <> enmTaskRecordingState.None) Then
            Throw New Exception("Invalid request to start recording.")
        End If

        m_TaskRecordingStream = i_HostStream

        StreamSave_GUID(TaskRecordingStream, Me.TaskRecordingFormat)

        ' Save space for the task length.
        m_StreamPosition_BeginTask = GetStreamPosition(TaskRecordingStream)
        StreamSave_Integer(TaskRecordingStream, 0)

        ' Save the task to the stream.
        i_Task.SaveToStream(TaskRecordingStream)

        ' Save the task length.
        Dim PositionAfterTask As Int64 = GetStreamPosition(TaskRecordingStream)
        Dim TaskLength As Int32
        SetStreamPosition(TaskRecordingStream, m_StreamPosition_BeginTask)
        ' The length excludes the 4-byte field itself, e.g. field at 16 and task ending at 116
        ' gives 96 bytes.
        TaskLength = CInt(PositionAfterTask - m_StreamPosition_BeginTask - 4)
        StreamSave_Integer(TaskRecordingStream, TaskLength)
        ' Returns to the end of the task so the frame-count placeholder follows it instead of
        ' overwriting task bytes.
        SetStreamPosition(TaskRecordingStream, PositionAfterTask)

        ' Save space for the number of recorded frames.
        m_StreamPosition_BeginTaskRecording = GetStreamPosition(TaskRecordingStream)
        StreamSave_Integer(TaskRecordingStream, 0)

        ' Set the processor into the recording state...
        m_TaskRecordingState = enmTaskRecordingState.IsRecording


        ' Initialize the recording...
        m_NextFrameIndex = 0
    End Sub

    ''' <summary>
    ''' NumFrames is read before the state changes, because it returns m_NextFrameIndex only while
    ''' recording. If the write throws, the flush still runs, but the state stays IsRecording.
    ''' </summary>
    Public Sub EndRecording()
        Try
            ' Record the total number of frames.
            SetStreamPosition(TaskRecordingStream, m_StreamPosition_BeginTaskRecording)
            StreamSave_Integer(TaskRecordingStream, Me.NumFrames)
        Finally
            TaskRecordingStream.Flush()
        End Try

        ' Set the state to "none".
        m_TaskRecordingState = enmTaskRecordingState.None
    End Sub

    ''' <summary>
    ''' Appends at the current position, which after StartRecording is just past the frame-count
    ''' placeholder.
    ''' </summary>
    Public Sub AddFrame(ByVal i_Frame As RunStateFrame)
        Try
            StreamSave_GUID(TaskRecordingStream, TaskRecordingFrameFormat)
            StreamSave_Integer(TaskRecordingStream, i_Frame.FrameTimeInMilliseconds)
            StreamSave_Integer(TaskRecordingStream, i_Frame.EnteredDigit)

            m_NextFrameIndex += 1
        Finally
            TaskRecordingStream.Flush()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same layout as AddFrame but to any stream and without counting, for building
    ''' edited copies.
    ''' </summary>
    Public Sub SaveFrame(ByVal i_Stream As IO.Stream, ByVal i_Frame As RunStateFrame)
        Try
            StreamSave_GUID(i_Stream, TaskRecordingFrameFormat)
            StreamSave_Integer(i_Stream, i_Frame.FrameTimeInMilliseconds)
            StreamSave_Integer(i_Stream, i_Frame.EnteredDigit)
        Finally
            i_Stream.Flush()
        End Try
    End Sub

    ''' <summary>
    ''' The state must be IsAttached before metadata extraction, because it reads the last frame
    ''' through GetNextFrameFromCurrentStreamPosition, which requires that state.
    ''' </summary>
    Public Sub PrepareToPlayOrEdit(ByVal i_HostStream As IO.Stream)
        If (m_TaskRecordingState <> enmTaskRecordingState.None) Then
            Throw New Exception("Invalid request to play or edit recording.")
        End If

        AttachToStream(i_HostStream)
        m_TaskRecordingState = enmTaskRecordingState.IsAttached

        Try
            ExtractTaskRecordingMetaData()

            ReDim m_DeleteFrameFlags(Me.NumFrames)
        Catch e As Exception
            Clear()
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Any failure, including a wrong format GUID, clears the object so it returns to None before
    ''' the exception is rethrown.
    ''' </summary>
    Public Sub ExtractTaskRecordingMetaData()
        Try
            RewindStream(TaskRecordingStream)

            Dim StreamFormat As Guid
            StreamLoad_GUID(TaskRecordingStream, StreamFormat)

            If (StreamFormat = TaskRecordingFormat) Then
                m_StreamPosition_BeginTask = GetStreamPosition(TaskRecordingStream)

                Dim BytesInTask As Int32
                StreamLoad_Integer(TaskRecordingStream, BytesInTask)

                ' Skips the length field and the task bytes, e.g. task field at 16 with 96 bytes
                ' gives the frame count at 116.
                m_StreamPosition_BeginTaskRecording = m_StreamPosition_BeginTask + BytesInTask + 4

                SetStreamPosition(TaskRecordingStream, m_StreamPosition_BeginTaskRecording)

                StreamLoad_Integer(TaskRecordingStream, m_NumFrames)

                ' The duration is the time of the last frame. With no frames it is zero.
                If (m_NumFrames > 0) Then
                    ' Seeks straight to the last frame, e.g. count at 116 with 3 frames gives 116
                    ' + 4 + 2 × 24 = 168.
                    Dim NewPosition As Int64 = Me.m_StreamPosition_BeginTaskRecording + 4 + (Me.NumFrames - 1) * Me.LengthOfFrameInStream
                    SetStreamPosition(TaskRecordingStream, NewPosition)

                    Dim IsLastFrame As Boolean
                    Dim Frame As RunStateFrame
                    IsLastFrame = False
                    GetNextFrameFromCurrentStreamPosition(Frame, IsLastFrame)
                    m_TaskRecordingDurationInMilliseconds = Frame.FrameTimeInMilliseconds
                Else
                    m_TaskRecordingDurationInMilliseconds = 0
                End If
            Else
                Throw New Exception("Unrecognized data format.")
            End If
        Catch e As Exception
            Clear()
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Rewinds to the first frame so that GetNextFrameFromCurrentStreamPosition can then walk the
    ''' frames in order.
    ''' </summary>
    Public Sub GetFirstFrame(ByRef o_Frame As RunStateFrame, ByRef o_IsLastFrame As Boolean)
        SetStreamPosition(TaskRecordingStream, m_StreamPosition_BeginTaskRecording + 4)
        GetNextFrameFromCurrentStreamPosition(o_Frame, o_IsLastFrame)
    End Sub

    Public Sub GetNextFrameFromCurrentStreamPosition(ByRef o_Frame As RunStateFrame, ByRef o_IsLastFrame As Boolean)
        If Not (m_TaskRecordingState = enmTaskRecordingState.IsAttached) Then
            Throw New Exception("Cannot get recording frame unless a recording is attached.")
        End If

        Try
            Dim StreamFormat As Guid
            StreamLoad_GUID(TaskRecordingStream, StreamFormat)

            If (StreamFormat = TaskRecordingFrameFormat) Then
                StreamLoad_Integer(TaskRecordingStream, o_Frame.FrameTimeInMilliseconds)
                StreamLoad_Integer(TaskRecordingStream, o_Frame.EnteredDigit)

                Dim NewStreamPosition As Int64 = GetStreamPosition(TaskRecordingStream)
                ' One byte past the last frame, e.g. count at 116 with 3 frames gives 192, so
                ' reading the third frame ends exactly there and flags it last.
                Dim EndStreamPosition As Int64 = m_StreamPosition_BeginTaskRecording + 4 + Me.NumFrames * Me.LengthOfFrameInStream
                o_IsLastFrame = (NewStreamPosition >= EndStreamPosition)
            Else
                Throw New Exception("Unrecognized data format.")
            End If
        Catch e As Exception
            Clear()
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Only the upper bound is checked; an out-of-range index returns with the flag False and
    ''' leaves o_Frame untouched.
    ''' </summary>
    Public Sub GetFrameByIndex(ByVal i_Index As Int32, ByRef o_Frame As RunStateFrame, ByRef o_IsValidFrameIndex As Boolean)
        If (i_Index > Me.NumFrames - 1) Then
            o_IsValidFrameIndex = False
            Exit Sub
        Else
            o_IsValidFrameIndex = True
        End If

        ' Random access works because every frame has the same size, so frame i starts at i × 24
        ' past the first frame.
        SetStreamPosition(TaskRecordingStream, Me.m_StreamPosition_BeginTaskRecording + 4 + i_Index * Me.LengthOfFrameInStream)

        Try
            Dim StreamFormat As Guid
            StreamLoad_GUID(TaskRecordingStream, StreamFormat)

            If (StreamFormat = TaskRecordingFrameFormat) Then
                StreamLoad_Integer(TaskRecordingStream, o_Frame.FrameTimeInMilliseconds)
                StreamLoad_Integer(TaskRecordingStream, o_Frame.EnteredDigit)
            Else
                Throw New Exception("Unrecognized data format.")
            End If
        Catch e As Exception
            Clear()
            Throw e
        End Try
    End Sub

    Public Sub LoadTaskFromTaskRecordingStream(ByVal i_Task As Task)
        If (m_TaskRecordingState <> enmTaskRecordingState.IsAttached) Then
            Throw New Exception("Invalid request to load task.")
        End If

        ' Skips the 4-byte length field and lets the Task deserialize itself from its own bytes.
        SetStreamPosition(TaskRecordingStream, m_StreamPosition_BeginTask + 4)
        i_Task.LoadFromStream(TaskRecordingStream)
    End Sub

    ''' <summary>
    ''' Any failure to set the flag, such as an out-of-range index or no flag array before
    ''' PrepareToPlayOrEdit, is reported as an invalid index.
    ''' </summary>
    Public Sub RemoveFrame(ByVal i_FrameIndex As Int32)
        Try
            m_DeleteFrameFlags(i_FrameIndex) = True
        Catch
            Throw New Exception("Invalid frame index.")
        End Try
    End Sub

    ''' <summary>
    ''' Frames are read by index from the attached stream, and the source stream is never modified.
    ''' </summary>
    Public Sub SaveEditedTaskRecording(ByVal i_Stream As IO.Stream, ByRef o_TaskRecordingDurationInMilliseconds As Int32)
        Try
            RewindStream(m_TaskRecordingStream)
            RewindStream(i_Stream)

            ' Copies everything before the frame block, meaning the format GUID and the task,
            ' unchanged into the output stream.
            CopyFromStreamToStream(Me.m_TaskRecordingStream, i_Stream, Me.m_StreamPosition_BeginTaskRecording, Nothing)
            ' Skips the count slot, which is filled in only after the number of kept frames is
            ' known.
            SetStreamPosition(i_Stream, Me.m_StreamPosition_BeginTaskRecording + 4)

            Dim SavedFrames As Int32
            Dim CumulativeTimeOffsetInMilliseconds As Int32
            Dim LastTimeInMilliseconds As Int32
            Dim LastFrameTimeInMilliseconds As Int32

            If (Me.NumFrames > 0) Then
                CumulativeTimeOffsetInMilliseconds = 0
                LastFrameTimeInMilliseconds = 0
                LastTimeInMilliseconds = 0
                SavedFrames = 0

                Dim SourceFrame As RunStateFrame
                Dim IsValidFrame As Boolean
                For FrameIndex As Int32 = 0 To Me.NumFrames - 1
                    GetFrameByIndex(FrameIndex, SourceFrame, IsValidFrame)
                    If (IsValidFrame = False) Then
                        Throw New Exception("Invalid frame index.")
                    End If

                    If (m_DeleteFrameFlags(FrameIndex)) Then
                        ' Removing a frame removes the time gap before it, e.g. times 100, 250,
                        ' 400, 600 with index 1 deleted gives an offset of 150 and saved times
                        ' 100, 250, 450.
                        CumulativeTimeOffsetInMilliseconds += SourceFrame.FrameTimeInMilliseconds - LastTimeInMilliseconds
                        LastTimeInMilliseconds = SourceFrame.FrameTimeInMilliseconds
                    Else
                        ' The original time is kept unshifted here so that a later deleted frame
                        ' measures its gap against source times.
                        LastTimeInMilliseconds = SourceFrame.FrameTimeInMilliseconds
                        SourceFrame.FrameTimeInMilliseconds -= CumulativeTimeOffsetInMilliseconds
                        LastFrameTimeInMilliseconds = SourceFrame.FrameTimeInMilliseconds

                        SaveFrame(i_Stream, SourceFrame)
                        SavedFrames += 1
                    End If
                Next
            Else
                SavedFrames = 0
            End If

            SetStreamPosition(i_Stream, Me.m_StreamPosition_BeginTaskRecording)
            StreamSave_Integer(i_Stream, SavedFrames)

            ' The last kept frame's shifted time, e.g. 450 in the example above, or zero when
            ' nothing is kept.
            o_TaskRecordingDurationInMilliseconds = LastFrameTimeInMilliseconds
        Finally
            i_Stream.Flush()
        End Try
    End Sub

End Class
