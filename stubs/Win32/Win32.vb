' Stand-in for the Windows API (kernel32, user32, advapi32, powrprof) that the RALVONO parts call
' through RALVONO.Common.Base.Win32. The Windows DLLs can't be had under Mono, so each member here
' does its work by .NET/Mono means. It is compiled into 009 RALVONO.Common.Base.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Win32

#Region "HRESULTs"

  Public Class CommonHResults

    ''' <summary>
    ''' The text of an HRESULT, followed by its code in hex, e.g. "Not implemented (0x80004001)".
    ''' </summary>
    Public Shared Function HResultToString(ByVal i_HResult As Integer) As String
      Dim l_Exception As Exception = Marshal.GetExceptionForHR(i_HResult)
      Dim l_Code As String = "0x" & i_HResult.ToString("X8")

      If l_Exception Is Nothing Then
        Return l_Code
      End If
      Return l_Exception.Message & " (" & l_Code & ")"
    End Function

  End Class

#End Region

#Region "kernel32"

  ''' <summary>
  ''' Free and total bytes of the drive that holds i_DirectoryName. Returns nonzero on success,
  ''' 0 when the drive can't be read, as the Windows call does.
  ''' </summary>
  Public Shared Function GetDiskFreeSpaceEx(ByVal i_DirectoryName As String, ByRef o_FreeBytesAvailableToCaller As Long, _
      ByRef o_TotalNumberOfBytes As Long, ByRef o_TotalNumberOfFreeBytes As Long) As Long
    Try
      Dim l_Drive As New DriveInfo(Path.GetFullPath(i_DirectoryName))
      o_FreeBytesAvailableToCaller = l_Drive.AvailableFreeSpace
      o_TotalNumberOfBytes = l_Drive.TotalSize
      o_TotalNumberOfFreeBytes = l_Drive.TotalFreeSpace
      Return 1
    Catch ex As Exception
      Return 0
    End Try
  End Function

#End Region

End Class
