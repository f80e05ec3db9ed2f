' SQL Server の代わり (stand-in): SQL を SQLite (Mono.Data.Sqlite) に渡す。
' カタログ (Initial Catalog) ひとつが データフォルダの <catalog>.mdf。データフォルダは
' 環境変数 SQLSTUB_DATA、なければ exe の横の Database。ログインは確かめない。
Namespace System.Data.SqlClient
    Public Class SqlConnection
        Friend Db As Mono.Data.Sqlite.SqliteConnection
        Public Property ConnectionString As String

        Public ReadOnly Property State As ConnectionState
            Get
                If Db Is Nothing Then Return ConnectionState.Closed
                Return Db.State
            End Get
        End Property

        Public Sub Open()
            Dim cs As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim folder As String = Environment.GetEnvironmentVariable("SQLSTUB_DATA")
            Dim file As Object = Nothing

            If folder = "" Then folder = IO.Path.Combine(Application.StartupPath, "Database")
            If Not cs.TryGetValue("AttachDbFilename", file) Then file = IO.Path.Combine(folder, cs("Initial Catalog") & ".mdf")
            ' A missing file throws InvalidOperationException here, whereas SqlClient reports a
            ' database it cannot open as SqlException, so a Catch for SqlException does not see
            ' this failure.
            If Not IO.File.Exists(file) Then Throw New InvalidOperationException("Cannot open database """ & file & """.")
            Db = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file.ToString())
            Db.Open()
            Try
                ' SQLite はファイルを最初のクエリで確かめる。sys.databases はフォルダ内のカタログ一覧
                Dim cmd As Mono.Data.Sqlite.SqliteCommand = Db.CreateCommand()
                cmd.CommandText = "SELECT count(*) FROM sqlite_master; ATTACH ':memory:' AS sys; CREATE TABLE sys.databases (name)"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO sys.databases VALUES (@name)"
                For Each f As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(file), "*.mdf")
                    cmd.Parameters.AddWithValue("@name", IO.Path.GetFileNameWithoutExtension(f))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next
            Catch
                Close()
                Throw
            End Try
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
        End Sub

        Public Sub Dispose()
            Close()
        End Sub
    End Class

    Public Class SqlCommand
        Public Property Connection As SqlConnection
        Public Property CommandText As String
        ''' <summary>
        ''' CommandType is kept but never read, so StoredProcedure runs CommandText as plain SQL,
        ''' unlike SqlClient, which would call a procedure of that name.
        ''' </summary>
        Public Property CommandType As CommandType
        Public ReadOnly Property Parameters As New SqlParameterCollection

        ' 識別子の全角英数記号は半角と同じ (T＿図書 = Ｔ＿図書)。文中に無いパラメータは渡さない
        Private Function Prepare() As Mono.Data.Sqlite.SqliteCommand
            Dim cmd As Mono.Data.Sqlite.SqliteCommand = Connection.Db.CreateCommand()

            cmd.CommandText = Text.RegularExpressions.Regex.Replace(CommandText, "[\uFF01-\uFF5E]", Function(m) ChrW(AscW(m.Value) - &HFEE0))
            For Each p As Collections.Generic.KeyValuePair(Of String, Object) In Parameters
                If Text.RegularExpressions.Regex.IsMatch(cmd.CommandText, p.Key & "\b") Then cmd.Parameters.AddWithValue(p.Key, p.Value)
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Return New SqlDataReader With {.Reader = Prepare().ExecuteReader()}
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As Mono.Data.Sqlite.SqliteCommand = Prepare()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose()
        End Sub
    End Class

    Public Class SqlParameterCollection
        Inherits Collections.Generic.Dictionary(Of String, Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Add(parameterName, value)
        End Sub
    End Class

    Public Class SqlDataReader
        Friend Reader As Mono.Data.Sqlite.SqliteDataReader

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Reader(name)
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class
End Namespace
