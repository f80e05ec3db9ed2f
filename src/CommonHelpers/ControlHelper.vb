' Moves keyboard focus between a form's controls on Enter, Shift+Enter, Up or Down, passing over
' read-only TextBoxes and controls the caller names. It also finds a control anywhere in a control
' tree by name, and loads the server name, user ID and password from an XML file beside the
' executable into the shared fields of the Str module. Move_Enter drives NextControl, and
' NextControl's calls to SelectNextControl are what actually shift focus. FindControl wraps the
' recursive SearchCtrl.
Imports System.Runtime.InteropServices

Namespace CommonHelpers
    Module ControlHelper

        ''' <summary>
        ''' Win32 call that changes a system-wide parameter; in this module it is used only with
        ''' SPI_SETBEEP.
        ''' </summary>
        <DllImport("user32", EntryPoint:="SystemParametersInfo")> _
        Private Function SystemParametersInfo(ByVal uAction As UInteger,
                ByVal uParam As UInteger,
                <MarshalAs(UnmanagedType.LPStr)> ByVal lpvParam As String,
                ByVal fuWinIni As UInteger) As Boolean
        End Function

        ''' <summary>
        ''' Win32 action code for switching the warning beeper on or off; the on/off choice travels
        ''' in uParam.
        ''' </summary>
        Dim SPI_SETBEEP As UInteger = &H2

        ''' <summary>
        ''' Meant to be called from a key handler, and any key other than Enter, Up or Down returns
        ''' at once. Direction comes from Shift alone: False moves forward and True moves backward,
        ''' whichever accepted key was pressed. Keys.Return and Keys.Enter are the same value, so
        ''' Shift+Enter already passes the first test.
        ''' </summary>
        Public Sub Move_Enter(ByVal frm As Form, _
                          ByVal KeyCode As Keys, _
                          Optional ByVal Shift As Boolean = False, _
                          Optional ByVal NotMoveEnterCtl() As String = Nothing)
            Dim next_ctrl As Control
            Dim bfoward As Boolean   '次へ？

            'Enter or Shift+Enterの時
            If KeyCode = Keys.Enter Or (KeyCode = Keys.Return And Shift = True) Then
            ElseIf KeyCode = Keys.Down Or KeyCode = Keys.Up Then

            Else
                Exit Sub
            End If

            If Shift = False Then
                bfoward = True
                next_ctrl = NextControl(frm, bfoward)

                '次へ進めないコントロールの場合、さらに次のコントロールに行く
                If Not IsNothing(NotMoveEnterCtl) Then
                    ' The skip list is walked once, in order, and each name is compared with the
                    ' control that has focus at that moment. A match advances focus one more step,
                    ' so the control reached by that step is only checked against the names still
                    ' to come.
                    For i As Integer = 0 To NotMoveEnterCtl.Length - 1
                        If next_ctrl.Name = NotMoveEnterCtl(i) Then
                            next_ctrl = NextControl(frm, bfoward)
                        End If
                    Next
                End If
            Else
                bfoward = False
                next_ctrl = NextControl(frm, bfoward)

                '次へ進めないコントロールの場合、さらに次のコントロールに行く
                If Not IsNothing(NotMoveEnterCtl) Then
                    ' Same skip pass, but the names are walked from last to first for the backward
                    ' direction.
                    For i As Integer = NotMoveEnterCtl.Length - 1 To 0 Step -1
                        If next_ctrl.Name = NotMoveEnterCtl(i) Then
                            next_ctrl = NextControl(frm, bfoward)
                        End If
                    Next
                End If
            End If

            ' With uParam 0 this asks Windows to turn the warning beeper off. The setting is
            ' system-wide and the returned result is ignored.
            SystemParametersInfo(SPI_SETBEEP, 0, Nothing, 0)
        End Sub

        ''' <summary>
        ''' 現在のコントロールから次のフォーカスへ移行されるコントロールを返す
        ''' </summary>
        ''' <param name="frm">現在のフォーム</param>
        ''' <param name="bFoward">Shift＋Enter時→False</param>
        Private Function NextControl(ByVal frm As Form, ByVal bFoward As Boolean) As Control


            ' firstCtrl records the first control landed on, so the loop can stop after a full
            ' cycle. If every tab stop is a read-only TextBox, the loop ends back at that first
            ' control and returns it.
            Dim firstCtrl As Control = Nothing
            Do
                ' Tab-stop-only, nested and wrap are all True, and the call moves real focus, so
                ' ActiveControl is read back afterwards. For example, from a field followed by a
                ' read-only TextBox and then an editable one, the first pass lands on the
                ' read-only box and the second on the editable box, which is returned.
                frm.SelectNextControl(frm.ActiveControl, bFoward, True, True, True)
                NextControl = frm.ActiveControl
                '一巡したら抜ける
                If NextControl Is firstCtrl Then Exit Do
                If firstCtrl Is Nothing Then firstCtrl = NextControl

                'テキストボックスの場合、ReadOnlyがTrueならさらに次のコントロールに行く
                Select Case NextControl.GetType().Name

                    ' Matched by exact type name, so ReadOnly is checked only for the TextBox
                    ' class itself; derived classes fall to Case Else and are accepted.
                    Case "TextBox"
                        If CType(NextControl, TextBox).ReadOnly = True Then
                            '次へ
                        Else
                            Exit Do
                        End If

                    Case Else
                        Exit Do

                End Select

            Loop

        End Function

        '再帰処理使用　コントロール検索
        Public Function FindControl(ByRef ParentsCtrl As Control, _
                                    ByVal FindCtrlName As String) As Control

            'コントロール検索
            Dim bFind As Boolean
            ' Stays Nothing when SearchCtrl finds no match, so the caller gets Nothing for an
            ' unknown name.
            Dim FindCtrl As Control
            Dim Ctrl As Control


            'コントロール検索
            bFind = SearchCtrl(ParentsCtrl, FindCtrlName, Ctrl)


            '見つかればSetしておく
            If bFind = True Then
                '見つかった時
                FindCtrl = Ctrl
            Else
                '見つからなかった時空白を返す
            End If

            Return FindCtrl

        End Function

        ''' <summary>
        ''' Depth-first search in pre-order: each child's name is tested before its own children are
        ''' searched. The first match in that order is written to FindCtrl and ends the search at
        ''' every level. When nothing matches, it returns False and leaves FindCtrl untouched.
        ''' </summary>
        Private Function SearchCtrl(ByVal ParentsCtrl As Control,
            ByVal FindCtrlName As String, _
            ByRef FindCtrl As Control) As Boolean
            Dim ctrlCnt As Integer
            Dim Ctrl As Control

            '既定値
            ctrlCnt = ParentsCtrl.Controls.Count
            SearchCtrl = False

            'コントロール検索(親)
            For i As Integer = 0 To ctrlCnt - 1
                Ctrl = ParentsCtrl.Controls.Item(i)

                If FindCtrlName = Ctrl.Name Then
                    SearchCtrl = True
                    FindCtrl = Ctrl
                    Exit For
                End If

                'コントロール有の時
                If Ctrl.Controls.Count > 0 Then
                    If SearchCtrl(Ctrl, FindCtrlName, FindCtrl) = True Then
                        SearchCtrl = True
                        Exit For
                    End If
                End If
            Next

        End Function

        'Config項目
        Public Sub GetConfigData()

            Dim objXMLDoc As System.Xml.XmlDocument
            Dim Root As System.Xml.XmlElement
            Dim el As System.Xml.XmlElement
            Dim No As Long

            objXMLDoc = New System.Xml.XmlDocument()
            objXMLDoc.XmlResolver = Nothing
            ' The file is loaded before the Try, so a missing or malformed file raises to the
            ' caller instead of reaching the message box.
            objXMLDoc.Load(Application.StartupPath & "\SpConfig.xml")

            Try
                '最上位ノードの取得
                Root = objXMLDoc.DocumentElement
                'ルートノードに含まれる一番上のメニューノードを取得する
                el = CType(Root.FirstChild, System.Xml.XmlElement)

                'ルートノードの持っている兄弟要素を調べてその数だけ繰り返し
                For No = 0 To Root.ChildNodes.Count - 1

                    ' Values are taken by position, not by element name: the root's first child
                    ' gives ServerName, the second UserID and the third Password, each from its
                    ' first child node's Value. Any further children are stepped over, and these
                    ' assignments overwrite the Str module defaults. A non-element child such as a
                    ' comment makes the CType throw InvalidCastException, which this Catch does
                    ' not handle.
                    Select Case No
                        Case 0
                            ServerName = el.ChildNodes(0).Value
                        Case 1
                            UserID = el.ChildNodes(0).Value
                        Case 2
                            Password = el.ChildNodes(0).Value
                    End Select

                    '次ノードに
                    el = CType(el.NextSibling, System.Xml.XmlElement)

                Next No

                objXMLDoc = Nothing
            Catch ex As System.Xml.XmlException
                MessageBox.Show(ex.Message)
                Exit Sub
            End Try

        End Sub

    End Module
End Namespace
