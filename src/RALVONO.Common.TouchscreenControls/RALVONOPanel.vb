' A panel that records requested visibility for IControlWantsToBeVisible, reports changes for
' IControlChanged, and can empty itself of child controls. Visible, Show and Hide all pass through
' the shadowed property, which stores the request before applying it.
Imports RALVONO.Common.Core.Common
Imports RALVONO.Common.Base

Public Class RALVONOPanel
    Implements IControlChanged, IControlWantsToBeVisible

    Private m_HasChanged As Boolean = False
    Private m_IncludeInChangedChecking As Boolean = True
    Private m_WantsToBeVisible As Boolean = True

#Region " Implementation of Visible "

    Public Overridable Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            m_WantsToBeVisible = Value
            MyBase.Visible = Value
        End Set
    End Property

    Public ReadOnly Property WantsToBeVisible() As Boolean Implements IControlWantsToBeVisible.WantsToBeVisible
        Get
            Return m_WantsToBeVisible
        End Get
    End Property

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The getter defers to ControlChangedManagement, passing this panel, its checking flag and its
    ''' own flag; the setter stores only the own flag, which is one input to that calculation.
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

#Region " Public Procedures "

    ''' <summary>
    ''' Removing index 0 until the count is zero clears every child as the rest shift down; the
    ''' removed controls are detached, not disposed.
    ''' </summary>
    Public Sub DeleteSubControls()
        Do While Me.Controls.Count > 0
            Me.Controls.RemoveAt(0)
        Loop
    End Sub

    Public Sub Hide()
        Me.Visible = False
    End Sub

    Public Sub Show()
        Me.Visible = True
    End Sub

#End Region

End Class
