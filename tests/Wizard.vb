<Assembly: v3.Parallelization(Mode:=Sdk.ParallelMode.None)>

''' <summary>
''' ウィザードを STA スレッドで動かし、ファイルダイアログとメッセージに答え、Steps を順に実行する。
''' Steps が尽きてまだ開いていれば LeftOpen を立てて閉じる。
''' </summary>
Public Class Wizard
    Public Form As frm_zTorikomiw
    ''' <summary>
    ''' Each open file dialog takes the next entry; an empty queue makes Dequeue throw inside Tick,
    ''' which reaches ThreadException and fails the run.
    ''' </summary>
    Public Files As New Queue(Of String)        'ファイルダイアログの答え (Nothing でキャンセル)
    Public Messages As New List(Of String)
    Public CancelWait As Boolean
    Public LeftOpen As Boolean
    ''' <summary>
    ''' First failure on the wizard thread, rethrown by Run after the thread ends.
    ''' </summary>
    Private crash As Exception
    ''' <summary>
    ''' True from the moment a step is queued until it finishes, so only one step is pending at a
    ''' time; a failing step leaves it set.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' At 50 ms a tick, 10 ticks make a file dialog wait about half a second.
    ''' </summary>
    Private dialogTicks As Integer

    Public Sub Run(ByVal ParamArray steps() As Action(Of frm_zTorikomiw))
        Dim queue As New Queue(Of Action(Of frm_zTorikomiw))(steps)
        Dim t As New Threading.Thread(
            Sub()
                Dim timer As New Timer With {.Interval = 50}
                ' Exceptions in event handlers on this thread land here instead of in an error
                ' dialog, end the message loop and reach Run through crash.
                AddHandler Application.ThreadException, Sub(s, e)
                                                            crash = e.Exception
                                                            Application.ExitThread()
                                                        End Sub
                ' A WinForms timer on this thread keeps ticking inside the modal loops of message
                ' boxes and file dialogs, which is how Tick answers them.
                AddHandler timer.Tick, Sub() Tick(queue)
                timer.Start()
                Form = New frm_zTorikomiw
                Application.Run(Form)
                timer.Dispose()
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ' 30 seconds bound the whole wizard; a hang fails here before crash is checked.
        Assert.True(t.Join(30000), "wizard still running")
        If crash IsNot Nothing Then Throw New Exception("in the wizard", crash)
    End Sub

    Private Sub Tick(ByVal queue As Queue(Of Action(Of frm_zTorikomiw)))
        ' A copy is walked because clicking a button can close a form and change OpenForms.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            Select Case f.GetType().Name
                Case "MessageBoxForm"
                    ' The text is read from a private field of Mono's message box form, and Tick
                    ' returns so no step starts while a box is up.
                    Messages.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                    Find(Of Button)(f, "OK").PerformClick()
                    Return
                Case "DialogForm"
                    '一覧を作り終えるまで待つ (途中で閉じると Mono のファイルダイアログが止まる)
                    dialogTicks += 1
                    If dialogTicks < 10 Then Return
                    dialogTicks = 0
                    Dim path As String = Files.Dequeue()
                    ' Nothing presses Cancel; a path goes into the file name box, the only
                    ' DropDown combo, and Open is pressed.
                    If path Is Nothing Then
                        Find(Of Button)(f, "Cancel").PerformClick()
                    Else
                        Find(Of ComboBox)(f, Nothing).Text = path
                        Find(Of Button)(f, "Open").PerformClick()
                    End If
                    Return
                Case "WaitDialog"
                    ' The wait dialog needs no answer, so the loop goes on; Cancel is pressed only
                    ' while it is visible.
                    If CancelWait AndAlso f.Visible Then Find(Of Button)(f, "キャンセル").PerformClick()
            End Select
        Next
        If busy OrElse Form Is Nothing OrElse Not Form.Visible OrElse Not Form.Enabled Then Return
        busy = True
        ' Steps ran out while the wizard is still open; a wizard that closed by itself leaves
        ' LeftOpen False.
        If queue.Count = 0 Then
            LeftOpen = True
            Form.Close()
        Else
            Dim stepNow As Action(Of frm_zTorikomiw) = queue.Dequeue()
            ' BeginInvoke runs the step from the message loop after Tick returns; a step that
            ' opens a modal box waits there while the timer answers the box.
            Form.BeginInvoke(Sub()
                                 Try
                                     stepNow(Form)
                                     busy = False
                                 Catch ex As Exception
                                     crash = ex
                                     Application.ExitThread()
                                 End Try
                             End Sub)
        End If
    End Sub

    ''' <summary>text が Nothing なら型だけで探す (DropDown の ComboBox)。</summary>
    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal text As String) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso If(text Is Nothing, TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown, c.Text = text) Then Return c
            Dim inner As T = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>保護された On～ を呼んでイベントを起こす (Click, MouseDown, SelectionChangeCommitted)。</summary>
    Public Shared Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        ' The EventArgs type must match the On method's parameter exactly, for example
        ' MouseEventArgs for OnMouseDown, or GetMethod finds nothing and Invoke fails on Nothing.
        c.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    ''' <summary>列 col のヘッダーを押して、コンボで name を選ぶ。</summary>
    Public Shared Sub Koumoku(ByVal f As frm_zTorikomiw, ByVal col As Integer, ByVal name As String)
        Dim cell As Drawing.Rectangle = f.DG_Zousyo.GetCellBounds(0, col)
        ' The point is 5 pixels right of row 0's left edge and 5 pixels above its top, which lands
        ' in the column header.
        Raise(f.DG_Zousyo, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y - 5, 0))
        f.cmb_Koumoku.SelectedItem = name
        ' Setting SelectedItem in code does not raise SelectionChangeCommitted, so it is raised by
        ' hand.
        Raise(f.cmb_Koumoku, "OnSelectionChangeCommitted", EventArgs.Empty)
    End Sub

    ''' <summary>行を UTF-8 の CSV に書いてそのパスを返す。</summary>
    Public Shared Function Csv(ByVal ParamArray lines() As String) As String
        ' The random name keeps files from clashing; they are not deleted.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".csv")
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    Public Shared Function Desktop(ByVal name As String) As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), name)
    End Function
