''' <summary>
''' Static helpers, keeping no state: stream positioning, elapsed milliseconds, clamping, digit-only
''' parsing, locating the example image and showing a modal touchscreen message box.
''' </summary>
Public Class CommonProcessing
    Public Shared Function GetStreamPosition(ByVal i_Stream As System.IO.Stream) As Long
        ' Seeking zero bytes from the current position returns the position unchanged.
        Return i_Stream.Seek(0, System.IO.SeekOrigin.Current)
    End Function
    Public Shared Sub SetStreamPosition(ByVal i_Stream As System.IO.Stream, ByVal i_Position As Long)
        Dim lNewPosition As Long = i_Stream.Seek(i_Position, System.IO.SeekOrigin.Begin)
        ' Seek returns the position actually reached, and any mismatch is reported as an
        ' exception.
        If lNewPosition <> i_Position Then
            Throw New Exception("SetStreamPosition failed.")
        End If
    End Sub
    Public Shared Function MilliSecondsBetween(ByVal i_StartTime As DateTime, ByVal i_EndTime As DateTime) As Integer
        ' The tick difference over 10,000 ticks per millisecond is a Double, rounded on conversion
        ' to Integer: 15,000 ticks gives 1.5, hence 2.
        Return (i_EndTime.Ticks - i_StartTime.Ticks) / TimeSpan.TicksPerMillisecond
    End Function
    Public Shared Function Clamp(ByVal i_Value As Integer, ByVal i_MinValue As Integer, ByVal i_MaxValue As Integer) As Integer
        ' With a range of 0 to 10, 12 gives 10 and -3 gives 0.
        Return System.Math.Min(System.Math.Max(i_Value, i_MinValue), i_MaxValue)
    End Function
    Public Shared Function GetIntegerFromString(ByVal i_S As String, ByRef o_Value As Integer) As Boolean
        Dim iLoop As Integer
        ' An empty string holds no number.
        If Len(i_S) = 0 Then Return False
        ' Each single character must pass IsNumeric, so "42" is converted to 42 while "4a" returns
        ' False with o_Value untouched.
        For iLoop = 0 To Len(i_S) - 1
            If Not IsNumeric(i_S.Substring(iLoop, 1)) Then
                Return False
            End If
        Next
        o_Value = i_S
        Return True
    End Function
    ''' <summary>
    ''' Example.png, shipped beside this assembly: the picture used as a recording's image.
    ''' </summary>
    Public Shared Function ExampleImageFileName() As String
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(New Uri(GetType(CommonProcessing).Assembly.CodeBase).LocalPath), "Example.png")
    End Function
    Public Shared Sub DisplayCustomMessageBox(ByVal i_Title As String, ByVal i_MessageText As String)
        Dim CustomMessageBox As RALVONO.Common.TouchscreenControls.frmCustomMsgBox = _
            New RALVONO.Common.TouchscreenControls.frmCustomMsgBox
        CustomMessageBox.Title = i_Title
        CustomMessageBox.MessageText = i_MessageText
        CustomMessageBox.Buttons = RALVONO.Common.TouchscreenControls.Types.enmMessageBoxButtons.OK
        CustomMessageBox.ShowDialog()
        ' ShowDialog blocks until the box closes, and the form is disposed after that.
        CustomMessageBox.Dispose()
    End Sub
End Class
