' A picture box that takes part in change tracking through IControlChanged, keeping its own
' changed flag and a flag for whether it is included, and otherwise painting as a plain picture
' box.
Imports RALVONO.Common.Core.Common

Public Class RALVONOPictureBox
    Implements IControlChanged

    Private m_HasChanged As Boolean = False
    Private m_IncludeInChangedChecking As Boolean = True

#Region " Public Properties "

    ''' <summary>
    ''' Read through ControlChangedManagement with this control and both flags; the setter changes
    ''' only the stored flag.
    ''' </summary>
    Public Property HasChanged() As Boolean Implements IControlChanged.HasChanged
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

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub
End Class
