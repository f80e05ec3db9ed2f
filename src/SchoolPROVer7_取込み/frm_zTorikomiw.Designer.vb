Namespace SchoolPROVer7_取込み
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_zTorikomiw
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents btn_Back As System.Windows.Forms.Button
    Friend WithEvents btn_Next As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lbl_Torikomi As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chk_Midasi As System.Windows.Forms.CheckBox
    Friend WithEvents list_Riyousya As System.Windows.Forms.ListBox
    Friend WithEvents cmb_Koumoku As System.Windows.Forms.ComboBox
    Friend WithEvents chk_ketugou As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_FileName As System.Windows.Forms.Label
    Friend WithEvents txt_Log As System.Windows.Forms.RichTextBox
    Friend WithEvents rb_Up As System.Windows.Forms.RadioButton
    Friend WithEvents rb_NoUp As System.Windows.Forms.RadioButton
    Friend WithEvents DG_Zousyo As System.Windows.Forms.DataGrid
    Friend WithEvents lbl_Path As System.Windows.Forms.Label
    Friend WithEvents but_Path As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chk_Midasi = New System.Windows.Forms.CheckBox()
        Me.lbl_FileName = New System.Windows.Forms.Label()
        Me.btn_Back = New System.Windows.Forms.Button()
        Me.btn_Next = New System.Windows.Forms.Button()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        Me.DG_Zousyo = New System.Windows.Forms.DataGrid()
        Me.cmb_Koumoku = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.list_Riyousya = New System.Windows.Forms.ListBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chk_ketugou = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.rb_NoUp = New System.Windows.Forms.RadioButton()
        Me.rb_Up = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txt_Log = New System.Windows.Forms.RichTextBox()
        Me.lbl_Torikomi = New System.Windows.Forms.Label()
        Me.but_Path = New System.Windows.Forms.Button()
        Me.lbl_Path = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.DG_Zousyo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'chk_Midasi
        '
        Me.chk_Midasi.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk_Midasi.Location = New System.Drawing.Point(480, 16)
        Me.chk_Midasi.Name = "chk_Midasi"
        Me.chk_Midasi.Size = New System.Drawing.Size(184, 16)
        Me.chk_Midasi.TabIndex = 1
        Me.chk_Midasi.Text = "1行目は取り込まない(見出し)"
        '
        'lbl_FileName
        '
        Me.lbl_FileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_FileName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_FileName.Location = New System.Drawing.Point(8, 40)
        Me.lbl_FileName.Name = "lbl_FileName"
        Me.lbl_FileName.Size = New System.Drawing.Size(656, 40)
        Me.lbl_FileName.TabIndex = 2
        Me.lbl_FileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_Back
        '
        Me.btn_Back.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Back.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Back.Location = New System.Drawing.Point(352, 552)
        Me.btn_Back.Name = "btn_Back"
        Me.btn_Back.Size = New System.Drawing.Size(96, 32)
        Me.btn_Back.TabIndex = 3
        Me.btn_Back.Text = "戻る"
        '
        'btn_Next
        '
        Me.btn_Next.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Next.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Next.Location = New System.Drawing.Point(448, 552)
        Me.btn_Next.Name = "btn_Next"
        Me.btn_Next.Size = New System.Drawing.Size(96, 32)
        Me.btn_Next.TabIndex = 4
        Me.btn_Next.Text = "次へ"
        '
        'btn_Cancel
        '
        Me.btn_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Cancel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Cancel.Location = New System.Drawing.Point(584, 552)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(96, 32)
        Me.btn_Cancel.TabIndex = 5
        Me.btn_Cancel.Text = "終了"
        '
        'DG_Zousyo
        '
        Me.DG_Zousyo.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DG_Zousyo.CaptionVisible = False
        Me.DG_Zousyo.DataMember = ""
        Me.DG_Zousyo.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DG_Zousyo.Location = New System.Drawing.Point(8, 56)
        Me.DG_Zousyo.Name = "DG_Zousyo"
        Me.DG_Zousyo.ReadOnly = True
        Me.DG_Zousyo.Size = New System.Drawing.Size(656, 352)
        Me.DG_Zousyo.TabIndex = 7
        '
        'cmb_Koumoku
        '
        Me.cmb_Koumoku.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Koumoku.Location = New System.Drawing.Point(72, 56)
        Me.cmb_Koumoku.Name = "cmb_Koumoku"
        Me.cmb_Koumoku.Size = New System.Drawing.Size(96, 20)
        Me.cmb_Koumoku.TabIndex = 8
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.list_Riyousya)
        Me.Panel1.Controls.Add(Me.chk_Midasi)
        Me.Panel1.Controls.Add(Me.lbl_FileName)
        Me.Panel1.Location = New System.Drawing.Point(8, 128)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(672, 416)
        Me.Panel1.TabIndex = 13
        '
        'list_Riyousya
        '
        Me.list_Riyousya.BackColor = System.Drawing.SystemColors.Window
        Me.list_Riyousya.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.list_Riyousya.HorizontalScrollbar = True
        Me.list_Riyousya.ItemHeight = 12
        Me.list_Riyousya.Location = New System.Drawing.Point(8, 88)
        Me.list_Riyousya.Name = "list_Riyousya"
        Me.list_Riyousya.Size = New System.Drawing.Size(656, 316)
        Me.list_Riyousya.TabIndex = 7
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chk_ketugou)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.cmb_Koumoku)
        Me.Panel2.Controls.Add(Me.DG_Zousyo)
        Me.Panel2.Location = New System.Drawing.Point(8, 128)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(672, 416)
        Me.Panel2.TabIndex = 14
        '
        'chk_ketugou
        '
        Me.chk_ketugou.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk_ketugou.Location = New System.Drawing.Point(400, 24)
        Me.chk_ketugou.Name = "chk_ketugou"
        Me.chk_ketugou.Size = New System.Drawing.Size(184, 24)
        Me.chk_ketugou.TabIndex = 11
        Me.chk_ketugou.Text = "School PRO データ結合"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(288, 24)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "[次へ]ﾎﾞﾀﾝをｸﾘｯｸすると取り込みﾃｽﾄを行います。"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 24)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "項目名を設定してください。"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.rb_NoUp)
        Me.Panel3.Controls.Add(Me.rb_Up)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.txt_Log)
        Me.Panel3.Controls.Add(Me.lbl_Torikomi)
        Me.Panel3.Location = New System.Drawing.Point(8, 128)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(672, 416)
        Me.Panel3.TabIndex = 15
        '
        'rb_NoUp
        '
        Me.rb_NoUp.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rb_NoUp.Location = New System.Drawing.Point(504, 384)
        Me.rb_NoUp.Name = "rb_NoUp"
        Me.rb_NoUp.Size = New System.Drawing.Size(80, 16)
        Me.rb_NoUp.TabIndex = 11
        Me.rb_NoUp.Text = "更新しない"
        '
        'rb_Up
        '
        Me.rb_Up.Checked = True
        Me.rb_Up.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rb_Up.Location = New System.Drawing.Point(320, 384)
        Me.rb_Up.Name = "rb_Up"
        Me.rb_Up.Size = New System.Drawing.Size(168, 16)
        Me.rb_Up.TabIndex = 10
        Me.rb_Up.TabStop = True
        Me.rb_Up.Text = "該当する項目の内容を更新"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(8, 384)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(280, 24)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "＊ 登録番号が既存のデータと重複した場合"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(192, 24)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "ﾃｷｽﾄ結果取り込みﾃｽﾄ:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_Log
        '
        Me.txt_Log.Cursor = System.Windows.Forms.Cursors.Default
        Me.txt_Log.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_Log.Location = New System.Drawing.Point(8, 72)
        Me.txt_Log.Name = "txt_Log"
        Me.txt_Log.ReadOnly = True
        Me.txt_Log.RightMargin = 25000
        Me.txt_Log.Size = New System.Drawing.Size(656, 304)
        Me.txt_Log.TabIndex = 7
        Me.txt_Log.Text = ""
        Me.txt_Log.WordWrap = False
        '
        'lbl_Torikomi
        '
        Me.lbl_Torikomi.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Torikomi.Location = New System.Drawing.Point(8, 40)
        Me.lbl_Torikomi.Name = "lbl_Torikomi"
        Me.lbl_Torikomi.Size = New System.Drawing.Size(648, 24)
        Me.lbl_Torikomi.TabIndex = 7
        Me.lbl_Torikomi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'but_Path
        '
        Me.but_Path.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.but_Path.Location = New System.Drawing.Point(584, 88)
        Me.but_Path.Name = "but_Path"
        Me.but_Path.Size = New System.Drawing.Size(96, 32)
        Me.but_Path.TabIndex = 16
        Me.but_Path.Text = "参照"
        '
        'lbl_Path
        '
        Me.lbl_Path.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_Path.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Path.Location = New System.Drawing.Point(8, 32)
        Me.lbl_Path.Name = "lbl_Path"
        Me.lbl_Path.Size = New System.Drawing.Size(672, 48)
        Me.lbl_Path.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 24)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "※取込み先パス"
        '
        'frm_zTorikomiw
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(690, 597)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lbl_Path)
        Me.Controls.Add(Me.but_Path)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_Next)
        Me.Controls.Add(Me.btn_Back)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_zTorikomiw"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ﾃｷｽﾄ 取り込みｳｨｻﾞｰﾄﾞ"
        CType(Me.DG_Zousyo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