End Class

''' <summary>
''' SQL Server の代わりのデータフォルダに Sp_dbv70sql を作り、SQLite で直接読み書きする。
''' </summary>
Public Module Db
    ''' <summary>
    ''' Empty does not change this, so Exec still reaches the last created catalog after the stub is
    ''' pointed elsewhere.
    ''' </summary>
    Public File As String

    Public Function Create() As String
        Dim folder As String = Empty()
        ' The name matches the catalog in the program's connection string, so the stub finds it in
        ' the new folder; SQLite creates the file when the script runs.
        File = IO.Path.Combine(folder, "Sp_dbv70sql.mdf")
        Exec(IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "Sp_dbv70sql.sql")))
        Return File
    End Function

    ''' <summary>空のデータフォルダ (カタログなし) に向ける。</summary>
    Public Function Empty() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        ' The variable is process-wide, which is why the tests in this assembly do not run in
        ' parallel.
        Environment.SetEnvironmentVariable("SQLSTUB_DATA", folder)
        ' Old logs are removed so a test reads only what its own run wrote; File.Delete does
        ' nothing for a missing file.
        IO.File.Delete(Wizard.Desktop("SP_ERR_1.txt"))
        IO.File.Delete(Wizard.Desktop("SP_REPETITION.txt"))
        Return folder
    End Function

    Public Function Exec(ByVal sql As String) As Object
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & File)
            cn.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                cmd.CommandText = sql
                ' ExecuteScalar gives the first column of the first row, or Nothing when there is
                ' none.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Module

Public Module Program
    Public Function Main(ByVal args() As String) As Integer
        Main = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        ' xunit の終了監視スレッドが待ちに入るまで待つ (Mono は終了と重なると落ちることがある)
        Threading.Thread.Sleep(500)
    End Function
End Module
