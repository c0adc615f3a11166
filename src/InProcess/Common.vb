' Static helpers for the in-process code: reading and setting a stream's position through Seek,
' measuring elapsed milliseconds between two timestamps, clamping an integer into a range,
' converting a string of numeric characters to an Integer, and showing a modal OK message box. The
' methods are independent and keep no state between calls.
Imports System.IO
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.Common.TouchscreenControls.Types

Public Class Common

    Public Shared Function GetStreamPosition(ByVal i_Stream As Stream) As Long
        Return i_Stream.Seek(0, SeekOrigin.Current)
    End Function

    Public Shared Sub SetStreamPosition(ByVal i_Stream As Stream, ByVal i_Position As Long)
        Dim l_Pos As Long
        ' Seek returns the position actually reached, so any mismatch with the request is raised
        ' as a generic Exception.
        l_Pos = i_Stream.Seek(i_Position, SeekOrigin.Begin)
        If (l_Pos <> i_Position) Then
            Throw New Exception("SetStreamPosition failed.")
        End If
    End Sub

    Public Shared Function MilliSecondsBetween(ByVal i_StartTime As DateTime, ByVal i_EndTime As DateTime) As Integer
        ' Dividing ticks by ticks per millisecond gives a fraction that is rounded to Integer,
        ' e.g. 25,000 ticks gives 2.5, then 2; an end before the start gives a negative result.
        Return (i_EndTime.Ticks - i_StartTime.Ticks) / TimeSpan.TicksPerMillisecond
    End Function

    Public Shared Function Clamp(ByVal i_Value As Integer, ByVal i_MinValue As Integer, ByVal i_MaxValue As Integer) As Integer
        ' If the minimum exceeds the maximum, the maximum wins, e.g. Clamp(5, 10, 3) gives 3.
        Return Math.Min(Math.Max(i_Value, i_MinValue), i_MaxValue)
    End Function

    Public Shared Function GetIntegerFromString(ByVal i_S As String, ByRef o_Value As Integer) As Boolean

        Dim l_Index, l_StringLength As Integer

        ' An empty string holds no number.
        If Len(i_S) = 0 Then Return False
        l_StringLength = Len(i_S) - 1
        l_Index = 0
        While l_Index <= l_StringLength
            ' Each character is tested alone, so the string is accepted only when every single
            ' character counts as numeric.
            If (Not IsNumeric(i_S.Substring(l_Index, 1))) Then
                Return False
            End If
            l_Index = l_Index + 1
        End While

        ' o_Value is set only on success; CInt can still throw for a numeric string too large for
        ' Integer.
        o_Value = CInt(i_S)
        Return True

    End Function

    Public Shared Sub DisplayCustomMessageBox(ByVal i_Title As String, ByVal i_MessageText As String)
        Dim l_MessageBox As New frmCustomMsgBox
        l_MessageBox.Title = i_Title
        l_MessageBox.MessageText = i_MessageText
        l_MessageBox.Buttons = enmMessageBoxButtons.OK
        l_MessageBox.ShowDialog()
        ' ShowDialog blocks until the box is closed, so the box is disposed only after the user
        ' dismisses it.
        l_MessageBox.Dispose()
    End Sub

End Class
