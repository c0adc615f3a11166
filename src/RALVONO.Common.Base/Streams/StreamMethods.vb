#Region " Imports "

Imports RALVONO.Common.Base.Exceptions

Imports System.Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports RALVONO.Common.Base.Resources
#End Region

#Region " StreamMethods "

Namespace Streams
    Partial Public Class StreamMethods

#Region " Delegates "

        ''' <summary>
        ''' Progress callback for CopyFile, which passes the bytes copied so far after each full
        ''' 655,360-byte chunk and once at the end; setting o_Cancel to True after a chunk aborts
        ''' the copy with a CancelException, while the flag is ignored on the final call.
        ''' </summary>
        Public Delegate Sub CopyProgress_Delegate(ByVal i_LengthDone As Long, ByRef o_Cancel As Boolean)
        ''' <summary>
        ''' Progress callback for CopyFromStreamToStream and the file load/save methods built on it,
        ''' given the running byte count after each full buffer and once more when the copy
        ''' completes.
        ''' </summary>
        Public Delegate Sub StreamProgress_Delegate(ByVal i_LengthDone As Long)

#End Region

#Region " Data "

        ''' <summary>
        ''' Code page 1252 is a single-byte encoding, so the "Ansi" string methods can use the
        ''' character count as the byte count of the length prefix.
        ''' </summary>
        Shared ReadOnly CodePage1252 As Encoding = System.Text.Encoding.GetEncoding(1252)
        ''' <summary>
        ''' Despite the name, the "Unicode" string methods store UTF-8, and their length prefix
        ''' counts UTF-8 bytes rather than characters.
        ''' </summary>
        Shared ReadOnly CodePageUnicode As Encoding = System.Text.Encoding.UTF8

#End Region

