' Builds connection strings for the SQL Server and Jet databases from shared server, user and
' password fields. It reads single flags from the basic-information table, lists older-year
' databases and .mdb files, and supplies string helpers for WHERE clauses, Japanese-era and
' slashed date conversion, ComboBox case forcing and Shift_JIS byte counts. Password is seeded
' from pass.xml when the module's fields initialize. GetServerConnection then refreshes all three
' fields from SpConfig.xml through GetConfigData, and the query helpers open their connections
' through it. oldConnection, by contrast, uses whatever the fields hold at that moment.
Namespace CommonHelpers
    Module Str
        'パスワード取得
        Private passFILENAME As String = Application.StartupPath & "\Database\pass.xml"


        ''' <summary>
        ''' Folder of the executable; the Jet string and GetKanendo_Path both look under its
        ''' Database subfolder.
        ''' </summary>
        Private SeverPath As String = Application.StartupPath

        Private SvrConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & SeverPath & "\Database\Sp_dbv50.mdb"

        Public ServerName As String = "(local)\SCHOOLPRO"
        Public UserID As String = "sa"
        ''' <summary>
        ''' Module fields initialize in declaration order, so passFILENAME already holds its path
        ''' when Getpass runs here. GetConfigData later overwrites this field and the two above it.
        ''' </summary>
        Public Password As String = Getpass()

        ''' <summary>
        ''' Returns a fixed fallback string when pass.xml is absent. Otherwise every node is
        ''' visited, and each element whose local name is Password replaces the result with its
        ''' text. The last such element therefore wins, and a file with none yields an empty string.
        ''' The reader is closed in Finally even when the XML is malformed, and that exception still
        ''' reaches the caller.
        ''' </summary>
        Public Function Getpass() As String

            '変数宣言
            Dim FReader As System.Xml.XmlTextReader


            'Configファイルが存在しない時
            If System.IO.File.Exists(passFILENAME) = False Then
                Getpass = "YOUR_DB_PASSWORD"
                Return Getpass
            End If

            FReader = New System.Xml.XmlTextReader(passFILENAME)
            FReader.XmlResolver = Nothing


            Getpass = ""

            Try
                '次ノードがある時ループ
                While FReader.Read()

                    Select Case FReader.LocalName
                        Case "Password"
                            Getpass = FReader.ReadString
                    End Select

                End While
            Finally
                FReader.Close()
            End Try

            Return Getpass

        End Function


        'sql_mdb移行 プロシージャ追記
        Public Function GetServerConnection() As String
            Dim strSvrName As String
            Dim strDBName As String
            Dim strUserID As String
            Dim strPass As String

            ' Re-reads SpConfig.xml on every call, so edits to that file take effect on the next
            ' connection and replace ServerName, UserID and Password for all callers.
            Call GetConfigData()

            strSvrName = ServerName

            strDBName = "Sp_dbv70sql"

            strUserID = UserID

            strPass = Password

            ' Values are concatenated as they stand: the catalog is fixed, while the server and
            ' credentials come from the freshly loaded fields.
            GetServerConnection = "Data Source = " & strSvrName & ";" & _
                 "Initial Catalog = " & strDBName & ";" & _
                 "User ID = " & strUserID & ";" & _
                 "Password = " & strPass & ";"

        End Function

        ''' <summary>
        ''' Unlike GetServerConnection, this does not call GetConfigData. It uses the field values
        ''' as they currently stand, which are the module defaults until some call has loaded the
        ''' config file.
        ''' </summary>
        Public Function oldConnection() As String
            Dim strSvrName As String
            Dim strDBName As String
            Dim strUserID As String
            Dim strPass As String


            strSvrName = ServerName

            strDBName = "未返却図書sql"

            strUserID = UserID

            strPass = Password

            oldConnection = "Data Source = " & strSvrName & ";" & _
                 "Initial Catalog = " & strDBName & ";" & _
                 "User ID = " & strUserID & ";" & _
                 "Password = " & strPass & ";"

        End Function

        ''' <summary>
        ''' Jet provider string for any .mdb path; the path is inserted unchanged.
        ''' </summary>
        Public Function GetMDBConnection(ByVal sFileName As String) As String
            Return "Provider=Microsoft.Jet.OLEDB.4.0; Data Source = " & sFileName & ";"
        End Function



        '追加 2016/12/2
        '過年度mdb用　関数 List <-> ArrayList  ComboBox.Items 
        Private Sub GetAllFiles(ByVal folder As String, ByVal searchPattern As String, _
    ByRef files As System.Collections.ArrayList)
            'フォルダ内のファイルを検索
            Dim sFiles As String() = System.IO.Directory.GetFiles(folder, searchPattern)
            '結果をコレクションに追加
            files.AddRange(sFiles)

            'サブフォルダ内のファイルを検索
            Dim sDirs As String() = System.IO.Directory.GetDirectories(folder)
            Dim subFolder As String
            ' Files directly in the folder are added before any subfolder is entered. Each
            ' subfolder is then searched recursively in the order GetDirectories returns them, and
            ' an unreadable folder throws out through every level.
            For Each subFolder In sDirs
                GetAllFiles(subFolder, searchPattern, files)
            Next subFolder
        End Sub


        ''' <summary>
        ''' Lists every database on the configured server whose name matches the LIKE pattern and
        ''' returns one SQL Server connection string per database. The strings use the fields
        ''' GetServerConnection has just refreshed. The list becomes the result only after all rows
        ''' are read; if any step fails, the message is shown and the function returns Nothing
        ''' rather than an empty list.
        ''' </summary>
        Public Function GetKanendo_Connection() As System.Collections.ArrayList

            Dim SQL As String
            Dim di As System.Collections.ArrayList = New System.Collections.ArrayList
            Dim di_test As System.Collections.ArrayList = New System.Collections.ArrayList
            Dim dr As System.Data.SqlClient.SqlDataReader
            Dim cn As New System.Data.SqlClient.SqlConnection
            Dim cmd As New System.Data.SqlClient.SqlCommand
            Dim strDBName As String

            Try
                cn.ConnectionString = GetServerConnection()
                cn.Open()

                Try
                    SQL = "SELECT name FROM sys.databases WHERE name LIKE 'sp_dbv50_old%'"

                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = SQL
                        dr = .ExecuteReader()
                    End With

                    While dr.Read()

                        ' Each row's name column becomes the Initial Catalog, while server, user
                        ' and password come from the shared fields.
                        strDBName = dr("name")

                        di.Add("Data Source = " & ServerName & ";" & _
                        "Initial Catalog = " & strDBName & ";" & _
                        "User ID = " & UserID & ";" & _
                        "Password = " & Password & ";")


                    End While
                    '返り値へコピー
                    GetKanendo_Connection = di


                Catch ex As Exception
                    MessageBox.Show(ex.Message & "mdl_Common:GetCD_FLG")

                    ' dr is still Nothing if ExecuteReader itself failed, hence the check before
                    ' closing.
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()

                    If cn.State <> ConnectionState.Closed Then
                        cn.Close()
                    End If
                    cn.Dispose()
                Finally
                    'データリーダーがまだ開いているようなら、閉じます。
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message & "mdl_Common:GetCD_FLG")

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            Finally

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End Try

        End Function
        ''' <summary>
        ''' Recursively collects the full paths of matching .mdb files under the Database folder
        ''' next to the executable; the list is empty when none match.
        ''' </summary>
        Public Function GetKanendo_Path() As System.Collections.ArrayList
            Dim di As System.Collections.ArrayList = New System.Collections.ArrayList
            Dim files As System.Collections.ArrayList = New System.Collections.ArrayList
            Dim strDBPath As String

            '20171223 "\Database"を付けることで対応
            strDBPath = SeverPath & "\Database"
            GetAllFiles(strDBPath, "Sp_dbv50_old*.mdb", di)

            Return di

        End Function


        ''' <summary>
        ''' Reads only the first row of the table and returns True only when its column equals 1. No
        ''' row, any other value, or any error (after the message box) leaves the initial False.
        ''' </summary>
        Public Function GetCD_FLG() As Boolean

            '変数宣言
            Dim SQL As String
            Dim dr As System.Data.SqlClient.SqlDataReader
            Dim cn As New System.Data.SqlClient.SqlConnection
            Dim cmd As New System.Data.SqlClient.SqlCommand

            ' Set first so that every early exit returns False.
            GetCD_FLG = False

            Try
                cn.ConnectionString = GetServerConnection()
                cn.Open()

                Try
                    SQL = "SELECT CD有無 FROM Ｔ＿基本情報"
                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = SQL
                        dr = .ExecuteReader()
                    End With

                    If dr.Read() = True Then
                        If dr("CD有無") = 1 Then
                            GetCD_FLG = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message & "mdl_Common:GetCD_FLG")

                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()

                    If cn.State <> ConnectionState.Closed Then
                        cn.Close()
                    End If
                    cn.Dispose()
                Finally
                    'データリーダーがまだ開いているようなら、閉じます。
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message & "mdl_Common:GetCD_FLG")

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            Finally

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as GetCD_FLG for the Cute_CD column: True only when the first row holds 1.
        ''' </summary>
        Public Function GetCute_CD_FLG() As Boolean
            '変数宣言
            Dim SQL As String
            Dim dr As System.Data.SqlClient.SqlDataReader
            Dim cn As New System.Data.SqlClient.SqlConnection
            Dim cmd As New System.Data.SqlClient.SqlCommand

            GetCute_CD_FLG = False

            Try
                cn.ConnectionString = GetServerConnection()
                cn.Open()

                Try
                    SQL = "SELECT Cute_CD FROM Ｔ＿基本情報"

                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = SQL
                        dr = .ExecuteReader()
                    End With

                    If dr.Read() = True Then
                        If dr("Cute_CD") = 1 Then
                            GetCute_CD_FLG = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message & "mdl_Common:GetCute_CD_FLG")

                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()

                    If cn.State <> ConnectionState.Closed Then
                        cn.Close()
                    End If
                    cn.Dispose()
                Finally
                    'データリーダーがまだ開いているようなら、閉じます。
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    cmd.Dispose()
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message & "mdl_Common:GetCute_CD_FLG")

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            Finally

                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Joins condition strings with " and ", skipping empty entries; Nothing counts as empty
        ''' under VB string comparison. Example: entries "", "a=1", "", "b=2" give "a=1 and b=2".
        ''' Whitespace-only entries are not skipped.
        ''' </summary>
        Public Function ConvWhereAddOfAnd(ByVal AL As ArrayList) As String

            Dim i As Integer

            Dim strwhere As String = ""

            For i = 0 To AL.Count - 1
                Dim strbuf As String = AL(i)

                ' While nothing has been collected, the current entry is taken as it is. Leading
                ' empty entries therefore leave the result empty, and the first non-empty entry
                ' starts it without a connector.
                If strwhere = "" Then
                    strwhere = strwhere & strbuf
                ElseIf strwhere <> "" And strbuf <> "" Then

                    strwhere = strwhere & " and " & strbuf
                Else
                    '結合条件に入れない
                End If

            Next

            Return strwhere

        End Function

        ''' <summary>
        ''' Same joining rule with " or ": entries "x=1", "", "y=2" give "x=1 or y=2".
        ''' </summary>
        Public Function ConvWhereAddOfOr(ByVal AL As ArrayList) As String

            Dim i As Integer

            Dim strwhere As String = ""

            For i = 0 To AL.Count - 1
                Dim strbuf As String = AL(i)

                If strwhere = "" Then
                    strwhere = strwhere & strbuf
                ElseIf strwhere <> "" And strbuf <> "" Then

                    strwhere = strwhere & " or " & strbuf
                Else
                    '結合条件に入れない
                End If

            Next

            Return strwhere


        End Function

        ''' <summary>
        ''' Builds the operator-and-value part of a WHERE predicate, to be appended after a column
        ''' name. It produces one of three shapes: a BETWEEN range when strB is given, a LIKE when
        ''' the value contains a wildcard, or otherwise an equality whose operator can be prefixed
        ''' by strC.
        ''' </summary>
        Public Function ConvWhereCondition(ByVal strA As String, _
                                Optional ByVal strB As String = Nothing, _
                                Optional ByVal strC As String = Nothing) As String

            '検索条件の"*"→"%"に変換する必要があります。
            Dim strwhere As String = ""
            Dim strwcnum As String = ""

            ' When strA is blank, strB is promoted to a single value so that it is not treated as
            ' a range end. If both are blank, an empty string is returned.
            If IsNull(strA) Then
                If IsNull(strB) Then
                    Return ""
                Else
                    strA = strB
                    strB = Nothing
                End If

            End If

            ' Both ASCII and full-width * and the full-width % become the SQL % wildcard, and the
            ' ASCII or full-width ? and the full-width ＿ become _. An underscore already in the
            ' input therefore also leads to LIKE.
            strA = strA.Replace("*", "%")
            strA = strA.Replace("＊", "%")
            strA = strA.Replace("％", "%")

            '2016/4/9　追加
            strA = strA.Replace("?", "_")
            strA = strA.Replace("？", "_")
            strA = strA.Replace("＿", "_")

            ' Single quotes are doubled after the wildcard swaps, so the value stays inside its
            ' quoted literal.
            strA = strA.Replace("'", "''")

            If Not IsNull(strB) Then
                strB = strB.Replace("*", "%")
                strB = strB.Replace("＊", "%")
                strB = strB.Replace("％", "%")

                strB = strB.Replace("?", "_")
                strB = strB.Replace("？", "_")
                strB = strB.Replace("＿", "_")

                strB = strB.Replace("'", "''")

                ' Wildcards are converted here too, but BETWEEN compares them as plain characters:
                ' strA "a" and strB "c*" give " between 'a' and 'c%' ".
                strwhere = " between '" & strA & "' and '" & strB & "' "

            Else
                If Not IsNull(strA) Then
                    ' Example: "ab*" becomes " like 'ab%' ".
                    If strA.IndexOf("%") >= 0 Or strA.IndexOf("_") >= 0 Then
                        strwhere = " like '" & strA & "' "
                    Else
                        If Not IsNull(strC) Then
                            ' strC goes directly before "=", so a strC of ">" with value "x" gives
                            ' " >= 'x' ", and "<" gives "<=".
                            strwhere = " " & strC & "= '" & strA & "' "
                        Else
                            strwhere = " = '" & strA & "' "
                        End If
                    End If
                End If
            End If

            Return strwhere

        End Function

        ''' <summary>
        ''' The direction is chosen by length. Seven characters are read as era number (one digit)
        ''' followed by era year, month and day (two digits each), and returned as Gregorian
        ''' yyyyMMdd. Eight characters are read as yyyyMMdd and returned in that seven-character
        ''' form, using JapaneseCalendar era numbers from Meiji as 1. Any other length, blank input,
        ''' non-digits, or a date outside the calendar's range yields an empty string.
        ''' </summary>
        Public Function convertEra(ByVal strDate As String) As String
            '和暦変換
            '受け取った日付文字列を和暦に変換した日付文字列を返すファンクション
            'ｎゴー〇〇年△△月☆☆日 -> ○〇△▲☆☆
            Dim Win_日付buf As Date
            Dim Win_日付str As String = ""
            Dim strWareki As String = ""
            Dim ERA As Integer  '"ERA"とは...紀元
            Dim YEAR As Integer
            Dim MONTH As Integer
            Dim DAY As Integer

            If IsNull(strDate) = False Then
                Try
                    Win_日付str = strDate
                    Dim objDateJP = New System.Globalization.JapaneseCalendar()

                    Select Case Win_日付str.Length
                        Case 7  '西暦変換 ○〇△▲☆☆ -> yymmdd (ex: 25暦03月10日 -> 20130310)
                            ERA = Integer.Parse(Win_日付str.Substring(0, 1))
                            YEAR = Integer.Parse(Win_日付str.Substring(1, 2)) '0補正なしだとNG
                            MONTH = Integer.Parse(Win_日付str.Substring(3, 2)) '0補正なしだとNG
                            DAY = Integer.Parse(Win_日付str.Substring(5, 2))

                            Win_日付buf = objDateJP.ToDateTime(YEAR, MONTH, DAY, 0, 0, 0, 0, ERA)
                            strWareki = Win_日付buf.ToString("yyyyMMdd")

                        Case 8  '和暦変換 yyyyMMdd -> ○〇△▲☆☆ (ex: 20130310 -> 25暦03月10日)
                            YEAR = Integer.Parse(Win_日付str.Substring(0, 4))
                            MONTH = Integer.Parse(Win_日付str.Substring(4, 2)) '0補正なしだとNG
                            DAY = Integer.Parse(Win_日付str.Substring(6, 2)) '0補正なしだとNG

                            Win_日付buf = New System.DateTime(YEAR, MONTH, DAY)

                            ERA = objDateJP.GetEra(Win_日付buf)
                            YEAR = objDateJP.GetYear(Win_日付buf)
                            MONTH = objDateJP.GetMonth(Win_日付buf)

                            ' The era year is padded to two digits, so a one-digit era year still
                            ' gives seven characters, which the seven-character branch can read
                            ' back.
                            strWareki = ERA.ToString & YEAR.ToString("00") & MONTH.ToString("00") & Win_日付buf.ToString("dd")

                        Case Else


                    End Select

                Catch
                    strWareki = ""
                End Try
            Else
                strWareki = ""
            End If


            Return strWareki

        End Function

        ''' <summary>
        ''' Toggles a date between yyyyMMdd and yyyy/MM/dd. Without a slash, the first eight
        ''' characters are split 4-2-2 (anything after them is dropped), checked with IsDate and
        ''' returned slashed. With a slash, the string is parsed under the current culture and
        ''' returned without slashes, so a form such as yyyy/M/d comes back zero-padded. Input that
        ''' is not a valid date gives an empty string, while slash-free input shorter than eight
        ''' characters makes Substring throw to the caller.
        ''' </summary>
        Public Function convertSlash(ByVal strDate As String) As String
            '日付文字列にスラッシュがあれば外して返す/なければスラッシュを入れて返す/無ければ""で返す
            '年月日データ若しくは発効日

            Dim strWork As String = strDate

            If IsNull(strWork) = True Then Return ""

            Dim rtn As Integer = strWork.IndexOf("/", 0)

            If rtn = -1 Then
                strWork = strWork.Substring(0, 4) & "/" & strWork.Substring(4, 2) & "/" & strWork.Substring(6, 2)



                If IsDate(strWork) Then
                    Dim dtDate As Date
                    dtDate = DateTime.Parse(strWork)

                    Return dtDate.ToString("yyyy/MM/dd")
                Else
                    Return ""
                End If
            Else
                If IsDate(strWork) Then
                    Dim dtDate As Date
                    dtDate = DateTime.Parse(strWork)

                    Return dtDate.ToString("yyyyMMdd")
                Else
                    Return ""
                End If
            End If

        End Function

        ''' <summary>
        ''' Formats with a ja-JP culture whose calendar is switched to JapaneseCalendar. As a
        ''' result, "gg" yields the era name and "yy" the two-digit year within that era rather than
        ''' the Gregorian year.
        ''' </summary>
        Public Function GetWareki(ByVal IN_SEIREKI As DateTime) As String

            '西暦から和暦("平成yy年mm月dd日"または"昭和yy年mm月dd日")を取得する
            'Win_堅牢性対策　追加
            '(Format())(Begin)
            '変更例えば、2019年のデータを和暦に変換した時に「31年」ではなく「平成31年」で返ってくるようにする。
            '変更理由：アップデート時に画面が処理されず強制終了となっていたため
            Dim ci As System.Globalization.CultureInfo
            ci = New System.Globalization.CultureInfo("ja-JP", True)
            ci.DateTimeFormat.Calendar = New System.Globalization.JapaneseCalendar()
            Dim daytime As DateTime
            daytime = IN_SEIREKI
            Dim str_JPDate As String = daytime.ToString("ggyy年MM月dd日", ci)
            Return str_JPDate
            '(End)

        End Function

        ''' <summary>
        ''' True for Nothing, empty or whitespace-only text; the Trim test alone also covers the
        ''' empty case. This module uses it to treat blank input as missing.
        ''' </summary>
        Public Function IsNull(ByVal str As String) As Boolean

            If IsNothing(str) Then Return True

            If str Is String.Empty Then Return True

            If str.Trim = "" Then Return True

            Return False

        End Function
        ''' <summary>
        ''' Intended for a ComboBox KeyPress handler, and it leaves DropDownList boxes alone. When
        ''' the text has reached a non-zero MaxLength, it returns without handling the key so the
        ''' box's own limit applies; a MaxLength of 0 means unlimited. A letter is inserted
        ''' upper-cased in place of the selection, with the caret placed after it, and ' and " are
        ''' swallowed.
        ''' </summary>
        Public Sub To_Upper(ByVal obj As System.Windows.Forms.ComboBox, _
                        ByVal e As System.Windows.Forms.KeyPressEventArgs)
            'アルファベットの小文字を大文字に変換
            '第1引数 オブジェクト
            '第2引数 　イベント引数名
            '
            'ドロップダウンリストの場合は処理を抜ける
            If obj.DropDownStyle = ComboBoxStyle.DropDownList Then Exit Sub
            'バイト数制限に達している時は
            If obj.Text.Length >= obj.MaxLength Then
                'バイト設定が無制限以外なら抜ける
                If obj.MaxLength <> 0 Then Exit Sub
            End If
            'アルファベットなら
            Dim char_W As String = e.KeyChar.ToString.ToUpper
            ' The key is upper-cased before the range test, so both a-z and A-Z pass. Setting
            ' e.Handled stops the ComboBox from inserting the original character after the manual
            ' insert.
            If char_W >= "A" And char_W <= "Z" Then
                e.Handled = True
                '現在の選択位置を取得
                Dim pos As Integer = obj.SelectionStart
                '選択されている文字列を取り除き
                Dim W_wk As String = obj.Text.Remove(pos, obj.SelectionLength)
                '現在位置に押されたキーを挿入
                W_wk = W_wk.Insert(pos, char_W.ToUpper)
                '挿入した文字列を出力
                obj.Text = W_wk
                '選択位置を一つ進める
                obj.SelectionStart = pos + 1
            ElseIf char_W = "'" Or char_W = """" Then
                e.Handled = True
            End If
        End Sub
        '小文字変換
        Public Sub To_Lower(ByVal obj As System.Windows.Forms.ComboBox, _
                        ByVal e As System.Windows.Forms.KeyPressEventArgs)
            'アルファベットの大文字を小文字に変換
            '第1引数 オブジェクト
            '第2引数 　イベント引数名
            '
            'ドロップダウンリストの場合は処理を抜ける
            If obj.DropDownStyle = ComboBoxStyle.DropDownList Then Exit Sub
            'バイト数制限に達している時は
            If obj.Text.Length >= obj.MaxLength Then
                'バイト設定が無制限以外なら抜ける
                If obj.MaxLength <> 0 Then Exit Sub
            End If
            'アルファベットなら
            Dim char_W As String = e.KeyChar.ToString.ToLower
            ' Same handling as To_Upper in lower case.
            If char_W >= "a" And char_W <= "z" Then
                ' Mirror of To_Upper: letters go in lower-cased at the caret, replacing any
                ' selection.
                e.Handled = True
                '現在の選択位置を取得
                Dim pos As Integer = obj.SelectionStart
                '選択されている文字列を取り除き
                Dim W_wk As String = obj.Text.Remove(pos, obj.SelectionLength)
                '現在位置に押されたキーを挿入
                W_wk = W_wk.Insert(pos, char_W)
                '挿入した文字列を出力
                obj.Text = W_wk
                '選択位置を一つ進める
                obj.SelectionStart = pos + 1
            ElseIf char_W = "'" Or char_W = """" Then
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' Counts bytes under Shift_JIS, where ASCII and half-width katakana take one byte and
        ''' full-width characters two; for example, "Aあ" gives 3.
        ''' </summary>
        Public Function LenByte(ByVal text As String) As Integer
            '何バイトか取得
            Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(text)
        End Function
    End Module
End Namespace
