<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskRecordingPlayer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnPlay = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnCreateTask = New System.Windows.Forms.Button()
        Me.btnSaveImage = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ctlGuessNumber = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ctlEnteredValue = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ctlTime = New System.Windows.Forms.TextBox()
        Me.ctlDuration = New System.Windows.Forms.Label()
        Me.ctlTotalFrames = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnPlay
        '
        Me.btnPlay.Location = New System.Drawing.Point(368, 17)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(75, 23)
        Me.btnPlay.TabIndex = 0
        Me.btnPlay.Text = "Play"
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(368, 46)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStop.TabIndex = 1
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnCreateTask
        '
        Me.btnCreateTask.Location = New System.Drawing.Point(368, 75)
        Me.btnCreateTask.Name = "btnCreateTask"
        Me.btnCreateTask.Size = New System.Drawing.Size(75, 23)
        Me.btnCreateTask.TabIndex = 2
        Me.btnCreateTask.Text = "Create Task"
        Me.btnCreateTask.UseVisualStyleBackColor = True
        '
        'btnSaveImage
        '
        Me.btnSaveImage.Location = New System.Drawing.Point(368, 104)
        Me.btnSaveImage.Name = "btnSaveImage"
        Me.btnSaveImage.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveImage.TabIndex = 3
        Me.btnSaveImage.Text = "Save Image"
        Me.btnSaveImage.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(368, 133)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ctlGuessNumber
        '
        Me.ctlGuessNumber.Location = New System.Drawing.Point(110, 17)
        Me.ctlGuessNumber.Name = "ctlGuessNumber"
        Me.ctlGuessNumber.Size = New System.Drawing.Size(40, 20)
        Me.ctlGuessNumber.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Guess number:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Entered value:"
        '
        'ctlEnteredValue
        '
        Me.ctlEnteredValue.Location = New System.Drawing.Point(110, 41)
        Me.ctlEnteredValue.Name = "ctlEnteredValue"
        Me.ctlEnteredValue.Size = New System.Drawing.Size(40, 20)
        Me.ctlEnteredValue.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Time:"
        '
        'ctlTime
        '
        Me.ctlTime.Location = New System.Drawing.Point(110, 65)
        Me.ctlTime.Name = "ctlTime"
        Me.ctlTime.Size = New System.Drawing.Size(40, 20)
        Me.ctlTime.TabIndex = 9
        '
        'ctlDuration
        '
        Me.ctlDuration.AutoSize = True
        Me.ctlDuration.Location = New System.Drawing.Point(20, 90)
        Me.ctlDuration.Name = "ctlDuration"
        Me.ctlDuration.Size = New System.Drawing.Size(50, 13)
        Me.ctlDuration.TabIndex = 11
        Me.ctlDuration.Text = "Duration:"
        '
        'ctlTotalFrames
        '
        Me.ctlTotalFrames.AutoSize = True
        Me.ctlTotalFrames.Location = New System.Drawing.Point(20, 114)
        Me.ctlTotalFrames.Name = "ctlTotalFrames"
        Me.ctlTotalFrames.Size = New System.Drawing.Size(71, 13)
        Me.ctlTotalFrames.TabIndex = 12
        Me.ctlTotalFrames.Text = "Total frames: "
        '
        'frmTaskRecordingPlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 159)
        Me.Controls.Add(Me.ctlTotalFrames)
        Me.Controls.Add(Me.ctlDuration)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ctlTime)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ctlEnteredValue)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ctlGuessNumber)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSaveImage)
        Me.Controls.Add(Me.btnCreateTask)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnPlay)
        Me.Name = "frmTaskRecordingPlayer"
        Me.Text = "Task Recording Player"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnCreateTask As System.Windows.Forms.Button
    Friend WithEvents btnSaveImage As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ctlGuessNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ctlEnteredValue As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ctlTime As System.Windows.Forms.TextBox
    Friend WithEvents ctlDuration As System.Windows.Forms.Label
    Friend WithEvents ctlTotalFrames As System.Windows.Forms.Label
End Class
