' Defines the column kinds, the message-box button sets and the results used by the touchscreen
' controls, plus converters to and from the Windows Forms MessageBoxButtons and DialogResult. A
' value with no mapping throws an ApplicationException built from a base user message.
#Region "Imports statements"

Imports RALVONO.Common.Base
Imports System.Windows.Forms

#End Region

Public Class Types

#Region " Enums "

    Public Enum enmColType
        ctString
        ctDate
        ctNumeric
        ctFormattedFileSize
        ctOther
    End Enum

    ''' <summary>
    ''' Single buttons are powers of two, so sets are joined with Or and tested with And. For
    ''' example, Yes_No = 4 Or 16 = 20.
    ''' </summary>
    Public Enum enmMessageBoxButtons
        None = 0
        OK = 1
        Cancel = 2
        Yes = 4
        YesToAll = 8
        No = 16
        NoToAll = 32
        Abort = 64
        Retry = 128
        Ignore = 256
        CreateNew = 512
        OK_Cancel = OK Or Cancel
        Yes_No = Yes Or No
        Yes_No_Cancel = Yes Or No Or Cancel
        Retry_Cancel = Retry Or Cancel
        Abort_Retry_Ignore = Abort Or Retry Or Ignore
        Yes_No_CreateNew_Cancel = Yes Or No Or CreateNew Or Cancel
        Yes_YesToAll_No_NoToAll_Cancel = Yes Or YesToAll Or No Or NoToAll Or Cancel
        Yes_YesToAll_No_NoToAll_CreateNew_Cancel = Yes Or YesToAll Or No Or NoToAll Or CreateNew Or Cancel
    End Enum

    ''' <summary>
    ''' Plain numbers rather than flags, because a dialog returns exactly one result.
    ''' </summary>
    Public Enum enmMessageBoxResult
        None = 0
        OK = 1
        Cancel = 2
        Abort = 3
        Retry = 4
        Ignore = 5
        Yes = 6
        No = 7
        YesToAll = 8
        NoToAll = 9
        CreateNew = 10
    End Enum

#End Region

#Region " Methods and functions "


    Public Shared Function ConvertMessageBoxButtons(ByVal i_Value As MessageBoxButtons) As enmMessageBoxButtons
        Select Case i_Value

            ' -1 is not a MessageBoxButtons member and stands for "no buttons" here.
            Case CType(-1, MessageBoxButtons)
                Return enmMessageBoxButtons.None

            Case MessageBoxButtons.OK
                Return enmMessageBoxButtons.OK

            Case MessageBoxButtons.OKCancel
                Return enmMessageBoxButtons.OK_Cancel

            Case MessageBoxButtons.YesNo
                Return enmMessageBoxButtons.Yes_No

            Case MessageBoxButtons.YesNoCancel
                Return enmMessageBoxButtons.Yes_No_Cancel

            ' AbortRetryIgnore, RetryCancel and any other value reach this branch and throw.
            Case Else
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, _
                 "MessageBoxButtons", ""))

        End Select
    End Function

    Public Shared Function ConvertDialogResult(ByVal i_Value As enmMessageBoxResult) As DialogResult
        Select Case i_Value

            Case enmMessageBoxResult.None
                Return DialogResult.None

            Case enmMessageBoxResult.Cancel
                Return DialogResult.Cancel

            Case enmMessageBoxResult.OK
                Return DialogResult.OK

            Case enmMessageBoxResult.No
                Return DialogResult.No

            Case enmMessageBoxResult.Yes
                Return DialogResult.Yes

            ' Abort, Retry, Ignore, YesToAll, NoToAll and CreateNew have no case here, so they
            ' throw.
            Case Else
                Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, _
                 "MessageBoxResult", ""))

        End Select
    End Function

#End Region

End Class
