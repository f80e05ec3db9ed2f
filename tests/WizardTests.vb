''' <summary>
''' ウィザードの仕事を、開始からボタンとダイアログで通す。
''' 既定の T_基本情報 は 登録番号 1～999999、消費税 10。
''' </summary>
Public Class WizardTests
    Const Header As String = "ISBN,登録番号,受入日,資料名,資料名カナ,副書名,副書名カナ,叢書名等,叢書名等カナ,著者名,著者名カナ,媒体種別,分類記号,図書記号,巻冊記号,出版社,出版年,頁数,大きさ,本体価格"

    Private Shared Sub NextStep(ByVal f As frm_zTorikomiw)
        f.btn_Next.PerformClick()
    End Sub

    Private Shared Sub Ketugou(ByVal f As frm_zTorikomiw)
        ' CheckBox has no PerformClick, so OnClick is raised, which toggles the box and runs its
        ' Click handlers.
        Wizard.Raise(f.chk_ketugou, "OnClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub Start_CancelInFileDialogClosesWizard()
        Db.Create()
        Dim w As New Wizard
        ' Nothing cancels the first file dialog, after which the wizard closes itself with no step
        ' run and no message.
        w.Files.Enqueue(Nothing)
        w.Run()
        Assert.False(w.LeftOpen)
        Assert.Empty(w.Messages)
    End Sub

    <Fact>
    Public Sub ConnectionFailure_ShowsMessageAnd参照ChoosesTheDatabaseFile()
        Dim dbFile As String = Db.Create()
        ' Empty points the stub at a new empty folder, so the catalog built just before is not
        ' found and the start fails; choosing a file that is not a database fails again, and
        ' choosing dbFile works, giving the two connection messages.
        Db.Empty()
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv("not a database"))
        w.Files.Enqueue(dbFile)
        ' The third file is the data file, chosen once the connection works.
        w.Files.Enqueue(Wizard.Csv(Header, "9784123456784,1001,2024/04/01,猫"))
        w.Run(Sub(f) Assert.True(f.but_Path.Enabled),
              Sub(f) f.but_Path.PerformClick(),
              Sub(f) Assert.True(f.but_Path.Enabled),
              Sub(f) f.but_Path.PerformClick(),
              Sub(f)
                  Assert.Equal(dbFile, f.lbl_Path.Text)
                  Assert.False(f.but_Path.Enabled)
                  f.chk_Midasi.Checked = True
              End Sub,
              AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep, AddressOf NextStep)
        Assert.Equal({"スクールプロデータベースに接続出来ません", "スクールプロデータベースに接続出来ません", "取り込みが終了しました。"}, w.Messages)
        ' Exec returns 書名 of the first row, here the only one imported.
        Assert.Equal("猫", Db.Exec("SELECT 書名 FROM T_図書詳細"))
    End Sub

    <Fact>
    Public Sub Step1_PreviewAnd1行目DropsAndRestoresTheHeader()
        Db.Create()
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv(Header, ",1001,2024/04/01,猫", ",1002,2024/04/02,犬"))
        w.Run(Sub(f)
                  Assert.Equal(3, f.list_Riyousya.Items.Count)
                  Assert.Equal(3, f.tblDaityou.Rows.Count)
                  Assert.Equal(21 + 4, f.tblDaityou.Columns.Count)
                  ' Checking 1行目 drops the header from both the list and the table, and unchecking
                  ' puts it back as row 0.
                  f.chk_Midasi.Checked = True
                  Assert.Equal(",1001,2024/04/01,猫,,", f.list_Riyousya.Items(0))
                  Assert.Equal("1001", f.tblDaityou.Rows(0)(1))
                  Assert.Equal(2, f.tblDaityou.Rows.Count)
                  f.chk_Midasi.Checked = False
                  Assert.Equal(Header & ",,", f.list_Riyousya.Items(0))
                  Assert.Equal("登録番号", f.tblDaityou.Rows(0)(1))
                  Assert.Equal(3, f.tblDaityou.Rows.Count)
              End Sub)
    End Sub

    <Fact>
    Public Sub Step1_ProgressDialogCancelKeepsTheLinesReadSoFar()
        Db.Create()
        Dim w As New Wizard With {.CancelWait = True}
        ' 3000 lines make reading long enough for the Cancel click to land; a count from 1 to 2999
        ' shows reading stopped early and kept the rows already read.
        w.Files.Enqueue(Wizard.Csv(Enumerable.Range(1, 3000).Select(Function(i) "," & i & ",2024/04/01,本").ToArray()))
        w.Run(Sub(f)
                  Assert.InRange(f.tblDaityou.Rows.Count, 1, 2999)
                  Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(d) TypeOf d Is WaitDialog AndAlso d.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Step1_TooManyCommasShowsErrorAndHidesProgress()
        Db.Create()
        Dim w As New Wizard
        ' 61 commas make 62 fields, one comma past the limit of 60 in the message; the progress
        ' dialog must be hidden again.
        w.Files.Enqueue(Wizard.Csv(Header, New String(","c, 61)))
        w.Run(Sub(f) Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(d) TypeOf d Is WaitDialog AndAlso d.Visible))
        Assert.Equal({"レコード当たりのカンマ数が多すぎます。" & vbCrLf & "最大カンマ数：[ 60 ]"}, w.Messages)
    End Sub

    <Fact>
    Public Sub Step2_FieldNamesByHeaderComboAndデータ結合_RequiredBeforeNext()
        Db.Create()
        Dim w As New Wizard
        ' The header a,b,c,d names no known field, so columns are mapped by hand through the
        ' header combo.
        w.Files.Enqueue(Wizard.Csv("a,b,c,d", "x,1001,2024/04/01,猫"))
        w.Run(AddressOf NextStep,
              Sub(f)
                  Wizard.Koumoku(f, 1, "登録番号")
                  Assert.Equal("登録番号", f.tblDaityou.Columns(1).Caption)
                  Assert.Equal("登録番号", f.DG_Zousyo.TableStyles(0).GridColumnStyles(1).HeaderText)
                  ' A chosen field leaves the combo's list and returns when its column is set back
                  ' to "".
                  Assert.DoesNotContain("登録番号", f.cmb_Koumoku.Items.Cast(Of String))
                  Wizard.Koumoku(f, 1, "")
                  Assert.Equal("", f.tblDaityou.Columns(1).Caption)
                  Assert.Contains("登録番号", f.cmb_Koumoku.Items.Cast(Of String))
              End Sub,
              AddressOf NextStep,
              Sub(f)
                  ' The first Next stops on the missing 登録番号 and keeps step 2 shown.
                  Assert.True(f.Panel2.Visible)
                  Ketugou(f)
                  ' Checking データ結合 maps the leading columns in this fixed order and leaves one
                  ' combo item; unchecking clears the captions and restores all 46 items.
                  Assert.Equal({"ISBN", "登録番号", "受入日", "資料名", "資料名カナ", "図書書誌番号"}, f.tblDaityou.Columns.Cast(Of DataColumn).Take(6).Select(Function(c) c.Caption))
                  Assert.Equal("資料名", f.DG_Zousyo.TableStyles(0).GridColumnStyles(3).HeaderText)
                  Assert.Equal(1, f.cmb_Koumoku.Items.Count)
                  Ketugou(f)
                  Assert.All(f.tblDaityou.Columns.Cast(Of DataColumn).Take(5), Sub(c) Assert.Equal("", c.Caption))
                  Assert.Equal(46, f.cmb_Koumoku.Items.Count)
                  Wizard.Koumoku(f, 1, "登録番号")
                  ' Only 登録番号 and 受入日 are mapped, so the next Next stops on the missing 資料名.
                  Wizard.Koumoku(f, 2, "受入日")
              End Sub,
              AddressOf NextStep,
              Sub(f) Assert.True(f.Panel2.Visible))
        Assert.Equal({"必須項目の「登録番号」が指定されていません。", "必須項目の「資料名」が指定されていません。"}, w.Messages)
    End Sub

    <Fact>
    Public Sub Step3_CheckWritesErrorsAndBlocks実行()
        Db.Create()
        Dim w As New Wizard
        ' No header: row 1 has a five-digit 出版年 in field 17, row 2 a 登録番号 above the default
        ' 999999, row 3 a date with month 13.
        w.Files.Enqueue(Wizard.Csv(",1001,2024/04/01,猫,,,,,,,,,,,,,20201",
                                   ",1000000,2024/04/01,犬",
                                   ",1003,2024/13/45,鳥"))
        w.Run(AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep,
              Sub(f)
                  ' With errors, step 3 hides 次へ and 戻る, so the import cannot run and only cancel
                  ' is left.
                  Assert.False(f.btn_Next.Visible)
                  Assert.False(f.btn_Back.Visible)
                  Assert.True(f.btn_Cancel.Visible)
              End Sub)
        Dim log As String = IO.File.ReadAllText(Wizard.Desktop("SP_ERR_1.txt"))
        ' Each entry is the 登録番号, four spaces, the row number with 行目, then one line per rule
        ' broken.
        Assert.Contains("1001    1行目" & vbCrLf & "・「出版年」で入力可能な文字数は、半角4文字以内です。", log)
        Assert.Contains("1000000    2行目" & vbCrLf & "・「登録番号」が範囲外です。", log)
        Assert.Contains("1003    3行目" & vbCrLf & "・「受入日」が日付ではありません。", log)
    End Sub

    ''' <summary>本体価格は切り捨て、叢書名カナは 255 バイトまで、読めない行もエラー。</summary>
    <Fact>
    Public Sub Step3_CheckRules本体価格叢書名カナAndUnreadableRow()
        Db.Create()
        Dim w As New Wizard
        ' Field 20 of row 1 holds 1500.6, field 9 of row 2 gets 300 half-width kana, and field 20
        ' of row 3 is not a number.
        w.Files.Enqueue(Wizard.Csv(",1001,2024/04/01,猫,,,,,,,,,,,,,,,,1500.6",
                                   ",1002,2024/04/01,犬,,,,," & New String("ｱ"c, 300),
                                   ",1003,2024/04/01,鳥,,,,,,,,,,,,,,,,abc"))
        w.Run(AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep,
              Sub(f)
                  ' 1500.6 is cut to 1500, not rounded to 1501, and gives no error, so row 1 is
                  ' missing from the log.
                  Assert.Equal("1500", f.tblDaityou.Rows(0)(19))
                  Assert.False(f.btn_Next.Visible)
              End Sub)
        Dim log As String = IO.File.ReadAllText(Wizard.Desktop("SP_ERR_1.txt"))
        Assert.DoesNotContain("1行目", log)
        Assert.Contains("1002    2行目" & vbCrLf & "・「叢書名カナ」で入力可能な文字数は、半角ｶﾀｶﾅで255文字以内です。", log)
        Assert.Contains("3行目", log)
    End Sub

    <Fact>
    Public Sub 実行_InsertsNewBooksIntoBothTables()
        Db.Create()
        ' With a detail row of ID 5 and no T_図書 rows, the new book is expected to get ID 6 in both
        ' tables.
        Db.Exec("INSERT INTO T_図書詳細 (ID, 書名) VALUES (5, '既存')")
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv(Header & ",TRCMARCNO,内容紹介,件名,財源,受入先,受入価格",
                                   "4-12-345678-9,1001,2024/04/01,吾輩は猫である,わがはいはねこである,,,,,夏目漱石,なつめそうせき,1:図書,913,ナ,1,岩波書店,2020,300p,19cm,1000,,,,,,"))
        w.Run(Sub(f) f.chk_Midasi.Checked = True, AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep, AddressOf NextStep)
        Assert.Equal({"取り込みが終了しました。"}, w.Messages)
        Assert.False(w.LeftOpen)
        ' 請求番号 joins the code before the colon of 1:図書, 913, ナ and 1 with spaces; 価格 1100 is 1000
        ' plus the default 10 percent tax.
        Assert.Equal("6|2024/04/01|1 913 ナ 1|1100", Db.Exec("SELECT ID || '|' || 受入日 || '|' || 請求番号 || '|' || 価格 FROM T_図書 WHERE 登録番号 = '1001'"))
        ' The ten-digit ISBN 4-12-345678-9 is stored as ISBN-13: prefix 978, the first nine
        ' digits, and check digit 4 from a weighted sum of 126; hiragana readings become
        ' half-width katakana.
        Assert.Equal("9784123456784|ﾜｶﾞﾊｲﾊﾈｺﾃﾞｱﾙ|ﾅﾂﾒｿｳｾｷ", Db.Exec("SELECT ISBN || '|' || 書名かな || '|' || 著者名かな FROM T_図書詳細 WHERE ID = 6"))
    End Sub

    ''' <summary>戻って結合を外し手で付け直すと、外した項目は取り込まず、学習件名はどの列でも、本体価格なしの受入価格も通る。</summary>
    <Fact>
    Public Sub 実行_MappingChangedAfter戻る()
        Db.Create()
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv(",1001,2024/04/01,猫,さんすう"))
        w.Run(AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep,
              Sub(f) f.btn_Back.PerformClick(),
              Sub(f)
                  Ketugou(f)
                  Wizard.Koumoku(f, 1, "登録番号")
                  Wizard.Koumoku(f, 2, "受入日")
                  Wizard.Koumoku(f, 3, "資料名")
                  ' Column 4, 資料名カナ under データ結合, now goes to 学習件名, so 書名かな stays NULL and the kana
                  ' is stored half-width in 学習件名.
                  Wizard.Koumoku(f, 4, "学習件名")
                  ' 受入価格 is mapped with no 本体価格 column at all.
                  Wizard.Koumoku(f, 5, "受入価格")
              End Sub,
              AddressOf NextStep, AddressOf NextStep)
        Assert.Equal({"取り込みが終了しました。"}, w.Messages)
        Assert.Equal("ｻﾝｽｳ", Db.Exec("SELECT 学習件名 FROM T_図書詳細 WHERE 書名かな IS NULL"))
    End Sub

    <Theory>
    <InlineData(True, "新しい書名")>
    <InlineData(False, "古い書名")>
    Public Sub 実行_DuplicateIsUpdatedOrLeft(ByVal update As Boolean, ByVal title As String)
        Db.Create()
        Db.Exec("INSERT INTO T_図書 (ID, 登録番号) VALUES (3, '1001'); INSERT INTO T_図書詳細 (ID, 書名) VALUES (3, '古い書名')")
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv(",1001,2024/04/01,新しい書名", ",1002,2024/04/02,別の本"))
        w.Run(AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep,
              Sub(f)
                  Assert.True(f.rb_Up.Visible)
                  ' Only rb_NoUp is set; for update True the test relies on rb_Up being selected
                  ' by default.
                  f.rb_NoUp.Checked = Not update
              End Sub,
              AddressOf NextStep)
        ' The duplicate goes to its own log whichever choice is made, and the new 1002 is inserted
        ' either way.
        Assert.Contains("1001    1行目" & vbCrLf & "・「登録番号」が重複しています。", IO.File.ReadAllText(Wizard.Desktop("SP_REPETITION.txt")))
        Assert.Equal(title, Db.Exec("SELECT 書名 FROM T_図書詳細 WHERE ID = 3"))
        Assert.Equal("別の本", Db.Exec("SELECT 書名 FROM T_図書詳細 JOIN T_図書 USING (ID) WHERE 登録番号 = '1002'"))
    End Sub

    <Fact>
    Public Sub 戻るStepsBackAnd終了Closes()
        Db.Create()
        Dim w As New Wizard
        w.Files.Enqueue(Wizard.Csv(",1001,2024/04/01,猫"))
        w.Run(AddressOf NextStep, AddressOf Ketugou, AddressOf NextStep,
              Sub(f) f.btn_Back.PerformClick(),
              Sub(f)
                  Assert.True(f.Panel2.Visible)
                  ' Going back from step 3 restores the 次へ caption.
                  Assert.Equal("次へ", f.btn_Next.Text)
                  f.btn_Back.PerformClick()
              End Sub,
              Sub(f)
                  Assert.True(f.Panel1.Visible)
                  ' Cancel on step 1 closes the wizard itself, so LeftOpen stays False.
                  f.btn_Cancel.PerformClick()
              End Sub)
        Assert.False(w.LeftOpen)
        ' Nothing was imported; SQLite's count comes back as a Long, hence 0L.
        Assert.Equal(0L, Db.Exec("SELECT count(*) FROM T_図書"))
    End Sub
End Class