#Region " CTOR "

        ''' <summary>
        ''' Every member is Shared, and the private constructor stops callers from creating
        ''' instances.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " Basic Loads / Saves "

        ''' <summary>
        ''' If the stream ends early, the method returns without error and the unread tail of
        ''' o_pBuffer keeps whatever it held before, so callers that need a full block must check
        ''' lengths themselves.
        ''' </summary>
        Public Shared Sub StreamLoad_Block(ByVal i_Stream As Stream, ByVal o_pBuffer As Byte(), ByVal i_Size As Integer)
            Dim l_Done As Integer = 0
            Dim l_ActualLength As Integer

            ' A stream may return fewer bytes than asked for; read on until the block is full or
            ' the stream ends.
            Do While l_Done < i_Size
                l_ActualLength = i_Stream.Read(o_pBuffer, l_Done, i_Size - l_Done)
                If l_ActualLength = 0 Then Exit Do
                l_Done += l_ActualLength
            Loop
        End Sub

        ''' <summary>
        ''' Writes exactly i_Size bytes from the start of the buffer, so i_Size must not exceed the
        ''' buffer length.
        ''' </summary>
        Public Shared Sub StreamSave_Block(ByVal i_Stream As Stream, ByVal i_pBuffer As Byte(), ByVal i_Size As Integer)
            i_Stream.Write(i_pBuffer, 0, i_Size)
        End Sub

        ''' <summary>
        ''' Reads 16 bytes and seeks back by 16, leaving the position unchanged; the stream must
        ''' support seeking.
        ''' </summary>
        Public Shared Sub StreamPeek_GUID(ByVal i_Stream As Stream, ByRef o_Value As Guid)
            StreamLoad_GUID(i_Stream, o_Value)
            i_Stream.Seek(-16, SeekOrigin.Current)
        End Sub

        ''' <summary>
        ''' The 16 bytes are in Guid.ToByteArray order, matching what StreamSave_GUID writes.
        ''' </summary>
        Public Shared Sub StreamLoad_GUID(ByVal i_Stream As Stream, ByRef o_Value As Guid)
            Dim l_Buffer(15) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 16)
            o_Value = New Guid(l_Buffer)
        End Sub

        Public Shared Sub StreamSave_GUID(ByVal i_Stream As Stream, ByVal i_Value As Guid)
            StreamSave_Block(i_Stream, i_Value.ToByteArray, 16)
        End Sub

        ''' <summary>
        ''' Format is a 4-byte count followed by that many 16-byte GUIDs; a count of 0 yields
        ''' Nothing rather than an empty array.
        ''' </summary>
        Public Shared Function StreamLoad_GUIDArray(ByVal i_Stream As Stream) As Guid()
            Dim l_Count As Integer
            Dim l_Index As Integer

            StreamLoad_Integer(i_Stream, l_Count)
            If l_Count = 0 Then Return Nothing

            Dim l_IDs(l_Count - 1) As Guid

            For l_Index = 0 To l_Count - 1
                StreamLoad_GUID(i_Stream, l_IDs(l_Index))
            Next l_Index

            Return l_IDs
        End Function

        ''' <summary>
        ''' A Nothing array and an empty array both write a count of 0, and StreamLoad_GUIDArray
        ''' reads either one back as Nothing.
        ''' </summary>
        Public Shared Sub StreamSave_GUIDs(ByVal i_Stream As Stream, ByRef i_IDs() As Guid)
            Dim l_Count As Integer
            Dim l_Index As Integer

            If i_IDs Is Nothing Then
                l_Count = 0
            Else
                l_Count = i_IDs.Length
            End If

            StreamSave_Integer(i_Stream, l_Count)

            For l_Index = 0 To l_Count - 1
                StreamSave_GUID(i_Stream, i_IDs(l_Index))
            Next l_Index
        End Sub

        ''' <summary>
        ''' The fixed-width integer and floating-point loaders below decode with BitConverter, so
        ''' bytes are in the platform's byte order, matching the savers that use
        ''' BitConverter.GetBytes.
        ''' </summary>
        <CLSCompliant(False)> _
        Public Shared Sub StreamLoad_UInt16(ByVal i_Stream As Stream, ByRef o_Value As System.UInt16)
            Dim l_Buffer(1) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 2)
            o_Value = BitConverter.ToUInt16(l_Buffer, 0)
        End Sub

        <CLSCompliant(False)> _
        Public Shared Sub StreamLoad_UInt32(ByVal i_Stream As Stream, ByRef o_Value As System.UInt32)
            Dim l_Buffer(3) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 4)
            o_Value = BitConverter.ToUInt32(l_Buffer, 0)
        End Sub

        <CLSCompliant(False)> _
        Public Shared Sub StreamSave_UInt32(ByVal i_Stream As Stream, ByVal i_Value As System.UInt32)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 4)
        End Sub

        <CLSCompliant(False)> _
        Public Shared Sub StreamSave_UInt16(ByVal i_Stream As Stream, ByVal i_Value As System.UInt16)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 2)
        End Sub

        Public Shared Sub StreamLoad_Integer(ByVal i_Stream As Stream, ByRef o_Value As Integer)
            Dim l_Buffer(3) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 4)
            o_Value = BitConverter.ToInt32(l_Buffer, 0)
        End Sub

        ''' <summary>
        ''' Reads the same 4-byte layout as StreamLoad_Integer but returns the value, so the caller
        ''' can cast it to the enum type it expects.
        ''' </summary>
        Public Shared Function StreamLoad_Enum(ByVal i_Stream As Stream) As Integer
            Dim l_Buffer(3) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 4)
            Return BitConverter.ToInt32(l_Buffer, 0)
        End Function

        Public Shared Sub StreamSave_Integer(ByVal i_Stream As Stream, ByVal i_Value As Integer)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 4)
        End Sub

        Public Shared Sub StreamLoad_Long(ByVal i_Stream As Stream, ByRef o_Value As Long)
            Dim l_Buffer(7) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 8)
            o_Value = BitConverter.ToInt64(l_Buffer, 0)
        End Sub
        Public Shared Sub StreamSave_Long(ByVal i_Stream As Stream, ByVal i_Value As Long)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 8)
        End Sub

        ''' <summary>
        ''' The handle is stored as a 4-byte Int32, the same layout that StreamLoad_Integer reads.
        ''' </summary>
        Public Shared Sub StreamSave_WndHnd(ByVal i_Stream As Stream, ByVal i_Value As IntPtr)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value.ToInt32), 4)
        End Sub

        ''' <summary>
        ''' ReadByte returns -1 at end of stream, and CByte(-1) throws an OverflowException, so
        ''' reading past the end fails here instead of returning a value.
        ''' </summary>
        Public Shared Sub StreamLoad_Byte(ByVal i_Stream As Stream, ByRef o_Value As Byte)
            o_Value = CByte(i_Stream.ReadByte)
        End Sub

        Public Shared Sub StreamSave_Byte(ByVal i_Stream As Stream, ByVal i_Value As Byte)
            i_Stream.WriteByte(i_Value)
        End Sub

        ''' <summary>
        ''' Any non-zero byte reads as True, while StreamSave_Boolean writes only 1 or 0.
        ''' </summary>
        Public Shared Sub StreamLoad_Boolean(ByVal i_Stream As Stream, ByRef o_Value As Boolean)
            Dim l_Value As Byte

            StreamLoad_Byte(i_Stream, l_Value)
            If l_Value <> 0 Then
                o_Value = True
            Else
                o_Value = False
            End If
        End Sub

        Public Shared Sub StreamSave_Boolean(ByVal i_Stream As Stream, ByVal i_Value As Boolean)
            Dim l_Value As Byte

            If i_Value = True Then
                l_Value = 1
            Else
                l_Value = 0
            End If
            StreamSave_Byte(i_Stream, l_Value)
        End Sub

        Public Shared Sub StreamSave_Single(ByVal i_Stream As Stream, ByVal i_Value As Single)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 4)
        End Sub
        Public Shared Sub StreamLoad_Single(ByVal i_Stream As Stream, ByRef o_Value As Single)
            Dim l_Buffer(3) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 4)
            o_Value = BitConverter.ToSingle(l_Buffer, 0)
        End Sub

        Public Shared Sub StreamSave_Double(ByVal i_Stream As Stream, ByVal i_Value As Double)
            StreamSave_Block(i_Stream, BitConverter.GetBytes(i_Value), 8)
        End Sub

        Public Shared Sub StreamLoad_Double(ByVal i_Stream As Stream, ByRef o_Value As Double)
            Dim l_Buffer(7) As Byte

            StreamLoad_Block(i_Stream, l_Buffer, 8)
            o_Value = BitConverter.ToDouble(l_Buffer, 0)
        End Sub

        ''' <summary>
        ''' Format is a 4-byte length and then that many code-page-1252 bytes; a length of 0 or
        ''' below reads no bytes and gives an empty string.
        ''' </summary>
        Public Shared Sub StreamLoad_AnsiString(ByVal i_Stream As Stream, ByRef o_Value As String)
            Dim l_Length As Integer

            StreamLoad_Integer(i_Stream, l_Length)
            If l_Length > 0 Then
                Dim l_Buffer(l_Length - 1) As Byte

                StreamLoad_Block(i_Stream, l_Buffer, l_Length)
                o_Value = CodePage1252.GetString(l_Buffer)
            Else
                o_Value = ""
            End If
        End Sub

        ''' <summary>
        ''' With a count of 0, ReDim to index -1 yields an empty array rather than Nothing.
        ''' </summary>
        Public Shared Sub StreamLoad_AnsiStrings(ByVal i_Stream As Stream, ByRef o_Value() As String)
            Dim l_String As String = Nothing
            Dim l_Index As Integer
            Dim l_Count As Integer

            StreamLoad_Integer(i_Stream, l_Count)
            ReDim o_Value(l_Count - 1)

            For l_Index = 0 To l_Count - 1
                StreamLoad_AnsiString(i_Stream, l_String)
                o_Value(l_Index) = l_String
            Next l_Index
        End Sub

        ''' <summary>
        ''' The list is cleared only after the count has been read, and each string is then appended
        ''' in stream order.
        ''' </summary>
        Public Shared Sub StreamLoad_AnsiStrings(ByVal i_Stream As Stream, ByVal o_Value As List(Of String))
            Dim l_String As String = Nothing
            Dim l_Index As Integer
            Dim l_Count As Integer

            StreamLoad_Integer(i_Stream, l_Count)
            o_Value.Clear()

            For l_Index = 0 To l_Count - 1
                StreamLoad_AnsiString(i_Stream, l_String)
                o_Value.Add(l_String)
            Next l_Index
        End Sub

        ''' <summary>
        ''' Nothing is written as an empty string, giving a single 0 length prefix. For example,
        ''' "abc" becomes the prefix 3 followed by 3 bytes.
        ''' </summary>
        Public Shared Sub StreamSave_AnsiString(ByVal i_Stream As Stream, ByVal i_Value As String)
            Dim l_Length As Integer

            If i_Value Is Nothing Then
                i_Value = ""
            End If
            l_Length = i_Value.Length
            StreamSave_Integer(i_Stream, l_Length)

            If l_Length > 0 Then
                StreamSave_Block(i_Stream, CodePage1252.GetBytes(i_Value), l_Length)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors StreamSave_UnicodeString: the prefix is a UTF-8 byte count, and the bytes that
        ''' follow are decoded as UTF-8.
        ''' </summary>
        Public Shared Sub StreamLoad_UnicodeString(ByVal i_Stream As Stream, ByRef o_Value As String)
            Dim l_Length As Integer

            StreamLoad_Integer(i_Stream, l_Length)
            If l_Length > 0 Then
                Dim l_Buffer(l_Length - 1) As Byte

                StreamLoad_Block(i_Stream, l_Buffer, l_Length)
                o_Value = CodePageUnicode.GetString(l_Buffer)
            Else
                o_Value = String.Empty
            End If
        End Sub

        ''' <summary>
        ''' The prefix comes from GetByteCount rather than String.Length. For example, "é" is one
        ''' character but two UTF-8 bytes, so the prefix is 2.
        ''' </summary>
        Public Shared Sub StreamSave_UnicodeString(ByVal i_Stream As Stream, ByVal i_Value As String)
            Dim l_Length As Integer

            If i_Value Is Nothing Then
                i_Value = ""
            End If

            l_Length = CodePageUnicode.GetByteCount(i_Value)
            StreamSave_Integer(i_Stream, l_Length)

            If l_Length > 0 Then
                StreamSave_Block(i_Stream, CodePageUnicode.GetBytes(i_Value), l_Length)
            End If
        End Sub

        ''' <summary>
        ''' A stored 0 stands for an empty date and loads as the default Date; any other value is
        ''' treated as an OLE Automation date.
        ''' </summary>
        Public Shared Sub StreamLoad_DateTime(ByVal i_Stream As Stream, ByRef o_Value As Date)
            Dim l_Double As Double

            StreamLoad_Double(i_Stream, l_Double)
            If l_Double = 0 Then
                o_Value = CDate(Nothing)
            Else
                o_Value = Date.FromOADate(l_Double)
            End If
        End Sub

        'Legacy file headers hold a date as a Windows FILETIME (UTC), 0 for no date.
        Public Shared Sub StreamLoad_DateTime_Legacy(ByVal i_Stream As Stream, ByRef o_Value As Date)
            Dim l_FileTime As Long

            StreamLoad_Long(i_Stream, l_FileTime)
            If l_FileTime = 0 Then
                o_Value = CDate(Nothing)
            Else
                o_Value = Date.FromFileTimeUtc(l_FileTime)
            End If
        End Sub

        ''' <summary>
        ''' A default Date converts through ToOADate to 0, which StreamLoad_DateTime reads back as
        ''' the default Date, so empty dates round-trip.
        ''' </summary>
        Public Shared Sub StreamSave_DateTime(ByVal i_Stream As Stream, ByVal i_Value As Date)
            If IsNothing(i_Value) Then
                StreamSave_Double(i_Stream, 0)
            Else
                StreamSave_Double(i_Stream, i_Value.ToOADate)
            End If
        End Sub

        ''' <summary>
        ''' Format is a UInt32 byte count followed by that many bytes. The target is truncated
        ''' before the copy and rewound after it, so afterwards it holds exactly the embedded
        ''' content, ready to read from position 0.
        ''' </summary>
        Public Shared Sub StreamLoad_Stream(ByVal i_Stream As Stream, ByVal i_Value As Stream)
            Dim l_Length As UInt32
            Dim l_Length64 As Long

            StreamLoad_UInt32(i_Stream, l_Length)
            i_Value.Seek(0, SeekOrigin.Begin)
            i_Value.SetLength(0)

            l_Length64 = Convert.ToInt64(l_Length)
            CopyFromStreamToStream(i_Stream, i_Value, l_Length64)
            i_Value.Seek(0, SeekOrigin.Begin)
        End Sub

        ''' <summary>
        ''' The UInt32 prefix limits content to UInt32.MaxValue bytes. The source is rewound first,
        ''' so its whole content is written no matter where its position was.
        ''' </summary>
        Public Shared Sub StreamSave_Stream(ByVal i_Stream As Stream, ByVal i_Value As Stream)
            Dim l_Length As Long

            l_Length = i_Value.Length
            If l_Length > System.UInt32.MaxValue Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Too large.", ""))
            End If

            i_Value.Seek(0, SeekOrigin.Begin)
            StreamSave_UInt32(i_Stream, Convert.ToUInt32(l_Length))
            CopyFromStreamToStream(i_Value, i_Stream, l_Length)
        End Sub

        ''' <summary>
        ''' Steps over a block written by StreamSave_Stream or by a skippable region, and returns
        ''' the number of content bytes skipped, not counting the 4-byte prefix.
        ''' </summary>
        Public Shared Function SkipStream(ByVal i_Stream As Stream) As Long
            Dim l_Length As System.UInt32
            Dim l_Length64 As Long

            StreamLoad_UInt32(i_Stream, l_Length)
            l_Length64 = Convert.ToInt64(l_Length)
            i_Stream.Seek(l_Length64, SeekOrigin.Current)

            Return l_Length64
        End Function

        ''' <summary>
        ''' Works for both string formats, because in each the Integer prefix is a byte count: 1252
        ''' has one byte per character, and the UTF-8 prefix counts bytes.
        ''' </summary>
        Public Shared Sub SkipString(ByVal i_Stream As Stream)
            Dim l_Length As Integer

            StreamLoad_Integer(i_Stream, l_Length)
            i_Stream.Seek(l_Length, SeekOrigin.Current)
        End Sub

        ''' <summary>
        ''' Copies exactly i_FileLength bytes from the stream into a newly created or overwritten
        ''' file, then sets the file's UTC creation and write times. The times are set after the
        ''' file stream is closed.
        ''' </summary>
        Public Shared Sub StreamLoad_FileWithoutHeader(ByVal i_Stream As Stream, ByRef i_FolderAndFileName As String, _
            ByVal i_FileLength As Long, ByVal i_CreationDateTime As DateTime, ByVal i_LastModifiedDateTime As DateTime, _
            Optional ByVal i_StreamProgress As StreamProgress_Delegate = Nothing)

            Dim l_FileStream As System.IO.FileStream
            Dim l_FileInfo As System.IO.FileInfo

            l_FileStream = New System.IO.FileStream(i_FolderAndFileName, System.IO.FileMode.Create, FileAccess.Write, FileShare.Write)
            Try
                CopyFromStreamToStream(i_Stream, l_FileStream, i_FileLength, i_StreamProgress)
            Finally
                l_FileStream.Close()
            End Try

            'Set File Times
            l_FileInfo = New System.IO.FileInfo(i_FolderAndFileName)
            l_FileInfo.CreationTimeUtc = i_CreationDateTime
            l_FileInfo.LastWriteTimeUtc = i_LastModifiedDateTime
        End Sub

        ''' <summary>
        ''' The file's size is read before opening, and exactly that many bytes are copied to the
        ''' stream, with no length prefix or header.
        ''' </summary>
        Public Shared Sub StreamSave_FileWithoutHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, _
            Optional ByVal i_StreamProgress As StreamProgress_Delegate = Nothing)

            Dim l_Length As Long
            Dim l_FileStream As System.IO.FileStream

            l_Length = Common.GetFileSize(i_FolderAndFileName)
            l_FileStream = New System.IO.FileStream(i_FolderAndFileName, System.IO.FileMode.Open, FileAccess.Read, FileShare.Read)
            Try
                CopyFromStreamToStream(l_FileStream, i_Stream, l_Length, i_StreamProgress)
            Finally
                l_FileStream.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Reads a header (marker GUID, UTF-8 file name, 8-byte length, creation and last-write
        ''' dates), then either restores the file or seeks past its content. The marker selects the
        ''' date encoding, and any other marker raises E919.
        ''' </summary>
        Public Shared Sub StreamLoad_FileWithHeader(ByVal i_Stream As Stream, _
             Optional ByRef io_FolderAndFileName As String = "", _
             Optional ByRef o_FileLength As Long = 0, _
             Optional ByVal i_StreamProgress As StreamProgress_Delegate = Nothing, _
             Optional ByVal i_SkipFile As Boolean = False)

            Dim l_FileStream As System.IO.FileStream
            Dim l_FileInfo As System.IO.FileInfo
            Dim l_FileName As String
            Dim l_FileLength As Long
            Dim l_CreationDateTime As Date
            Dim l_LastModifiedDateTime As Date
            Dim l_GUID As Guid

            'Load file parameters.
            StreamLoad_GUID(i_Stream, l_GUID)
            ' Both layouts share the same field order and differ only in how the two dates are
            ' decoded.
            Select Case l_GUID
                Case New Guid("{71358CB0-4FD2-46CF-8743-FC981EA028BC}")
                    'Legacy.
                    l_FileName = String.Empty
                    StreamLoad_UnicodeString(i_Stream, l_FileName)
                    StreamLoad_Long(i_Stream, l_FileLength)
                    ' The legacy marker carries dates as 8-byte file times.
                    StreamLoad_DateTime_Legacy(i_Stream, l_CreationDateTime)
                    StreamLoad_DateTime_Legacy(i_Stream, l_LastModifiedDateTime)
                Case New Guid("{4D06B6F0-E725-4AA3-BA11-F8E77C7DEE9A}")
                    'Current.
                    l_FileName = String.Empty
                    StreamLoad_UnicodeString(i_Stream, l_FileName)
                    StreamLoad_Long(i_Stream, l_FileLength)
                    ' The current marker carries dates as OLE Automation doubles, as written by
                    ' StreamSave_FileWithHeader.
                    StreamLoad_DateTime(i_Stream, l_CreationDateTime)
                    StreamLoad_DateTime(i_Stream, l_LastModifiedDateTime)
                Case Else
                    Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E919, CType(Nothing, String()), ""))
            End Select

            ' Allow Using embedded file name when param filename empty, but also allow overriding.
            If io_FolderAndFileName = String.Empty Then
                io_FolderAndFileName = l_FileName
            Else
                l_FileName = io_FolderAndFileName
            End If

            ' Skipping still moves past the content, so the stream ends up positioned at whatever
            ' follows this entry, and o_FileLength is still returned.
            If i_SkipFile = True Then
                'Skip file.
                i_Stream.Seek(l_FileLength, SeekOrigin.Current)
            Else
                'Open / save file.
                l_FileStream = New System.IO.FileStream(l_FileName, System.IO.FileMode.Create, FileAccess.Write, FileShare.Write)
                Try
                    CopyFromStreamToStream(i_Stream, l_FileStream, l_FileLength, i_StreamProgress)
                Finally
                    l_FileStream.Close()
                End Try

                'Set File Times.
                l_FileInfo = New System.IO.FileInfo(l_FileName)
                l_FileInfo.CreationTimeUtc = l_CreationDateTime
                l_FileInfo.LastWriteTimeUtc = l_LastModifiedDateTime
            End If

            o_FileLength = l_FileLength
        End Sub

        ''' <summary>
        ''' Writes the header in the current-marker layout that StreamLoad_FileWithHeader expects,
        ''' storing the path exactly as passed. The file content follows unless i_SkipFile is set.
        ''' </summary>
        Public Shared Sub StreamSave_FileWithHeader(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String, _
            Optional ByVal i_StreamProgress As StreamProgress_Delegate = Nothing, Optional ByVal i_SkipFile As Boolean = False)

            Dim l_Length As Long
            Dim l_FileStream As System.IO.FileStream

            l_Length = Common.GetFileSize(i_FolderAndFileName)

            'Save file parameters.
            StreamSave_GUID(i_Stream, New Guid("{4D06B6F0-E725-4AA3-BA11-F8E77C7DEE9A}"))
            StreamSave_UnicodeString(i_Stream, i_FolderAndFileName)
            StreamSave_Long(i_Stream, l_Length)
            StreamSave_DateTime(i_Stream, System.IO.File.GetCreationTimeUtc(i_FolderAndFileName))
            StreamSave_DateTime(i_Stream, System.IO.File.GetLastWriteTimeUtc(i_FolderAndFileName))

            ' Moves the position forward by the file's length without writing any content bytes.
            If i_SkipFile = True Then
                i_Stream.Seek(l_Length, SeekOrigin.Current)
            Else
                'Open / save file.
                l_FileStream = New System.IO.FileStream(i_FolderAndFileName, System.IO.FileMode.Open, FileAccess.Read, FileShare.Read)
                Try
                    CopyFromStreamToStream(l_FileStream, i_Stream, l_Length, i_StreamProgress)
                Finally
                    l_FileStream.Close()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns False without touching i_Stream when the file is missing. Otherwise the stream
        ''' is resized to the file's length, filled from position 0, and rewound.
        ''' </summary>
        Public Shared Function LoadStreamFromFileIfExists(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String) As Boolean
            Dim l_FileStream As FileStream

            If Not IO.File.Exists(i_FolderAndFileName) Then
                Return False
            End If

            l_FileStream = OpenFile(i_FolderAndFileName, FileAccess.Read)
            Try
                CopyStreamToStream(l_FileStream, i_Stream)
                i_Stream.Position = 0
            Finally
                l_FileStream.Close()
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing when the file does not exist; otherwise returns a MemoryStream holding
        ''' the file's bytes, positioned at 0.
        ''' </summary>
        Public Shared Function CreateMemoryStreamFromFileIfExists(ByVal FolderAndFileName As String) As Stream
            Dim l_Stream As Stream

            l_Stream = New MemoryStream
            If LoadStreamFromFileIfExists(l_Stream, FolderAndFileName) Then
                Return l_Stream
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The existing file is deleted first because CreateFile opens with FileMode.CreateNew,
        ''' which fails if the file already exists.
        ''' </summary>
        Public Shared Sub CopyStreamToFile(ByVal i_Stream As Stream, ByVal i_FolderAndFileName As String)
            Dim l_FileStream As FileStream

            If File.Exists(i_FolderAndFileName) Then
                File.Delete(i_FolderAndFileName)
            End If

            ' Any failure during create or copy deletes the target and rethrows, so an incomplete
            ' file is not left behind.
            Try
                l_FileStream = CreateFile(i_FolderAndFileName)
                Try
                    CopyStreamToStream(i_Stream, l_FileStream)
                Finally
                    l_FileStream.Close()
                    l_FileStream = Nothing
                End Try
            Catch
                File.Delete(i_FolderAndFileName)
                Throw
            End Try
        End Sub

        Public Shared Function CreateMemoryStream() As Stream
            Return New MemoryStream
        End Function

        ''' <summary>
        ''' Copies the whole source, not just its remainder: the target is sized to the source
        ''' length, both streams are rewound, and then Length bytes are copied.
        ''' </summary>
        Public Shared Sub CopyStreamToStream(ByVal i_FromStream As Stream, ByVal i_ToStream As Stream)
            Dim l_Length As Long

            l_Length = i_FromStream.Length
            i_ToStream.SetLength(l_Length)
            i_FromStream.Seek(0, SeekOrigin.Begin)
            i_ToStream.Seek(0, SeekOrigin.Begin)
            CopyFromStreamToStream(i_FromStream, i_ToStream, l_Length)
        End Sub

        ''' <summary>
        ''' Copies in 655,360-byte chunks plus a final remainder. For example, a 1,000,000-byte file
        ''' is copied as one full chunk and then 344,640 bytes; any read that returns fewer bytes
        ''' than requested raises E964.
        ''' </summary>
        Public Shared Sub CopyFile(ByVal i_FromFolderAndFileName As String, ByVal i_ToFolderAndFileName As String, _
                    Optional ByVal i_CopyProgress As CopyProgress_Delegate = Nothing)
            Const BufferLength As Integer = 65536 * 10

            Dim l_Buffer(BufferLength - 1) As Byte
            Dim l_Cancel As Boolean
            Dim l_FromStream As Stream
            Dim l_ToStream As Stream
            Dim l_FreeBytesAvailableToCaller As Int64
            Dim l_TotalNumberOfBytes As Int64
            Dim l_TotalNumberOfFreeBytes As Int64
            Dim l_Remaining As Long
            Dim l_Length As Long
            Dim l_Done As Long
            Dim l_LastDrive As String
            Dim l_ActualLength As Integer

            Try
                l_FromStream = File.OpenRead(i_FromFolderAndFileName)
                Try
                    ' Free space is checked only when the target path has a root; a relative path
                    ' with an empty root skips the check.
                    l_LastDrive = Path.GetPathRoot(i_ToFolderAndFileName)
                    If l_LastDrive <> String.Empty Then
                        Win32.GetDiskFreeSpaceEx(l_LastDrive, l_FreeBytesAvailableToCaller, l_TotalNumberOfBytes, l_TotalNumberOfFreeBytes)
                        ' The source length is compared with the free-bytes value returned for the
                        ' caller on the target's root, and the copy stops with E969 before any
                        ' target file is created.
                        If l_FromStream.Length > l_FreeBytesAvailableToCaller Then
                            Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E969, CType(Nothing, String()), ""))
                        End If
                    End If

                    l_ToStream = File.Create(i_ToFolderAndFileName)
                    Try

                        l_Length = l_FromStream.Length : l_Remaining = l_Length : l_Done = 0
                        Dim reader As New BinaryReader(l_FromStream), writer As New BinaryWriter(l_ToStream)

                        While l_Remaining >= BufferLength
                            l_ActualLength = reader.Read(l_Buffer, 0, BufferLength)
                            If l_ActualLength <> BufferLength Then
                                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E964, Path.GetFileName(i_FromFolderAndFileName), ""))
                            End If

                            writer.Write(l_Buffer, 0, BufferLength)

                            l_Remaining -= BufferLength
                            l_Done += BufferLength
                            If Not i_CopyProgress Is Nothing Then
                                i_CopyProgress(l_Done, l_Cancel)
                                If l_Cancel = True Then
                                    Throw New CancelException
                                End If
                            End If
                        End While

                        If l_Remaining > 0 Then
                            l_ActualLength = reader.Read(l_Buffer, 0, CInt(l_Remaining))
                            If l_ActualLength <> l_Remaining Then
                                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E964, Path.GetFileName(i_FromFolderAndFileName), ""))
                            End If

                            writer.Write(l_Buffer, 0, CInt(l_Remaining))

                            l_Remaining = 0 : l_Done = l_Length
                        End If

                        If Not i_CopyProgress Is Nothing Then
                            i_CopyProgress(l_Done, l_Cancel)
                        End If
                    Finally
                        l_ToStream.Close()
                    End Try
                Finally
                    l_FromStream.Close()
                End Try
            Catch
                ' Only a target that this copy created is removed.
                If l_ToStream IsNot Nothing AndAlso File.Exists(i_ToFolderAndFileName) Then
                    File.Delete(i_ToFolderAndFileName)
                End If

                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Copies exactly i_Length bytes from the source's current position to the target's current
        ''' position. A zero length returns at once, even before the Nothing check on the target.
        ''' </summary>
        Public Shared Sub CopyFromStreamToStream(ByVal i_FromStream As Stream, ByVal i_ToStream As Stream, ByVal i_Length As Long, _
                    Optional ByVal i_StreamProgress As StreamProgress_Delegate = Nothing)
            Const BufferLength As Integer = 1048576

            Dim l_Remaining As Long
            Dim l_Done As Long
            Dim l_ActualLength As Integer
            Dim l_BufferLength As Integer
            Dim l_Buffer() As Byte

            If i_Length = 0 Then
                Exit Sub
            End If

            ' The buffer is the smaller of i_Length and 1 MiB. For example, 2.5 MiB gives a
            ' 1,048,576-byte buffer, two full reads, and a 524,288-byte remainder; 300 bytes gives
            ' a 300-byte buffer and one full read.
            If i_Length < BufferLength Then
                l_BufferLength = CInt(i_Length)
            Else
                l_BufferLength = BufferLength
            End If

            ReDim l_Buffer(l_BufferLength - 1)
            l_Remaining = i_Length : l_Done = 0

            If i_ToStream Is Nothing Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Error copying stream.", ""))
            End If

            '! Ensure that stream is extended only once
            If i_ToStream.Length < i_ToStream.Position + i_Length Then
                i_ToStream.SetLength(i_ToStream.Position + i_Length)
            End If

            ' The reader and writer are not disposed, because disposing them would close the
            ' caller's streams; only Flush is called at the end.
            Dim reader As New BinaryReader(i_FromStream), writer As New BinaryWriter(i_ToStream)

            While l_Remaining >= l_BufferLength
                l_ActualLength = reader.Read(l_Buffer, 0, l_BufferLength)
                ' A short read is treated as an error rather than retried, so the source must be
                ' able to supply each full buffer in one Read call.
                If l_ActualLength <> l_BufferLength Then
                    Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Error copying stream.", ""))
                End If

                writer.Write(l_Buffer, 0, l_BufferLength)

                l_Remaining -= l_BufferLength
                l_Done += l_BufferLength

                If Not i_StreamProgress Is Nothing Then
                    i_StreamProgress.Invoke(l_Done)
                End If
            End While

            If l_Remaining > 0 Then
                l_ActualLength = reader.Read(l_Buffer, 0, CInt(l_Remaining))
                If l_ActualLength <> l_Remaining Then
                    Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Error copying stream.", ""))
                End If

                writer.Write(l_Buffer, 0, CInt(l_Remaining))

                l_Remaining = 0 : l_Done = i_Length
            End If

            writer.Flush()

            If Not i_StreamProgress Is Nothing Then
                i_StreamProgress.Invoke(l_Done)
            End If
        End Sub

        ''' <summary>
        ''' Rewinding and then setting the length to 0 leaves the stream empty, positioned at 0, and
        ''' ready to be written again.
        ''' </summary>
        Public Shared Sub ClearStream(ByVal i_Stream As Stream)
            i_Stream.Seek(0, SeekOrigin.Begin)
            i_Stream.SetLength(0)
        End Sub

        Public Shared Sub RewindStream(ByVal i_Stream As Stream)
            i_Stream.Seek(0, SeekOrigin.Begin)
        End Sub

        Public Shared Sub FastForwardStream(ByVal i_Stream As Stream)
            i_Stream.Seek(0, SeekOrigin.End)
        End Sub

        ''' <summary>
        ''' Requires a stream that supports Length and Position.
        ''' </summary>
        Public Shared Function StreamSizeRemaining(ByVal i_Stream As Stream) As Long
            Return i_Stream.Length - i_Stream.Position
        End Function

        ''' <summary>
        ''' Builds hex text with one line per 8 bytes. For example, a 20-byte stream gives lines of
        ''' 8, 8, and 4 bytes. The stream is rewound before and after, so its prior position is
        ''' lost.
        ''' </summary>
        Public Shared Function Debug_GetStreamBytesAsString(ByVal i_Stream As Stream) As String
            Dim l_Buffer(7) As Byte
            Dim l_BytesLeft As Integer

            l_BytesLeft = CInt(i_Stream.Length)

            RewindStream(i_Stream)

            Dim l_String As String = String.Empty
            While l_BytesLeft > 0
                If l_BytesLeft > 8 Then
                    StreamLoad_Block(i_Stream, l_Buffer, 8)
                    l_String = l_String & Debug_BytesToString(l_Buffer, 8) & vbCrLf
                Else
                    StreamLoad_Block(i_Stream, l_Buffer, l_BytesLeft)
                    l_String = l_String & Debug_BytesToString(l_Buffer, l_BytesLeft) & vbCrLf
                End If
                l_BytesLeft -= 8
            End While

            RewindStream(i_Stream)

            Return l_String
        End Function

        Public Shared Function Debug_BytesToString(ByVal b As Byte(), ByVal count As Integer) As String
            Return BitConverter.ToString(b, 0, count)
        End Function

        ''' <summary>
        ''' Writes a 4-byte placeholder and returns the position where it starts. Pass that position
        ''' to EndSkippableStreamRegion after writing the region's content.
        ''' </summary>
        Public Shared Function BeginSkippableStreamRegion(ByVal Stream As Stream) As Long
            Dim l_RegionStartPosition As Long

            l_RegionStartPosition = Stream.Position
            StreamSave_UInt32(Stream, 0)
            Return l_RegionStartPosition
        End Function

        ''' <summary>
        ''' Back-patches the placeholder with the number of bytes written after it, then restores
        ''' the position. For example, a start of 100 and a current position of 150 store 46. The
        ''' result is the layout that SkipStream and StreamLoad_Stream read.
        ''' </summary>
        Public Shared Sub EndSkippableStreamRegion(ByVal Stream As Stream, ByVal RegionStartPosition As Long)
            Dim l_Position As Long

            l_Position = Stream.Position
            Stream.Position = RegionStartPosition
            StreamSave_UInt32(Stream, Convert.ToUInt32(l_Position - RegionStartPosition - 4))
            Stream.Position = l_Position
        End Sub

        Public Shared Function OpenFile(ByVal i_FileName As String, ByVal i_FileAccess As FileAccess) As FileStream
            ' A file opened only to read keeps its read-only attribute.
            CheckFile(i_FileName, i_FileAccess <> FileAccess.Read)

            'FileShare.ReadWrite so a File Watcher Utility can open the File.
            Return New FileStream(i_FileName, FileMode.Open, i_FileAccess, FileShare.ReadWrite)
        End Function

        ''' <summary>
        ''' Rejects missing files and files with the System attribute; when asked, it calls
        ''' Common.SetFileReadWrite before the file is opened.
        ''' </summary>
        Private Shared Sub CheckFile(ByVal i_FileName As String, ByVal i_CheckReadonly As Boolean)
            If Not IO.File.Exists(i_FileName) Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "File not found: " & i_FileName & ".", ""))
            End If
            If (IO.File.GetAttributes(i_FileName) And FileAttributes.System) = FileAttributes.System Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Cannot open a system file: " & i_FileName & ".", ""))
            End If
            If i_CheckReadonly Then
                Common.SetFileReadWrite(i_FileName)
            End If
        End Sub

        ''' <summary>
        ''' Unlike OpenFile, this shares the file only for reading and never calls
        ''' Common.SetFileReadWrite.
        ''' </summary>
        Public Shared Function OpenFileReadonly(ByVal FileName As String) As FileStream
            CheckFile(FileName, False)
            Return New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        End Function

        ''' <summary>
        ''' FileMode.CreateNew throws if the file already exists; callers such as CopyStreamToFile
        ''' delete the file first.
        ''' </summary>
        Public Shared Function CreateFile(ByVal FileName As String) As FileStream
            Common.RequirePath(Path.GetDirectoryName(FileName))

            Return New FileStream(FileName, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.ReadWrite)
        End Function

        ''' <summary>
        ''' Writes a UInt32 length prefix followed by the file's bytes, so StreamLoad_Stream or
        ''' SkipStream can read the entry back.
        ''' </summary>
        Public Shared Sub SaveFileToStream(ByVal i_Stream As Stream, ByVal FileName As String)
            Dim l_FileStream As Stream

            If Not IO.File.Exists(FileName) Then
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "File not found: " & FileName & ".", ""))
            End If
            l_FileStream = OpenFileReadonly(FileName)
            Try
                StreamSave_Stream(i_Stream, l_FileStream)
            Finally
                l_FileStream.Close()
            End Try
        End Sub

#End Region

    End Class
End Namespace

#End Region
