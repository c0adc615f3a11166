'	============================================================================
'	File			:	Common.vb           
'	Description		:	Module for functions required by the Touchscreen
'						controls.
'
'	============================================================================
Option Strict On

Imports RALVONO.Common.Base
Imports RALVONO.Common.Core
Imports RALVONO.Common.TouchscreenControls.Types
Imports RALVONO.Common.TouchscreenControls.TextTranslation
Imports System.Windows.Forms

Public Class Common

''' <summary>
''' Takes the first letter of the message reference (E, I, Q or P) and uses it to choose the title,
''' icon and buttons. A non-empty i_Title and any button set other than None take precedence over
''' the letter defaults.
''' </summary>
Public Shared Function DisplayUserMessage(ByVal i_xmlMessageText As String, Optional ByVal i_Title As String = "", _
										  Optional ByVal i_MessageBoxButtons As enmMessageBoxButtons = enmMessageBoxButtons.None, _
										  Optional ByVal i_frmOwner As Form = Nothing) As enmMessageBoxResult

	'Purpose: Displays Message
	'Input:   MessageText or XML
	'Output:  ReturnValue
	'History: Copied from RALVONOForms version and altered

	Dim l_frmMsg As frmCustomMsgBox
	Dim l_strTmpMsgRef As String = String.Empty
	Dim l_strTmpMsgText As String = String.Empty
	Dim picIcon As MessageBoxIcon
	Dim enmButton As enmMessageBoxButtons
	Dim l_strTitle As String
	Dim l_enumResult As enmMessageBoxResult

	' The reference and text are trimmed here so that leading blanks do not defeat the StartsWith
	' checks below.
	UserMessages.ParseUserMessage(i_xmlMessageText, l_strTmpMsgRef, l_strTmpMsgText)
	l_strTmpMsgText = Trim(l_strTmpMsgText)
	l_strTmpMsgRef = Trim(l_strTmpMsgRef)

	'Set the form's titlebar and icon according to the message card letter
	'We must set these in code as the Titlebar is disabled in the Designer
	'msgQuestion is the descriptive text for Question cards and not a product name
	'Msgtext.xml refers only to the letter of the Suffix, i.e Q in case of a Question card
	l_strTitle = String.Empty
	' With no title given and a reference starting with some other letter, the title stays empty.
	If i_Title <> String.Empty Then
		l_strTitle = i_Title
	ElseIf l_strTmpMsgRef.StartsWith("E") Then
		l_strTitle = TSC_ErrorMessage
	ElseIf l_strTmpMsgRef.StartsWith("I") Then
		l_strTitle = TSC_Information
	ElseIf l_strTmpMsgRef.StartsWith("Q") Then
		l_strTitle = TSC_Question
	ElseIf l_strTmpMsgRef.StartsWith("P") Then
		l_strTitle = TSC_ProgramError
	End If

	' The icon follows the reference only, even when a title is passed. Any other letter leaves
	' picIcon at MessageBoxIcon.None.
	If l_strTmpMsgRef.StartsWith("E") Then
		' Use default with message reference starting with "E")
		picIcon = MessageBoxIcon.Error
	ElseIf l_strTmpMsgRef.StartsWith("I") Then
		' Use default with message reference starting with "I"
		picIcon = MessageBoxIcon.Information
	ElseIf l_strTmpMsgRef.StartsWith("Q") Then
		' Use default with message reference starting with "Q"
		picIcon = MessageBoxIcon.Question
	ElseIf l_strTmpMsgRef.StartsWith("P") Then
		' use default for program error (treat as error)
		picIcon = MessageBoxIcon.Error
	End If

	'Now we use the message reference to define which buttons the message should have
	'Only vary default buttons if NO buttons are specified
	If i_MessageBoxButtons <> enmMessageBoxButtons.None Then
		' If no buttons are passed and the letter is unknown, enmButton keeps its default value.
		enmButton = i_MessageBoxButtons
	ElseIf l_strTmpMsgRef.StartsWith("E") Then
		'Use default for message reference starting with "E"
		enmButton = enmMessageBoxButtons.OK
	ElseIf l_strTmpMsgRef.StartsWith("I") Then
		'Use default with message reference starting with "I"
		enmButton = enmMessageBoxButtons.OK
	ElseIf l_strTmpMsgRef.StartsWith("Q") Then
		'Use default with message reference starting with "Q"
		enmButton = enmMessageBoxButtons.Yes_No
	ElseIf l_strTmpMsgRef.StartsWith("P") Then
		'Use default with message reference starting with "P"
		enmButton = enmMessageBoxButtons.OK
	End If

	l_frmMsg = New frmCustomMsgBox
	Try
		'Set the Title, MessageText and MessageReference programmatically.
		l_frmMsg.Title = l_strTitle

		'Sets the TouchScreenMessageText, which we pass to UserMessage()
		l_frmMsg.MessageText = l_strTmpMsgText
		'MessageReference, like the icons and Titlebars, is no longer displayed
        '   prefix with M for message (for translation)
		If l_strTmpMsgRef.Length > 1 Then
            ' For example, "E123" becomes "ME123". A reference of one letter or less gets no
            ' reference at all.
            l_frmMsg.MessageReference = "M" & l_strTmpMsgRef
		Else
			l_frmMsg.MessageReference = String.Empty
		End If

		'Set the buttons and icons to use
		l_frmMsg.Buttons = enmButton
		l_frmMsg.Icons = picIcon

		If i_frmOwner Is Nothing Then
			' ShowDialog is modal even without an owner.
			l_enumResult = l_frmMsg.ShowDialog(Nothing) 'This is modal.
		Else
			l_enumResult = l_frmMsg.ShowDialog(i_frmOwner)
		End If

	Finally
		' Disposed in Finally so the form is released even if ShowDialog throws.
		l_frmMsg.Dispose()
	End Try
	l_frmMsg = Nothing
	Return l_enumResult

End Function
'New wrapper method for Question Messages so we can pass the name of 
'the enumerated Buttons value to the messagebox
	Public Shared Function DisplayYesNoCancelQuestion(ByVal i_xmlMessageText As String, Optional ByVal i_frmOwner As Form = Nothing) As enmMessageBoxResult

	'Purpose: Displays Message
	'Input:   MessageText or XML
	'Output:  ReturnValue

	Return DisplayUserMessage(i_xmlMessageText, TSC_Question, enmMessageBoxButtons.Yes_No_Cancel, i_frmOwner)
	End Function

	''' <summary>
	''' Everything defaults here, so the title, icon and buttons all come from the reference letter.
	''' </summary>
	Public Shared Function DisplayUserMessageWithoutForm(ByVal i_xmlMessageText As String) As enmMessageBoxResult

	'Purpose: Displays Message without an owner form
	'Input:   MessageText or XML
	'Output:  ReturnValue

	Return DisplayUserMessage(i_xmlMessageText, "", enmMessageBoxButtons.None, Nothing)
	End Function
End Class 
