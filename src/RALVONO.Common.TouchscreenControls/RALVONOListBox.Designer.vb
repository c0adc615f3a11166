Partial Class RALVONOListBox
    Inherits ListBox

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If m_ForeColorBrush IsNot Nothing Then m_ForeColorBrush.Dispose()
            If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Font = New System.Drawing.Font("Lucida Sans Unicode", 12, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IntegralHeight = False
    End Sub

End Class
