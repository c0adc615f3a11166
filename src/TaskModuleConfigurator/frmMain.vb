' Main window of the task module. Once an interface object is assigned, a user close is cancelled
' and raised as RequestTerminate, so the owner decides when to shut down; only Terminate really
' closes it. The owner assigns the object, then calls Initialize and Go.
Imports RALVONO.TaskModuleInterfaceObject

Public Class frmMain

#Region " Form Globals "
    Private m_InterfaceObject As TMConfiguratorInterfaceObject
    Private m_TerminateCalled As Boolean = False

    Friend Event RequestTerminate()

#End Region


#Region " Class Interface "

    Public Property InterfaceObject() As TMConfiguratorInterfaceObject
        Get
            Return m_InterfaceObject
        End Get
        Set(ByVal Value As TMConfiguratorInterfaceObject)
            m_InterfaceObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Hosted means an interface object was set, through InterfaceObject or Initialize.
    ''' </summary>
    Private ReadOnly Property IsHosted() As Boolean
        Get
            Return Not (m_InterfaceObject Is Nothing)
        End Get
    End Property

    Public Sub Initialize(ByVal i_InterfaceObject As TMConfiguratorInterfaceObject)
        m_InterfaceObject = i_InterfaceObject
    End Sub

    Friend Sub Terminate()
        ' The flag is set before Close so the Closing handler lets this close through.
        m_TerminateCalled = True
        Me.Close()
    End Sub

#End Region


#Region " Form Event Handlers "

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' When not hosted, closing proceeds as usual.
        If (IsHosted) And (Not m_TerminateCalled) Then
            RaiseEvent RequestTerminate()
            e.Cancel = True
        End If
    End Sub

#End Region


#Region " Controlling Procedures & Functions "

    Public Sub Go()
        SetPage()
    End Sub

    Private Sub SetPage()

    End Sub


#End Region


End Class
