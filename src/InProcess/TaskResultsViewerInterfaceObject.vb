Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO


<ComVisible(True), Guid("F9D9FBFF-6B65-49CB-948C-798AE2B9B907")> _
Public Class TaskResultsViewerInterfaceObject
    Inherits TaskModuleInterfaceObject

#Region "Private Members"

	Private m_Control As ResultViewer

#End Region	' Private Members

#Region "Constructors and Destructors"

	' The constructor is resolved at compile time; the host should be aware that this method
	' is called to instantiate the object and therefore it must be as parameterless as possible. 
	' Nothing that can fail should be performed in the constructor.  COM objects are expected to
	' have a public constructor.
	'------------------------------------------------------------
	Public Sub New()

		MyBase.New()

	End Sub

#End Region		' Constructors

	'------------------------------------------------------------
	' function to return the window handle
	'------------------------------------------------------------
	Protected Overrides Function GetHandle() As UInteger

		Dim Handle As UInteger = Convert.ToUInt32(0)

		If m_Control IsNot Nothing Then
			Handle = Convert.ToUInt32(m_Control.Handle.ToInt64())
		End If

		Return Handle

	End Function

	Protected Overrides Function GetPresentationType() As TaskModuleInterface.PresentationType
		' DataPanel means the viewer is shown in a panel docked in the host's window, not as a
		' dialog.
		Return TaskModuleInterface.PresentationType.DataPanel
	End Function

	Protected Overrides Sub ResizeControl(ByVal i_Left As Integer, _
							 ByVal i_Top As Integer, _
							 ByVal i_Width As Integer, _
							 ByVal i_Height As Integer)


		' Resizes before the control exists are ignored. CreateTaskModuleIfNotCreated applies them
		' later.
		If m_Control IsNot Nothing Then
			m_Control.ResizeViewer(i_Left, i_Top, i_Width, i_Height)
		End If

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub CreateTaskModuleIfNotCreated()

		If m_Control Is Nothing Then
			m_Control = New ResultViewer

			' The host window handle becomes the control's parent.
			Dim OwnerHandle As New System.IntPtr(Me.ParentWindowHandle)
			m_Control.SetParent(OwnerHandle)

			' Stays hidden until StartTaskResultViewer has loaded results and set colors.
			m_Control.Hide()
		End If

		Me.ResizeDisplay()	' this resizes the control if the object has already been created,
							' as the host will have ordered the resize BEFORE the logic was told to create the object.
							' If this code is called by the normal interface object startup code later on, it no-ops

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub StartTaskResultViewer()

		CreateTaskModuleIfNotCreated()

		' Loaded before Show, so the control is not shown empty first.
		LoadTaskResultFromHost()

		m_Control.ForegroundColor = GetColor(TaskModuleInterface.ColorType.HighlightColor)
		m_Control.BackgroundColor = GetColor(TaskModuleInterface.ColorType.TextBackgroundColor)

		m_Control.Show()
		' Invalidate forces a repaint with the new colors.
		m_Control.Invalidate()

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub ClearTaskResultViewerResults()

		' There is no null check, so this may be called only after the control has been created.
		m_Control.Clear()
		' Colors are re-read from the host on every clear.
		m_Control.ForeColor = GetColor(TaskModuleInterface.ColorType.HighlightColor)
		m_Control.BackColor = GetColor(TaskModuleInterface.ColorType.TextBackgroundColor)

	End Sub

	'------------------------------------------------------------
	Protected Overrides Sub AddTaskResultToTaskResultViewer( _
		ByVal i_Stream As Stream, _
		ByVal i_Text As String, _
		ByVal i_Highlight As Boolean _
	)
		m_Control.AddTaskResult(i_Stream, i_Text, i_Highlight)
	End Sub

End Class
