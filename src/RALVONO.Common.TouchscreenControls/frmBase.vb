Imports System.Windows.Forms

''' <summary>
''' Base form that hands key presses to ProcessRoundedButtonKeys after its own KeyDown handlers
''' have run. KeyPreview lets the form see keys before the focused control.
''' </summary>
Public Class frmBase
    Inherits Form


    Private m_SupportSpaceKeyForButtons As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        SupportSpaceKeyForButtons = False
    End Sub

    Public Property SupportSpaceKeyForButtons() As Boolean
        Get
            Return m_SupportSpaceKeyForButtons
        End Get
        Set(ByVal Value As Boolean)
            m_SupportSpaceKeyForButtons = Value
        End Set
    End Property

    'Function to work out which is the active control on the form
    'This takes into account the fact that the active control could be inside
    'a container such as a panel, which has become the active control
    'e.g. this form active control is a tab sheet
    'which may contain text boxes or checkboxes.
    'Code taken from http://www.windowsforms.net/FAQ.aspx?tabid=55&c=1&faqid=19,
    'More information and sample code also at http://www.syncfusion.com/FAQ/WinForms/Grid/faq_c15a.aspx

    Private Function GetActiveControl(ByVal ContainerControl As ContainerControl) As Control
        'Initialise object variable to the active control on the form
        Dim TempControl As Control = ContainerControl.ActiveControl
        'If TempControl is a container type control e.g. a panel or a tab sheet
        If TypeOf TempControl Is ContainerControl Then
            'then recursively work out which control in the container is active
            TempControl = GetActiveControl(CType(TempControl, ContainerControl))
        End If
        'return the active control
        Return TempControl
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The base call comes first so a KeyDown handler that sets Handled stops the button
        ' processing.
        MyBase.OnKeyDown(e)
        If e.Handled Then Exit Sub

        'Don't want to process the button if the key press is on a text
        'boxes that accepts returns
        If e.KeyCode = Keys.Return Then
            'Get the active control on the current form
            Dim ActiveControl As Control = GetActiveControl(Me)
            ' Return stays with a text box that accepts it. Other text boxes still pass Return
            ' on.
            If Not ActiveControl Is Nothing AndAlso TypeOf ActiveControl Is TextBox Then
                Dim tb As TextBox = CType(ActiveControl, TextBox)
                If tb.AcceptsReturn Then
                    Exit Sub
                End If
            End If
        End If


        ' Only the form's own Controls collection is passed.
        RALVONORoundedButton.ProcessRoundedButtonKeys(e, Controls, SupportSpaceKeyForButtons)
    End Sub

End Class
