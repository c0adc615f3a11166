' Tracks edits for change checking, colours itself by its ReadOnly state, and can select all its
' text when message 7 arrives. SetForeAndBackColors is the single place where colours are chosen.
' It runs from the constructor, from each colour-related setter and on ReadOnlyChanged, so colours
' follow ReadOnly without callers having to recolour. Every TextChanged marks HasChanged, whose
' getter is answered by ControlChangedManagement.
Imports System.ComponentModel
Imports System.Security.Permissions
Imports RALVONO.Common.Base.RALVONO2008Interfaces
Imports RALVONO.Common.Core
Imports RALVONO.Common.Core.Types

Public Class RALVONOTextBox
	Inherits TextBox
	Implements RALVONO.Common.Base.IControlChanged

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		Me.SetForeAndBackColors()
	End Sub

       Private components As System.ComponentModel.IContainer

	'Dispose overridden to dispose components.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.Font = New System.Drawing.Font("Lucida Sans Unicode", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, System.Byte))
	End Sub

#Region "IControlChanged  interface"

	Dim m_HasChanged As Boolean = False
       Dim m_IncludeInChangedChecking As Boolean = True

       Public Property HasChanged() As Boolean Implements RALVONO.Common.Base.IControlChanged.HasChanged
		Get
			' The stored flag and the inclusion switch are passed to
			' ControlChangedManagement.CalculateHasChanged rather than returned directly.
			Return ControlChangedManagement.CalculateHasChanged(Me, Me.m_IncludeInChangedChecking, m_HasChanged)
		End Get
		Set(ByVal Value As Boolean)
               Me.m_HasChanged = Value
		End Set
	End Property

	<DefaultValue(True)> _
	Public Property IncludeInChangedChecking() As Boolean Implements RALVONO.Common.Base.IControlChanged.IncludeInChangedChecking
		Get
			Return Me.m_IncludeInChangedChecking
		End Get
		Set(ByVal Value As Boolean)
               Me.m_IncludeInChangedChecking = Value
		End Set
	End Property

#End Region

#Region " Properties "

       ''' <summary>
       ''' These "disabled" colours apply when ReadOnly is true, not when Enabled is false, and only
       ''' if UseCustomDisabledColors is set; otherwise a read-only box shows black text on
       ''' ControlLight.
       ''' </summary>
       Dim m_UseCustomDisabledColors As Boolean = False
	Dim m_BackColorDisabled As Color = Color.FromArgb(204, 204, 254)
	Dim m_ForeColorDisabled As Color = Color.Black

	<DefaultValue(False)> _
	Public Property UseCustomDisabledColors() As Boolean
		Get
			Return m_UseCustomDisabledColors
		End Get
		Set(ByVal Value As Boolean)
			m_UseCustomDisabledColors = Value
			SetForeAndBackColors()
		End Set
	End Property


	Public Property BackColorDisabled() As Color
		Get
			Return m_BackColorDisabled
		End Get
		Set(ByVal Value As Color)
			m_BackColorDisabled = Value
			SetForeAndBackColors()
		End Set
	End Property


	Public Property ForeColorDisabled() As Color
		Get
			Return m_ForeColorDisabled
		End Get
		Set(ByVal Value As Color)
			m_ForeColorDisabled = Value
			SetForeAndBackColors()
		End Set
	End Property

	Public Sub SetReadOnly(ByVal Value As Boolean)
		' Setting ReadOnly raises ReadOnlyChanged, which recolours the box through
		' SetForeAndBackColors.
		Me.ReadOnly = Value
	End Sub

	Dim m_AutoSelect As Boolean = True

	<DefaultValue(True)> _
	Public Property AutoSelect() As Boolean
		Get
			Return m_AutoSelect
		End Get
		Set(ByVal Value As Boolean)
			m_AutoSelect = Value
		End Set
	End Property

	Protected Overrides Sub WndProc(ByRef m As Message)
		Select Case m.Msg
			Case 7
				' Selects all before the base handling runs, only for single-line boxes with
				' AutoSelect on.
				If Me.AutoSelect And Not Me.Multiline Then
					Me.SelectAll()
				End If
		End Select
		MyBase.WndProc(m)
	End Sub

#End Region

	Private Sub SetForeAndBackColors()
		If Me.ReadOnly Then
			If m_UseCustomDisabledColors Then
				ForeColor = m_ForeColorDisabled
				BackColor = m_BackColorDisabled
			Else
				ForeColor = RALVONOColours.Black
				BackColor = SystemColors.ControlLight
			End If
		Else
			BackColor = RALVONOColours.White
			ForeColor = RALVONOColours.Black
		End If
	End Sub

	Private Sub RALVONOTextBox_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
		' Any text change, including one made in code, sets the stored flag to True.
		HasChanged = True
	End Sub

	Private Sub RALVONOTextBox_ReadOnlyChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReadOnlyChanged
		SetForeAndBackColors()
	End Sub
End Class
