Namespace SchoolPROVer7_取込み
''' <summary>
''' ファイル読込み中の進捗ダイアログ。キャンセルで IsAborting が True になる。
''' </summary>
Public Class WaitDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    ''' <summary>
    ''' Only the Cancel button sets this, and nothing here clears it or closes the dialog, so the
    ''' reading loop has to check it between steps to stop.
    ''' </summary>
    Public IsAborting As Boolean = False    'キャンセル押下

    Public Sub New()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 16)
        ' With Step 1 each PerformStep adds one of 30000 units; once the bar is full, further
        ' calls leave it at the maximum.
        Me.ProgressBar1.Maximum = 30000
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(320, 24)
        Me.ProgressBar1.Step = 1
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Cancel.Location = New System.Drawing.Point(232, 48)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(96, 32)
        Me.btn_Cancel.Text = "キャンセル"
        '
        'WaitDialog
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ClientSize = New System.Drawing.Size(336, 88)
        ' Without the control box there is no title-bar close button, so Cancel is the only way
        ' the user can ask for an abort.
        Me.ControlBox = False
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Name = "WaitDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "読込み中"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Lets the loading code advance the bar without reaching into the Friend control.
    ''' </summary>
    Public Sub PerformStep()
        ProgressBar1.PerformStep()
    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        IsAborting = True
    End Sub
End Class
End Namespace
