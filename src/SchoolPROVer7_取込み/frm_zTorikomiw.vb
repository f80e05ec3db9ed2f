Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Namespace SchoolPROVer7_取込み
Public Class frm_zTorikomiw

    ''' <summary>
    ''' Holds one String column for each field of the file's first line, followed by four work
    ''' columns. Because zCol is a String that VB adds to numerically, the data columns are named
    ''' "0", "1", "2", and so on. The work columns are always reached by position: Columns.Count - 4
    ''' is 図書書誌番号, - 3 is 図書詳細書誌番号, - 2 is 登録番号重複 and - 1 is ISBN重複. No column may be added after
    ''' them.
    ''' </summary>
    Friend WithEvents tblDaityou As New System.Data.DataTable

    Public OwnerFormName As String      '呼び出し元のフォームの名前
    ''' <summary>
    ''' Connection string used by every query in the form: Load takes it from the default server,
    ''' and but_Path_Click replaces it with a string for the chosen database file.
    ''' </summary>
    Dim Connection As String            'コネクション 
    ''' <summary>
    ''' Wizard step: 1 after zCreate, 2 while columns are being named, 3 after Torikomi_Check, and 0
    ''' when the form is closing. btn_Next_Click and btn_Back_Click both switch on it.
    ''' </summary>
    Dim frmNo As Integer = 0            '現在のﾌｫｰﾑNO
    ''' <summary>
    ''' Taken from the sender in the mouse handlers, so it refers to the grid that raised the last
    ''' mouse event.
    ''' </summary>
    Dim grid As DataGrid                '参照データグリッドNO
    ''' <summary>
    ''' Created by CreateDG_Meibo and filled by zCreate with one text column style per file column,
    ''' so CreateDG_Meibo must run before zCreate's column loop.
    ''' </summary>
    Dim tblStyle As DataGridTableStyle      'DataGridのスタイルを取得

    ''' <summary>
    ''' Digit counts of the two bounds read by CreateNo. When T＿基本情報 has no end value, ZousyoEnd is
    ''' 10, to match the 10-digit fallback bound.
    ''' </summary>
    Dim ZousyoStart As Integer          '蔵書スタート番号の文字数
    Dim ZousyoEnd As Integer            '蔵書エンド番号の文字数
    ''' <summary>
    ''' Numeric range that Torikomi_Check applies to each registration number. A number below
    ''' ZousyoNoStart or above ZousyoNoEnd is reported as out of range.
    ''' </summary>
    Dim ZousyoNoStart As Double         '蔵書スタート番号
    Dim ZousyoNoEnd As Double           '蔵書エンド番号

    ''' <summary>
    ''' Each col_ field holds the tblDaityou index of the column whose caption names that field, or
    ''' -1 when no column carries the name. Torikomi_Check resets and fills them all, and
    ''' Insrt_Zousyo reads them. The names matched are the combo item texts, which are not always
    ''' the variable names: 資料名 maps to col_書名, 出版年 to col_版年 and 大きさ to col_判型.
    ''' </summary>
    Dim col_ISBN As Integer = -1
    Dim col_登録番号 As Integer = -1
    Dim col_受入日 As Integer = -1
    Dim col_書名 As Integer = -1
    Dim col_書名かな As Integer = -1
    Dim col_副書名 As Integer = -1
    Dim col_副書名かな As Integer = -1
    Dim col_叢書名等 As Integer = -1
    Dim col_叢書名等かな As Integer = -1
    Dim col_著者名 As Integer = -1
    Dim col_著者名かな As Integer = -1
    Dim col_媒体種別 As Integer = -1
    Dim col_分類記号 As Integer = -1
    Dim col_図書記号 As Integer = -1
    Dim col_巻冊記号 As Integer = -1
    Dim col_出版社 As Integer = -1
    Dim col_版年 As Integer = -1
    Dim col_頁数 As Integer = -1
    Dim col_判型 As Integer = -1
    Dim col_本体価格 As Integer = -1
    Dim col_TRCMARCNO As Integer = -1
    Dim col_内容紹介 As Integer = -1
    Dim col_件名 As Integer = -1
    Dim col_財源 As Integer = -1
    Dim col_受入先 As Integer = -1
    Dim col_価格 As Integer = -1
    Dim col_保管場所 As Integer = -1
    Dim col_別置記号 As Integer = -1
    Dim col_備考 As Integer = -1
    Dim col_付記事項 As Integer = -1
    Dim col_注記 As Integer = -1
    Dim col_除籍フラグ As Integer = -1
    Dim col_除籍年月日 As Integer = -1
    Dim col_除籍番号 As Integer = -1
    Dim col_除籍理由 As Integer = -1
    Dim col_不明図書フラグ As Integer = -1
    Dim col_不明日 As Integer = -1
    Dim col_不明理由 As Integer = -1
    Dim col_不明図書回数 As Integer = -1
    Dim col_帯出禁止フラグ As Integer = -1
    Dim col_バーコード印刷済フラグ As Integer = -1
    Dim col_背ラベル印刷済フラグ As Integer = -1
    Dim col_任意項目 As Integer = -1

    ''' <summary>
    ''' Progress dialog driven by doWork. When its IsAborting flag is set, reading stops and only
    ''' the rows already read stay in tblDaityou.
    ''' </summary>
    Private waitDlg As New WaitDialog

    ''' <summary>
    ''' Set only when a column is captioned 学習件名 or 利用対象. While they stay -1, Insrt_Zousyo writes ''
    ''' for these two fields on both insert and update.
    ''' </summary>
    Dim col_学習件名 As Integer = -1
    Dim col_利用対象 As Integer = -1

    ''' <summary>
    ''' Holds the first list line while chk_Midasi has it hidden, including the extra trailing comma
    ''' that doWork appended, so it can be put back as row 0. An empty value means no header line
    ''' has been removed yet.
    ''' </summary>
    Dim Midasi As String = ""
    Private newRow1 As DataRow          '行作成変数オブジェクト

    ''' <summary>
    ''' Shared by CreateNo, Torikomi_Check, the lookup functions, M_ID and WK_ID. Each of them
    ''' closes oDataReader before returning, because a second ExecuteReader on oConn while a reader
    ''' is still open fails unless the connection allows multiple active result sets.
    ''' </summary>
    Private oConn As New SqlClient.SqlConnection        'コネクションオブジェクト
    Private oCommand As New SqlClient.SqlCommand        'コマンドオブジェクト
    Private oDataReader As SqlClient.SqlDataReader      'データリーダー

    Private Row_No As Integer           '行No
    ''' <summary>
    ''' Index of the grid column that the mouse handlers last reported.
    ''' cmb_Koumoku_SelectionChangeCommitted renames this column, so the combo acts on the column
    ''' last hovered or clicked. HitTest gives -1 when the pointer is over no column.
    ''' </summary>
    Private Column_No As Integer        '列No

    ''' <summary>
    ''' Insrt_Zousyo declares a local MaxID with the same name, so the IDs it hands out never change
    ''' this field.
    ''' </summary>
    Private MaxID As Integer            'MaxID

    ''' <summary>
    ''' Column styles indexed from 1, so the style of file column c is DG_Zousyos(c + 1) and index 0
    ''' is never used. The upper bound of 70 limits how many file columns zCreate can set up.
    ''' </summary>
    Private DG_Zousyos(70) As DataGridTextAlignColumn       'データーグリッド項目定義

    Private objThread As System.Threading.Thread
    ''' <summary>
    ''' One dialog serves two purposes: zCreate uses it for the import file and but_Path_Click for
    ''' the database file. doWork reads dlgOpen.FileName, so zCreate must show the dialog again
    ''' after but_Path_Click before doWork runs.
    ''' </summary>
    Private dlgOpen As New OpenFileDialog

    Dim SeverPath As String = Application.StartupPath & "\Database\Sp_dbv50.mdb"
    Dim SvrConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source="

    ''' <summary>
    ''' Amount that doWork adds to kosuu after each row. doWork sets it to 1 before reading.
    ''' </summary>
    Dim cCount As Integer = 0
    Dim iCount As Integer = 0
    ''' <summary>
    ''' Text of the tax percentage read by CreateNo. Insrt_Zousyo converts it with CInt, so a value
    ''' with decimals is rounded to a whole number before it is used.
    ''' </summary>
    Public S_Zei As String
    '==========================================================================================
    '   Receive        : OwnerFormName      呼び出し元フォーム名
    '   Return         : None
    '   Function       : フォーム初期処理
    '   Date           : 
    '   Update         : 2011.01.28
    '==========================================================================================
    Private Sub frm_sTorikomiw_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Opened only to test that the default server answers. It is closed again in Finally, and
        ' zCreate and the helpers open their own connections.
        Dim wCon As New SqlClient.SqlConnection     'コネクションオブジェクト
        Dim wjudge As Boolean = True

        lbl_Path.Text = ""

        Try
            ' The default connection string comes from CommonHelpers.Str. If opening it fails, the
            ' user has to pick a database file through but_Path, which builds a different
            ' connection string.
            Connection = CommonHelpers.Str.GetServerConnection()
            wCon.ConnectionString = Connection
            wCon.Open()
        Catch ex As Exception
            MessageBox.Show("スクールプロデータベースに接続出来ません", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            wjudge = False
        Finally
            If wCon.State <> ConnectionState.Closed Then wCon.Close()

            ' zCreate runs in Finally, after wCon has been closed, and only when the test
            ' connection opened.
            If wjudge = True Then
                zCreate()
                ' Disabling the path button here keeps Connection fixed for the rest of the
                ' wizard.
                but_Path.Enabled = False
            Else
                'ファイル選択用パス指定可能

                but_Path.Enabled = True
            End If

        End Try
    End Sub
    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       : 取込みファイルを読み込み、グリッドの列を作成する
    '   Date           : 2013/02/19
    '   Update         : 
    '==========================================================================================
    Private Sub zCreate()

        ' Reads only the first line of the import file, to decide how many columns to build.
        ' doWork reads all lines, including this one, into rows.
        Dim StreamReader As System.IO.StreamReader
        Dim i As Integer
        ' This local hides the iCount field. It tracks the 1-based position of the DataTable
        ' column that was just added, so iCount - 1 is that column's index.
        Dim iCount As Integer = 1
        Dim iCountkuhaku As Integer = 1
        Dim zCount As Integer = 1
        Dim zhairetu As String = ""
        ' Declared as String, so zCol = zCol + 1 adds numerically and stores the result back as
        ' text, giving the column names "0", "1", "2" and so on.
        Dim zCol As String = 0
        Dim zKazu As Integer

        Dim aCon As New SqlClient.SqlConnection     'コネクションオブジェクト
        Dim aCom As New SqlClient.SqlCommand        'コマンドオブジェクト

        aCon.Close()

        '蔵書スタート番号、蔵書エンド番号を取得
        CreateNo()

        ' CreateNo has already loaded the bounds and tax rate that Torikomi_Check and Insrt_Zousyo
        ' use later, through the shared oConn.
        frmNo = 1           '処理の段階を指定

        ' CreateDG_Meibo clears tblDaityou and creates tblStyle, which the column loop below then
        ' fills.
        CreateDG_Meibo()

        btn_Back.Enabled = False    '「戻る」ボタンを使用不可にする
        Panel1.Visible = True
        Panel2.Visible = False
        Panel3.Visible = False


        ' Item 0 is blank so that a named column can be turned back into an unnamed one. Each text
        ' here must match a Case in Torikomi_Check's caption map.
        ' cmb_Koumoku_SelectionChangeCommitted removes chosen names from this list, so each name
        ' can sit on one column at a time.
        cmb_Koumoku.Items.Add("")
        cmb_Koumoku.Items.Add("ISBN")
        cmb_Koumoku.Items.Add("登録番号")
        cmb_Koumoku.Items.Add("受入日")
        cmb_Koumoku.Items.Add("資料名")
        cmb_Koumoku.Items.Add("資料名カナ")
        cmb_Koumoku.Items.Add("副書名")
        cmb_Koumoku.Items.Add("副書名カナ")
        cmb_Koumoku.Items.Add("叢書名等")
        cmb_Koumoku.Items.Add("叢書名等カナ")
        cmb_Koumoku.Items.Add("著者名")
        cmb_Koumoku.Items.Add("著者名カナ")
        cmb_Koumoku.Items.Add("媒体種別")
        cmb_Koumoku.Items.Add("分類記号")
        cmb_Koumoku.Items.Add("図書記号")
        cmb_Koumoku.Items.Add("巻冊記号")
        cmb_Koumoku.Items.Add("出版社")
        cmb_Koumoku.Items.Add("出版年")
        cmb_Koumoku.Items.Add("頁数")
        cmb_Koumoku.Items.Add("大きさ")
        cmb_Koumoku.Items.Add("本体価格")
        cmb_Koumoku.Items.Add("TRCMARCNO")
        cmb_Koumoku.Items.Add("内容紹介")
        cmb_Koumoku.Items.Add("件名")
        cmb_Koumoku.Items.Add("財源")
        cmb_Koumoku.Items.Add("受入先")
        cmb_Koumoku.Items.Add("受入価格")
        cmb_Koumoku.Items.Add("保管場所")
        cmb_Koumoku.Items.Add("別置記号")
        cmb_Koumoku.Items.Add("備考")
        cmb_Koumoku.Items.Add("付記事項")
        cmb_Koumoku.Items.Add("注記")
        cmb_Koumoku.Items.Add("除籍本")
        cmb_Koumoku.Items.Add("除籍日")
        cmb_Koumoku.Items.Add("除籍番号")
        cmb_Koumoku.Items.Add("除籍理由")
        cmb_Koumoku.Items.Add("不明本")
        cmb_Koumoku.Items.Add("不明日")
        cmb_Koumoku.Items.Add("不明理由")
        cmb_Koumoku.Items.Add("未点検回数")
        cmb_Koumoku.Items.Add("持ち出し禁止")
        cmb_Koumoku.Items.Add("バーコード印刷済")
        cmb_Koumoku.Items.Add("背ラベル印刷済")
        cmb_Koumoku.Items.Add("任意項目")
        cmb_Koumoku.Items.Add("学習件名")       '利用対象が追加される場合はここから↓に追加
        cmb_Koumoku.Items.Add("利用対象")

        'システム初期設定
        dlgOpen.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        '初期表示のディレクトリを指定する
        dlgOpen.Title = "取り込むファイルを選択してください"

        dlgOpen.Filter = "CSV形式(*.csv)|*.csv|TXT形式(*.txt)|*.txt"
        'ファイルダイアログの表示
        If dlgOpen.ShowDialog() = DialogResult.Cancel Then
            ' Cancelling the file dialog closes the form without building any columns or reading
            ' any rows.
            Me.Close()
        Else

            ' The form stays disabled while the file is read, so the wizard cannot be advanced
            ' before tblDaityou is filled.
            Me.Enabled = False
            'テキストファイルを開く
            lbl_FileName.Text = dlgOpen.FileName
            ' Encoding.Default is the system ANSI code page, the same encoding doWork uses, so
            ' both reads decode the first line the same way.
            StreamReader = New System.IO.StreamReader(dlgOpen.FileName, System.Text.Encoding.Default)
            Dim stBuffer As String = StreamReader.ReadLine()
            StreamReader.Close()
            ' Appending ",," gives the line two more commas than it had, so a first line with c
            ' commas yields c + 2 data columns. For "a,b,c", which has 2 commas, that is 4 columns
            ' named "0" to "3".
            stBuffer = stBuffer & ",,"
            ' Doubling apostrophes and removing double quotes here matches doWork, so both count
            ' the same commas. Because quotes are simply removed, a comma inside a quoted field
            ' counts as a separator.
            stBuffer = stBuffer.Replace("'", "''")
            stBuffer = stBuffer.Replace(Chr(34), "")
            zKazu = Len(stBuffer)
            ' Each comma adds one DataTable column and one matching grid column style. Any other
            ' character only moves the loop on.
            For i = 0 To zKazu - 1
                If Mid(stBuffer, i + 1, 1) = "," Then

                    tblDaityou.Columns.Add(New DataColumn(zCol, GetType(String)))
                    ' Style index zCount starts at 1 and stays one ahead of the column index. The
                    ' header code in chk_ketugou_Click and cmb_Koumoku_SelectionChangeCommitted
                    ' relies on this offset.
                    DG_Zousyos(zCount) = New DataGridTextAlignColumn
                    DG_Zousyos(zCount).HeaderText = ""
                    DG_Zousyos(zCount).MappingName = zCol
                    DG_Zousyos(zCount).Width = 120
                    DG_Zousyos(zCount).NullText = ""
                    DG_Zousyos(zCount).Alignment = HorizontalAlignment.Center
                    DG_Zousyos(zCount).TextAlign = HorizontalAlignment.Left
                    DG_Zousyos(zCount).TextBox.BackColor = DG_Zousyo.SelectionBackColor
                    DG_Zousyos(zCount).TextBox.ImeMode = System.Windows.Forms.ImeMode.Hiragana
                    DG_Zousyos(zCount).TextBox.Font = DG_Zousyo.Font
                    ' tblStyle is already in DG_Zousyo.TableStyles, so adding the column style to
                    ' it is what puts the column on screen.
                    tblStyle.GridColumnStyles.Add(DG_Zousyos(zCount))       'DataGridの編集列にテキストボックス列を追加
                    ' The caption starts empty. A non-empty caption is how later steps tell that a
                    ' column has been given a field name.
                    tblDaityou.Columns(iCount - 1).Caption = ""
                    iCount = iCount + 1
                    zhairetu = ""
                    zCount = zCount + 1
                    iCountkuhaku = i + 1
                    zCol = zCol + 1
                Else

                End If
                '最終列まで追加したら、書誌番号・重複判定用の列を追加
                If i = zKazu - 1 Then
                    ' Runs once, at the last character, so the four work columns come after every
                    ' data column.
                    zCount = zCount + 1
                    ' These four must stay last and in this order, because Torikomi_Check and
                    ' Insrt_Zousyo reach them as Columns.Count - 4 through Count - 1.
                    tblDaityou.Columns.Add(New DataColumn("図書書誌番号", GetType(String)))     '追加情報
                    tblDaityou.Columns.Add(New DataColumn("図書詳細書誌番号", GetType(String))) '追加情報
                    tblDaityou.Columns.Add(New DataColumn("登録番号重複", GetType(String)))     '追加情報
                    tblDaityou.Columns.Add(New DataColumn("ISBN重複", GetType(String)))     '追加情報
                End If
            Next i
            '取込みﾃｷｽﾄを画面に表示
            doWork()

            ' The grid is bound only after doWork has filled the table, so all rows appear at
            ' once.
            DG_Zousyo.DataSource = tblDaityou
            Me.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Reads every line of the chosen file into tblDaityou, one row per line, and copies the first
    ''' 26 lines into list_Riyousya while driving waitDlg. It returns early when a line has more
    ''' than 60 commas or the user aborts. In both cases the rows already added stay in the table.
    ''' </summary>
    Private Sub doWork()
        Dim StreamReader As System.IO.StreamReader
        ' Counts the lines read, starting at 1. It is used only to stop the list copy after 26
        ' lines.
        Dim ii As Integer = 1
        Dim TextLine As Object
        ' Fields are copied into this fixed 71-slot buffer, so any position beyond the line's
        ' field count reads as an empty string.
        Dim zstr(70) As Object

        Dim kosuu As Integer = 0            'データ取込み終了判定カウンタ

        Dim NunRow As DataRow
        '１行
        NunRow = tblDaityou.NewRow()

        '取り込むファイルパス、名称
        StreamReader = New System.IO.StreamReader(dlgOpen.FileName, System.Text.Encoding.Default)
        ' ReadLine returns Nothing at the end of the file, which ends the loop, so an empty file
        ' adds no rows.
        Dim stBuffer As String = StreamReader.ReadLine()

        ' The amount kosuu grows by after each row. The progress loop after the file ends depends
        ' on it.
        cCount = 1
        ' The dialog is shown before reading starts, and DoEvents lets it paint before the loop
        ' runs.
        waitDlg.Show()
        System.Windows.Forms.Application.DoEvents()
        kosuu = 0
        Do While Not stBuffer Is Nothing

            ' An empty line gets no comma. Split then gives a single empty field, so the line
            ' becomes a row whose cells are all empty strings.
            If Len(stBuffer) > 0 Then
                'レコード最終文字が「,」でなかったら「,」追加
                If stBuffer.Substring(Len(stBuffer) - 1, 1) <> "," Then
                    stBuffer = stBuffer & ","
                End If
            End If

            ' Stored values keep doubled apostrophes. AddParam turns each "''" back into "'" when
            ' a value is written, but the byte-length checks in Torikomi_Check count both
            ' characters.
            stBuffer = stBuffer.Replace("'", "''")
            stBuffer = stBuffer.Replace(Chr(34) & "," & Chr(34), ",")
            ' After this no quote remains, so a comma inside a quoted field splits it into two
            ' fields.
            stBuffer = stBuffer.Replace(Chr(34), "")

            'レコードをカンマ単位でTextLineに設定
            TextLine = Split(stBuffer, ",")

            For i As Integer = 0 To 70
                ' Slots past the end of this line are filled with "", so every row gets a value in
                ' every data column.
                If i > TextLine.Length - 1 Then
                    zstr(i) = ""
                Else
                    zstr(i) = TextLine(i)
                End If

            Next i
            'カンマ数チェック
            Dim Length As Integer   'レコード長
            Dim Pos As Integer      'チェック中の文字位置
            ' These variables are declared inside the loop, but VB does not reset a Dim without an
            ' initializer on each pass. That is why zComma is set back to 0 near the end of the
            ' loop body.
            Dim zComma As Integer   'カンマ数

            ' The count includes the comma that may have been added above. A line with 60 commas
            ' and no trailing comma reaches 61 and is rejected; a line with 60 commas that already
            ' ends in a comma passes.
            Length = Len(stBuffer)                       'レコード長取得
            For Pos = 1 To Length
                If Mid(stBuffer, Pos, 1) = "," Then      'チェック中の文字がカンマの時
                    zComma = zComma + 1                 'カンマ数+=1
                End If
            Next
            'カンマ数をチェック
            If zComma > 60 Then
                ' Stopping here keeps the rows read so far in tblDaityou and closes the reader.
                ' zCreate still binds the grid to those rows.
                MessageBox.Show("レコード当たりのカンマ数が多すぎます。" & vbCrLf & "最大カンマ数：[ 60 ]", "ﾃｷｽﾄﾌｧｲﾙ 取込み時 ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                waitDlg.Hide()
                StreamReader.Close()
                Exit Sub
            End If
            'レコードをリストボックスに追加（26行まで）
            If ii < 27 Then
                ' Only the first 26 lines are copied. The extra comma added here is the one
                ' chk_Midasi strips off with Left(..., Len - 1) before it splits the header back
                ' into cells.
                list_Riyousya.Items.Add(stBuffer & ",")
            End If

            kosuu = 0
            NunRow = tblDaityou.NewRow()
            ' The range 0 to Count - 3 covers the data columns plus the 図書書誌番号 and 図書詳細書誌番号 work
            ' columns, which take whatever sits in those buffer positions. 登録番号重複 and ISBN重複 stay
            ' DBNull until Torikomi_Check sets them.
            For i As Integer = 0 To tblDaityou.Columns.Count - 3
                NunRow(i) = CStr(zstr(kosuu))
                kosuu = kosuu + 1
            Next
            tblDaityou.Rows.Add(NunRow)   '行設定を末尾に追加
            tblDaityou.AcceptChanges()

            ii = ii + 1

            stBuffer = StreamReader.ReadLine()
            zComma = 0
            ' kosuu now holds the number of cells filled plus cCount. The progress loop after the
            ' file ends starts from this value.
            kosuu = kosuu + cCount


            waitDlg.PerformStep()
            ' An abort keeps the rows already added and skips the closing progress loop.
            If waitDlg.IsAborting Then
                Me.Activate()
                waitDlg.Hide()
                Me.Cursor = Cursors.Default
                StreamReader.Close()
                Exit Sub
            Else
                ' DoEvents lets the form and waitDlg handle pending messages between lines.
                System.Windows.Forms.Application.DoEvents()
            End If
        Loop
        StreamReader.Close()

        ' The limit 30000 - kosuu is evaluated once, so the increments inside the loop do not
        ' shorten it. With 8 table columns, the last row fills 6 cells, kosuu is 7, and
        ' PerformStep runs 29994 more times.
        For i As Integer = 0 To 30000 - kosuu

            kosuu = kosuu + cCount
            waitDlg.PerformStep()
        Next

        kosuu = 0

        Me.Activate()
        waitDlg.Hide()

    End Sub

    ''' <summary>
    ''' Loads the registration-number bounds and the tax rate from T＿基本情報 through the shared oConn,
    ''' and leaves oConn closed. Only the first row the query returns is read.
    ''' </summary>
    Private Sub CreateNo()
        Dim DB As String = "SELECT 蔵書スタート番号, "
        DB = DB & "蔵書エンド番号 , 消費税 "
        DB = DB & "FROM T＿基本情報"

        '基本情報より蔵書スタート、蔵書エンド番号取得（正規表現用の長さ指定の為）
        Try
            oConn.ConnectionString = Connection
            oCommand.Connection = oConn
            oCommand.CommandText = DB
            oConn.Open()
            oDataReader = oCommand.ExecuteReader()
            ' Any failure here is shown. That includes an empty T＿基本情報, where Read returns
            ' False and the column access throws. Both bounds then stay 0, so every positive
            ' registration number fails the range check. S_Zei stays Nothing, which turns off the
            ' price calculation in Insrt_Zousyo.
            oDataReader.Read()


            '蔵書スタート番号が無い場合は、蔵書スタート番号をゼロに設定
            If oDataReader("蔵書スタート番号") Is DBNull.Value Then
                ' A missing start bound becomes 0, so every non-negative registration number
                ' passes the lower limit.
                ZousyoStart = 0
                ZousyoNoStart = 0
            Else
                ZousyoStart = Len(CStr(oDataReader("蔵書スタート番号")))
                ' The text is converted to Double when it is assigned, so a start value that is
                ' not numeric throws and is shown by the Catch.
                ZousyoNoStart = CStr(oDataReader("蔵書スタート番号"))
            End If

            '蔵書エンド番号が無い場合は、蔵書エンド番号を最大桁に設定
            If oDataReader("蔵書エンド番号") Is DBNull.Value Then
                ' With no end bound the range is open up to the largest 10-digit number.
                ZousyoEnd = 10
                ZousyoNoEnd = 9999999999
            Else
                ZousyoEnd = Len(CStr(oDataReader("蔵書エンド番号")))
                ' Stored as a Double, so the end bound is compared numerically with each
                ' registration number.
                ZousyoNoEnd = oDataReader("蔵書エンド番号")
            End If
            '消費税の設定がない場合は、空文字を設定
            If oDataReader("消費税") Is DBNull.Value Then
                ' An empty S_Zei makes Insrt_Zousyo store NULL for 価格 when a row's 受入価格 is empty.
                S_Zei = ""
            Else
                S_Zei = oDataReader("消費税")
            End If

        Catch ex As Exception
            ' Errors are only shown. The form goes on with whatever bounds were set before the
            ' failure.
            MessageBox.Show(ex.ToString)
        Finally
            ' oDataReader can still be Nothing when ExecuteReader was never reached, so it is
            ' tested before being closed.
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
    End Sub

    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       :[キャンセル]ボタン押し時の処理
    '   Date           : 
    '   Update         : 
    '==========================================================================================
    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        frmNo = 0

        Me.Close()
    End Sub
    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       : [次へ]ボタン押し時の処理
    '   Date           : 
    '   Update         : 2013/04/03
    '==========================================================================================
    Private Sub btn_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Next.Click
        Dim ptInGrid As System.Drawing.Point
        Dim recRect As System.Drawing.Rectangle

        ptInGrid = DG_Zousyo.PointToClient(Cursor.Position)

        Select Case frmNo
            ' Moving from step 1 to the naming step. btn_Back becomes usable from this point on.
            Case 1
                frmNo = 2
                Panel1.Visible = False                  '処理の段階毎にパネルの表示・非表示を切り替える
                Panel2.Visible = True
                Panel3.Visible = False
                btn_Back.Enabled = True                 '次へボタン押し時、戻るボタンを使用可能にする(ボタンコントロールEnabled=True)

                cmb_Koumoku.Visible = True              'コンボボックスの表示設定
                ' recRect is still the default empty rectangle in this method, so the combo gets
                ' width 0 at x = 85 until a mouse handler places it over a column.
                cmb_Koumoku.SetBounds(85, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                tblDaityou.AcceptChanges()
            Case 2
                ' Each flag is found by scanning the captions, so the three required names must
                ' match the combo items exactly.
                Dim zBoo_DRY As Boolean = False     '「登録番号」列保有フラグ(True:保有 Fakse:未保有)
                Dim zBoo_JRY As Boolean = False     '「受入日」列保有フラグ(True:保有 Fakse:未保有)
                Dim zBoo_HD As Boolean = False      '「資料名」列保有フラグ(True:保有 Fakse:未保有)
                '必須項目（資料名、登録番号、受入日）をチェック
                For zzz As Integer = 0 To tblDaityou.Columns.Count - 1  'ループ カラム数-1回
                    If tblDaityou.Columns(zzz).Caption = "登録番号" Then
                        zBoo_DRY = True
                        Exit For
                    End If
                Next
                For zzz As Integer = 0 To tblDaityou.Columns.Count - 1  'ループ カラム数-1回
                    If tblDaityou.Columns(zzz).Caption = "受入日" Then
                        zBoo_JRY = True
                        Exit For
                    End If
                Next
                For zzz As Integer = 0 To tblDaityou.Columns.Count - 1  'ループ カラム数-1回
                    If tblDaityou.Columns(zzz).Caption = "資料名" Then
                        zBoo_HD = True
                        Exit For
                    End If
                Next

                '必須項目が決まるまで先に進めない
                If zBoo_DRY = False Then
                    ' Missing any of 登録番号, 受入日 or 資料名 keeps the wizard on step 2. Torikomi_Check
                    ' and Insrt_Zousyo rely on all three being mapped.
                    MessageBox.Show("必須項目の「登録番号」が指定されていません。", "テキスト取込み時エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If zBoo_JRY = False Then
                    MessageBox.Show("必須項目の「受入日」が指定されていません。", "テキスト取込み時エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If zBoo_HD = False Then
                    MessageBox.Show("必須項目の「資料名」が指定されていません。", "テキスト取込み時エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' frmNo becomes 3 before Torikomi_Check runs, so the next btn_Next click runs
                ' Insrt_Zousyo. The check hides that button when it finds any error.
                frmNo = 3
                '３行目表示に戻す
                Label6.Visible = False
                ' The update choice stays hidden unless Torikomi_Check finds registration numbers
                ' that already exist in T＿図書.
                rb_Up.Visible = False
                rb_NoUp.Visible = False

                Panel1.Visible = False                  '処理の段階毎にパネルの表示・非表示を切り替える
                Panel2.Visible = False
                Panel3.Visible = True
                btn_Next.Text = "実行"

                ' Torikomi_Check fills the col_ indexes and the work columns that Insrt_Zousyo
                ' depends on, so it must run before step 3.
                Torikomi_Check()
            Case 3
                ' Insrt_Zousyo shows each failed row in its own message box and carries on, so the
                ' closing message below appears even when some rows failed.
                Insrt_Zousyo()

                ' The box has only an OK button, so the result is OK and the form closes after the
                ' message.
                If MessageBox.Show("取り込みが終了しました。", "取込み終了", MessageBoxButtons.OK, MessageBoxIcon.Information) = DialogResult.OK Then
                    frmNo = 0
                    Me.Close()
                End If
        End Select
    End Sub
    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       : [戻る]処理
    '   Date           : 
    '   Update         : 
    '==========================================================================================
    Private Sub btn_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Back.Click
        Select Case frmNo
            ' Going back from the check screen restores btn_Next. Torikomi_Check runs again on the
            ' next advance and first resets every col_ index, so renamed columns take effect.
            Case 3  '蔵書表登録確認用メニューに戻る
                frmNo = 2
                Panel1.Visible = False                  '処理の段階毎にパネルの表示・非表示を切り替える
                Panel2.Visible = True
                Panel3.Visible = False
                btn_Next.Visible = True                 '(ボタンコントロールVisible=True)
                btn_Next.Enabled = True                 '次へボタン押し時、次へボタン使用可能にする(ボタンコントロールEnabled=True)
                btn_Next.Text = "次へ"
            Case 2      'フォーム選択メニューに戻る
                ' Back to the raw-data step. Captions given to columns so far are kept.
                frmNo = 1
                Panel1.Visible = True                   '処理の段階毎にパネルの表示・非表示を切り替える
                Panel2.Visible = False
                Panel3.Visible = False
                ' btn_Back stays enabled at step 1. A click there matches no Case in this Select
                ' and does nothing.
                btn_Back.Enabled = True                 '(ボタンコントロールEnabled=True)
        End Select

    End Sub

    '==========================================================================================
    '   Receive        : 
    '   Return         : ZOUSYO_MEIBO_N ==> 作成件数
    '   Function       : 蔵書表 作成処理
    '   Date           : 
    '   Update         : 
    '==========================================================================================
    Private Function CreateDG_Meibo() As Long

        Dim ZOUSYO_MEIBO_N As Long              '蔵書件数
        Dim P_GUNIT As Double

        P_GUNIT = DG_Zousyo.Width / 1000        'DataGridの項目の幅を取得

        ' A fresh table style on each call. zCreate adds its column styles to this object, so this
        ' must run before zCreate's column loop.
        tblStyle = New DataGridTableStyle                           'データテーブルのスタイルを取得
        tblStyle.PreferredRowHeight = 20                            '行の高さを指定
        tblStyle.RowHeadersVisible = True                           '行を表示するためにTrueに設定

        ' Clearing rows and columns lets zCreate rebuild the table from the new file's first line.
        tblDaityou.Clear()
        tblDaityou.Columns.Clear()

        tblStyle.AlternatingBackColor = Color.AliceBlue             '1行ごとに色が変わる
        tblStyle.GridLineColor = Color.SlateGray                    '枠線の色を指定

        ' The style is added before the header settings below, which reach it as TableStyles(0).
        DG_Zousyo.TableStyles.Add(tblStyle)                         'データグリッドにスタイルを適用
        DG_Zousyo.CaptionVisible = False                            'キャプションは表示しない
        DG_Zousyo.ParentRowsVisible = False                         '親テーブルがある場合のRowは表示しない
        ' A row header width of 0 hides the selector column even though RowHeadersVisible is True.
        DG_Zousyo.TableStyles(0).RowHeaderWidth = 0                 'DataGridの行ヘッダー幅を設定（行ヘッダーの削除)
        DG_Zousyo.TableStyles(0).AllowSorting = False               '列ヘッダーに対するソートの消去
        DG_Zousyo.PreferredRowHeight = 5                            'DataGridの行の高さを設定


    End Function

    ''' <summary>
    ''' Moves cmb_Koumoku over the column the user pressed on, shows that column's current caption,
    ''' and stores the column in Column_No for the selection handler.
    ''' </summary>
    Private Sub DG_Meibo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DG_Zousyo.MouseDown

        Dim ptInGrid As System.Drawing.Point
        Dim recRect As System.Drawing.Rectangle
        Dim myHTInfo As DataGrid.HitTestInfo

        ptInGrid = DG_Zousyo.PointToClient(Cursor.Position)  '現在のマウスカーソルの位置を取得
        myHTInfo = DG_Zousyo.HitTest(ptInGrid)

        grid = CType(sender, DataGrid)
        ' The hit test from e.X and e.Y replaces the cursor-based one above, so only the event
        ' coordinates decide the column.
        myHTInfo = grid.HitTest(e.X, e.Y)

        Column_No = myHTInfo.Column            '列No取得

        ' After chk_ketugou has assigned names by position, the combo holds only the blank item.
        ' This test then hides the combo, which turns one-by-one naming off.
        If cmb_Koumoku.Items.Count > 1 Then
            cmb_Koumoku.Visible = True              'コンボボックスの表示設定

            Select Case myHTInfo.Type
                Case DataGrid.HitTestType.None
                    '処理なし

                Case DataGrid.HitTestType.Cell

                    ' Row 0 is used only for the column's left edge and width. The combo keeps its
                    ' own Top.
                    recRect = grid.GetCellBounds(0, myHTInfo.Column)
                    cmb_Koumoku.SetBounds(recRect.Left + 8, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                    ' Showing the current caption lets cmb_Koumoku_SelectionChangeCommitted know
                    ' which name to give back to the list when another one is chosen.
                    cmb_Koumoku.Text = tblDaityou.Columns(Column_No).Caption

                Case DataGrid.HitTestType.ColumnHeader   '列ヘッダー選択時

                    recRect = grid.GetCellBounds(0, myHTInfo.Column)
                    cmb_Koumoku.SetBounds(recRect.Left + 8, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                    cmb_Koumoku.Text = tblDaityou.Columns(Column_No).Caption

                Case DataGrid.HitTestType.ColumnResize

                    recRect = grid.GetCellBounds(0, myHTInfo.Column)
                    cmb_Koumoku.SetBounds(recRect.Left + 8, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                    cmb_Koumoku.Text = tblDaityou.Columns(Column_No).Caption

            End Select
        Else
            cmb_Koumoku.Visible = False             'コンボボックスの表示設定
        End If
    End Sub

    Private Sub DG_Meibo_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles DG_Zousyo.Scroll
        ' The combo is placed by column position, which a scroll changes, so it stays hidden until
        ' the mouse places it again.
        cmb_Koumoku.Visible = False             'コンボボックスの表示設定
    End Sub

    ''' <summary>
    ''' Tracks the column under the pointer. Over a header or a resize edge it places and fills
    ''' cmb_Koumoku as MouseDown does; over empty space it hides the combo; over cells it only
    ''' updates Column_No.
    ''' </summary>
    Private Sub DG_Meibo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DG_Zousyo.MouseMove

        Dim ptInGrid As System.Drawing.Point
        Dim recRect As System.Drawing.Rectangle
        Dim myHTInfo As DataGrid.HitTestInfo

        ptInGrid = DG_Zousyo.PointToClient(Cursor.Position)  '現在のマウスカーソルの位置を取得
        myHTInfo = DG_Zousyo.HitTest(ptInGrid)

        Console.WriteLine(myHTInfo.ToString)

        grid = CType(sender, DataGrid)        'senderをDataGridにキャスト
        myHTInfo = grid.HitTest(e.X, e.Y)     'grid上で現在のマウス位置情報を取得

        ' Updated on every move, including moves over cells and over empty space, where HitTest
        ' gives -1. Column_No therefore follows the pointer and not only the last click.
        Column_No = myHTInfo.Column         '列No取得

        If cmb_Koumoku.Items.Count > 1 Then
            Select Case myHTInfo.Type
                Case DataGrid.HitTestType.None
                    cmb_Koumoku.Visible = False             'コンボボックスの表示設定
                Case DataGrid.HitTestType.Cell          '現在のセル選択時
                    '処理なし
                Case DataGrid.HitTestType.ColumnHeader  '列ヘッダー選択時
                    cmb_Koumoku.Visible = True              'コンボボックスの表示設定
                    recRect = grid.GetCellBounds(0, myHTInfo.Column)
                    cmb_Koumoku.SetBounds(recRect.Left + 8, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                    If tblDaityou.Columns(myHTInfo.Column).Caption = "" Then
                        cmb_Koumoku.Text = ""
                    Else
                        cmb_Koumoku.Text = tblDaityou.Columns(myHTInfo.Column).Caption     'Textに項目名 をセット
                    End If
                Case DataGrid.HitTestType.RowHeader     '行ヘッダー選択時
                    '処理なし
                Case DataGrid.HitTestType.ColumnResize
                    cmb_Koumoku.Visible = True              'コンボボックスの表示設定
                    recRect = grid.GetCellBounds(0, myHTInfo.Column)
                    cmb_Koumoku.SetBounds(recRect.Left + 8, cmb_Koumoku.Top, recRect.Width, cmb_Koumoku.Height)
                    If tblDaityou.Columns(myHTInfo.Column).Caption = "" Then
                        cmb_Koumoku.Text = ""
                    Else
                        cmb_Koumoku.Text = tblDaityou.Columns(myHTInfo.Column).Caption     'Textに項目名 をセット
                    End If
                Case DataGrid.HitTestType.RowResize
                    '処理なし
                Case DataGrid.HitTestType.Caption
                    '処理なし
                Case DataGrid.HitTestType.ParentRows
                    '処理なし
            End Select
        Else
            cmb_Koumoku.Visible = False             'コンボボックスの表示設定
        End If

    End Sub

    ''' <summary>
    ''' Treats the first row as a header line: checking removes it from both list_Riyousya and
    ''' tblDaityou, and unchecking puts it back in both.
    ''' </summary>
    Private Sub chk_Midasi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Midasi.CheckedChanged
        Dim ii As Integer = 0
        If chk_Midasi.Checked = True Then
            ' Row 0 of the list and row 0 of the table both come from the first file line, so they
            ' are removed together. The list copy is stored with its extra trailing comma.
            Midasi = list_Riyousya.Items.Item(0)     '見出し行一時記憶

            list_Riyousya.Items.RemoveAt(0)         '見出し行を表（list_Riyousya　 ）から削除
            tblDaityou.Rows.RemoveAt(0)             '見出し行を行情報から削除
            tblDaityou.AcceptChanges()
        ElseIf chk_Midasi.Checked = False Then        '同名レコードの追加
            '1行目を追加する
            If Midasi <> "" Then
                ' Nothing is restored when no header was removed before, because Midasi is still
                ' empty.
                newRow1 = tblDaityou.NewRow
                list_Riyousya.Items.Insert(0, Midasi)

                ' Drops the extra comma that doWork added to the list copy. For a first line
                ' "a,b", the table has 3 data columns, the list holds "a,b,,", and this leaves
                ' "a,b,", which splits into exactly 3 cells.
                Midasi = Microsoft.VisualBasic.Left(Midasi, Len(Midasi) - 1)

                ' ItemArray fills the data columns in order. The four work columns of the restored
                ' row stay DBNull.
                newRow1.ItemArray = Split(Midasi, ",")
                ii = ii + 1
                ' Inserted at position 0 so that the table's row order matches the list again.
                tblDaityou.Rows.InsertAt(newRow1, 0)
                tblDaityou.AcceptChanges()
                tblDaityou.AcceptChanges()

            End If
        End If
    End Sub

    Private Sub chk_ketugou_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_ketugou.Click
        Dim ii As Integer
        ' Checking assigns a fixed field to each column by position, for files laid out in the
        ' order of the combo list. File columns 0 through 42 get a name; 43 and 44 get one only
        ' under the condition below.
        If chk_ketugou.Checked = True Then
            ' Count - 5 is the last data column, because the four work columns follow. With 10
            ' data columns the loop covers 0 to 9.
            For ii = 0 To tblDaityou.Columns.Count - 5      '末尾の作業列4列は除く
                ' Column ii gets style DG_Zousyos(ii + 1), the same offset zCreate used when it
                ' built the styles.
                Select Case ii
                    ' Positions 1, 2 and 3 receive 登録番号, 受入日 and 資料名, the three names btn_Next
                    ' requires. A file with at least 4 data columns, which means a first line with
                    ' at least 2 commas, passes that test without any manual naming.
                    Case 0
                        DG_Zousyos(1).HeaderText = "ISBN"
                        tblDaityou.Columns(0).Caption = "ISBN"
                    Case 1
                        DG_Zousyos(2).HeaderText = "登録番号"
                        tblDaityou.Columns(1).Caption = "登録番号"
                    Case 2
                        DG_Zousyos(3).HeaderText = "受入日"
                        tblDaityou.Columns(2).Caption = "受入日"
                    Case 3
                        DG_Zousyos(4).HeaderText = "資料名"
                        tblDaityou.Columns(3).Caption = "資料名"
                    Case 4
                        DG_Zousyos(5).HeaderText = "資料名カナ"
                        tblDaityou.Columns(4).Caption = "資料名カナ"
                    Case 5
                        DG_Zousyos(6).HeaderText = "副書名"
                        tblDaityou.Columns(5).Caption = "副書名"
                    Case 6
                        DG_Zousyos(7).HeaderText = "副書名カナ"
                        tblDaityou.Columns(6).Caption = "副書名カナ"
                    Case 7
                        DG_Zousyos(8).HeaderText = "叢書名等"
                        tblDaityou.Columns(7).Caption = "叢書名等"
                    Case 8
                        DG_Zousyos(9).HeaderText = "叢書名等カナ"
                        tblDaityou.Columns(8).Caption = "叢書名等カナ"
                    Case 9
                        DG_Zousyos(10).HeaderText = "著者名"
                        tblDaityou.Columns(9).Caption = "著者名"
                    Case 10
                        DG_Zousyos(11).HeaderText = "著者名カナ"
                        tblDaityou.Columns(10).Caption = "著者名カナ"
                    Case 11
                        DG_Zousyos(12).HeaderText = "媒体種別"
                        tblDaityou.Columns(11).Caption = "媒体種別"
                    Case 12
                        DG_Zousyos(13).HeaderText = "分類記号"
                        tblDaityou.Columns(12).Caption = "分類記号"
                    Case 13
                        DG_Zousyos(14).HeaderText = "図書記号"
                        tblDaityou.Columns(13).Caption = "図書記号"
                    Case 14
                        DG_Zousyos(15).HeaderText = "巻冊記号"
                        tblDaityou.Columns(14).Caption = "巻冊記号"
                    Case 15
                        DG_Zousyos(16).HeaderText = "出版社"
                        tblDaityou.Columns(15).Caption = "出版社"
                    Case 16
                        DG_Zousyos(17).HeaderText = "出版年"
                        tblDaityou.Columns(16).Caption = "出版年"
                    Case 17
                        DG_Zousyos(18).HeaderText = "頁数"
                        tblDaityou.Columns(17).Caption = "頁数"
                    Case 18
                        DG_Zousyos(19).HeaderText = "大きさ"
                        tblDaityou.Columns(18).Caption = "大きさ"
                    Case 19
                        DG_Zousyos(20).HeaderText = "本体価格"
                        tblDaityou.Columns(19).Caption = "本体価格"
                    Case 20
                        DG_Zousyos(21).HeaderText = "TRCMARCNO"
                        tblDaityou.Columns(20).Caption = "TRCMARCNO"
                    Case 21
                        DG_Zousyos(22).HeaderText = "内容紹介"
                        tblDaityou.Columns(21).Caption = "内容紹介"
                    Case 22
                        DG_Zousyos(23).HeaderText = "件名"
                        tblDaityou.Columns(22).Caption = "件名"
                    Case 23
                        DG_Zousyos(24).HeaderText = "財源"
                        tblDaityou.Columns(23).Caption = "財源"
                    Case 24
                        DG_Zousyos(25).HeaderText = "受入先"
                        tblDaityou.Columns(24).Caption = "受入先"
                    Case 25
                        DG_Zousyos(26).HeaderText = "受入価格"
                        tblDaityou.Columns(25).Caption = "受入価格"
                    Case 26
                        DG_Zousyos(27).HeaderText = "保管場所"
                        tblDaityou.Columns(26).Caption = "保管場所"
                    Case 27
                        DG_Zousyos(28).HeaderText = "別置記号"
                        tblDaityou.Columns(27).Caption = "別置記号"
                    Case 28
                        DG_Zousyos(29).HeaderText = "備考"
                        tblDaityou.Columns(28).Caption = "備考"
                    Case 29
                        DG_Zousyos(30).HeaderText = "付記事項"
                        tblDaityou.Columns(29).Caption = "付記事項"
                    Case 30
                        DG_Zousyos(31).HeaderText = "注記"
                        tblDaityou.Columns(30).Caption = "注記"
                    Case 31
                        DG_Zousyos(32).HeaderText = "除籍本"
                        tblDaityou.Columns(31).Caption = "除籍本"
                    Case 32
                        DG_Zousyos(33).HeaderText = "除籍日"
                        tblDaityou.Columns(32).Caption = "除籍日"
                    Case 33
                        DG_Zousyos(34).HeaderText = "除籍番号"
                        tblDaityou.Columns(33).Caption = "除籍番号"
                    Case 34
                        DG_Zousyos(35).HeaderText = "除籍理由"
                        tblDaityou.Columns(34).Caption = "除籍理由"
                    Case 35
                        DG_Zousyos(36).HeaderText = "不明本"
                        tblDaityou.Columns(35).Caption = "不明本"
                    Case 36
                        DG_Zousyos(37).HeaderText = "不明日"
                        tblDaityou.Columns(36).Caption = "不明日"
                    Case 37
                        DG_Zousyos(38).HeaderText = "不明理由"
                        tblDaityou.Columns(37).Caption = "不明理由"
                    Case 38
                        DG_Zousyos(39).HeaderText = "未点検回数"
                        tblDaityou.Columns(38).Caption = "未点検回数"
                    Case 39
                        DG_Zousyos(40).HeaderText = "持ち出し禁止"
                        tblDaityou.Columns(39).Caption = "持ち出し禁止"
                    Case 40
                        DG_Zousyos(41).HeaderText = "バーコード印刷済"
                        tblDaityou.Columns(40).Caption = "バーコード印刷済"
                    Case 41
                        DG_Zousyos(42).HeaderText = "背ラベル印刷済"
                        tblDaityou.Columns(41).Caption = "背ラベル印刷済"
                    Case 42
                        DG_Zousyos(43).HeaderText = "任意項目"
                        tblDaityou.Columns(42).Caption = "任意項目"
                    Case 43
                        ' Count > 49 means more than 45 data columns, which zCreate builds from a
                        ' first line with at least 44 commas. Narrower files leave columns 43 and
                        ' 44 unnamed.
                        If tblDaityou.Columns.Count > 49 Then
                            DG_Zousyos(44).HeaderText = "学習件名"
                            tblDaityou.Columns(43).Caption = "学習件名"
                        End If
                    Case 44
                        If tblDaityou.Columns.Count > 49 Then
                            DG_Zousyos(45).HeaderText = "利用対象"
                            tblDaityou.Columns(44).Caption = "利用対象"
                        End If
                End Select
            Next
            ' With the list reduced to the blank item, both mouse handlers keep the combo hidden,
            ' so positional names cannot be changed one by one while the box stays checked.
            cmb_Koumoku.Items.Clear()       'コンボボックスの選択項目をクリア
            cmb_Koumoku.Items.Add("")
            DG_Zousyo.Refresh()
        Else
            ' Unchecking clears the captions of columns 0 to 44 without any condition and then
            ' rebuilds the full list, so every field can be chosen again.
            For ii = 0 To tblDaityou.Columns.Count - 5
                Select Case ii
                    Case 0
                        DG_Zousyos(1).HeaderText = ""
                        tblDaityou.Columns(0).Caption = ""
                    Case 1
                        DG_Zousyos(2).HeaderText = ""
                        tblDaityou.Columns(1).Caption = ""
                    Case 2
                        DG_Zousyos(3).HeaderText = ""
                        tblDaityou.Columns(2).Caption = ""
                    Case 3
                        DG_Zousyos(4).HeaderText = ""
                        tblDaityou.Columns(3).Caption = ""
                    Case 4
                        DG_Zousyos(5).HeaderText = ""
                        tblDaityou.Columns(4).Caption = ""
                    Case 5
                        DG_Zousyos(6).HeaderText = ""
                        tblDaityou.Columns(5).Caption = ""
                    Case 6
                        DG_Zousyos(7).HeaderText = ""
                        tblDaityou.Columns(6).Caption = ""
                    Case 7
                        DG_Zousyos(8).HeaderText = ""
                        tblDaityou.Columns(7).Caption = ""
                    Case 8
                        DG_Zousyos(9).HeaderText = ""
                        tblDaityou.Columns(8).Caption = ""
                    Case 9
                        DG_Zousyos(10).HeaderText = ""
                        tblDaityou.Columns(9).Caption = ""
                    Case 10
                        DG_Zousyos(11).HeaderText = ""
                        tblDaityou.Columns(10).Caption = ""
                    Case 11
                        DG_Zousyos(12).HeaderText = ""
                        tblDaityou.Columns(11).Caption = ""
                    Case 12
                        DG_Zousyos(13).HeaderText = ""
                        tblDaityou.Columns(12).Caption = ""
                    Case 13
                        DG_Zousyos(14).HeaderText = ""
                        tblDaityou.Columns(13).Caption = ""
                    Case 14
                        DG_Zousyos(15).HeaderText = ""
                        tblDaityou.Columns(14).Caption = ""
                    Case 15
                        DG_Zousyos(16).HeaderText = ""
                        tblDaityou.Columns(15).Caption = ""
                    Case 16
                        DG_Zousyos(17).HeaderText = ""
                        tblDaityou.Columns(16).Caption = ""
                    Case 17
                        DG_Zousyos(18).HeaderText = ""
                        tblDaityou.Columns(17).Caption = ""
                    Case 18
                        DG_Zousyos(19).HeaderText = ""
                        tblDaityou.Columns(18).Caption = ""
                    Case 19
                        DG_Zousyos(20).HeaderText = ""
                        tblDaityou.Columns(19).Caption = ""
                    Case 20
                        DG_Zousyos(21).HeaderText = ""
                        tblDaityou.Columns(20).Caption = ""
                    Case 21
                        DG_Zousyos(22).HeaderText = ""
                        tblDaityou.Columns(21).Caption = ""
                    Case 22
                        DG_Zousyos(23).HeaderText = ""
                        tblDaityou.Columns(22).Caption = ""
                    Case 23
                        DG_Zousyos(24).HeaderText = ""
                        tblDaityou.Columns(23).Caption = ""
                    Case 24
                        DG_Zousyos(25).HeaderText = ""
                        tblDaityou.Columns(24).Caption = ""
                    Case 25
                        DG_Zousyos(26).HeaderText = ""
                        tblDaityou.Columns(25).Caption = ""
                    Case 26
                        DG_Zousyos(27).HeaderText = ""
                        tblDaityou.Columns(26).Caption = ""
                    Case 27
                        DG_Zousyos(28).HeaderText = ""
                        tblDaityou.Columns(27).Caption = ""
                    Case 28
                        DG_Zousyos(29).HeaderText = ""
                        tblDaityou.Columns(28).Caption = ""
                    Case 29
                        DG_Zousyos(30).HeaderText = ""
                        tblDaityou.Columns(29).Caption = ""
                    Case 30
                        DG_Zousyos(31).HeaderText = ""
                        tblDaityou.Columns(30).Caption = ""
                    Case 31
                        DG_Zousyos(32).HeaderText = ""
                        tblDaityou.Columns(31).Caption = ""
                    Case 32
                        DG_Zousyos(33).HeaderText = ""
                        tblDaityou.Columns(32).Caption = ""
                    Case 33
                        DG_Zousyos(34).HeaderText = ""
                        tblDaityou.Columns(33).Caption = ""
                    Case 34
                        DG_Zousyos(35).HeaderText = ""
                        tblDaityou.Columns(34).Caption = ""
                    Case 35
                        DG_Zousyos(36).HeaderText = ""
                        tblDaityou.Columns(35).Caption = ""
                    Case 36
                        DG_Zousyos(37).HeaderText = ""
                        tblDaityou.Columns(36).Caption = ""
                    Case 37
                        DG_Zousyos(38).HeaderText = ""
                        tblDaityou.Columns(37).Caption = ""
                    Case 38
                        DG_Zousyos(39).HeaderText = ""
                        tblDaityou.Columns(38).Caption = ""
                    Case 39
                        DG_Zousyos(40).HeaderText = ""
                        tblDaityou.Columns(39).Caption = ""
                    Case 40
                        DG_Zousyos(41).HeaderText = ""
                        tblDaityou.Columns(40).Caption = ""
                    Case 41
                        DG_Zousyos(42).HeaderText = ""
                        tblDaityou.Columns(41).Caption = ""
                    Case 42
                        DG_Zousyos(43).HeaderText = ""
                        tblDaityou.Columns(42).Caption = ""
                    Case 43
                        DG_Zousyos(44).HeaderText = ""
                        tblDaityou.Columns(43).Caption = ""
                    Case 44
                        DG_Zousyos(45).HeaderText = ""
                        tblDaityou.Columns(44).Caption = ""
                End Select
            Next
            cmb_Koumoku.Items.Clear()       'コンボボックスの選択項目をクリア
            cmb_Koumoku.Items.Add("")
            cmb_Koumoku.Items.Add("ISBN")
            cmb_Koumoku.Items.Add("登録番号")
            cmb_Koumoku.Items.Add("受入日")
            cmb_Koumoku.Items.Add("資料名")
            cmb_Koumoku.Items.Add("資料名カナ")
            cmb_Koumoku.Items.Add("副書名")
            cmb_Koumoku.Items.Add("副書名カナ")
            cmb_Koumoku.Items.Add("叢書名等")
            cmb_Koumoku.Items.Add("叢書名等カナ")
            cmb_Koumoku.Items.Add("著者名")
            cmb_Koumoku.Items.Add("著者名カナ")
            cmb_Koumoku.Items.Add("媒体種別")
            cmb_Koumoku.Items.Add("分類記号")
            cmb_Koumoku.Items.Add("図書記号")
            cmb_Koumoku.Items.Add("巻冊記号")
            cmb_Koumoku.Items.Add("出版社")
            cmb_Koumoku.Items.Add("出版年")
            cmb_Koumoku.Items.Add("頁数")
            cmb_Koumoku.Items.Add("大きさ")
            cmb_Koumoku.Items.Add("本体価格")
            cmb_Koumoku.Items.Add("TRCMARCNO")
            cmb_Koumoku.Items.Add("内容紹介")
            cmb_Koumoku.Items.Add("件名")
            cmb_Koumoku.Items.Add("財源")
            cmb_Koumoku.Items.Add("受入先")
            cmb_Koumoku.Items.Add("受入価格")
            cmb_Koumoku.Items.Add("保管場所")
            cmb_Koumoku.Items.Add("別置記号")
            cmb_Koumoku.Items.Add("備考")
            cmb_Koumoku.Items.Add("付記事項")
            cmb_Koumoku.Items.Add("注記")
            cmb_Koumoku.Items.Add("除籍本")
            cmb_Koumoku.Items.Add("除籍日")
            cmb_Koumoku.Items.Add("除籍番号")
            cmb_Koumoku.Items.Add("除籍理由")
            cmb_Koumoku.Items.Add("不明本")
            cmb_Koumoku.Items.Add("不明日")
            cmb_Koumoku.Items.Add("不明理由")
            cmb_Koumoku.Items.Add("未点検回数")
            cmb_Koumoku.Items.Add("持ち出し禁止")
            cmb_Koumoku.Items.Add("バーコード印刷済")
            cmb_Koumoku.Items.Add("背ラベル印刷済")
            cmb_Koumoku.Items.Add("任意項目")
            cmb_Koumoku.Items.Add("学習件名")
            cmb_Koumoku.Items.Add("利用対象")
            DG_Zousyo.Refresh()
        End If
        ' Hidden in both cases. The next mouse event over a header decides whether the combo shows
        ' again.
        cmb_Koumoku.Visible = False             'コンボボックスの表示設定
    End Sub

    ''' <summary>
    ''' Applies the chosen name to the column in Column_No, both as the grid header of style
    ''' Column_No + 1 and as the DataTable caption, and keeps names already in use out of the combo
    ''' list.
    ''' </summary>
    Private Sub cmb_Koumoku_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_Koumoku.SelectionChangeCommitted
        ' When the column already has a name, that name is appended back to the end of the list
        ' before the new one is applied, so renaming a column does not lose the field. Choosing
        ' the blank item only gives the old name back and leaves the column unnamed.
        If tblDaityou.Columns(Column_No).Caption <> "" Then
            If cmb_Koumoku.Text = "" Then
                cmb_Koumoku.Items.Add(tblDaityou.Columns(Column_No).Caption)
                DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
                DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
                tblDaityou.Columns(Column_No).Caption = cmb_Koumoku.Text
            Else
                cmb_Koumoku.Items.Add(tblDaityou.Columns(Column_No).Caption)
                DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
                DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
                tblDaityou.Columns(Column_No).Caption = cmb_Koumoku.Text
                ' Removing the chosen name means the combo can give each field to only one column
                ' at a time.
                cmb_Koumoku.Items.Remove(cmb_Koumoku.Text)    '選択した項目をコンボボックスから削除
            End If
        Else
            ' An unnamed column takes the selection directly, and the chosen name leaves the list.
            DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
            DG_Zousyos(Column_No + 1).HeaderText = cmb_Koumoku.Text
            tblDaityou.Columns(Column_No).Caption = cmb_Koumoku.Text
            cmb_Koumoku.Items.Remove(cmb_Koumoku.Text)    '選択した項目をコンボボックスから削除
        End If

    End Sub

    ''' <summary>
    ''' Checks every row of tblDaityou against the length, character-width, date, flag and range
    ''' rules below, and marks each row's work columns for Insrt_Zousyo. Errors go to SP_ERR_1.txt
    ''' and registration numbers that already exist go to SP_REPETITION.txt on the desktop. Any
    ''' error blocks the import by hiding btn_Next and btn_Back.
    ''' </summary>
    Private Sub Torikomi_Check()
        Dim ZTC_ACODE_BRKO As Double            '登録番号（エラー表示用）
        Dim ii As Integer
        Dim DB As String = ""
        ' Lengths are measured in Shift_JIS bytes, where half-width characters take 1 byte and
        ' full-width characters take 2. The limits below are therefore in half-width units: 510
        ' bytes is 255 full-width characters.
        Dim ZTC_EX As Encoding = Encoding.GetEncoding("Shift_Jis")
        '3行目（エラー確認行）
        Dim ZTC_ERR_MESSEGE As String = ""
        ' ZTC_ERR_MESSEGE and ZTC_JUFU_MESSEGE collect one row's messages and are emptied after
        ' that row. The Writer_ strings collect every row's messages for the two files.
        Dim ZTC_JUFU_MESSEGE As String = ""
        Dim Writer_ERR_MESSEGE As String = ""
        Dim Writer_JUFU_MESSEGE As String = ""
        ' 1-based row number within tblDaityou. Once chk_Midasi has removed a header line, row 1
        ' here is the file's second line.
        Dim ZTC_ERR_KAUNT As Integer = 1        '行数カウント
        ' Counts rows whose registration number already exists. A positive count brings up the
        ' update choice at the end.
        Dim JUFU_KAUNT As Integer = 0           '図書重複カウンター
        Dim KANA_KAUNT As Integer = 0           'カナチェック用カウンター

        '前回のチェックで決めた列位置をクリア（戻って項目名を変えた場合）
        col_ISBN = -1
        col_登録番号 = -1
        col_受入日 = -1
        col_書名 = -1
        col_書名かな = -1
        col_副書名 = -1
        col_副書名かな = -1
        col_叢書名等 = -1
        col_叢書名等かな = -1
        col_著者名 = -1
        col_著者名かな = -1
        col_媒体種別 = -1
        col_分類記号 = -1
        col_図書記号 = -1
        col_巻冊記号 = -1
        col_出版社 = -1
        col_版年 = -1
        col_頁数 = -1
        col_判型 = -1
        col_本体価格 = -1
        col_TRCMARCNO = -1
        col_内容紹介 = -1
        col_件名 = -1
        col_財源 = -1
        col_受入先 = -1
        col_価格 = -1
        col_保管場所 = -1
        col_別置記号 = -1
        col_備考 = -1
        col_付記事項 = -1
        col_注記 = -1
        col_除籍フラグ = -1
        col_除籍年月日 = -1
        col_除籍番号 = -1
        col_除籍理由 = -1
        col_不明図書フラグ = -1
        col_不明日 = -1
        col_不明理由 = -1
        col_不明図書回数 = -1
        col_帯出禁止フラグ = -1
        col_バーコード印刷済フラグ = -1
        col_背ラベル印刷済フラグ = -1
        col_任意項目 = -1
        col_学習件名 = -1
        col_利用対象 = -1
        ' Count - 2 also takes in three work columns, but their captions are their column names,
        ' which match no Case, so they stay unmapped. When two columns carry the same caption, the
        ' later one wins.
        For zz As Integer = 0 To tblDaityou.Columns.Count - 2       '表示領域分、ループ
            Select Case tblDaityou.Columns.Item(zz).Caption         'Select文の下へ移動
                Case Is = "ISBN"        'ISBN列なし
                    col_ISBN = zz       'ISBN列偏記憶
                Case Is = "登録番号"
                    col_登録番号 = zz
                Case Is = "受入日"
                    col_受入日 = zz
                Case Is = "資料名"
                    col_書名 = zz
                Case Is = "資料名カナ"
                    col_書名かな = zz
                Case Is = "副書名"
                    col_副書名 = zz
                Case Is = "副書名カナ"
                    col_副書名かな = zz
                Case Is = "叢書名等"
                    col_叢書名等 = zz
                Case Is = "叢書名等カナ"
                    col_叢書名等かな = zz
                Case Is = "著者名"
                    col_著者名 = zz
                Case Is = "著者名カナ"
                    col_著者名かな = zz
                Case Is = "媒体種別"
                    col_媒体種別 = zz
                Case Is = "分類記号"
                    col_分類記号 = zz
                Case Is = "図書記号"
                    col_図書記号 = zz
                Case Is = "巻冊記号"
                    col_巻冊記号 = zz
                Case Is = "出版社"
                    col_出版社 = zz
                Case Is = "出版年"
                    col_版年 = zz
                Case Is = "頁数"
                    col_頁数 = zz
                Case Is = "大きさ"
                    col_判型 = zz
                Case Is = "本体価格"
                    col_本体価格 = zz
                Case Is = "TRCMARCNO"
                    col_TRCMARCNO = zz
                Case Is = "内容紹介"
                    col_内容紹介 = zz
                Case Is = "件名"
                    col_件名 = zz
                Case Is = "財源"
                    col_財源 = zz
                Case Is = "受入先"
                    col_受入先 = zz
                Case Is = "受入価格"
                    col_価格 = zz
                Case Is = "保管場所"
                    col_保管場所 = zz
                Case Is = "別置記号"
                    col_別置記号 = zz
                Case Is = "備考"
                    col_備考 = zz
                Case Is = "付記事項"
                    col_付記事項 = zz
                Case Is = "注記"
                    col_注記 = zz
                Case Is = "除籍本"
                    col_除籍フラグ = zz
                Case Is = "除籍日"
                    col_除籍年月日 = zz
                Case Is = "除籍番号"
                    col_除籍番号 = zz
                Case Is = "除籍理由"
                    col_除籍理由 = zz
                Case Is = "不明本"
                    col_不明図書フラグ = zz
                Case Is = "不明日"
                    col_不明日 = zz
                Case Is = "不明理由"
                    col_不明理由 = zz
                Case Is = "未点検回数"
                    col_不明図書回数 = zz
                Case Is = "持ち出し禁止"
                    col_帯出禁止フラグ = zz
                Case Is = "バーコード印刷済"
                    col_バーコード印刷済フラグ = zz
                Case Is = "背ラベル印刷済"
                    col_背ラベル印刷済フラグ = zz
                Case Is = "任意項目"
                    col_任意項目 = zz
                Case Is = "学習件名"
                    col_学習件名 = zz
                Case Is = "利用対象"
                    col_利用対象 = zz
            End Select
        Next

        ' oConn stays open for the whole loop, because ZousyoJyuufuku runs its query on oCommand
        ' without opening the connection itself.
        oConn.ConnectionString = Connection
        '接続先DBの設定
        oCommand.Connection = oConn
        '接続先DBのコネクションの設定
        oConn.Open()
        ' btn_Next stays disabled until the check ends without errors.
        btn_Next.Enabled = False
        txt_Log.Text = ""
        txt_Log.Text += "取込みﾃｷｽﾄをチェック中です・・・" & vbCr
        Me.Cursor = Cursors.WaitCursor

        '取込みﾃｷｽﾄデータ数分チェック処理実施
        Try
            For ii = 0 To tblDaityou.Rows.Count - 1

                'データは一件づつチェックする

                '--------------------------------------------------------------------------------
                '   ISBN(入力可能な文字数は、半角13文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_ISBN >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_ISBN) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_ISBN)
                        ' Hyphens are removed before counting, so "978-4-12-345678-4" counts as 13
                        ' bytes.
                        DRY_t = DRY_t.Replace("-", "")      'ハイフンは半角カウントしない
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 13 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「ISBN」で入力可能な文字数は、半角で13文字以内です。" & vbCrLf

                        End If

                        ' Only a half-width ISBN sets the work columns here. A full-width one is
                        ' reported and leaves them as they were.
                        If DRY_t <> "" Then     '半角以外の文字がないか?
                            ' IsHalf returns False for an empty string, which is why the non-empty
                            ' test comes first.
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「ISBN」に全角文字が入力されています。" & vbCrLf
                            Else
                                tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                                tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = "0"
                            End If
                        End If

                    Else
                        tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                        tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = ""     '図書書誌番号
                    End If
                Else
                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = ""         '図書書誌番号
                End If
                '--------------------------------------------------------------------------------
                '   登録番号(入力可能な文字数は、半角10文字以内です。)半角チェック有り
                '       桁数チェック有り
                '       既存データ検索有り
                '--------------------------------------------------------------------------------
                If col_登録番号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_登録番号) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_登録番号)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない
                        ' Assigning to a Double converts the text, so a registration number that
                        ' is not numeric throws. The Catch around the loop writes the row as an
                        ' error, and no later row is checked.
                        ZTC_ACODE_BRKO = tblDaityou.Rows(ii).Item(col_登録番号)

                        ' 10 bytes allow up to 10 half-width digits, the same width as the
                        ' 9999999999 end bound that CreateNo falls back to.
                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「登録番号」で入力可能な文字数は、半角で10文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「登録番号」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If

                        ' The range and duplicate checks run only when nothing in this row has
                        ' failed so far, ISBN errors included. A row that failed earlier keeps
                        ' 登録番号重複 as DBNull, but its error blocks the import anyway.
                        If Len(ZTC_ERR_MESSEGE) = 0 Then    '他でエラーがあった場合は、以下のチェックはしない
                            ' DRY_t is text and the bounds are Double, so VB compares them as
                            ' numbers. With bounds 1 and 50000, "00123" passes as 123.
                            If DRY_t < ZousyoNoStart Or DRY_t > ZousyoNoEnd Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「登録番号」が範囲外です。" & vbCrLf
                            Else
                                'データ重複の発生チェック
                                Dim zFLG_Jyuufuku As Integer
                                ' Returns 1 when the number exists in T＿図書, 0 when it does not,
                                ' and 2 when the query failed.
                                zFLG_Jyuufuku = ZousyoJyuufuku(DRY_t)
                                If zFLG_Jyuufuku = 1 Then
                                    ZTC_JUFU_MESSEGE = ZTC_JUFU_MESSEGE & "・「登録番号」が重複しています。" & vbCrLf
                                End If
                                'エラーカウントに加算（表示用）
                                JUFU_KAUNT = JUFU_KAUNT + zFLG_Jyuufuku
                                '重複エラー発生時の処理--->ストップ
                                If zFLG_Jyuufuku = "2" Then
                                    ' A failed lookup closes the form. ZousyoJyuufuku has already
                                    ' shown the error and closed oConn.
                                    oConn.Close()
                                    Me.Close()
                                    Exit Sub

                                End If
                                '更新処理用に上書き
                                If zFLG_Jyuufuku = 1 Then      '重複がある場合（１）
                                    ' 登録番号重複 = "1" sends the row down Insrt_Zousyo's update path,
                                    ' and "0" down the insert path. 図書書誌番号 is set to "0" in both
                                    ' cases.
                                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "1"
                                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 4) = "0"
                                Else
                                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "0"
                                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 4) = "0" '図書詳細書誌番号
                                End If
                            End If
                        End If
                    Else
                        ' Only an empty registration number is an error here. An unmapped column
                        ' cannot reach this point, because btn_Next requires the column.
                        ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「登録番号」が入力されていません。" & vbCrLf
                    End If
                Else
                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "0"
                End If
                '--------------------------------------------------------------------------------
                '   受入日 (入力可能な文字数は、半角10文字以内です。)半角チェック有り
                '       桁数チェック有り
                '       日付型フィールドのチェック有り
                '--------------------------------------------------------------------------------
                If col_受入日 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    ' An empty 受入日 is not reported. Insrt_Zousyo writes NULL for it.
                    If tblDaityou.Rows(ii).Item(col_受入日) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_受入日)

                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入日」で入力可能な文字数は、半角で10文字以内です。"
                        End If

                        If IsHalf(DRY_t) = False Then       '半角以外の文字がないか?
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入日」に全角文字が入力されています。"

                        End If
                        ' Accepts any text that VB's IsDate can parse, so the format is not fixed.
                        If IsDate(DRY_t) = False Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入日」が日付ではありません。"
                        End If
                    End If
                End If

                '--------------------------------------------------------------------------------
                '   資料名(入力可能な文字数は、全角255文字です。)全角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_書名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_書名) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_書名)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' 510 Shift_JIS bytes are 255 full-width characters. A title of 300
                        ' half-width letters passes; one of 256 kanji does not.
                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「資料名」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf

                        Else
                            ' A title that fits sets both work columns to "0", and an empty title
                            ' sets 図書詳細書誌番号 to "". Either way this replaces what the ISBN block
                            ' wrote.
                            tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                            tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = "0"
                        End If
                    Else
                        tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                        tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = ""
                    End If
                Else
                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0"
                    tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3) = ""
                End If
                '--------------------------------------------------------------------------------
                '   資料名カナ(入力可能な文字数は、半角255文字です。)半角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_書名かな >= 0 Then         '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_書名かな) <> "" Then
                        ' The converted text is written back into the row, so Insrt_Zousyo stores
                        ' the half-width katakana form.
                        tblDaityou.Rows(ii).Item(col_書名かな) = halfkana(tblDaityou.Rows(ii).Item(col_書名かな))
                        '半カナ変換
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_書名かな)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' Half-width katakana take 1 byte each in Shift_JIS, so this allows 255 of
                        ' them.
                        If ZTC_EX.GetByteCount(DRY_t) > 255 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「資料名カナ」で入力可能な文字数は、半角ｶﾀｶﾅで255文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「資料名カナ」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   副資料名(入力可能な文字数は、全角255文字です。)全角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_副書名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    ' Full-width fields such as 副書名 get only the byte-length check and no width
                    ' check, so half-width text up to 510 characters is accepted as well.
                    If tblDaityou.Rows(ii).Item(col_副書名) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_副書名)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「副資料名」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   副資料名カナ(入力可能な文字数は、半角255文字です。)半角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_副書名かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_副書名かな) <> "" Then
                        tblDaityou.Rows(ii).Item(col_副書名かな) = halfkana(tblDaityou.Rows(ii).Item(col_副書名かな))
                        '半カナ変換
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_副書名かな)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 255 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「副資料名カナ」で入力可能な文字数は、半角ｶﾀｶﾅで255文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「副資料名カナ」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   叢書名(入力可能な文字数は、全角255文字です。)全角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_叢書名等 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_叢書名等) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_叢書名等)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「叢書名」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   叢書名カナ(入力可能な文字数は、半角255文字です。)半角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_叢書名等かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_叢書名等かな) <> "" Then
                        tblDaityou.Rows(ii).Item(col_叢書名等かな) = halfkana(tblDaityou.Rows(ii).Item(col_叢書名等かな))
                        '半カナ変換
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_叢書名等かな)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 255 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「叢書名カナ」で入力可能な文字数は、半角ｶﾀｶﾅで255文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「叢書名カナ」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   著者名(入力可能な文字数は、全角255文字です。)全角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_著者名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_著者名) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_著者名)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「著者名」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   著者名カナ(入力可能な文字数は、半角255文字です。)半角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_著者名かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_著者名かな) <> "" Then
                        tblDaityou.Rows(ii).Item(col_著者名かな) = halfkana(tblDaityou.Rows(ii).Item(col_著者名かな))
                        '半カナ変換
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_著者名かな)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 255 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「著者名カナ」で入力可能な文字数は、半角ｶﾀｶﾅで255文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「著者名カナ」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   媒体種別(入力可能な文字数は、全角255文字です。)全角チェック
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_媒体種別 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_媒体種別) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_媒体種別)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「媒体種別」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   分類記号(入力可能な文字数は、半角10文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_分類記号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_分類記号) <> "" Then
                        ' 分類記号 is also converted and written back, so a full-width "９１３" becomes
                        ' "913" before the checks and the insert.
                        tblDaityou.Rows(ii).Item(col_分類記号) = halfkana(tblDaityou.Rows(ii).Item(col_分類記号))
                        '半カナ変換
                        Dim DRY_t As String = ""
                        DRY_t = halfkana(tblDaityou.Rows(ii).Item(col_分類記号))
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「分類記号」で入力可能な文字数は、半角で10文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then
                            If IsHalf(DRY_t) = False Then       '半角以外の文字がないか?
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「分類記号」に全角文字が入力されています。" & vbCrLf
                            End If
                            ' Only the exact value "E" is rejected. Longer codes that start with E
                            ' pass.
                            If DRY_t = "E" Then             '指定文字がないか?
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「分類記号」に「E」が入力されています。" & vbCrLf
                            End If
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   図書記号(入力可能な文字数は、半角10文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_図書記号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    ' 図書記号 gets only the 10-byte length check, so up to 5 full-width characters
                    ' pass.
                    If tblDaityou.Rows(ii).Item(col_図書記号) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_図書記号)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない
                        tblDaityou.Rows(ii).Item(col_図書記号) = tblDaityou.Rows(ii).Item(col_図書記号)

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「図書記号」で入力可能な文字数は、半角で10文字以内です。" & vbCrLf
                        End If

                    End If
                End If

                '--------------------------------------------------------------------------------
                '   巻冊記号(入力可能な文字数は、半角10文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_巻冊記号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    ' Like 図書記号, 巻冊記号 is checked only for length: 10 half-width or 5 full-width
                    ' characters.
                    If tblDaityou.Rows(ii).Item(col_巻冊記号) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_巻冊記号)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        tblDaityou.Rows(ii).Item(col_巻冊記号) = tblDaityou.Rows(ii).Item(col_巻冊記号)

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「巻冊記号」で入力可能な文字数は、半角10文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   出版社(入力可能な文字数は、半角80文字(全角40文字)以内です。)全角チェック有り
                '       桁数チェック
                '--------------------------------------------------------------------------------
                If col_出版社 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_出版社) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_出版社)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' 80 bytes allow 40 full-width or 80 half-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 80 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「出版社」で入力可能な文字数は、全角で40文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   出版年(入力可能な文字数は、半角4文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_版年 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_版年) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_版年)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' At most 4 half-width characters, such as a four-digit year. Full-width
                        ' digits are reported.
                        If ZTC_EX.GetByteCount(DRY_t) > 4 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「出版年」で入力可能な文字数は、半角4文字以内です。" & vbCrLf
                        End If

                        If IsHalf(DRY_t) = False Then       '半角以外の文字がないか?
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「出版年」に全角文字が入力されています。" & vbCrLf
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   頁数(入力可能な文字数は、半角50文字以内です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_頁数 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_頁数) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_頁数)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 50 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「頁数」で入力可能な文字数は、半角50文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   大きさ(入力可能な文字数は、半角50文字以内です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_判型 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_判型) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_判型)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 50 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「大きさ」で入力可能な文字数は、半角50文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   本体価格(入力可能な文字数は、半角7文字以内です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_本体価格 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_本体価格) <> "" Then
                        ' Fix cuts the decimals before the Integer is assigned, so "1500.6" is
                        ' stored as 1500. Text that is not a number, or a value beyond the Integer
                        ' range, throws, and the Catch around the loop then writes the row as an
                        ' error and ends the check for all later rows.
                        Dim wk As Integer = Fix(tblDaityou.Rows(ii).Item(col_本体価格))    '整数型に一旦挿入
                        wk = Math.Truncate(wk)                                      '小数点以下切り捨て
                        ' The integer is written back to the row as text. That is the value
                        ' Insrt_Zousyo stores and the one it multiplies when it calculates 価格.
                        tblDaityou.Rows(ii).Item(col_本体価格) = wk                  '整数値をデータテーブルに書き戻す

                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_本体価格)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' 7 bytes allow prices up to 9999999. A negative value uses one of the 7
                        ' bytes for its sign.
                        DRY_t = Int(DRY_t)

                        If ZTC_EX.GetByteCount(DRY_t) > 7 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「本体価格」で入力可能な文字数は、半角7文字以内です。" & vbCrLf
                        End If

                        If IsHalf(DRY_t) = False Then       '半角以外の文字がないか?
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「本体価格」に全角文字が入力されています。" & vbCrLf

                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   TRCMARCNO(入力可能な文字数は、半角255文字以内です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_TRCMARCNO >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_TRCMARCNO) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_TRCMARCNO)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 255 Then        '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「MARC_NO」で入力可能な文字数は、半角255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   内容紹介
                '--------------------------------------------------------------------------------
                If col_内容紹介 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    ' No rule is applied to 内容紹介 or 件名. Their values reach the database as read
                    ' from the file.
                    If tblDaityou.Rows(ii).Item(col_内容紹介) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_内容紹介)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   件名
                '--------------------------------------------------------------------------------
                If col_件名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_件名) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_件名)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   財源(入力可能な文字数は、半角40文字(全角20文字)以内です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_財源 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_財源) <> "" Then
                        Dim DRY_t As String = ""

                        DRY_t = tblDaityou.Rows(ii).Item(col_財源)

                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' 40 bytes allow 20 full-width or 40 half-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 40 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入財源」で入力可能な文字数は、全角で20文字(半角40文字)以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   受入先(入力可能な文字数は、半角60文字(全角30文字)です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_受入先 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_受入先) <> "" Then
                        Dim DRY_t As String = ""

                        DRY_t = tblDaityou.Rows(ii).Item(col_受入先)

                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' 60 bytes allow 30 full-width or 60 half-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 60 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入先」で入力可能な文字数は、全角で30文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   受入価格(入力可能な文字数は、半角7文字以内です。)半角チェックあり
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_価格 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_価格) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_価格)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない
                        ' Unlike 本体価格, the truncated value is used only for this check, so the row
                        ' keeps its original text, decimals included. Text that is not numeric
                        ' throws, and the Catch then records it and ends the check.
                        DRY_t = Int(DRY_t)

                        If ZTC_EX.GetByteCount(DRY_t) > 7 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入価格」で入力可能な文字数は、半角7文字以内です。" & vbCrLf
                        End If

                        If IsHalf(DRY_t) = False Then       '半角以外の文字がないか?
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「受入価格」に全角文字が入力されています。" & vbCrLf

                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   保管場所(入力可能な文字数は、半角40文字(全角20文字)です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_保管場所 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_保管場所) <> "" Then
                        Dim DRY_t As String = ""

                        DRY_t = tblDaityou.Rows(ii).Item(col_保管場所)

                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 40 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「保管場所」で入力可能な文字数は、全角で20文字(半角40文字)以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   別置記号(入力可能な文字数は、半角6文字です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_別置記号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_別置記号) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_別置記号)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' 別置記号 allows 6 bytes, which is 6 half-width or 3 full-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 6 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「別置記号」で入力可能な文字数は、半角6文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   備考(入力可能な文字数は、半角100文字(全角50文字)です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_備考 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_備考) <> "" Then
                        Dim DRY_t As String = ""

                        DRY_t = tblDaityou.Rows(ii).Item(col_備考)

                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' 100 bytes allow 50 full-width or 100 half-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 100 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「備考」で入力可能な文字数は、全角で50文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   付記事項(入力可能な文字数は、全角255文字です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_付記事項 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_付記事項) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_付記事項)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then        '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「付記事項」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   注記(入力可能な文字数は、全角255文字です。)半角チェックなし
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_注記 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_注記) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_注記)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 510 Then        '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「注記」で入力可能な文字数は、全角で255文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   除籍本(「True」「False」のみ)
                '--------------------------------------------------------------------------------
                If col_除籍フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_除籍フラグ) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_除籍フラグ)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' Only these four spellings pass, so "true" in lower case is an error.
                        If DRY_t <> "True" And DRY_t <> "False" And DRY_t <> "TRUE" And DRY_t <> "FALSE" Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「除籍本」で不正な文字が入力されています。「True」、「False」で入力してください。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   除籍年月日(入力可能な文字数は、半角10文字です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_除籍年月日 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_除籍年月日) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_除籍年月日)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「除籍日」で入力可能な文字数は、半角10文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「除籍日」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If
                        ' An unparsable 除籍日 is not reported. It is blanked, so Insrt_Zousyo writes
                        ' NULL.
                        If IsDate(DRY_t) = False Then       '日付型変換可能かチェック
                            tblDaityou.Rows(ii).Item(col_除籍年月日) = ""
                        End If
                    End If
                End If
                '--------------------------------------------------------------------------------
                '   除籍番号(入力可能な文字数は、半角8文字です。)半角チェック有り
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_除籍番号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_除籍番号) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_除籍番号)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        ' 除籍番号 allows 8 half-width characters, and any full-width character is
                        ' reported below.
                        If ZTC_EX.GetByteCount(DRY_t) > 8 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「除籍番号」で入力可能な文字数は、半角8文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「除籍番号」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   不明(「True」「False」のみ)
                '--------------------------------------------------------------------------------
                If col_不明図書フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_不明図書フラグ) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_不明図書フラグ)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If DRY_t <> "True" And DRY_t <> "False" And DRY_t <> "TRUE" And DRY_t <> "FALSE" Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「不明本」で不正な文字が入力されています。「True」、「False」で入力してください。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   不明日(入力可能な文字数は、半角10文字です。)
                '       桁数チェック有り
                '--------------------------------------------------------------------------------
                If col_不明日 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_不明日) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_不明日)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If ZTC_EX.GetByteCount(DRY_t) > 10 Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「不明日」で入力可能な文字数は、半角10文字以内です。" & vbCrLf
                        End If

                        If DRY_t <> "" Then   '半角以外の文字がないか?
                            If IsHalf(DRY_t) = False Then
                                ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「不明日」に全角文字が入力されています。" & vbCrLf
                            End If
                        End If
                        ' As with 除籍日, an unparsable 不明日 is blanked rather than reported, and is
                        ' then stored as NULL.
                        If IsDate(DRY_t) = False Then       '日付型に変換できるかチェック
                            tblDaityou.Rows(ii).Item(col_不明日) = ""
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   帯出禁止(「True」「False」のみ)
                '--------------------------------------------------------------------------------
                If col_帯出禁止フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_帯出禁止フラグ) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_帯出禁止フラグ)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If DRY_t <> "True" And DRY_t <> "False" And DRY_t <> "TRUE" And DRY_t <> "FALSE" Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「持ち出し禁止」で不正な文字が入力されています。「True」、「False」で入力してください。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   バーコード印刷済(「True」「False」のみ)
                '--------------------------------------------------------------------------------
                If col_バーコード印刷済フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_バーコード印刷済フラグ) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_バーコード印刷済フラグ)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If DRY_t <> "True" And DRY_t <> "False" And DRY_t <> "TRUE" And DRY_t <> "FALSE" Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「バーコード印刷済」で不正な文字が入力されています。「True」、「False」で入力してください。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   背ラベル印刷済(「True」「False」のみ)
                '--------------------------------------------------------------------------------
                If col_背ラベル印刷済フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_背ラベル印刷済フラグ) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_背ラベル印刷済フラグ)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない

                        If DRY_t <> "True" And DRY_t <> "False" And DRY_t <> "TRUE" And DRY_t <> "FALSE" Then
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「背ラベル印刷済」で不正な文字が入力されています。「True」、「False」で入力してください。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   任意項目(入力可能な文字数は、半角50文字です。)半角チェックなし
                '       桁数チェックあり
                '--------------------------------------------------------------------------------
                If col_任意項目 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_任意項目) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_任意項目)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' The limit is 50 Shift_JIS bytes, which allows 50 half-width or 25
                        ' full-width characters.
                        If ZTC_EX.GetByteCount(DRY_t) > 50 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「任意項目」で入力可能な文字数は、全角50文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   学習件名(入力可能な文字数は、全角500文字です。)半角チェックなし
                '       桁数チェックあり
                '--------------------------------------------------------------------------------
                If col_学習件名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_学習件名) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_学習件名)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        ' 1000 bytes allow 500 full-width characters. 利用対象 below uses the same
                        ' limit.
                        If ZTC_EX.GetByteCount(DRY_t) > 1000 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「学習件名」で入力可能な文字数は、全角500文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '--------------------------------------------------------------------------------
                '   利用対象(入力可能な文字数は、全角500文字です。)半角チェックなし
                '       桁数チェックあり
                '--------------------------------------------------------------------------------
                If col_利用対象 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                    If tblDaityou.Rows(ii).Item(col_利用対象) <> "" Then
                        Dim DRY_t As String = ""
                        DRY_t = tblDaityou.Rows(ii).Item(col_利用対象)
                        DRY_t = DRY_t.Replace(Chr(34), "")      'ダブルクオーテーションは半角カウントしない


                        If ZTC_EX.GetByteCount(DRY_t) > 1000 Then     '文字数チェック
                            ZTC_ERR_MESSEGE = ZTC_ERR_MESSEGE & "・「利用対象」で入力可能な文字数は、全角500文字以内です。" & vbCrLf
                        End If

                    End If
                End If
                '3行目の貼付け
                'エラー有りの文字列の作成
                If Len(ZTC_ERR_MESSEGE) > 0 Then
                    ' Each entry starts with the registration number as a Double and the row
                    ' number, followed by the row's messages. The number is 0 when the row had
                    ' none, and a value such as "00123" shows as 123.
                    ZTC_ERR_MESSEGE = ZTC_ACODE_BRKO & "    " & ZTC_ERR_KAUNT & "行目" & vbCrLf & ZTC_ERR_MESSEGE
                    Writer_ERR_MESSEGE = Writer_ERR_MESSEGE & ZTC_ERR_MESSEGE & vbCrLf & vbCrLf
                    ZTC_ERR_MESSEGE = ""
                End If
                'ファイル書き込み用のエラー文字列作成
                If Len(ZTC_JUFU_MESSEGE) > 0 Then
                    ZTC_JUFU_MESSEGE = ZTC_ACODE_BRKO & "    " & ZTC_ERR_KAUNT & "行目" & vbCrLf & ZTC_JUFU_MESSEGE
                    Writer_JUFU_MESSEGE = Writer_JUFU_MESSEGE & ZTC_JUFU_MESSEGE & vbCrLf & vbCrLf
                    ZTC_JUFU_MESSEGE = ""
                End If

                '初期化
                ZTC_ACODE_BRKO = 0
                '行カウント
                ZTC_ERR_KAUNT = ZTC_ERR_KAUNT + 1
            Next

        Catch ex As Exception
            '読めない行もエラーとして書き込む
            Writer_ERR_MESSEGE = Writer_ERR_MESSEGE & ZTC_ACODE_BRKO & "    " & ZTC_ERR_KAUNT & "行目" & vbCrLf & "・" & ex.Message & vbCrLf & vbCrLf
        End Try

        ' oConn is closed here after the loop, whether the loop finished or ended early.
        If oConn IsNot Nothing Then
            oConn.Close()
        End If

        oConn.Close()

        'エラーファイルにエラーを書き込み
        If Len(Writer_ERR_MESSEGE) > 0 Then
            '指定したファイルを新規作成(存在している場合は上書き)
            Dim sw As New StreamWriter(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\SP_ERR_1.txt", False, System.Text.Encoding.Default)

            '文字列の書き込み
            sw.Write(Writer_ERR_MESSEGE)
            ' The file is overwritten, not appended to, so it holds only this run's errors.
            sw.Close()
        End If

        If Len(Writer_JUFU_MESSEGE) > 0 Then
            ' Written only when duplicates exist. Otherwise any older file of the same name on the
            ' desktop stays as it was.
            Dim sw As New StreamWriter(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\SP_REPETITION.txt", False, System.Text.Encoding.Default)

            sw.Write(Writer_JUFU_MESSEGE)
            sw.Close()
        End If



        ' Any error, including one caught from an exception, leaves only Cancel, because Next and
        ' Back are hidden.
        If Len(Writer_ERR_MESSEGE) > 0 Then
            lbl_Torikomi.Text = "致命的なﾃﾞｰﾀｴﾗｰが存在するため、実行できません。[ｷｬﾝｾﾙ]して内容を確認してください。" & vbCrLf
            txt_Log.Text += "ｴﾗｰﾛｸﾞの出力が完了しました。" & vbCr & vbCrLf & vbCrLf & "ﾌｧｲﾙ名：SP_ERR_1.txtです。" & vbCrLf & vbCrLf & "致命的なｴﾗｰが存在します。ﾃﾞｰﾀを確認し、再度実行して下さい。"
            btn_Next.Visible = False
            btn_Back.Visible = False
        Else
            lbl_Torikomi.Text = "[実行]ﾎﾞﾀﾝをｸﾘｯｸすると、取込みﾃｽﾄを行ったﾃﾞｰﾀの取込みを開始します。"
            txt_Log.Text += "ｴﾗｰは確認されませんでした。" & vbCr & vbCrLf & vbCrLf & "[実行]ﾎﾞﾀﾝをｸﾘｯｸすると取込みを開始します。" & vbCrLf
            ' Duplicates are not errors, so the import can still run. rb_Up or rb_NoUp decides
            ' whether those rows update the existing records.
            If JUFU_KAUNT > 0 Then
                txt_Log.Text += vbCrLf & vbCrLf & "[ " & JUFU_KAUNT & " ]件の登録番号のﾃﾞｰﾀが既存のﾃﾞｰﾀと重複しています。" & vbCrLf & vbCrLf & "ﾌｧｲﾙ名：SP_REPETITION.txtです。"
                Label6.Visible = True
                rb_Up.Visible = True
                rb_NoUp.Visible = True

            End If
            btn_Next.Visible = True                 '(ボタンコントロールVisible=True)
            btn_Next.Enabled = True                 '次へボタン押し時、次へボタン使用可能にする(ボタンコントロールEnabled=True)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ' ----------------------------------------------------------------------------
    '     半カナ変換
    '   Return         : 半角カナ 
    '   Parameter      : IN_Kana 変換する文字列 
    '   Remarks        : 作成日 2010/06/03
    ' ----------------------------------------------------------------------------
    Private Function halfkana(ByVal IN_Kana As String) As String
        Dim wkcyg As String

        ' Converting to katakana first gives Narrow full-width katakana to shorten, so "あア"
        ' becomes "アア" and then "ｱｱ".
        wkcyg = StrConv(IN_Kana, VbStrConv.Katakana)
        '全てひらがなをカタカナに変換
        wkcyg = StrConv(wkcyg, VbStrConv.Narrow)
        '半角変換
        halfkana = wkcyg

    End Function

    ''' <summary>
    ''' Looks a registration number up in T＿図書 on the shared oConn, which Torikomi_Check has already
    ''' opened. Returns 1 when any row matches, 0 when none does, and 2 after showing an error.
    ''' </summary>
    Private Function ZousyoJyuufuku(ByVal IN_登録番号 As String) As Integer

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT 登録番号 "
        gTeisho = gTeisho & "FROM T＿図書 "
        gTeisho = gTeisho & "WHERE 登録番号=@No"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            ' Clearing first leaves only this query's @No parameter on the shared command.
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@No", IN_登録番号)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                ' Exit Function still runs the Finally block, so the reader is closed before the
                ' next row's query.
                ZousyoJyuufuku = 1
                Exit Function
            Else
                ZousyoJyuufuku = 0
                Exit Function
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            oConn.Close()
            ' The string "2" is converted to the Integer 2. oConn is closed here, which is why
            ' Torikomi_Check stops as soon as it sees this value.
            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns, as text, the ID of the T＿図書 row with the given registration number, "0" when there
    ''' is none, or "2" after showing an error. It needs oConn to be open already and leaves it open
    ''' on error.
    ''' </summary>
    Private Function TosyoID(ByVal IN_登録番号 As String) As String

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT ID "
        gTeisho = gTeisho & "FROM T＿図書 "
        gTeisho = gTeisho & "WHERE 登録番号=@No"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@No", IN_登録番号)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                oDataReader.Read()  'データリーダーに読込
                ' Read is needed before a field can be accessed. HasRows does not move to the
                ' first row.
                Return oDataReader("ID")
            Else
                Return "0"
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the ID of the first T＿図書詳細 row whose ISBN equals the given text exactly, "0" when
    ''' there is none, or "2" after an error that also closes oConn. The ISBN is compared as given,
    ''' without hyphen handling.
    ''' </summary>
    Private Function ZousyoISBNJyuufuku(ByVal IN_ISBN As String) As String

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT ID "
        gTeisho = gTeisho & "FROM T＿図書詳細 "
        gTeisho = gTeisho & "WHERE ISBN=@ISBN"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@ISBN", IN_ISBN)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                oDataReader.Read()
                Return oDataReader("ID")
            Else
                Return "0"
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)

            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            oConn.Close()
            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns an ISBN into the hyphenated 13-digit form before running the same T＿図書詳細 lookup, and
    ''' returns the ID, "0" or "2".
    ''' </summary>
    Private Function ZousyoISBNID(ByVal IN_ISBN As String) As String

        Dim wk_ISBN As String = IN_ISBN
        wk_ISBN = wk_ISBN.Replace("-", "")
        ' A 10-digit ISBN loses its old check digit and gains the 978 prefix and a new check digit
        ' from checkDe. "4123456789" becomes "9784123456784", which is formatted as
        ' "978-4-123456-78-4".
        If Len(wk_ISBN) = 10 Then
            ' Cutting the last character before removing hyphens drops the check digit even when a
            ' hyphen comes before it. A final X is removed this way before CDbl is reached.
            IN_ISBN = Microsoft.VisualBasic.Left(IN_ISBN, Len(IN_ISBN) - 1)
            IN_ISBN = IN_ISBN.Replace("-", "")
            wk_ISBN = Microsoft.VisualBasic.Left(wk_ISBN, Len(wk_ISBN) - 1)
            wk_ISBN = "978" & IN_ISBN & checkDe("978" & wk_ISBN)
            wk_ISBN = Format(CDbl(wk_ISBN), "###-#-######-##-#")
        ElseIf Len(wk_ISBN) = 9 Then
            ' Nine digits are treated as an ISBN-10 without its check digit and get the same 978
            ' prefix and new check digit.
            IN_ISBN = IN_ISBN.Replace("-", "")
            wk_ISBN = "978" & IN_ISBN & checkDe("978" & wk_ISBN)
            wk_ISBN = Format(CDbl(wk_ISBN), "###-#-######-##-#")
        ElseIf Len(wk_ISBN) = 12 Then
            ' 12 and 13 digits are only reformatted; no check digit is added or verified. These
            ' conversions run before the Try, so a letter in such a value makes CDbl throw to the
            ' caller.
            wk_ISBN = Format(CDbl(wk_ISBN), "###-#-######-##-#")
        ElseIf Len(wk_ISBN) = 13 Then
            wk_ISBN = Format(CDbl(wk_ISBN), "###-#-######-##-#")
        End If
        IN_ISBN = wk_ISBN

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT ID "
        gTeisho = gTeisho & "FROM T＿図書詳細 "
        gTeisho = gTeisho & "WHERE ISBN=@ISBN"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@ISBN", IN_ISBN)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                oDataReader.Read()
                Return oDataReader("ID")
            Else
                Return "0"
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)

            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            oConn.Close()
            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns the ID of the first T＿図書詳細 row whose 書名 equals the given title exactly, "0" when
    ''' there is none, or "2" after an error that also closes oConn.
    ''' </summary>
    Private Function ZousyoSyomeiJyuufuku(ByVal IN_Syomei As String) As String

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT ID "
        gTeisho = gTeisho & "FROM T＿図書詳細 "
        gTeisho = gTeisho & "WHERE 書名=@Syomei"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@Syomei", IN_Syomei)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                oDataReader.Read()
                Return oDataReader("ID")
            Else
                Return "0"
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)

            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            oConn.Close()
            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the same title lookup as ZousyoSyomeiJyuufuku and returns the same values.
    ''' </summary>
    Private Function ZousyoSyomeiID(ByVal IN_Syomei As String) As String

        'SQL文の設定
        Dim gTeisho As String
        gTeisho = "SELECT ID "
        gTeisho = gTeisho & "FROM T＿図書詳細 "
        gTeisho = gTeisho & "WHERE 書名=@Syomei"

        Try
            '実行するSQL文の設定
            oCommand.CommandText = gTeisho
            oCommand.Parameters.Clear()
            oCommand.Parameters.AddWithValue("@Syomei", IN_Syomei)

            'データリーダーオブジェクトにデータをセット
            oDataReader = oCommand.ExecuteReader()

            '検索結果が０件だったら処理を抜ける
            If oDataReader.HasRows = True Then
                oDataReader.Read()
                Return oDataReader("ID")
            Else
                Return "0"
            End If

        Catch ex As Exception
            '検索エラー時処理
            MessageBox.Show(ex.ToString)

            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If

            oConn.Close()
            Return "2"
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
    End Function


    ' ----------------------------------------------------------------------------
    '     取込みﾃｷｽﾄを図書テーブルに追加
    ' ----------------------------------------------------------------------------
    Private Sub Insrt_Zousyo()
        ' For each row, builds column and value lists for an INSERT and SET lists for an UPDATE,
        ' for both Ｔ＿図書 (the zTITLZS_ strings) and Ｔ＿図書詳細 (the zTBLZS_ strings), passing every
        ' file value as a parameter through AddParam. It then runs the statements that the row's
        ' work columns select. Each statement runs on its own, so a failure in one row is shown
        ' and the loop moves on.
        Dim ii As Integer
        Dim zTITLZS_insertClient As String = ""     'Ｔ＿図書 INSERT文
        Dim zTBLZS_insertClient As String = ""      'Ｔ＿図書詳細 INSERT文
        Dim zTITLZS_insertTitle As String = ""      'Ｔ＿図書 項目名
        Dim zTITLZS_insertValue As String = ""      'Ｔ＿図書 値
        Dim zTBLZS_insertTitle As String = ""       'Ｔ＿図書詳細 項目名
        Dim zTBLZS_insertValue As String = ""       'Ｔ＿図書詳細 値
        Dim zTITLZSSB_insertValue As String = ""    'Ｔ＿図書 更新値
        Dim zTBLZSSB_insertValue As String = ""     'Ｔ＿図書詳細 更新値
        Dim zTITLZSSB_insertTitle As String = ""    'Ｔ＿図書 UPDATE文
        Dim zTBLZSSB_insertTitle As String = ""     'Ｔ＿図書詳細 UPDATE文
        Dim aCon As New SqlClient.SqlConnection     'コネクションオブジェクト
        Dim aCom As New SqlClient.SqlCommand        'コマンドオブジェクト
        Dim wTourokuNo As String = ""

        Dim wISBN As String
        Dim titleID As String           '書名
        ' This local hides the MaxID field of the same name.
        Dim MaxID As Integer

        ' r4Str builds 請求番号 from the 媒体種別 code, 分類記号, 図書記号 and 巻冊記号, joined by spaces. It is
        ' emptied after every row.
        Dim r4Str As String = ""        '請求番号設定用
        Dim p As String = ""            'パラメータ名

        ' M_ID opens and closes oConn itself and returns one more than the largest Ｔ＿図書詳細 ID: 1
        ' for an empty table, 0 if the query fails. New rows count up their IDs from here.
        MaxID = M_ID()      '図書テーブルのID番号最大値を取得
        Try
            ' The writes run on a separate connection, aCon, so WK_ID can open and close oConn
            ' during the loop without touching it.
            aCon.ConnectionString = Connection
            aCom.Connection = aCon
            aCon.Open()


            Me.Cursor = Cursors.WaitCursor
            'データ数分取込みテキストを書き込み
            For ii = 0 To tblDaityou.Rows.Count - 1
                '値の設定
                zTITLZS_insertClient = ""
                zTBLZS_insertClient = ""
                zTITLZS_insertTitle = ""
                zTITLZS_insertValue = ""
                zTBLZS_insertTitle = ""
                zTBLZS_insertValue = ""
                zTITLZSSB_insertValue = ""
                zTBLZSSB_insertValue = ""
                zTITLZSSB_insertTitle = ""
                zTBLZSSB_insertTitle = ""
                wTourokuNo = ""
                ' Parameters are cleared for each row, so AddParam numbers them @p0, @p1 and so on
                ' afresh for each row's statements.
                aCom.Parameters.Clear()
                Try
                    '以下キーワードの取込み
                    '書誌のための更新処理（一部の情報は書誌に追加）
                    If col_ISBN >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_ISBN) <> "" Then
                            Dim DRY_t As String = CStr(tblDaityou.Rows(ii).Item(col_ISBN))

                            Dim DRY_ISBN As String = CStr(tblDaityou.Rows(ii).Item(col_ISBN))

                            DRY_t = DRY_t.Replace("-", "")      'ハイフンは半角カウントしない

                            ' A 10-digit ISBN is turned into 13 digits exactly as in ZousyoISBNID,
                            ' so "4123456789" ends up stored as "9784123456784".
                            If Len(DRY_t) = 10 Then
                                DRY_ISBN = Microsoft.VisualBasic.Left(DRY_ISBN, Len(DRY_ISBN) - 1)
                                DRY_ISBN = DRY_ISBN.Replace("-", "")
                                DRY_t = Microsoft.VisualBasic.Left(DRY_t, Len(DRY_t) - 1)
                                DRY_t = "978" & DRY_ISBN & checkDe("978" & DRY_t)
                                DRY_t = Format(CDbl(DRY_t), "###-#-######-##-#")
                            ElseIf Len(DRY_t) = 9 Then
                                DRY_ISBN = DRY_ISBN.Replace("-", "")
                                DRY_t = "978" & DRY_ISBN & checkDe("978" & DRY_t)
                                DRY_t = Format(CDbl(DRY_t), "###-#-######-##-#")
                            ElseIf Len(DRY_t) = 12 Then
                                DRY_t = Format(CDbl(DRY_t), "###-#-######-##-#")
                            ElseIf Len(DRY_t) = 13 Then
                                DRY_t = Format(CDbl(DRY_t), "###-#-######-##-#")
                            End If

                            ' The hyphens that Format inserted are removed again, so every ISBN is
                            ' stored without hyphens, whatever its length.
                            DRY_t = DRY_t.Replace("-", "")      '標準形に変換後、ハイフンを消す

                            p = AddParam(aCom, DRY_t)
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "ISBN,"
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "ISBN=" & p & ","
                            wISBN = "'" & DRY_t & "'"
                        End If
                    End If
                    ' 登録番号 is inserted as a parameter but never added to a SET list. On the update
                    ' path it is the WHERE key instead.
                    If col_登録番号 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_登録番号) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "登録番号,"
                            ' wTourokuNo keeps the raw number for WK_ID and for the WHERE clause
                            ' of the update path.
                            zTITLZS_insertValue = zTITLZS_insertValue & AddParam(aCom, tblDaityou.Rows(ii).Item(col_登録番号)) & ","
                            wTourokuNo = tblDaityou.Rows(ii).Item(col_登録番号)
                        End If
                    End If
                    If col_受入日 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_受入日) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "受入日,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_受入日))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "受入日=" & p & ","
                        Else
                            ' An empty 受入日, or one left empty after the check, is stored as NULL
                            ' rather than ''.
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "受入日,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "受入日=Null,"
                        End If
                    End If
                    If col_書名 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_書名) <> "" Then
                            ' 書名 and the other descriptive fields go into the Ｔ＿図書詳細 lists. 登録番号,
                            ' dates, codes, prices and flags go into the Ｔ＿図書 lists.
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "書名,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_書名))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "書名=" & p & ","
                            titleID = tblDaityou.Rows(ii).Item(col_書名)
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "書名,"
                            ' Empty text fields are written as the literal '' rather than a
                            ' parameter, in the insert and in the SET list alike, so an update
                            ' clears them.
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "書名='',"
                            titleID = tblDaityou.Rows(ii).Item(col_書名)
                        End If
                    End If
                    If col_書名かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_書名かな) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "書名かな,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_書名かな))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "書名かな=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "書名かな,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "書名かな='',"
                        End If
                    End If
                    If col_副書名 >= 0 Then      '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_副書名) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "副書名,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_副書名))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "副書名=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "副書名,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "副書名='',"
                        End If
                    End If
                    If col_副書名かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_副書名かな) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "副書名かな,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_副書名かな))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "副書名かな=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "副書名かな,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "副書名かな='',"
                        End If
                    End If
                    If col_叢書名等 >= 0 Then      '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_叢書名等) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "叢書名等,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_叢書名等))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "叢書名等=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "叢書名等,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "叢書名等='',"
                        End If
                    End If
                    If col_叢書名等かな >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_叢書名等かな) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "叢書名等かな,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_叢書名等かな))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "叢書名等かな=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "叢書名等かな,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "叢書名等かな='',"
                        End If
                    End If
                    If col_著者名 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_著者名) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "著者名,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_著者名))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "著者名= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "著者名,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "著者名='',"
                        End If
                    End If
                    If col_著者名かな >= 0 Then   '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_著者名かな) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "著者名かな,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_著者名かな))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "著者名かな=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "著者名かな,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "著者名かな='',"
                        End If
                    End If
                    If col_媒体種別 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_媒体種別) <> "" Then
                            Dim stMetal As String()
                            ' 媒体種別 must have the form code:name. The part before the colon goes to
                            ' 媒体種別CD and the part after it to 媒体種別. A value without a colon makes
                            ' stMetal(1) fail, and the row is skipped with an error message.
                            stMetal = Split(tblDaityou.Rows(ii).Item(col_媒体種別), ":")
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "媒体種別CD,"
                            p = AddParam(aCom, stMetal(0))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "媒体種別CD=" & p & ","
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "媒体種別,"
                            p = AddParam(aCom, stMetal(1))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "媒体種別= " & p & ","

                            ' Both branches assign the code, and r4Str is empty at the start of
                            ' each row, so 請求番号 starts with the 媒体種別 code whenever this column has
                            ' a value.
                            If r4Str <> "" Then
                                r4Str = stMetal(0)
                            Else
                                r4Str = stMetal(0)
                            End If
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "媒体種別CD,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "媒体種別CD='',"
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "媒体種別,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "媒体種別='',"
                        End If
                    End If
                    If col_分類記号 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        ' A value made only of spaces counts as empty here, so 分類記号 is written as
                        ' '' and 分類 as NULL.
                        If Len(Trim(tblDaityou.Rows(ii).Item(col_分類記号))) > 0 Then
                            If tblDaityou.Rows(ii).Item(col_分類記号) <> "" Then
                                zTITLZS_insertTitle = zTITLZS_insertTitle & "分類記号,"
                                p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_分類記号))
                                zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                                zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類記号=" & p & ","

                                zTITLZS_insertTitle = zTITLZS_insertTitle & "分類,"
                                ' 分類 gets the first character of 分類記号, so "913" gives "9".
                                p = AddParam(aCom, CStr(tblDaityou.Rows(ii).Item(col_分類記号)).Substring(0, 1))
                                zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                                zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類=" & p & ","

                                If r4Str <> "" Then
                                    r4Str = r4Str & " " & tblDaityou.Rows(ii).Item(col_分類記号)
                                Else
                                    r4Str = tblDaityou.Rows(ii).Item(col_分類記号)
                                End If
                            Else
                                zTITLZS_insertTitle = zTITLZS_insertTitle & "分類記号,"
                                zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                                zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類記号='',"
                                zTITLZS_insertTitle = zTITLZS_insertTitle & "分類,"
                                zTITLZS_insertValue = zTITLZS_insertValue & "Null,"
                                zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類=Null,"
                            End If
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "分類記号,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類記号='',"
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "分類,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "Null,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "分類=Null,"
                        End If
                    End If
                    If col_図書記号 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_図書記号) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "図書記号,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_図書記号))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "図書記号=" & p & ","

                            If r4Str <> "" Then
                                r4Str = r4Str & " " & tblDaityou.Rows(ii).Item(col_図書記号)
                            Else
                                r4Str = tblDaityou.Rows(ii).Item(col_図書記号)
                            End If
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "図書記号,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "図書記号='',"
                        End If
                    End If
                    If col_巻冊記号 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_巻冊記号) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "巻冊記号,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_巻冊記号))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "巻冊記号= " & p & ","

                            If r4Str <> "" Then
                                r4Str = r4Str & " " & tblDaityou.Rows(ii).Item(col_巻冊記号)
                            Else
                                r4Str = tblDaityou.Rows(ii).Item(col_巻冊記号)
                            End If
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "巻冊記号,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "巻冊記号='',"
                        End If
                    End If                                      '請求番号を記号列で設定
                    ' For 媒体種別 "B:本", 分類記号 "913", 図書記号 "ア" and 巻冊記号 "1", r4Str is "B 913 ア 1" by
                    ' this point.
                    If r4Str <> "" Then
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "請求番号,"
                        p = AddParam(aCom, r4Str)
                        zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                        zTITLZSSB_insertValue = zTITLZSSB_insertValue & "請求番号= " & p & ","
                    Else
                        ' With none of the four parts, 請求番号 is inserted as '', but no SET entry is
                        ' made, so an update keeps the existing 請求番号.
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "請求番号,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "'',"


                    End If
                    If col_出版社 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_出版社) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "出版社,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_出版社))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "出版社= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "出版社,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "出版社='',"
                        End If
                    End If
                    If col_版年 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_版年) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "版年,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_版年))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "版年=" & p & ","
                        Else
                            ' 版年, like 本体価格, 受入日 and the date fields, falls back to NULL rather
                            ' than '' when empty.
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "版年,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "NULL,"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "版年=NULL,"
                        End If
                    End If
                    If col_頁数 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_頁数) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "頁数,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_頁数))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "頁数= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "頁数,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "頁数='',"
                        End If
                    End If
                    If col_判型 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_判型) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "判型,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_判型))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "判型= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "判型,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "判型='',"
                        End If
                    End If
                    If col_本体価格 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_本体価格) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "本体価格,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_本体価格))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "本体価格=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "本体価格,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "NULL,"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "本体価格=NULL,"
                        End If
                    End If
                    If col_TRCMARCNO >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_TRCMARCNO) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "TRCMARCNO,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_TRCMARCNO))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "TRCMARCNO=" & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "TRCMARCNO,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "TRCMARCNO='',"
                        End If
                    End If
                    If col_内容紹介 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_内容紹介) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "内容紹介,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_内容紹介))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "内容紹介= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "内容紹介,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "内容紹介='',"
                        End If
                    End If
                    If col_件名 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_件名) <> "" Then
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "件名,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_件名))
                            zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "件名= " & p & ","
                        Else
                            zTBLZS_insertTitle = zTBLZS_insertTitle & "件名,"
                            zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                            zTBLZSSB_insertValue = zTBLZSSB_insertValue & "件名='',"
                        End If
                    End If
                    If col_財源 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_財源) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "財源,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_財源))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "財源= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "財源,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "財源='',"
                        End If
                    End If
                    If col_受入先 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_受入先) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "受入先,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_受入先))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "受入先= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "受入先,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "受入先='',"
                        End If
                    End If
                    If col_価格 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_価格) <> "" Then

                            ' A given 受入価格 is passed as text, decimals included, because
                            ' Torikomi_Check did not rewrite it.
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "価格,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_価格))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "価格=" & p & ","


                        Else
                            '受入価格が無い場合に、本体価格*(消費税率)で割り出し
                            If Len(S_Zei) > 0 Then
                                ' The price is calculated only when the file has a 受入価格 column and
                                ' this row leaves it empty; without a 受入価格 column 価格 is not
                                ' written at all. For 本体価格 1980 and S_Zei "8" the result is
                                ' Int(1980 × 1.08) = Int(2138.4) = 2138.
                                If col_本体価格 >= 0 AndAlso tblDaityou.Rows(ii).Item(col_本体価格) <> "" Then
                                    ' ZTmp is a computed Integer, so it goes into the SQL text
                                    ' directly rather than as a parameter.
                                    Dim ZTmp As Integer = Int(tblDaityou.Rows(ii).Item(col_本体価格) * (1 + (CInt(S_Zei) / 100)))
                                    zTITLZS_insertTitle = zTITLZS_insertTitle & "価格,"
                                    zTITLZS_insertValue = zTITLZS_insertValue & ZTmp & ","
                                    zTITLZSSB_insertValue = zTITLZSSB_insertValue & "価格=" & ZTmp & ","
                                Else
                                    zTITLZS_insertTitle = zTITLZS_insertTitle & "価格,"
                                    zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                                    zTITLZSSB_insertValue = zTITLZSSB_insertValue & "価格=NULL,"
                                End If
                            Else
                                zTITLZS_insertTitle = zTITLZS_insertTitle & "価格,"
                                zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                                zTITLZSSB_insertValue = zTITLZSSB_insertValue & "価格=NULL,"
                            End If
                        End If
                    End If
                    If col_保管場所 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_保管場所) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "保管場所,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_保管場所))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "保管場所= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "保管場所,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "保管場所='',"
                        End If
                    End If
                    If col_別置記号 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_別置記号) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "別置記号,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_別置記号))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "別置記号= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "別置記号,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "別置記号='',"
                        End If
                    End If
                    If col_備考 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_備考) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "備考,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_備考))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "備考= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "備考,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "備考='',"
                        End If
                    End If
                    If col_付記事項 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_付記事項) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "付記事項,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_付記事項))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "付記事項= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "付記事項,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "付記事項='',"
                        End If
                    End If
                    If col_注記 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_注記) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "注記,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_注記))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "注記= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "注記,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "注記='',"
                        End If
                    End If
                    If col_除籍フラグ >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_除籍フラグ) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍フラグ,"
                            ' The text True or False is passed as a parameter. Torikomi_Check has
                            ' already limited it to True, False, TRUE or FALSE.
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_除籍フラグ))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍フラグ=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍フラグ,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍フラグ=0,"
                        End If
                    Else
                        ' With no 除籍本 column, an insert stores 0 and an update leaves the flag as
                        ' it is. 不明本, 持ち出し禁止 and both printed flags work the same way.
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍フラグ,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    End If
                    If col_除籍年月日 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_除籍年月日) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍年月日,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_除籍年月日))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍年月日=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍年月日,"
                            ' A 除籍年月日 that Torikomi_Check blanked for not being a date arrives
                            ' here empty and is stored as NULL.
                            zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍年月日=Null,"
                        End If
                    End If
                    If col_除籍番号 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_除籍番号) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍番号,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_除籍番号))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍番号=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍番号,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍番号=NULL,"
                        End If
                    End If
                    If col_除籍理由 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_除籍理由) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍理由,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_除籍理由))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍理由= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "除籍理由,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "除籍理由='',"
                        End If
                    End If
                    If col_不明図書フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_不明図書フラグ) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明図書フラグ,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_不明図書フラグ))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明図書フラグ=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明図書フラグ,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明図書フラグ=0,"
                        End If
                    Else
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "不明図書フラグ,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    End If
                    If col_不明日 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_不明日) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明日,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_不明日))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明日=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明日,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "NULL,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明日=Null,"
                        End If
                    End If
                    If col_不明理由 >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_不明理由) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明理由,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_不明理由))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明理由= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明理由,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明理由='',"
                        End If
                    End If
                    If col_不明図書回数 >= 0 Then   '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_不明図書回数) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明図書回数,"
                            ' 未点検回数 is not checked earlier. Its text is passed as given, and an
                            ' empty value becomes 0.
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_不明図書回数))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明図書回数=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "不明図書回数,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "不明図書回数=0,"
                        End If
                    End If
                    If col_帯出禁止フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_帯出禁止フラグ) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "帯出禁止フラグ,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_帯出禁止フラグ))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "帯出禁止フラグ=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "帯出禁止フラグ,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "帯出禁止フラグ=0,"
                        End If
                    Else
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "帯出禁止フラグ,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    End If
                    If col_バーコード印刷済フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_バーコード印刷済フラグ) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "バーコード印刷済フラグ,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_バーコード印刷済フラグ))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "バーコード印刷済フラグ=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "バーコード印刷済フラグ,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "バーコード印刷済フラグ=0,"
                        End If
                    Else
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "バーコード印刷済フラグ,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    End If
                    If col_背ラベル印刷済フラグ >= 0 Then     '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_背ラベル印刷済フラグ) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "背ラベル印刷済フラグ,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_背ラベル印刷済フラグ))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "背ラベル印刷済フラグ=" & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "背ラベル印刷済フラグ,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "背ラベル印刷済フラグ=0,"
                        End If
                    Else
                        zTITLZS_insertTitle = zTITLZS_insertTitle & "背ラベル印刷済フラグ,"
                        zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    End If
                    If col_任意項目 >= 0 Then       '列が１つも無かったら列インデックス0までのループを抜ける
                        If tblDaityou.Rows(ii).Item(col_任意項目) <> "" Then
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "任意項目,"
                            p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_任意項目))
                            zTITLZS_insertValue = zTITLZS_insertValue & p & ","
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "任意項目= " & p & ","
                        Else
                            zTITLZS_insertTitle = zTITLZS_insertTitle & "任意項目,"
                            zTITLZS_insertValue = zTITLZS_insertValue & "'',"
                            zTITLZSSB_insertValue = zTITLZSSB_insertValue & "任意項目='',"
                        End If
                    End If
                    ' 学習件名 and 利用対象 are written from the column they are mapped to. Unmapped, ''
                    ' is stored, and an update then overwrites the existing value with ''.
                    If col_学習件名 >= 0 Then
                        zTBLZS_insertTitle = zTBLZS_insertTitle & "学習件名,"
                        p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_学習件名))
                        zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                        zTBLZSSB_insertValue = zTBLZSSB_insertValue & "学習件名= " & p & ","
                    Else
                        zTBLZS_insertTitle = zTBLZS_insertTitle & "学習件名,"
                        zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                        zTBLZSSB_insertValue = zTBLZSSB_insertValue & "学習件名='',"
                    End If
                    If col_利用対象 >= 0 Then
                        zTBLZS_insertTitle = zTBLZS_insertTitle & "利用対象,"
                        p = AddParam(aCom, tblDaityou.Rows(ii).Item(col_利用対象))
                        zTBLZS_insertValue = zTBLZS_insertValue & p & ","
                        zTBLZSSB_insertValue = zTBLZSSB_insertValue & "利用対象= " & p & ","
                    Else
                        zTBLZS_insertTitle = zTBLZS_insertTitle & "利用対象,"
                        zTBLZS_insertValue = zTBLZS_insertValue & "'',"
                        zTBLZSSB_insertValue = zTBLZSSB_insertValue & "利用対象='',"
                    End If
                    ' 点検フラグ is set to 0 on insert only. 選択 is reset to 0 on both insert and
                    ' update, so the Ｔ＿図書 SET list is never empty.
                    zTITLZS_insertTitle = zTITLZS_insertTitle & "点検フラグ,"
                    zTITLZS_insertValue = zTITLZS_insertValue & "0,"

                    zTITLZS_insertTitle = zTITLZS_insertTitle & "選択,"
                    zTITLZS_insertValue = zTITLZS_insertValue & "0,"
                    zTITLZSSB_insertValue = zTITLZSSB_insertValue & "選択=0,"

                    '末尾のカンマを除去する
                    zTITLZS_insertTitle = Microsoft.VisualBasic.Left(zTITLZS_insertTitle, Len(zTITLZS_insertTitle) - 1)
                    zTITLZS_insertValue = Microsoft.VisualBasic.Left(zTITLZS_insertValue, Len(zTITLZS_insertValue) - 1)
                    If Len(zTITLZSSB_insertValue) > 0 Then zTITLZSSB_insertValue = Microsoft.VisualBasic.Left(zTITLZSSB_insertValue, Len(zTITLZSSB_insertValue) - 1)
                    ' The Ｔ＿図書詳細 lists always hold at least 書名, 学習件名 and 利用対象, so they are never
                    ' empty when the statements below use them.
                    If Len(zTBLZS_insertTitle) > 0 Then zTBLZS_insertTitle = Microsoft.VisualBasic.Left(zTBLZS_insertTitle, Len(zTBLZS_insertTitle) - 1)

                    If zTBLZS_insertValue = "" Then
                        zTBLZS_insertValue = ""
                    Else
                        zTBLZS_insertValue = Microsoft.VisualBasic.Left(zTBLZS_insertValue, Len(zTBLZS_insertValue) - 1)
                    End If

                    If zTBLZSSB_insertValue = "" Then
                        zTBLZSSB_insertValue = ""
                    Else
                        zTBLZSSB_insertValue = Microsoft.VisualBasic.Left(zTBLZSSB_insertValue, Len(zTBLZSSB_insertValue) - 1)
                    End If
                    zTITLZS_insertClient = ""
                    zTBLZS_insertClient = ""
                    zTITLZSSB_insertTitle = ""
                    zTBLZSSB_insertTitle = ""

                    ' Every value Torikomi_Check writes to ISBN重複 (Count - 1) is "0", so checked
                    ' rows take the ElseIf branch below. This branch would use 図書詳細書誌番号 and 図書書誌番号
                    ' as the IDs to update.
                    If tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) <> "0" Then     '蔵書書誌管理番号「0」以外は書誌中
                        If rb_Up.Checked = True Then        '通常の更新作業を行う

                            zTBLZSSB_insertTitle = "UPDATE Ｔ＿図書詳細 SET "
                            zTBLZSSB_insertTitle = zTBLZSSB_insertTitle & zTBLZSSB_insertValue & " "
                            zTBLZSSB_insertTitle = zTBLZSSB_insertTitle & "Where ID=" & AddParam(aCom, tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 3))

                            aCom.CommandText = zTBLZSSB_insertTitle
                            '接続先DBのコマンドの設定 
                            aCom.ExecuteNonQuery()

                        End If

                        If tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "1" Then        '登録番号重複がある場合（１）
                            If rb_Up.Checked = True Then        '通常の更新作業を行う
                                If zTITLZSSB_insertValue <> "" Then
                                    zTITLZSSB_insertTitle = "UPDATE Ｔ＿図書 SET "
                                    zTITLZSSB_insertTitle = zTITLZSSB_insertTitle & zTITLZSSB_insertValue & " "
                                    zTITLZSSB_insertTitle = zTITLZSSB_insertTitle & "Where ID=" & AddParam(aCom, tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 4))

                                    aCom.CommandText = zTITLZSSB_insertTitle
                                    '接続先DBのコマンドの設定 
                                    aCom.ExecuteNonQuery()

                                End If
                            End If

                        ElseIf tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "0" Then    '登録番号重複なし（０）
                            zTITLZS_insertClient = "INSERT INTO Ｔ＿図書 ("
                            zTITLZS_insertClient = zTITLZS_insertClient & zTITLZS_insertTitle & ",ID) VALUES("
                            zTITLZS_insertClient = zTITLZS_insertClient & zTITLZS_insertValue & "," & AddParam(aCom, tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1)) & ")"
                            '図書テーブルに追加

                            aCom.CommandText = zTITLZS_insertClient
                            '接続先DBのコマンドの設定 

                            aCom.ExecuteNonQuery()

                        End If
                    ElseIf tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 1) = "0" Then
                        ' 登録番号重複 (Count - 2) picks the path. "1" means the registration number
                        ' exists, and the row updates it when rb_Up is checked; "0" inserts new
                        ' rows into both tables.
                        If tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "1" Then        '登録番号重複がある場合（１）
                            Dim IntTosyoID As Integer = 0

                            ' WK_ID returns the existing Ｔ＿図書 ID, or 0 when none is found or the
                            ' lookup fails. It opens and closes oConn, which is separate from
                            ' aCon.
                            IntTosyoID = WK_ID(wTourokuNo)

                            ' When rb_NoUp is checked, or neither option is checked, the existing
                            ' records are left unchanged.
                            If rb_NoUp.Checked = True Then      '更新しない

                            End If


                            If rb_Up.Checked = True Then        '通常の更新作業を行う
                                zTITLZSSB_insertTitle = "UPDATE Ｔ＿図書 SET "
                                If zTITLZSSB_insertValue = "" Then
                                    ' ID is also set to its own value, so the SET list has at
                                    ' least one entry even when the file supplies no other field.
                                    zTITLZSSB_insertTitle = zTITLZSSB_insertTitle & "ID=" & IntTosyoID & " "
                                Else
                                    zTITLZSSB_insertTitle = zTITLZSSB_insertTitle & zTITLZSSB_insertValue & ",ID=" & IntTosyoID & " "
                                End If
                                ' The Ｔ＿図書 row is found by registration number and the Ｔ＿図書詳細 row
                                ' by the ID that WK_ID returned, so both tables must share that
                                ' ID.
                                zTITLZSSB_insertTitle = zTITLZSSB_insertTitle & "Where 登録番号=" & AddParam(aCom, wTourokuNo)

                                aCom.CommandText = zTITLZSSB_insertTitle
                                '接続先DBのコマンドの設定 
                                aCom.ExecuteNonQuery()

                                zTBLZSSB_insertTitle = "UPDATE Ｔ＿図書詳細 SET "
                                If zTBLZSSB_insertValue = "" Then
                                    zTBLZSSB_insertTitle = zTBLZSSB_insertTitle & "ID=" & IntTosyoID & " "
                                Else
                                    zTBLZSSB_insertTitle = zTBLZSSB_insertTitle & zTBLZSSB_insertValue & ",ID=" & IntTosyoID & " "
                                End If
                                zTBLZSSB_insertTitle = zTBLZSSB_insertTitle & "Where ID=" & IntTosyoID

                                aCom.CommandText = zTBLZSSB_insertTitle
                                '接続先DBのコマンドの設定 
                                aCom.ExecuteNonQuery()
                            End If
                        ElseIf tblDaityou.Rows(ii).Item(tblDaityou.Columns.Count - 2) = "0" Then
                            zTITLZS_insertClient = "INSERT INTO Ｔ＿図書 ("
                            zTITLZS_insertClient = zTITLZS_insertClient & zTITLZS_insertTitle & ",ID) VALUES("
                            ' Both new rows get the same MaxID, which links the Ｔ＿図書 row to its
                            ' Ｔ＿図書詳細 row.
                            zTITLZS_insertClient = zTITLZS_insertClient & zTITLZS_insertValue & "," & MaxID & ")"
                            '図書テーブルに追加

                            aCom.CommandText = zTITLZS_insertClient
                            '接続先DBのコマンドの設定 
                            aCom.ExecuteNonQuery()

                            ' This INSERT runs after the Ｔ＿図書 one, with no transaction around the
                            ' two. If it fails, the Ｔ＿図書 row stays and the Catch below shows the
                            ' error.
                            zTBLZS_insertClient = "INSERT INTO Ｔ＿図書詳細 ("
                            zTBLZS_insertClient = zTBLZS_insertClient & zTBLZS_insertTitle & ",ID) VALUES("
                            zTBLZS_insertClient = zTBLZS_insertClient & zTBLZS_insertValue & "," & MaxID & ")"
                            '図書詳細テーブルに追加

                            aCom.CommandText = zTBLZS_insertClient
                            '接続先DBのコマンドの設定 
                            aCom.ExecuteNonQuery()

                        End If
                        ' MaxID advances for every row in this branch, updates and unchanged rows
                        ' included, so the IDs given to new rows can have gaps.
                        MaxID = MaxID + 1
                    End If
                Catch ex As Exception
                    ' A failed row is reported and the loop goes on. MaxID still advances, and
                    ' r4Str is emptied for the next row.
                    MessageBox.Show(ex.ToString)
                    MaxID = MaxID + 1
                    r4Str = ""

                End Try
                r4Str = ""
            Next
        Catch ex As Exception
            ' An error outside the row loop, such as failing to open aCon, ends the import. Rows
            ' already written stay in the database.
            MessageBox.Show(ex.ToString)
            aCon.Close()
        End Try
        If aCon IsNot Nothing Then
            aCon.Close()
        End If
        Me.Cursor = Cursors.Default

    End Sub

    ' ----------------------------------------------------------------------------
    '     取込み値をコマンドのパラメータとして追加し、パラメータ名を返す
    ' ----------------------------------------------------------------------------
    Private Function AddParam(ByVal cmd As SqlClient.SqlCommand, ByVal value As Object) As String
        ' The name comes from the current parameter count, so it is unique as long as every
        ' parameter of the command goes through here. After a Clear the next name is @p0 again.
        Dim name As String = "@p" & cmd.Parameters.Count
        ' Undoes the apostrophe doubling done in doWork, so "it''s" in the table is stored as
        ' "it's". Convert.ToString turns DBNull into an empty string.
        cmd.Parameters.AddWithValue(name, Convert.ToString(value).Replace("''", "'"))
        Return name
    End Function

    '==========================================================================================
    '   Receive        : IN_ISBN ==> ISBN番号
    '   Return         : チェックデジット(１ケタのみ）
    '   Function       : ISBN番号を受け取りチェックデジットを計算し
    '                  : 一桁のチェックデジットを返す
    '   Date           : 2006.03.17
    '   Update         :
    '==========================================================================================
    Private Function checkDe(ByVal IN_ISBN As String) As String
        '-- 各項目の定義
        Dim cnt1 As Integer

        ' evnt_keta sums the digits at positions 1, 3, 5 and so on, and odd_keta sums those at
        ' positions 2, 4, 6 and so on, which are then tripled. This is the 1-and-3 weighting of
        ' the EAN-13 check digit that ISBN-13 uses.
        Dim evnt_keta As Integer = 0    '奇数桁の合計（乗算なし）
        Dim odd_keta As Integer = 0     '偶数桁の合計（乗算時は×3）
        Dim keta_tot As Integer
        Dim Str_KeyDe As String

        ' Every character must be a digit, because any other character makes CDbl throw.
        For cnt1 = 1 To Len(IN_ISBN)
            If cnt1 Mod 2 = 0 Then
                '-- 偶数桁の総合計を計算
                odd_keta = CInt(odd_keta + CDbl(IN_ISBN.Substring(cnt1 - 1, 1)))
            Else
                '-- 奇数桁の総合計を計算
                evnt_keta = CInt(evnt_keta + CDbl(IN_ISBN.Substring(cnt1 - 1, 1)))
            End If
        Next cnt1
        evnt_keta = evnt_keta * 1
        odd_keta = odd_keta * 3

        keta_tot = evnt_keta + odd_keta
        ' Subtracts the last decimal digit of the total from 10. For "978412345678", positions 1,
        ' 3, …, 11 sum to 33 and positions 2, 4, …, 12 to 31, so the total is 33 + 93 = 126, and
        ' its last digit 6 gives 4.
        keta_tot = CInt(10 - CDbl((CStr(keta_tot).Substring(Len(CStr(keta_tot)) - 1, 1))))
        '-- １の位が0の場合
        If keta_tot = 10 Then
            ' A total that ends in 0 gives 10 - 0 = 10, which is brought down to the single digit
            ' 0.
            keta_tot = 0
        End If
        ' The Integer result is returned as a one-character string.
        checkDe = keta_tot
    End Function

    ' ----------------------------------------------------------------------------
    '     半角チェック 
    '   Parameter      : Value 文字列 
    '   Remarks        : 作成日 2010/06/03
    ' ----------------------------------------------------------------------------
    Private Function IsHalf(ByVal Value As String) As Boolean
        ' Shift_JIS encodes half-width characters, half-width katakana included, in 1 byte and
        ' full-width characters in 2, so the byte count of each character tells the two widths
        ' apart.
        Dim EncodeBefore As Encoding = Encoding.GetEncoding("Shift_Jis")
        Dim i As Long

        ' An empty string leaves the return value at its default, False, so callers test for ""
        ' first when an empty value should pass.
        If Len(Value) = 0 Then

        Else
            For i = 1 To Len(Value)

                ' Returns False at the first 2-byte character, so "ｱ1" passes and "ア1" does not.
                If EncodeBefore.GetByteCount(Mid(Value, i, 1)) = 2 Then
                    IsHalf = False
                    Exit Function
                End If
            Next i
            IsHalf = True
        End If
    End Function

    ' ----------------------------------------------------------------------------
    '     全角チェック 
    '   Parameter      : Value 文字列 
    '   Remarks        : 作成日 2011/05/20
    ' ----------------------------------------------------------------------------
    Private Function IsFull(ByVal Value As String) As Boolean
        ' The reverse of IsHalf: returns False at the first 1-byte character, and also False for
        ' an empty string because nothing is assigned then.
        Dim EncodeBefore As Encoding = Encoding.GetEncoding("Shift_Jis")
        Dim i As Long

        If Len(Value) = 0 Then

        Else
            For i = 1 To Len(Value)

                If EncodeBefore.GetByteCount(Mid(Value, i, 1)) = 1 Then
                    IsFull = False
                    Exit Function
                End If
            Next i
            IsFull = True
        End If
    End Function

    ' ----------------------------------------------------------------------------
    '     Max(ID)を返す 
    '   Parameter      : なし 
    '   Remarks        : 作成日 2015/06/01
    ' ----------------------------------------------------------------------------
    Private Function M_ID() As Integer

        ' Takes the maximum over Ｔ＿図書詳細 only. The result also becomes the ID of each new Ｔ＿図書 row.
        Dim aStrDB As String = "SELECT Max(Ｔ＿図書詳細.ID) AS MaxID "
        aStrDB = aStrDB & "FROM Ｔ＿図書詳細 "

        Try
            oConn.ConnectionString = Connection
            '接続先DBの設定
            oCommand.Connection = oConn
            '接続先DBのコネクションの設定
            oCommand.CommandText = aStrDB
            '接続先DBのコマンドの設定
            oConn.Open()
            '接続先DBのオープン
            oDataReader = oCommand.ExecuteReader()
            'データリーダーオブジェクトにデータをセット
            If oDataReader.HasRows = False Then
                Return 1
            Else
                oDataReader.Read()    'データリーダーに読込

                ' MAX over an empty table returns one NULL value, which ToString gives as "", so
                ' an empty table also starts at 1.
                If oDataReader("MaxID").ToString <> "" Then
                    Return oDataReader("MaxID") + 1
                Else
                    Return 1
                End If

            End If

        Catch ex As Exception
            ' After an error no value is returned explicitly, so the function returns the Integer
            ' default 0.
            MsgBox(ex.Message)
            oConn.Close()
            'コネクションクローズ
        Finally
            ' A Return inside Try still runs this Finally, so the reader and oConn are closed on
            ' every path.
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
            'データリーダークローズ
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
            'コネクションクローズ
        End Try
    End Function

    ' ----------------------------------------------------------------------------
    '     登録番号から図書テーブルのIDを返す 
    '   Parameter      : 登録番号 
    '   Remarks        : 作成日 2015/06/01
    ' ----------------------------------------------------------------------------
    Private Function WK_ID(ByVal wTourokuNo As String) As Integer

        Dim aStrDB As String = "SELECT ID "
        aStrDB = aStrDB & "FROM Ｔ＿図書 "
        aStrDB = aStrDB & "Where 登録番号=@No"

        Try
            oConn.ConnectionString = Connection
            '接続先DBの設定
            oCommand.Connection = oConn
            '接続先DBのコネクションの設定
            oCommand.CommandText = aStrDB
            '接続先DBのコマンドの設定
            oCommand.Parameters.Clear()
            ' oCommand still holds the text and parameters of earlier queries, so they are
            ' replaced here before this query runs.
            oCommand.Parameters.AddWithValue("@No", wTourokuNo)
            oConn.Open()
            '接続先DBのオープン
            oDataReader = oCommand.ExecuteReader()
            'データリーダーオブジェクトにデータをセット
            If oDataReader.HasRows = False Then
                Return 0
            Else
                oDataReader.Read()    'データリーダーに読込
                If oDataReader("ID").ToString <> "" Then
                    Return oDataReader("ID")
                Else
                    Return 0
                End If
            End If

        Catch ex As Exception
            ' On error the message is shown and the default 0 is returned, the same value as not
            ' found.
            MsgBox(ex.Message)
            oConn.Close()
            'コネクションクローズ
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
            'データリーダークローズ
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
            'コネクションクローズ
        End Try
    End Function

    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       : データグリッドのカーソル表示は行単位
    '   Date           : 
    '   Update         : 
    '==========================================================================================
    Private Sub DG_Zousyo_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Zousyo.CurrentCellChanged
        ' Highlights the whole row of whichever cell becomes current.
        DG_Zousyo.Select(DG_Zousyo.CurrentCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Lets the user pick a database file when the default server could not be opened at load. It
    ''' builds an AttachDbFilename connection string for that file and starts the import only if
    ''' SerchPath can open it.
    ''' </summary>
    Private Sub but_Path_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles but_Path.Click
        Dim wPath As String

        '取込み先DBファイルを選択
        If dlgOpen.ShowDialog() = DialogResult.Cancel Then Exit Sub
        ' The dialog's filter is set only later, by zCreate, which reuses this same dialog to pick
        ' the import file.
        lbl_Path.Text = dlgOpen.FileName

        ' The server name, user and password come from CommonHelpers.Str. Only the database file
        ' path comes from the dialog.
        wPath = "Data Source = " & CommonHelpers.Str.ServerName & ";" & _
             "AttachDbFilename = " & dlgOpen.FileName & ";" & _
             "User ID = " & CommonHelpers.Str.UserID & ";" & _
             "Password = " & CommonHelpers.Str.Password & ";"

        If SerchPath(wPath) = True Then
            ' On success Connection is replaced, so CreateNo and every later query use the chosen
            ' file.
            Connection = wPath
            but_Path.Enabled = False
            zCreate()
        Else
            MessageBox.Show("スクールプロデータベースに接続出来ません", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    '==========================================================================================
    '   Receive        : 
    '   Return         : 
    '   Function       : DBのパス指定及び存在するかチェック
    '   Date           : 
    '   Update         : 
    '==========================================================================================
    Private Function SerchPath(ByVal IN_取込み As String) As Boolean
        Dim aCon As New SqlClient.SqlConnection     'コネクションオブジェクト
        Dim aCom As New SqlClient.SqlCommand        'コマンドオブジェクト

        Try
            ' Any failure, a malformed connection string included, returns False. On success the
            ' test connection is closed again, and each caller opens its own.
            aCon.ConnectionString = IN_取込み
            aCom.Connection = aCon
            aCon.Open()
        Catch ex As Exception
            aCon.Close()
            Return False
        End Try

        If aCon IsNot Nothing Then
            aCon.Close()
        End If
        Return True
    End Function


    'パラメータ
    'dt     CSVファイルのデータを取り込むDataTable
    'hasHeader  1行目に列名があればTrue
    '           なければFalse
    'fileName   読み込むCSVファイルのファイル名
    'separator  CSVファイルを区分する文字  "\t"  TAB指定可
    'quote      引用符
    Private Sub ReadCSV(ByVal dt As System.Data.DataTable, ByVal hasHeader As Boolean, ByVal fileName As String, ByVal separator As String, ByVal quote As Boolean)
        ' TextFieldParser handles separators and, when quote is True, quoted fields. This reader
        ' decodes the file as Shift_JIS.
        Dim tfp As TextFieldParser = New TextFieldParser(fileName, System.Text.Encoding.GetEncoding("shift_jis"))

        tfp.TextFieldType = FieldType.Delimited
        tfp.SetDelimiters(separator)
        tfp.HasFieldsEnclosedInQuotes = quote

        '1行目の取込
        Dim buf() As String
        ' The first record either names the columns, when hasHeader is True, or becomes the first
        ' row of unnamed columns. Its field count sets how many columns are added.
        If Not tfp.EndOfData Then
            buf = tfp.ReadFields()

            Dim lastIndex As Integer = buf.Length
            If hasHeader Then
                For i As Integer = 0 To lastIndex - 1
                    dt.Columns.Add(New System.Data.DataColumn(buf(i)))
                Next
            Else
                For i As Integer = 0 To lastIndex - 1
                    dt.Columns.Add(New System.Data.DataColumn)
                Next

                Dim row As DataRow = dt.NewRow()
                For i As Integer = 0 To lastIndex - 1
                    row(i) = buf(i)
                Next

                dt.Rows.Add(row)
            End If
        End If

        'データ部の取込
        While Not tfp.EndOfData
            buf = tfp.ReadFields()

            Dim row As DataRow = dt.NewRow()
            For i As Integer = 0 To dt.Columns.Count - 1
                ' Each later record must have at least as many fields as there are columns: a
                ' shorter one throws an index error, and extra fields are ignored.
                row(i) = buf(i)
            Next

            dt.Rows.Add(row)
        End While
    End Sub

    'CSVファイルを読み込み、レコードごとの配列にして返す
    'astrFileName   読み込むCSVファイルのファイル名
    'ablnTab        タブ区切りならTrue、カンマ区切りならFalse
    'ablnQuote      引用符で囲まれたフィールドを考慮する場合True
    Private Function ReadCSV(ByVal astrFileName As String, ByVal ablnTab As Boolean, ByVal ablnQuote As Boolean) As String()()
        Dim tfp As TextFieldParser = Nothing

        Try
            ' Bytes that are not valid Shift_JIS decode as "?" instead of throwing.
            Dim dfb As New System.Text.DecoderReplacementFallback("?")
            Dim shiftJP As Encoding = Encoding.GetEncoding("shift_jis", EncoderFallback.ReplacementFallback, dfb)      'シフトＪＩＳ

            tfp = New TextFieldParser(astrFileName, shiftJP)
            tfp.TextFieldType = FieldType.Delimited
            If Not ablnTab Then
                tfp.SetDelimiters(",")                  'カンマ区切り
            Else
                tfp.SetDelimiters(vbTab)                'タブ区切り
            End If
            If ablnQuote Then tfp.HasFieldsEnclosedInQuotes = True
            ' Leading and trailing spaces in fields are kept as they are.
            tfp.TrimWhiteSpace = False

            '行をジャグ配列に入れていく
            Dim aaryRecs As String()() = Nothing
            Dim i As Integer = 0
            Dim strRec As String()             '１レコード分を入れておく配列
            Do Until tfp.EndOfData
                strRec = tfp.ReadFields()
                ' The array grows by one slot per record. An empty file leaves it as Nothing,
                ' which is what the function returns.
                ReDim Preserve aaryRecs(i)
                aaryRecs(i) = strRec
                i = i + 1
            Loop
            Return aaryRecs

        Catch ex As Exception
            ' On error the message is shown and the function returns Nothing.
            MsgBox(ex.Message)
        Finally
            ' The parser keeps the file open until it is closed, so it is closed on every path.
            If tfp IsNot Nothing Then
                tfp.Close()
            End If
        End Try
    End Function
End Class
End Namespace
