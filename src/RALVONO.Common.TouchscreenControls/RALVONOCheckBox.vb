' Check box that draws its own state as one of four images chosen from Checked and Enabled, and
' toggles itself on Click. It takes part in the shared changed-tracking through IControlChanged,
' setting its flag only when Checked really changes. SetReadOnly works by disabling the control,
' and that raises EnabledChanged, which redraws the image.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms

Public Class RALVONOCheckBox
	Implements IControlChanged

	Public Event CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs)

	#Region "Variables"

	Private m_HasChanged As Boolean = False
	Private m_IncludeInChangedChecking As Boolean = True
	Private m_Checked As Boolean
	Private m_Enabled As Boolean

	#End Region

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Runs before any Checked value is set, so the first image is the unchecked one: index 2
		' while enabled.
		ProcessImage()

	End Sub

	#Region "Screen Control"

	''' <summary>
	''' Read-only is expressed as Enabled = False, which also stops the Click handler from toggling.
	''' </summary>
	Public Sub SetReadOnly(ByVal i_ReadState As Boolean)
		Me.Enabled = Not i_ReadState
	End Sub

	#End Region

	#Region "Has Changed Functionality"

	Public Property HasChanged() As Boolean Implements IControlChanged.HasChanged
		Get
			' Returns False whenever IncludeInChangedChecking is off, even if the own flag is set;
			' otherwise it returns the own flag or the flag of any direct child that implements
			' IControlChanged.
			Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
		End Get
		Set(ByVal Value As Boolean)
			m_HasChanged = Value
		End Set
	End Property

   	<System.ComponentModel.DefaultValue(True)> _
	Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
		Get
			Return m_IncludeInChangedChecking
		End Get
		Set(ByVal Value As Boolean)
			m_IncludeInChangedChecking = Value
		End Set
	End Property

	#End Region

	#Region "Properties"

	Public Property Checked() As Boolean
		Get
			Return m_Checked
		End Get
		Set(ByVal Value As Boolean)

			' Only a real change marks the control as changed, but the image refresh and
			' CheckedChanged below run on every assignment, including repeats of the same value.
			If Value <> m_Checked Then
				m_Checked = Value
				m_HasChanged = True
			End If

			ProcessImage()
			RaiseEvent CheckedChanged(Me, New System.EventArgs)
		End Set
	End Property

	#End Region

	#Region "Events"

    ''' <summary>
    ''' Goes through OnClick, so the Click handler toggles Checked just as a real tap would, and
    ''' only while enabled.
    ''' </summary>
    Public Sub DoClick()
		Me.OnClick(New System.EventArgs)
	End Sub



	#End Region

	#Region "Processing"

	Private Sub ProcessImage()
		' The image index is a two-bit value: checked adds 1 and enabled adds 2, so
		' disabled-unchecked is 0, disabled-checked 1, enabled-unchecked 2 and enabled-checked 3;
		' the Images list must therefore hold at least four images.
		Dim l_FinalImage As Integer

		l_FinalImage = 0
		If Checked Then l_FinalImage = l_FinalImage + 1
		If MyBase.Enabled Then l_FinalImage = l_FinalImage + 2

		Me.Image = Images.Images(l_FinalImage)
	End Sub

	#End Region

	Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaint(pe)

	End Sub


	Private Sub RALVONOCheckBox_EnabledChanged(ByVal Sender As Object, ByVal e As System.EventArgs) _
			Handles MyBase.EnabledChanged
		ProcessImage()
	End Sub

	Private Sub RALVONOCheckBox_Click(ByVal Sender As Object, ByVal e As System.EventArgs) _
			Handles MyBase.Click
		If MyBase.Enabled Then
			Checked = Not Checked
		End If
	End Sub

End Class
