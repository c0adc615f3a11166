Imports RALVONO.Common.Core.Common

''' <summary>
''' Base class for all controls used in the application.
''' </summary>
#If Not DESIGN Then
Public Class RALVONOBaseControl
	Implements IControlChanged
	Implements IControlWantsToBeVisible

#Else
Public Class RALVONOBaseControl
	Implements IControlChanged

#End If

	Private m_HasChanged As Boolean = False
	Private m_IncludeInChangedChecking As Boolean = True
	Private m_ChildControls As ArrayList
	Private m_SupportsBackKey As Boolean = False
	Private m_MinHeight As Integer = 560

#If Not DESIGN Then
	Private m_WantsToBeVisible As Boolean = True
#End If

	Public Sub New()

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		m_ChildControls = New ArrayList()

	End Sub

	Private Sub RALVONOBaseControl_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

	End Sub

#If Not DESIGN Then
	Public Overridable Shadows Property Visible() As Boolean
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			m_WantsToBeVisible = Value
			MyBase.Visible = Value
		End Set
	End Property

	Public ReadOnly Property WantsToBeVisible() As System.Boolean Implements IControlWantsToBeVisible.WantsToBeVisible
		Get
			Return m_WantsToBeVisible
		End Get
	End Property
#End If

	<System.ComponentModel.DefaultValueAttribute(560)> _
	Overridable Property MinHeight() As Integer
		Get
			Dim iLoop As Integer

			For iLoop = 0 To m_ChildControls.Count - 1
				With DirectCast(m_ChildControls(iLoop), Control)
					If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
						Return DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).MinHeight
					End If
				End With
			Next

			Return m_MinHeight
		End Get
		Set(ByVal Value As Integer)
			m_MinHeight = Value
		End Set
	End Property

	Public Overridable Property HasChanged() As Boolean Implements IControlChanged.HasChanged
		Get
			Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
		End Get
		Set(ByVal Value As Boolean)
			m_HasChanged = Value
		End Set
	End Property

	<System.ComponentModel.DefaultValueAttribute(True)> _
	Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
		Get
			Return m_IncludeInChangedChecking
		End Get
		Set(ByVal Value As Boolean)
			m_IncludeInChangedChecking = Value
		End Set
	End Property

	''' <summary>
	''' The name of the control to use for dding context sensitive help to the application.
	''' </summary>
	''' <value>The control name</value>
	''' <returns>The control name</returns>
	''' <remarks>Returns the class name of the last control in the chaild control chain to have focus.</remarks>
	<System.ComponentModel.Browsable(False)> _
	Overridable ReadOnly Property HelpControlName() As String
		Get
			Dim iLoop As Integer

			For iLoop = 0 To m_ChildControls.Count - 1
				With DirectCast(m_ChildControls(iLoop), Control)
					If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
						Return DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).HelpControlName
					End If
				End With
			Next

			If m_HelpControlName <> String.Empty Then
				Return m_HelpControlName
			End If

			Return Me.GetType().Name
		End Get
	End Property
	''' <summary>
	''' The name of the control to use for dding context sensitive help to the application.
	''' </summary>
	Protected m_HelpControlName As String

	''' <summary>
	''' Hides the control.
	''' </summary>
	Public Sub Hide()
		Visible = False
	End Sub

	''' <summary>
	''' Shows the control.
	''' </summary>
	Public Sub Show()
		Visible = True
	End Sub

	Public Overridable Function CanClose() As Boolean
		Dim iLoop As Integer

		For iLoop = 0 To m_ChildControls.Count - 1
			With DirectCast(m_ChildControls(iLoop), Control)
				If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
					Return DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).CanClose()
				End If
			End With
		Next

		For iLoop = 0 To Controls.Count - 1
			With Controls(iLoop)
				If .Visible AndAlso TypeOf Controls(iLoop) Is RALVONOBaseControl Then
					Return DirectCast(Controls(iLoop), RALVONOBaseControl).CanClose()
				End If
			End With
		Next

		Return True

	End Function

	Public Overridable Function NavigateBack() As Boolean
		Dim iLoop As Integer

		For iLoop = 0 To m_ChildControls.Count - 1
			With DirectCast(m_ChildControls(iLoop), Control)
				If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
					Return DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).NavigateBack()
				End If
			End With
		Next

		Return False

	End Function

	''' <summary>
	''' Adds a control to the BaseControl's list of child controls, and sets it's parent as this control.
	''' </summary>
	''' <param name="i_Control">The Control to add to the list of child controls and set the parent for.</param>
	Public Sub AddChildControlAndSetParent(ByVal i_Control As Control)
		If Not m_ChildControls.Contains(i_Control) Then
			m_ChildControls.Add(i_Control)
		End If
		i_Control.Parent = Me.Parent
		i_Control.Hide()
		i_Control.Dock = DockStyle.Fill
	End Sub

	''' <summary>
	''' Makes a control visible, and disables the current control.
	''' </summary>
	''' <param name="i_Control">The control to make visible</param>
	''' <remarks>Makes the control visible, disables the current control, and brings the new control to the front so that it becomes visible.</remarks>
	Public Sub ShowChildControl(ByVal i_Control As Control)
		Me.Enabled = False
		i_Control.Show()
		i_Control.BringToFront()
	End Sub

	''' <summary>
	''' Hides a control and makes the current control enabled.
	''' </summary>
	''' <param name="i_Control">The control to hide</param>
	''' <remarks>Hides the passed control and re-enables the current control.</remarks>
	Public Sub HideChildControl(ByVal i_Control As RALVONOBaseControl, ByVal i_LockForm As Form)
		RALVONO.Common.Core.Common.LockControlUpdate(i_LockForm)
		Try
			i_Control.Hide()
			Me.Enabled = True
		Finally
			RALVONO.Common.Core.Common.UnlockControlUpdate(i_LockForm)
		End Try

	End Sub

	''' <summary>
	''' Activates the Control.
	''' </summary>
	''' <remarks>This method should be used to active any child controls which are not visible in the designer, with any focus changes required (SetFocus on ***RALVONOText etc).</remarks>
	Public Overridable Sub Activate()
		Dim iLoop As Integer

		For iLoop = 0 To m_ChildControls.Count - 1
			With DirectCast(m_ChildControls(iLoop), Control)
				If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
					DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).Activate()
				End If
			End With
		Next

	End Sub

	''' <summary>
	''' Handles the tidy up of the control.
	''' </summary>
	''' <remarks>Comes into play when the app is shut down and control is being taken away from the user control, also is called when the BaseController is disposed of.</remarks>
	Public Overridable Sub TidyUp()
		If Not Controls Is Nothing Then
			Dim iLoop As Integer
			For iLoop = 0 To Controls.Count - 1
				If TypeOf Controls(iLoop) Is RALVONOBaseControl Then

					With DirectCast(Controls(iLoop), RALVONOBaseControl)
						.TidyUp()
					End With

				End If
			Next
		End If
	End Sub
	''' <summary>
	'''  Calls the protected FormKeyDown form the correct RALVONOBaseControl.
	''' </summary>
	Public Sub FireFormKeyDown(ByVal e As KeyEventArgs)
		Dim iLoop As Integer

		For iLoop = 0 To m_ChildControls.Count - 1
			With DirectCast(m_ChildControls(iLoop), Control)
				If .Visible AndAlso TypeOf m_ChildControls(iLoop) Is RALVONOBaseControl Then
					DirectCast(m_ChildControls(iLoop), RALVONOBaseControl).FireFormKeyDown(e)
					Exit Sub
				End If
			End With
		Next

		FormKeyDown(e)
	End Sub
	''' <summary>
	''' Implemented by any control which wants to intercept keys.
	''' </summary>
	Protected Overridable Sub FormKeyDown(ByVal e As KeyEventArgs)

	End Sub

	Private Sub RALVONOBaseControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
		If Not Visible Then TidyUp()

		If Not Visible Then
			Dim iLoop As Integer

			For iLoop = 0 To m_ChildControls.Count - 1
				DirectCast(m_ChildControls(iLoop), Control).Visible = Visible
			Next
		End If
	End Sub
End Class
