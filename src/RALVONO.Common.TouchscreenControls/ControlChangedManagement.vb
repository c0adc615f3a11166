Option Strict On

Public Class ControlChangedManagement

	''' <summary>
	''' An excluded control reports False even when its children changed. Otherwise it reports True
	''' if its own flag is set, or if any direct child that implements IControlChanged reports a
	''' change.
	''' </summary>
	Public Shared Function CalculateHasChanged(ByVal Control As System.Windows.Forms.Control, ByVal IncludeInChangedChecking As Boolean, ByVal Changed As Boolean) As Boolean

		'	*************************************************************************
		'	Purpose         : Calculate HasChanged recursing if necessary
		'					  Broken out into common function for clarity
		'					  and to remove duplicate code.
		'	Inputs          : Control - Control to search
		'					  IncludeInChangedChecking - Whether this control
		'					  should be included in the has changed check
		'					  Changed - The value of the internal changed variable
		'	Outputs         : Return Value - True for any changes, false otherwise
		'	*************************************************************************
		If Control Is Nothing Then
			Return False
		End If

		If Not IncludeInChangedChecking Then
			Return False
		End If

		If Changed Then
			Return True
		End If

		' Only direct children are scanned here. Deeper levels count only through each child's own
		' HasChanged, which calls back into this function.
		For Each l_ctlOne As System.Windows.Forms.Control In Control.Controls
			If TypeOf l_ctlOne Is IControlChanged Then
				If CType(l_ctlOne, IControlChanged).HasChanged Then
					Return True
				End If
			End If
		Next

		Return False

	End Function

	''' <summary>
	''' Recursion reaches only children that implement IControlChanged, so the children of other
	''' containers keep their flags. The ErrorProvider is not passed down, so ClearErrors runs once,
	''' for the top control only.
	''' </summary>
	Public Shared Sub ResetChangedFlags(ByVal Control As System.Windows.Forms.Control, Optional ByVal ErrorProvider As System.Windows.Forms.ErrorProvider = Nothing)
		Dim l_ctlSub As Object

		'	*************************************************************************
		'	Purpose         : Reset changed flags in and Control that implements
		'					  IControlChanged. Recurse if necessary.
		'					  Broken out into common function for clarity and to
		'					  remove duplicate code.
		'	Inputs          : Control - Control to search
		'					  ErrorProvider - the ErrorProvider (optional). Errors
		'						will be cleared if given
		'	*************************************************************************

		If TypeOf Control Is IControlChanged Then

			CType(Control, IControlChanged).HasChanged = False

			' Recurse into child Controls and check them.
			For Each l_ctlSub In Control.Controls
				If TypeOf l_ctlSub Is IControlChanged Then
					ResetChangedFlags(CType(l_ctlSub, System.Windows.Forms.Control))
				End If
			Next

		End If

		'ClearErrors() does not check for a missing ErrorProvider
		If Not ErrorProvider Is Nothing Then
            Core.Common.ClearErrors(ErrorProvider, Control)
		End If

	End Sub

End Class
