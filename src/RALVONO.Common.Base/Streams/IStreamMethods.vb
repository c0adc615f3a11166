Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.IO

Namespace Streams

#Region "IStreamMethods"
Public Class IStreamMethods
  ''' <summary>
  ''' The private constructor prevents instances, since only shared members are offered.
  ''' </summary>
  Private Sub New()
    'Hide
  End Sub

  Public Shared Function CreateIStreamInMemory() As IStream
    'Create an empty stream in memory (so no file)
    Dim pStream As IStream
    Dim hGlobal As IntPtr
    ' A zero handle makes the API allocate new memory. True frees that memory when the stream is
    ' released.
    Win32.Ole32.CreateStreamOnHGlobal(hGlobal, True, pStream)

    Return (pStream)
  End Function

  Private Shared Sub CheckFile(ByVal FileName As String, ByVal bCheckReadonly As Boolean, ByVal bMustExist As Boolean)
    ' A missing file is an error only when bMustExist is set. System files are always rejected.
    If (IO.File.Exists(FileName) = False) Then
      If (bMustExist = True) Then
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "File not found: " + FileName + ".", ""))
      End If
    Else
      'Flag system files as errors
      'This shouldn't happen in operation of the DLL. The test code will avoid this.
      If ((IO.File.GetAttributes(FileName) And FileAttributes.System) = FileAttributes.System) Then
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Cannot open a system file: " + FileName + ".", ""))
      End If

      If (bCheckReadonly = True) Then
        Common.SetFileReadWrite(FileName)
      End If
    End If
  End Sub

  'Opening file read only will not allow write operation
  Public Shared Function OpenFile(ByVal FileName As String, ByVal i_FileAccess As FileAccess) As IStream
    Dim iResult As Integer

    ' The read-only attribute is cleared even when only read access is requested.
    CheckFile(FileName, True, True)

    ' Share-deny-none lets other handles read and write the file while this stream is open.
    Dim iFileAccess As Integer = Win32.Shlwapi.STGM_SHARE_DENY_NONE

    Select Case i_FileAccess
      Case FileAccess.Read
        iFileAccess = iFileAccess Or Win32.Shlwapi.STGM_READ
      Case FileAccess.Write
        iFileAccess = iFileAccess Or Win32.Shlwapi.STGM_WRITE
      Case FileAccess.ReadWrite
        iFileAccess = iFileAccess Or Win32.Shlwapi.STGM_READWRITE
      Case Else
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P946, "FileAccess", ""))
    End Select

    Dim pIStreamFile As IStream = Nothing
    iResult = CInt(Win32.Shlwapi.SHCreateStreamOnFile(FileName, iFileAccess, pIStreamFile))
    ' Any nonzero HRESULT is treated as failure.
    If (iResult <> 0) Then
      Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Cannot open file: " + FileName + ". " + Win32.CommonHResults.HResultToString(iResult), ""))
    End If

    Return (pIStreamFile)
  End Function

  Public Shared Function CreateFile(ByVal FileName As String) As IStream
    Dim pIStreamFile As IStream = Nothing

    ' Missing folders are created first. A bare file name has an empty directory, which
    ' RequirePath skips.
    Common.RequirePath(Path.GetDirectoryName(FileName))

    'Create file with read/write access, replacing any existing file
    Dim iResult As Integer = CInt(Win32.Shlwapi.SHCreateStreamOnFile(FileName, Win32.Shlwapi.STGM_CREATE + Win32.Shlwapi.STGM_READWRITE + Win32.Shlwapi.STGM_SHARE_DENY_NONE, pIStreamFile))

    If (iResult <> 0) Then
      Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.E963, "Cannot create file: " + FileName + ". " + Win32.CommonHResults.HResultToString(iResult), ""))
    End If

    Return (pIStreamFile)
  End Function

  Public Shared Function GetReferenceCount(ByVal obj As Object) As Integer
    'To get the current reference count for an object: 
    'increment it using IUnknown::AddRef and then immediately decrement it with IUnknown::Release, and then
    'return the resulting value. Because both incrementing and decrementing the reference count change 
    'the value in the same way, the initial value is always returned in this way.
    Dim pIUnknown As IntPtr = Marshal.GetIUnknownForObject(obj)
    ' GetIUnknownForObject adds a reference, and Release returns the count after removing it.
    Dim iRefCount As Integer = Marshal.Release(pIUnknown)

    Return iRefCount
  End Function


End Class
#End Region

#Region "GALDETRAMemoryStream"
''' <summary>
''' Growable byte-array stream. Length always equals the array size, with no spare capacity, so each
''' growing write reallocates and copies.
''' </summary>
<Serializable(), ComVisible(True)> _
Public Class GALDETRAMemoryStream
  Inherits System.IO.Stream

  Private m_Buffer() As Byte
  Private m_Position As Integer

  Public Sub New()
    ' An upper bound of -1 gives a zero-length array, not Nothing, so Length starts at 0.
    ReDim m_Buffer(-1)
  End Sub

  ''' <summary>
  ''' Close discards all data by truncating to zero. The instance can still be written afterwards.
  ''' </summary>
  Public Overrides Sub Close()
    'Free the memory
    Me.SetLength(0)
  End Sub

  Public Overrides ReadOnly Property CanRead() As Boolean
    Get
      'Always return True
      Return (True)
    End Get
  End Property

  Public Overrides ReadOnly Property CanWrite() As Boolean
    Get
      'Always return True
      Return (True)
    End Get
  End Property

  'True if the current stream supports seeking.
  Public Overrides ReadOnly Property CanSeek() As Boolean
    Get
      ' Callers that honour CanSeek will not seek, even though Seek and Position are implemented.
      Return (False)
    End Get
  End Property

  Public Overrides ReadOnly Property Length() As Long
    Get
      'Data size in bytes = Buffer length
      Return (m_Buffer.Length)
    End Get
  End Property

  Public Overrides Property Position() As Long
    Get
      Return (m_Position)
    End Get
    Set(ByVal Value As Long)
      ' Values above Integer.MaxValue throw OverflowException.
      m_Position = CInt(Value)
    End Set
  End Property

  Public Overrides Sub SetLength(ByVal i_Value As Long)
    ' The upper bound is length minus one, so SetLength(10) keeps indices 0 to 9 and SetLength(0)
    ' leaves an empty array.
    ReDim Preserve m_Buffer(CInt(i_Value) - 1)
  End Sub

  Public Overrides Function Seek(ByVal i_Value As Long, ByVal i_SeekOrigin As System.IO.SeekOrigin) As Long
    ' The position is not bounds-checked. Past the end, Read returns 0 and Write grows the buffer.
    Select Case (i_SeekOrigin)
      Case IO.SeekOrigin.Begin
        m_Position = CInt(i_Value)

      Case IO.SeekOrigin.Current
        m_Position += CInt(i_Value)

      Case IO.SeekOrigin.End
        m_Position = m_Buffer.Length + CInt(i_Value)

      Case Else
        Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "SeekOrigin", ""))
    End Select

    Return (m_Position)
  End Function

  Public Overrides Function Read(<Out(), [In]()> ByVal i_Buffer() As Byte, ByVal i_Offset As Integer, ByVal i_Count As Integer) As Integer
    Dim iIndex As Integer

    Dim iReturn As Integer = 0
    ' Copies byte by byte until i_Count bytes are copied or the data ends. Returns the number
    ' copied, which is 0 at the end.
    For iIndex = 0 To i_Count - 1
      If (m_Position >= m_Buffer.Length) Then
        Exit For
      End If

      i_Buffer(iIndex + i_Offset) = m_Buffer(m_Position)

      m_Position += 1
      iReturn += 1
    Next

    Return (iReturn)
  End Function

  Public Overrides Sub Write(ByVal i_Buffer() As Byte, ByVal i_Offset As Integer, ByVal i_Count As Integer)
    ' Grows to exactly position plus count. With position 8 and count 4, the length becomes 12.
    If (m_Position + i_Count) >= m_Buffer.Length Then
      Me.SetLength(m_Position + i_Count)
    End If

    Dim iIndex As Integer
    For iIndex = 0 To i_Count - 1
      m_Buffer(m_Position) = i_Buffer(iIndex + i_Offset)

      m_Position += 1
    Next
  End Sub

  Public Overrides Sub Flush()
    'Nothing to flush. Could pass this on to next stream in the chain, if file writing
  End Sub

End Class

#End Region

End Namespace
