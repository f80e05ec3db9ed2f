''' <summary>
''' CommonHelpers の公開呼び出し。SpConfig.xml は localhost / sa / sa。
''' </summary>
Public Class HelperTests
    <Fact>
    Public Sub ConnectionStringsFromTheSettings()
        Dim pass As String = IO.Path.Combine(Application.StartupPath, "Database", "pass.xml")
        ' The SQL Server strings keep the spaced "key = value;" form, and the Jet OLE DB string
        ' only wraps the given path.
        Assert.Equal("Data Source = localhost;Initial Catalog = Sp_dbv70sql;User ID = sa;Password = sa;", CommonHelpers.Str.GetServerConnection())
        Assert.Equal("Data Source = localhost;Initial Catalog = 未返却図書sql;User ID = sa;Password = sa;", CommonHelpers.Str.oldConnection())
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0; Data Source = a.mdb;", CommonHelpers.Str.GetMDBConnection("a.mdb"))
        Assert.Equal("YOUR_DB_PASSWORD", CommonHelpers.Str.Getpass())
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pass))
        IO.File.WriteAllText(pass, "<pass><Password>one</Password><Password>two</Password></pass>")
        Try
            ' With no pass.xml, Getpass gives the fixed default above; once the file exists it
            ' gives the last Password element, two, not the first.
            Assert.Equal("two", CommonHelpers.Str.Getpass())
        Finally
            ' The file is removed even when the assert fails, so later calls get the default
            ' again.
            IO.File.Delete(pass)
        End Try
    End Sub

    <Fact>
    Public Sub FlagsFromBasicInfo()
        Db.Create()
        Db.Exec("UPDATE T_基本情報 SET CD有無 = 1")
        ' Setting CD有無 turns on only GetCD_FLG; GetCute_CD_FLG must stay False.
        Assert.True(CommonHelpers.Str.GetCD_FLG())
        Assert.False(CommonHelpers.Str.GetCute_CD_FLG())
    End Sub

    <Fact>
    Public Sub PastYears_ConnectionsAndFiles()
        Dim data As String = IO.Path.GetDirectoryName(Db.Create())
        Dim folder As String = IO.Path.Combine(Application.StartupPath, "Database")
        ' Only names with _old count, so sp_dbv50.mdf and Sp_dbv50.mdb must be skipped, and the
        ' 2016 file sits in a subfolder, so the .mdb search has to go below Database.
        For Each f As String In {IO.Path.Combine(data, "sp_dbv50_old2015.mdf"), IO.Path.Combine(data, "sp_dbv50.mdf"),
                                 IO.Path.Combine(folder, "Sp_dbv50_old2015.mdb"), IO.Path.Combine(folder, "sub", "Sp_dbv50_old2016.mdb"), IO.Path.Combine(folder, "Sp_dbv50.mdb")}
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(f))
            IO.File.WriteAllText(f, "")
        Next
        Try
            Assert.Equal({"Data Source = localhost;Initial Catalog = sp_dbv50_old2015;User ID = sa;Password = sa;"}, CommonHelpers.Str.GetKanendo_Connection().Cast(Of String))
            ' Backslashes become slashes first because on Mono GetFileName splits only on '/';
            ' sorting makes the check independent of search order.
            Assert.Equal({"Sp_dbv50_old2015.mdb", "Sp_dbv50_old2016.mdb"}, CommonHelpers.Str.GetKanendo_Path().Cast(Of String).Select(Function(p) IO.Path.GetFileName(p.Replace("\", "/"))).OrderBy(Function(p) p))
        Finally
            ' Removing the Database folder keeps these .mdb files from showing up in other tests.
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub WhereBuilders()
        Assert.Equal("a=1 and b=2", CommonHelpers.Str.ConvWhereAddOfAnd(New ArrayList From {"a=1", "", "b=2"}))
        Assert.Equal("a=1 or b=2", CommonHelpers.Str.ConvWhereAddOfOr(New ArrayList From {"a=1", Nothing, "b=2"}))
        ' Full-width ＊ and ？ become the SQL wildcards % and _.
        Assert.Equal(" like 'a%_' ", CommonHelpers.Str.ConvWhereCondition("a＊？"))
        Assert.Equal(" between '1' and '9' ", CommonHelpers.Str.ConvWhereCondition("1", "9"))
        ' A blank first value with a second one gives an equality on the second.
        Assert.Equal(" = '9' ", CommonHelpers.Str.ConvWhereCondition(" ", "9"))
        ' The quote is doubled, and "<" with one value becomes "<=".
        Assert.Equal(" <= 'O''Neil' ", CommonHelpers.Str.ConvWhereCondition("O'Neil", Nothing, "<"))
        Assert.Equal("", CommonHelpers.Str.ConvWhereCondition(Nothing))
    End Sub

    <Fact>
    Public Sub Dates()
        ' 2013 is 平成25 (see GetWareki below), so the seven-digit form is one leading digit, 25 and
        ' 0310; month 13 gives an empty string here and in convertSlash.
        Assert.Equal("4250310", CommonHelpers.Str.convertEra("20130310"))
        Assert.Equal("20130310", CommonHelpers.Str.convertEra("4250310"))
        Assert.Equal("", CommonHelpers.Str.convertEra("20131310"))
        Assert.Equal("2013/03/10", CommonHelpers.Str.convertSlash("20130310"))
        ' "3" is padded to "03" when the slashes are removed.
        Assert.Equal("20130310", CommonHelpers.Str.convertSlash("2013/3/10"))
        Assert.Equal("", CommonHelpers.Str.convertSlash("2013/13/10"))
        Assert.Equal("平成25年03月10日", CommonHelpers.Str.GetWareki(New Date(2013, 3, 10)))
    End Sub

    <Fact>
    Public Sub TextInput()
        Dim upper As New ComboBox With {.MaxLength = 3, .Text = "ab"}
        Dim lower As New ComboBox With {.Text = "AB"}
        Dim key As New KeyPressEventArgs("c"c)

        ' A full-width space alone counts as empty.
        Assert.True(CommonHelpers.Str.IsNull("　"))
        Assert.False(CommonHelpers.Str.IsNull("a"))
        ' Two bytes per kanji and one per ASCII letter or half-width kana: 1 + 1 + 2 + 2 = 6.
        Assert.Equal(6, CommonHelpers.Str.LenByte("ab漢字"))
        Assert.Equal(1, CommonHelpers.Str.LenByte("ｱ"))
        upper.SelectionStart = 2
        ' The key is inserted upper-cased at caret 2 and marked handled; with MaxLength 3 reached,
        ' the next key is neither inserted nor handled.
        CommonHelpers.Str.To_Upper(upper, key)
        Assert.Equal("abC", upper.Text)
        Assert.True(key.Handled)
        key = New KeyPressEventArgs("d"c)
        CommonHelpers.Str.To_Upper(upper, key)
        Assert.Equal("abC", upper.Text)
        Assert.False(key.Handled)
        lower.SelectionStart = 0
        ' Lower-casing inserts at caret 0; an apostrophe is swallowed through Handled without
        ' touching the text.
        CommonHelpers.Str.To_Lower(lower, New KeyPressEventArgs("X"c))
        Assert.Equal("xAB", lower.Text)
        key = New KeyPressEventArgs("'"c)
        CommonHelpers.Str.To_Lower(lower, key)
        Assert.Equal("xAB", lower.Text)
        Assert.True(key.Handled)
    End Sub

    <Fact>
    Public Sub MoveEnterSkipsReadOnlyAndFindControlSearchesPanels()
        Dim frm As New Form
        Dim first As New TextBox With {.TabIndex = 0}
        Dim third As New TextBox With {.TabIndex = 2}
        Dim panel As New Panel With {.TabIndex = 3}
        Dim inner As New Label With {.Name = "inner"}

        panel.Controls.Add(inner)
        frm.Controls.AddRange({first, New TextBox With {.TabIndex = 1, .ReadOnly = True}, third, panel})
        ' The form must be shown so its controls have handles and ActiveControl can move.
        frm.Show()
        Try
            frm.ActiveControl = first
            ' From first, Enter skips the read-only TabIndex 1 box and lands on third; the True
            ' call moves back to first.
            CommonHelpers.ControlHelper.Move_Enter(frm, Keys.Enter)
            Assert.Same(third, frm.ActiveControl)
            CommonHelpers.ControlHelper.Move_Enter(frm, Keys.Enter, True)
            Assert.Same(first, frm.ActiveControl)
            ' FindControl reaches the label inside the panel and gives Nothing for an unknown
            ' name.
            Assert.Same(inner, CommonHelpers.ControlHelper.FindControl(frm, "inner"))
            Assert.Null(CommonHelpers.ControlHelper.FindControl(frm, "none"))
            '読み取り専用しかなければ一巡して止まる
            first.ReadOnly = True
            third.ReadOnly = True
            ' With every text box read-only, the search must stop after one round; a background
            ' thread with a 5-second Join makes an endless loop fail the test instead of hanging
            ' the run.
            Dim t As New Threading.Thread(Sub() CommonHelpers.ControlHelper.Move_Enter(frm, Keys.Enter)) With {.IsBackground = True}
            t.Start()
            Assert.True(t.Join(5000), "Move_Enter hangs")
        Finally
            frm.Close()
        End Try
    End Sub
End Class
