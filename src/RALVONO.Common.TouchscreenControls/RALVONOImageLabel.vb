' A label that reports a changed flag through ControlChangedManagement and declares UseMnemonic
' off by default; its inclusion setting is reachable only through IControlChanged.
Imports System.ComponentModel

Public Class RALVONOImageLabel
    Implements IControlChanged

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#Region "Control Has Changed Code"

    Dim m_HasChanged As Boolean = False

    Property HasChanged() As Boolean Implements IControlChanged.HasChanged
        Get
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    Dim m_IncludeInChangedChecking As Boolean = True
    ''' <summary>
    ''' Being Private, this property is reachable only through an IControlChanged reference, not
    ''' from the designer or the class's own public members.
    ''' </summary>
    Private Property IControlChanged_IncludeInChangedChecking() As Boolean Implements IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInChangedChecking = Value
        End Set
    End Property

#End Region

#Region "Overriden Properties"

    ''' <summary>
    ''' Shadows the base property only to attach a designer default of False; reads and writes pass
    ''' straight to the base.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)> Public Shadows Property UseMnemonic() As Boolean
        Get
            Return MyBase.UseMnemonic
        End Get
        Set(ByVal Value As Boolean)
            MyBase.UseMnemonic = Value
        End Set
    End Property

#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

    End Sub

End Class
