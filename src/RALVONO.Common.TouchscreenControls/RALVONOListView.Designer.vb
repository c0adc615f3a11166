Partial Class RALVONOListView
    Inherits System.Windows.Forms.ListView

    'Overrides dispose so that components are properly disposed
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer

    Private components As System.ComponentModel.IContainer


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()

        Me.Font = New System.Drawing.Font("Lucida Sans Unicode", 12, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

        ' All other properties are set in the code so that they override the designer settings

        Me.FullRowSelect = True
        Me.HideSelection = False
    End Sub

End Class
