' A radio-style button that draws its state from a four-image list, chosen by Checked and Enabled,
' and flags itself as changed for IControlChanged. Changing Checked, clicking and toggling Enabled
' all redraw the image through SetImage.
Imports RALVONO.Common.Core.Common

Public Class RALVONORadioButton
    Implements IControlChanged

    Private m_HasChanged As Boolean = False
    Private m_IncludeInChangedChecking As Boolean = True
    Private m_Checked As Boolean

#Region " Implementation of IControlChanged "

    <System.ComponentModel.Browsable(False)> Public Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)> Public Property IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInChangedChecking = Value
        End Set
    End Property

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only a real change does anything. Going to checked also calls OnClick, which runs
    ''' CheckedChanged a second time and raises Click; going to unchecked raises no Click.
    ''' </summary>
    Public Property Checked() As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_Checked Then
                m_Checked = Value
                CheckedChanged()
                If m_Checked Then
                    ' refire the click event because we've just gone from unchecked to checked.
                    OnClick(New EventArgs)
                End If
            End If
        End Set
    End Property

#End Region

    Private Sub CheckedChanged()
        m_HasChanged = True
        SetImage()
    End Sub

    ''' <summary>
    ''' m_Checked starts False, so the closing SetImage shows an unchecked image for the initial
    ''' Enabled state.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetImage()
    End Sub

    Private Sub SetImage()
        ' We want to select the image to use based on:-
        '
        '   Checked
        '   & Enabled

        Dim imageIndex As Integer = 0

        ' Checked adds 1 and Enabled adds 2, giving unchecked disabled 0, checked disabled 1,
        ' unchecked enabled 2 and checked enabled 3, so Images needs at least four entries.
        If Checked = True Then imageIndex += 1
        If Me.Enabled = True Then imageIndex += 2

        Me.Image = Images.Images(imageIndex)

    End Sub

    ''' <summary>
    ''' Any click marks the button changed and redraws it, but does not itself toggle m_Checked.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        CheckedChanged()
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub

    ''' <summary>
    ''' Keeps the image in step with Enabled, which SetImage reads as part of the index.
    ''' </summary>
    Private Sub RALVONORadioButton_EnabledChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        ' Something has changed the state of Enabled, so ...
        SetImage()
    End Sub
End Class
