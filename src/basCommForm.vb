Option Explicit On

''' <summary>
''' フォーム・コントロール共通処理
''' </summary>
Module basCommForm

    ''' <summary>
    ''' ウィンドウの位置と大きさを「プログラム名_フォーム名_Form.ini」から戻す(eGet)・に保存する(eSave)。
    ''' 呼び出し側が空けている引数は、ここでは使わない。
    ''' </summary>
    ''' <param name="bolInScreen">戻す時、画面の作業領域の中に収める</param>
    ''' <param name="bolSize">位置に加えて大きさも扱う</param>
    Public Sub pGetSaveFormSetting(ByVal eGetSave As eGetSave, ByVal frm As Form,
                                   Optional ByVal bolInScreen As Boolean = False,
                                   Optional ByVal objUnused4 As Object = Nothing,
                                   Optional ByVal bolSize As Boolean = False,
                                   Optional ByVal objUnused6 As Object = Nothing,
                                   Optional ByVal objUnused7 As Object = Nothing,
                                   Optional ByVal objUnused8 As Object = Nothing,
                                   Optional ByVal objUnused9 As Object = Nothing,
                                   Optional ByVal objUnused10 As Object = Nothing)
        ' One file per program name and form Name, so two forms share settings only if their Name
        ' values match.
        Dim strFile As String = pAdd_PathFile(pGetPathAppPathSetting(),
                                              pGetApp2RouteExecuteName() & "_" & frm.Name & "_Form.ini")
        Dim rect As Rectangle

        If eGetSave = eGetSave.eSave Then
            ' RestoreBounds holds the normal-state rectangle while the form is minimized or
            ' maximized. Saving from a maximized window therefore stores the size it returns to.
            rect = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
            ' Each line is KEY:value. The reader below splits on the colon and accepts exactly two
            ' parts.
            IO.File.WriteAllLines(strFile, {"LEFT:" & rect.Left, "TOP:" & rect.Top,
                                            "WIDTH:" & rect.Width, "HEIGHT:" & rect.Height})
            Return
        End If

        ' Without a saved file, the form keeps the position set by its designer or StartPosition.
        If Not IO.File.Exists(strFile) Then Return
        ' Starting from the current bounds means keys missing from the file keep their present
        ' values. So do WIDTH and HEIGHT when bolSize is False.
        rect = frm.Bounds
        For Each strLine As String In IO.File.ReadAllLines(strFile)
            Dim strItem() As String = strLine.Split(":"c)
            If strItem.Length <> 2 Then Continue For
            Select Case strItem(0)
                ' pIn2Number gives 0 for text that is not a number, so a damaged value moves the
                ' edge to 0 instead of throwing.
                Case "LEFT" : rect.X = CInt(pIn2Number(strItem(1)))
                Case "TOP" : rect.Y = CInt(pIn2Number(strItem(1)))
                Case "WIDTH" : If bolSize Then rect.Width = CInt(pIn2Number(strItem(1)))
                Case "HEIGHT" : If bolSize Then rect.Height = CInt(pIn2Number(strItem(1)))
            End Select
        Next
        If bolInScreen Then
            ' Uses the screen that holds the largest part of the restored rectangle.
            Dim rectScreen As Rectangle = Screen.FromRectangle(rect).WorkingArea
            ' The size is clipped first so the position clamp has room. With a work area 1920
            ' wide, a form 800 wide at X 1500 moves to X 1120.
            rect.Width = Math.Min(rect.Width, rectScreen.Width)
            rect.Height = Math.Min(rect.Height, rectScreen.Height)
            rect.X = Math.Max(rectScreen.Left, Math.Min(rect.X, rectScreen.Right - rect.Width))
            rect.Y = Math.Max(rectScreen.Top, Math.Min(rect.Y, rectScreen.Bottom - rect.Height))
        End If
        ' Without Manual, the form's StartPosition could override these Bounds when the form is
        ' first shown.
        frm.StartPosition = FormStartPosition.Manual
        frm.Bounds = rect
    End Sub

    ''' <summary>
    ''' 処理中はフォームのボタンを使えなくし、終われば戻す。
    ''' </summary>
    ''' <param name="bolTextBox">テキストボックスも同じにする</param>
    ''' <param name="bolWaitCursor">使えない間は待ちカーソルにする</param>
    Public Sub pEnabledCommandBoutton(ByVal frm As Control, ByVal bolEnabled As Boolean,
                                      Optional ByVal bolTextBox As Boolean = False,
                                      Optional ByVal bolWaitCursor As Boolean = False)
        For Each ctl As Control In frm.Controls
            ' A Button or TextBox is changed and not searched into. Any other control with
            ' children, such as a panel, is walked recursively, so nested buttons are reached.
            If TypeOf ctl Is Button OrElse (bolTextBox AndAlso TypeOf ctl Is TextBox) Then
                ctl.Enabled = bolEnabled
            ElseIf ctl.HasChildren Then
                ' Passes False for the cursor, so only the outermost control's cursor changes.
                pEnabledCommandBoutton(ctl, bolEnabled, bolTextBox, False)
            End If
        Next
        ' Called with False before the work and True after, this switches the cursor to wait and
        ' back to default.
        If bolWaitCursor Then frm.Cursor = If(bolEnabled, Cursors.Default, Cursors.WaitCursor)
    End Sub

    ''' <summary>
    ''' 処理中のメッセージをラベルに表示する・消す。
    ''' </summary>
    ''' <param name="intPaintCount">表示させるためにウィンドウを再描画させる回数</param>
    Public Sub pShowMessageLabel(ByVal frm As Form, ByVal lbl As Label, ByVal bolShow As Boolean,
                                 ByVal strMsg As String, Optional ByVal intPaintCount As Integer = 1)
        lbl.Text = strMsg
        lbl.Visible = bolShow
        ' Bringing the label to the front keeps overlapping controls from hiding the message.
        If bolShow Then lbl.BringToFront()
        ' Each pass lets the form paint once. With intPaintCount of 0 or less, no messages are
        ' processed, so the label may not appear until the caller's work ends.
        For intI As Integer = 1 To intPaintCount
            pDoevents()
        Next
    End Sub

    ''' <summary>
    ''' リストボックスに項目を追加する。呼び出し側が False にしている引数は、ここでは使わない。
    ''' </summary>
    ''' <param name="bolNoDuplicate">同じ項目があれば追加しない</param>
    ''' <param name="bolNoEmpty">空なら追加しない</param>
    ''' <param name="bolTrim">前後の空白を除いて追加する</param>
    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal lst As ListBox,
                               ByVal bolNoDuplicate As Boolean, ByVal bolUnused4 As Boolean,
                               ByVal bolNoEmpty As Boolean, ByVal bolUnused6 As Boolean,
                               ByVal bolUnused7 As Boolean, ByVal bolUnused8 As Boolean,
                               ByVal bolTrim As Boolean)
        ' Trimming happens before the empty and duplicate checks, so " a " and "a" are the same
        ' item when bolTrim is set.
        If bolTrim Then strItem = strItem.Trim
        If bolNoEmpty AndAlso strItem.Length = 0 Then Return
        ' Strings are compared by value and with case, so "A" and "a" are both added.
        If bolNoDuplicate AndAlso lst.Items.Contains(strItem) Then Return
        lst.Items.Add(strItem)
    End Sub

    ''' <summary>
    ''' 作成ログのリストボックスに1行追加する。エラーの行には "[ERROR] : " を付ける。
    ''' </summary>
    Public Sub pPutLogListBox(ByVal strMsg As String, ByVal bolErr As Boolean, ByVal lst As ListBox)
        lst.Items.Add(If(bolErr, "[ERROR] : ", "") & strMsg)
        ' Selecting the last row scrolls the list so the newest line stays in view.
        lst.SelectedIndex = lst.Items.Count - 1
    End Sub

    ''' <summary>
    ''' リストボックスの行をログフォルダのファイルに書き出し、そのパスを strLogFile に返す。
    ''' 呼び出し側が空けている引数は、ここでは使わない。
    ''' </summary>
    ''' <param name="bolAppend">同名のファイルがあれば追記する</param>
    ''' <param name="bolOpen">書き出したファイルを開く</param>
    Public Sub pListBoxLogPutToFileLog(ByVal frm As Form, ByVal lst As ListBox,
                                       ByVal bolAppend As Boolean, ByVal bolOpen As Boolean,
                                       ByVal strName As String, ByRef strLogFile As String,
                                       ByVal strUnused7 As String)
        ' Each item is written via ToString. The full path, with its timestamped name, comes back
        ' in strLogFile even when bolOpen is False.
        strLogFile = pLogPutToFile(lst.Items.Cast(Of Object).Select(Function(o) o.ToString), strName, bolAppend)
        If bolOpen Then pOpenExplorer(strLogFile)
    End Sub

    ''' <summary>
    ''' 終了時、処理ログのリストボックスの行をログフォルダに書き出す。
    ''' </summary>
    Public Sub pLogListBoxPutToFile(ByVal lst As ListBox)
        If lst.Items.Count = 0 Then Return
        ' The file name starts with the program name and ends with the time to the second, so each
        ' exit normally writes a new file.
        pLogPutToFile(lst.Items.Cast(Of Object).Select(Function(o) o.ToString), pGetApp2RouteExecuteName())
    End Sub

End Module
