''' ************************************************************************
''' <summary>
''' Counter used to temporarily disable cross linking between controls.
''' </summary>
''' ************************************************************************
Public Class ControlCrossLinking

    ''' <summary>
    ''' Number of Disable calls not yet matched by Enable; cross linking counts as enabled only at
    ''' zero, so Disable/Enable pairs can nest.
    ''' </summary>
    Private Count As Integer

    Public Sub Enable()
        ' An unmatched Enable throws rather than letting the count go negative.
        If Count = 0 Then
            Common.ThrowInvalidCall("control cross linking is not enabled")
        End If
        Count -= 1
    End Sub

    Public Sub Disable()
        Count += 1
    End Sub

    Public ReadOnly Property Enabled() As Boolean
        Get
            Return Count = 0
        End Get
    End Property

End Class
