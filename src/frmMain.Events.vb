' Event handlers and helpers for the main form of a tool that uses Npgsql to connect to
' PostgreSQL, confirm that an M_PARTITION_INFO table exists, list tables into grids, let the user
' edit each table's partition start value and interval, and generate partition tables. The usual
' order is connect, then verify, then list, then edit or create; AutoRunApp runs the same steps
' without user input. Most long-running handlers share the mbolEvents flag as a re-entry guard and
' clear it at a common exit label. The mbolSetData and mbolGridEventsIni flags are raised while
' code fills controls, so the change handlers do not treat that filling as a user edit. Lines
' written by AddLog carry an error marker that the owner-drawn list boxes detect and paint red.
Imports System.Windows.Forms.ListBox
Imports Npgsql
Imports NpgsqlTypes

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "フィールド"

    'テーブル項目情報

#End Region

#Region "イベント"

#Region "「PostgreSQLへ接続」ボタン(cmdPostgreSQLConnect)Click"
    ''' <summary>
    ''' Checks the connection input, connects, confirms M_PARTITION_INFO, then loads the table list.
    ''' lstDbListL_DoubleClick also calls it directly. Each step that fails jumps to the shared exit
    ''' label, so the button, message and flag cleanup runs on every path after the guard.
    ''' </summary>
    Private Sub cmdPostgreSQLConnect_Click(sender As Object, e As EventArgs) Handles cmdPostgreSQLConnect.Click
        ' Another guarded handler is already running; returning here skips the exit label, so
        ' mbolEvents stays as that handler set it.
        If mbolEvents = True Then Exit Sub
        mbolEvents = True
        ' Disabled up front so that any failure below leaves it disabled; the exit label reads
        ' this state to decide which panel to unlock.
        Me.panTableInfo.Enabled = False

        pRetVal = NPGChkInput() 'データの妥当性をチェックする
        If pRetVal = eRetCode.failed Then
            GoTo PostgreSQLConnect_Exit
        End If

        ' Called with False here and with True at the exit label, bracketing the connection work.
        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, Me.lblMessage, True, "PostgreSQL.接続中です...", 3)

        'DBへ接続する
        pRetVal = NPGConnection()
        If pRetVal = eRetCode.failed Then
            Me.panTableInfo.Enabled = False
            GoTo PostgreSQLConnect_Exit
        End If

        'M_PARTITION_INFO の存在を確認する
        pRetVal = NPGCurrentDBTo_M_PARTITION_INFO()
        If pRetVal = eRetCode.failed Then
            GoTo PostgreSQLConnect_Exit
        End If
        'エラー無しであれば、下のパネルを表示させる
        Me.panTableInfo.Enabled = True

        ' Clears the previous table's edit values before the new list loads; mbolSetData is raised
        ' inside, so cmdUpdate does not reappear.
        ClearTextBoxTableInfo()

        'テーブル一覧を取得する
        pShowMessageLabel(Me, Me.lblMessage, True, "一覧取得中です...", 3)
        Call NPGGetTABLE_PARTITION()

' Reached on success and on failure. The two panels always end in opposite states: after a good
' connect, panPostgreSQL is locked so the connection settings cannot change; after a failure, it
' is unlocked for correction.
PostgreSQLConnect_Exit:

        If Me.panTableInfo.Enabled = False Then
            Me.panPostgreSQL.Enabled = True
        Else
            Me.panPostgreSQL.Enabled = False
        End If
        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, Me.lblMessage, False, "接続中です...", 3)

        ' Resets both grids' cursors to the form's own cursor once the work is done.
        Me.objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor

        mbolEvents = False
    End Sub
#End Region

#Region "「処理ログ」ボタン(cmdLog)Click"
    Private Sub cmdLog_Click(sender As Object, e As EventArgs) Handles cmdLog.Click
        Dim strPathLog As String

        ' Opens the application's log folder in Explorer.
        strPathLog = pGetFolderAppPathLog()
        pOpenExplorer(strPathLog)
    End Sub
#End Region

#Region "「DBリスト」ボタン(cmdPostgreSQLOpenDBlist)Click"
    Private Sub cmdPostgreSQLOpenDBlist_Click(sender As Object, e As EventArgs) Handles cmdPostgreSQLOpenDBlist.Click
        ' Toggles the saved-connection list; it takes focus only when it has just been shown.
        Me.lstDbList.Visible = Not Me.lstDbList.Visible
        If Me.lstDbList.Visible = False Then Exit Sub
        Me.lstDbList.Focus()
    End Sub
#End Region

#Region "「再読込」ボタン(cmdSearch)Click"
    ''' <summary>
    ''' Reloads the table list on the current connection and hides panDDL during the reload. Unlike
    ''' the connect handler, it clears mbolEvents before the buttons are re-enabled.
    ''' </summary>
    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        If mbolEvents = True Then Exit Sub
        mbolEvents = True

        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, Me.lblMessage, True, "一覧取得中です...", 3)

        Me.panDDL.Visible = False
        'テーブル一覧を取得する
        Call NPGGetTABLE_PARTITION()

        mbolEvents = False

        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, Me.lblMessage, False, "接続中です...", 3)

        Me.objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor
    End Sub
#End Region

#Region "「強制実行クリア」ボタン(cmdDDLDirectOK)Click"
    Private Sub cmdDDLDirectOK_Click(sender As Object, e As EventArgs) Handles cmdDDLDirectOK.Click

        ' Toggles the interval-type combo. The interval number box is then set read-only exactly
        ' when the combo is disabled, so the two become editable or locked together; for example,
        ' disabled → enabled makes the number box writable.
        Me.cmbIntervalType.Enabled = Not Me.cmbIntervalType.Enabled
        Me.txtIntervalNum.ReadOnly = Not Me.cmbIntervalType.Enabled
        Me.txtIntervalNum.Focus()
    End Sub
#End Region

#Region "「反映」ボタン(cmdUpdate)Click"
    ''' <summary>
    ''' Saves edits to the row shown in the text boxes. ChkData fills rInfTable and validates it; if
    ''' nothing differs from the grid's stored values, the button is hidden without writing. A
    ''' successful write hides the button; a failed write leaves it visible so the user can retry.
    ''' </summary>
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        If mbolEvents = True Then Exit Sub
        mbolEvents = True
        Dim intRowNo As Integer
        Dim rInfTable As pinfTableNPG

        ' The row number held in txtRowNo is used as the grid row index for every read in ChkData.
        intRowNo = pIn2Number(Me.txtRowNo.Text)

        rInfTable = New pinfTableNPG
        pRetVal = ChkData(intRowNo, rInfTable) 'データの妥当性をチェックする
        If pRetVal = eRetCode.failed Then
            GoTo cmdUpdate_Click_Exit
        End If

        ' bolChageData is set by ChkData when the start value, interval type or interval number
        ' differs from the row's stored values.
        If rInfTable.bolChageData = False Then
            Me.cmdUpdate.Visible = False
            GoTo cmdUpdate_Click_Exit
        End If

        pRetVal = NPGWriteM_PARTITION_INFO(rInfTable)
        If pRetVal = eRetCode.failed Then
        Else
            Me.cmdUpdate.Visible = False
        End If

        ' Reached only after a write was attempted; the validation-failure and no-change paths
        ' jump past it.
        Me.txtIntervalNum.Focus()

cmdUpdate_Click_Exit:

        mbolEvents = False
    End Sub
#End Region

#Region "「コピー」ボタン(cmdCopy)Click"
    ''' <summary>
    ''' After confirmation, passes the current grid row's index to NPGCopyMPARTITON_INFO. Per the
    ''' prompt, this applies the row's settings to unregistered rows with the same field name and
    ''' type. An empty grid exits before any prompt.
    ''' </summary>
    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        If mbolEvents = True Then Exit Sub
        mbolEvents = True

        If Me.objGrid.RowCount = 0 Then
            GoTo cmdCopy_Click_Exit
        End If

        Dim strMsg As String = ""
        Dim intMsgAnswer As MsgBoxResult = MsgBoxResult.No

        strMsg = "同一の条件(フィールド名/型)で、"
        strMsg += vbCrLf & "_M_PARTITION_INFO.が未登録のものに"
        strMsg += vbCrLf & "同じ値を更新します."

        intMsgAnswer = MessageBox.Show(Me, strMsg, "確認",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        ' MessageBox.Show returns a DialogResult; comparing it with MsgBoxResult.No works because
        ' both enums give No the value 7.
        If intMsgAnswer = MsgBoxResult.No Then
            GoTo cmdCopy_Click_Exit
        End If

        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, Me.lblMessage, True, "複写中です...", 3)

        'コピー処理実行
        pRetVal = NPGCopyMPARTITON_INFO(Me.objGrid.CurrentCell.RowIndex)
        If pRetVal = eRetCode.failed Then
            GoTo cmdCopy_Click_Exit
        End If

cmdCopy_Click_Exit:

        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, Me.lblMessage, False, "接続中です...", 3)

        Me.objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor

        mbolEvents = False
    End Sub
#End Region

#Region "「DB切断」ボタン(cmdDisConnect)Click"
    Private Sub cmdDisConnect_Click(sender As Object, e As EventArgs) Handles cmdDisConnect.Click
        ' Closes and disposes the connection, then resets the form to its pre-connect state. If
        ' any step throws, the exception is swallowed and the later resets in the block are
        ' skipped.
        Try
            pNpgConn.Close()
            pNpgConn.Dispose()
            Me.panPostgreSQL.Enabled = True
            ClearTextBoxTableInfo()
            GridIni()
            GridIniM()
            ' Makes panTableInfo the opposite of panPostgreSQL, matching the rule kept by the
            ' connect handler.
            Me.panTableInfo.Enabled = Not (Me.panPostgreSQL.Enabled)
            Me.cmdExcel.Visible = False
            Me.txtNpgSQLHostName.Focus()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "「クリア」ボタン(cmdPostgreSQLClear)Click"
    Private Sub cmdPostgreSQLClear_Click(sender As Object, e As EventArgs) Handles cmdPostgreSQLClear.Click
        ' Empties the connection boxes and restores the port to 5432, PostgreSQL's default.
        ClearTextBoxNPGConnect()
        Me.txtNpgSQLHostName.Focus()
    End Sub
#End Region

#Region "全選択ボタン(cmdSelectAll)Click"
    Private Sub cmdSelectAll_Click(sender As Object, e As EventArgs) Handles cmdSelectAll.Click
        ' An empty list skips the loop but still returns focus to the list.
        If Me.lstTables.Items.Count = 0 Then
            GoTo cmdSelectAll_Click_Exit
        End If

        For intRow As Integer = 0 To Me.lstTables.Items.Count - 1
            Me.lstTables.SetItemChecked(intRow, True)
        Next

cmdSelectAll_Click_Exit:

        Me.lstTables.Focus()
    End Sub
#End Region

#Region "全解除ボタン(cmdUnSelectAll)Click"
    Private Sub cmdUnSelectAll_Click(sender As Object, e As EventArgs) Handles cmdUnSelectAll.Click
        ' Same as select-all, but unchecks every entry.
        If Me.lstTables.Items.Count = 0 Then
            GoTo cmdUnSelectAll_Click_Exit
        End If

        For intRow As Integer = 0 To Me.lstTables.Items.Count - 1
            Me.lstTables.SetItemChecked(intRow, False)
        Next

cmdUnSelectAll_Click_Exit:

        Me.lstTables.Focus()
    End Sub
#End Region

#Region "「作成」ボタン(cmdDDLCleate)Click"
    ''' <summary>
    ''' Creates partition tables for the checked entries in lstTables. When mbolAutoRun is True, no
    ''' dialogs are shown and the confirmation counts as Yes, so an unattended run cannot block on a
    ''' prompt.
    ''' </summary>
    Private Sub cmdDDLCleate_Click(sender As Object, e As EventArgs) Handles cmdDDLCleate.Click
        If mbolEvents = True Then Exit Sub
        mbolEvents = True
        Dim strMsg As String = ""
        Dim varMegRtn As MsgBoxResult = MsgBoxResult.No

        If Me.lstTables.CheckedItems.Count = 0 Then
            strMsg = "処理対象が選択されていません."

            ' In auto-run mode, an empty selection exits silently; only interactive use shows the
            ' error box.
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMsg, "確認",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            GoTo cmdDDLCleate_Click_Exit
        End If

        strMsg = "PARTITIONテーブルを作成します."
        ' The confirmation gains a line warning that output goes straight to the database when
        ' chkDDLCreateServer is checked.
        If Me.chkDDLCreateServer.Checked = True Then strMsg += vbCrLf & "DBに直接書き込みします."

        If mbolAutoRun = True Then
            varMegRtn = MsgBoxResult.Yes
        Else
            varMegRtn = MessageBox.Show(Me, strMsg, "確認",
                          MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If

        If varMegRtn = MsgBoxResult.No Then
            GoTo cmdDDLCleate_Click_Exit
        End If

        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, Me.lblMessage, True, "作成中です...", 3)

        'テーブル作成

        pRetVal = NPGCreatePARTITIONTable()
        If pRetVal = eRetCode.failed Then
            GoTo cmdDDLCleate_Click_Exit
        End If

cmdDDLCleate_Click_Exit:

        pEnabledCommandBoutton(Me, True, False, True)
        pShowMessageLabel(Me, Me.lblMessage, False, "接続中です...", 3)

        Me.objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor

        mbolEvents = False
    End Sub
#End Region

#Region "「処理ログ」ボタン(cmdOpenDDLFileLog)Click"
    Private Sub cmdOpenDDLFileLog_Click(sender As Object, e As EventArgs) Handles cmdOpenDDLFileLog.Click
        ' A blank path does nothing; otherwise the trimmed path from txtDDLCreateLogFile is opened
        ' in Explorer.
        If Me.txtDDLCreateLogFile.Text.Trim.Length = 0 Then
            GoTo cmdOpenDDLFileLog_Click_Exit
        End If

        'エクスプローラーで開く
        pOpenExplorer(Me.txtDDLCreateLogFile.Text.Trim)

cmdOpenDDLFileLog_Click_Exit:
    End Sub
#End Region

#Region "「DBリスト」リストボックス(lstDbListL)DoubleClick"
    Private Sub lstDbListL_DoubleClick(sender As Object, e As EventArgs) Handles lstDbList.DoubleClick
        ' Ignored until mbolShown is True, so double-clicks before that cannot start a connection.
        If mbolShown = False Then Exit Sub

        If Me.lstDbList.Items.Count = 0 Then Exit Sub
        If Me.lstDbList.SelectedIndex = -1 Then Exit Sub

        ' Copies the selected entry into the connection boxes, hides the list, then runs the
        ' connect handler. That handler's own mbolEvents guard still applies.
        Call SetDbListToTextBox()
        Me.txtNpgSQLHostName.Focus()
        Me.lstDbList.Visible = False

        Call cmdPostgreSQLConnect_Click(sender, e)
    End Sub
#End Region

#Region "「DBリスト」リストボックス(lstDbList)Click"
    Private Sub lstDbList_Click(sender As Object, e As EventArgs) Handles lstDbList.Click
        ' A single click only fills the connection boxes from the selected entry; it does not
        ' connect.
        If Me.lstDbList.Items.Count = 0 Then
            Exit Sub
        End If
        If Me.lstDbList.SelectedIndex = -1 Then
            Exit Sub
        End If
        '選択されているDBの値をセットする
        Call SetDbListToTextBox()
    End Sub
#End Region

#Region "処理ログリストボックス(lstLog)DrawItem"
    ''' <summary>
    ''' Owner-draws the log list. Lines containing the "[ERROR] : " marker, which AddLog adds, are
    ''' painted in red text on light gray. Selected lines and lines without the marker keep the
    ''' standard background and are drawn in the list's fore color.
    ''' </summary>
    Private Sub lstLog_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstLog.DrawItem

        ' Index -1 is sent when the list has no item to draw.
        If e.Index = -1 Then
            Return
        End If
        Try
            Dim b As Brush = New SolidBrush(lstLog.ForeColor)
            e.DrawBackground()
            Dim str As String = lstLog.Items(e.Index)
            Dim i As Integer = str.IndexOf("[ERROR] : ")
            ' Both operands of the non-short-circuit Or are evaluated; a selected error line falls
            ' into the default branch, so the selection highlight wins over the error colors.
            If i = -1 Or (e.State And DrawItemState.Selected) <> 0 Then
            Else
                ' The own SolidBrush is disposed before switching to the shared Brushes.Red. The
                ' check after drawing disposes only a brush this handler created, never the shared
                ' one.
                b.Dispose()
                b = Brushes.Red
                e.Graphics.FillRectangle(Brushes.LightGray,
                    New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
            e.Graphics.DrawString(str, e.Font,
                    b, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            If b IsNot Brushes.Red Then b.Dispose()

            e.DrawFocusRectangle()
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "「作成説明」リストボックス(lstLogCreate)DrawItem"
    ''' <summary>
    ''' Same drawing rules as the log list, applied to lstLogCreate with its own fore color.
    ''' </summary>
    Private Sub lstLogCreate_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstLogCreate.DrawItem
        If e.Index = -1 Then
            Return
        End If
        Try
            Dim b As Brush = New SolidBrush(lstLogCreate.ForeColor)
            e.DrawBackground()
            Dim str As String = lstLogCreate.Items(e.Index)
            Dim i As Integer = str.IndexOf("[ERROR] : ")
            If i = -1 Or (e.State And DrawItemState.Selected) <> 0 Then

            Else
                b.Dispose()
                b = Brushes.Red
                e.Graphics.FillRectangle(Brushes.LightGray,
                    New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
            e.Graphics.DrawString(str, e.Font,
                    b, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            If b IsNot Brushes.Red Then b.Dispose()

            e.DrawFocusRectangle()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "リストGridオブジェクト(objGrid)RowEnter"
    ''' <summary>
    ''' When the user moves to another row, copies that row into the edit boxes. mbolGridEventsIni
    ''' is held True during the copy so the change handlers do not show cmdUpdate, and the earlier
    ''' value is restored at the exit label.
    ''' </summary>
    Private Sub objGrid_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles objGrid.RowEnter
        Dim bolGrid As Boolean

        bolGrid = mbolGridEventsIni

        ' Skipped while mbolReadData is set.
        If mbolReadData = True Then
            GoTo ObjGriEvents_Exit
        End If

        If Me.objGrid.Rows.Count = 0 Then GoTo ObjGriEvents_Exit
        ' Skipped when txtRowNo already names this row, so moving back to the displayed row does
        ' not reload or overwrite its boxes.
        If pIn2Number(Me.txtRowNo.Text) = e.RowIndex Then GoTo ObjGriEvents_Exit

        Try
            mbolGridEventsIni = True
            SetGridCurrRowToTextBox(e.RowIndex, False)
        Catch ex As Exception
        End Try

ObjGriEvents_Exit:

        mbolGridEventsIni = bolGrid

    End Sub
#End Region

#Region "リストGridオブジェクト(objGridM)RowEnter"
    ''' <summary>
    ''' Shows the COL_R_EXPRESSION value of the entered objGridM row in lblMessageStatus, unless
    ''' mbolPutExcel is set. The label is hidden first, so during data reads or on an empty grid it
    ''' stays hidden.
    ''' </summary>
    Private Sub objGridM_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles objGridM.RowEnter
        Dim bolGrid As Boolean

        bolGrid = mbolGridEventsIni

        If mbolPutExcel = True Then
        Else
            Me.lblMessageStatus.Visible = False
        End If
        If mbolReadData = True Then
            GoTo ObjGriEvents_Exit
        End If

        If Me.objGridM.Rows.Count = 0 Then GoTo ObjGriEvents_Exit

        Try
            mbolGridEventsIni = True
            If mbolPutExcel = True Then
            Else
                ' pIn2String turns the cell value into a string, passing an empty string as the
                ' third argument.
                Me.lblMessageStatus.Text = pIn2String(Me.objGridM.Item(COL_R_EXPRESSION, e.RowIndex).Value, False, "", False)
                Me.lblMessageStatus.Visible = True
            End If

        Catch ex As Exception

        End Try

ObjGriEvents_Exit:
        mbolGridEventsIni = bolGrid
    End Sub
#End Region

#Region "テキストテキストボックス(TextChanged)"
    Private Sub textBox_TextChanged(sender As Object, e As EventArgs) Handles txtStartValue.TextChanged, txtIntervalNum.TextChanged
        ' Only edits made while neither flag is raised count as user changes; programmatic fills
        ' leave cmdUpdate hidden.
        If mbolGridEventsIni = True Then
            Exit Sub
        End If
        If mbolSetData = True Then
            Exit Sub
        End If

        Me.cmdUpdate.Visible = True
    End Sub
#End Region


#Region "「間隔タイプ」コンボボックス(cmbIntervalType)選択変更"
    Private Sub cmbIntervalType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbIntervalType.SelectedIndexChanged
        ' Follows the same suppression rule as the text boxes, then moves focus to the interval
        ' number, the usual next edit.
        If mbolGridEventsIni = True Then
            Exit Sub
        End If
        If mbolSetData = True Then
            Exit Sub
        End If

        Me.cmdUpdate.Visible = True
        Me.txtIntervalNum.Focus()
    End Sub
#End Region

#Region "「作業中」チェックボックス(chkUnderCreate)チェック状態変更"
    Private Sub chkUnderCreate_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnderCreate.CheckedChanged
        ' A checked box is highlighted light green; unchecking restores panDDL's background color.
        If Me.chkUnderCreate.Checked = True Then
            Me.chkUnderCreate.BackColor = Color.LightGreen
        Else
            Me.chkUnderCreate.BackColor = Me.panDDL.BackColor
        End If
    End Sub
#End Region

#Region "「DBに直接書き込み」チェックボックス(chkDDLCreateServer)チェック状態変更"
    Private Sub chkDDLCreateServer_CheckedChanged(sender As Object, e As EventArgs) Handles chkDDLCreateServer.CheckedChanged
        ' Same highlight rule for the direct-DB-write option.
        If Me.chkDDLCreateServer.Checked = True Then
            Me.chkDDLCreateServer.BackColor = Color.LightGreen
        Else
            Me.chkDDLCreateServer.BackColor = Me.panDDL.BackColor
        End If
    End Sub
#End Region

#Region "「変更」チェックボックス(chkStartYMDInput)チェック状態変更"
    Private Sub chkStartYMDInput_CheckedChanged(sender As Object, e As EventArgs) Handles chkStartYMDInput.CheckedChanged
        ' Same highlight rule for chkStartYMDInput.
        If Me.chkStartYMDInput.Checked = True Then
            Me.chkStartYMDInput.BackColor = Color.LightGreen
        Else
            Me.chkStartYMDInput.BackColor = Me.panDDL.BackColor
        End If
    End Sub
#End Region

#Region "開始値ラベル(lblStartValue)ダブルクリック"
    Private Sub lblStartValue_DoubleClick(sender As Object, e As EventArgs) Handles lblStartValue.DoubleClick
        ' Double-clicking the label toggles whether the start value can be typed. Read-only
        ' borrows txtOID's colors; editable uses white and black.
        Me.txtStartValue.ReadOnly = Not Me.txtStartValue.ReadOnly
        If Me.txtStartValue.ReadOnly = True Then
            Me.txtStartValue.BackColor = Me.txtOID.BackColor
            Me.txtStartValue.ForeColor = Me.txtOID.ForeColor
        Else
            Me.txtStartValue.BackColor = Color.White
            Me.txtStartValue.ForeColor = Color.Black
        End If
        Me.txtStartValue.Focus()
    End Sub
#End Region

#End Region

#Region "メソッド"

#Region "AddLog; ログ書き込み"
    ''' <summary>
    ''' Appends one line to lstLog. With bolDateSet, the line starts with the current time as
    ''' "yyyy/MM/dd HH:mm:ss : "; otherwise it starts with five spaces. bolErr inserts the marker
    ''' that the DrawItem handlers color. Example: AddLog("abc", False, True) adds five spaces, then
    ''' "[ERROR] : abc".
    ''' </summary>
    Private Sub AddLog(ByVal strMsg As String,
                        ByVal bolDateSet As Boolean,
                        Optional ByVal bolErr As Boolean = False)

        Dim strErr As String = ""
        Dim strDateT As String = Now.ToString("yyyy/MM/dd HH:mm:ss")

        If bolErr = True Then
            strErr = "[ERROR] : "
        End If

        If bolDateSet = True Then
            lstLog.Items.Add(strDateT & " : " & strErr & strMsg)
        Else
            lstLog.Items.Add(Space(5) & strErr & strMsg)
        End If
        ' Selecting the new last item scrolls the list to the newest entry.
        lstLog.SelectedIndex = lstLog.Items.Count - 1
    End Sub
#End Region

#Region "AutoRunApp; 自動実行"
    ''' <summary>
    ''' Unattended run: connect, verify M_PARTITION_INFO, list tables, check all of them, then call
    ''' NPGCreatePARTITIONTable directly instead of going through the create button's dialogs.
    ''' mbolEvents is held True for the whole run so button handlers are ignored meanwhile.
    ''' </summary>
    Private Sub AutoRunApp()
        mbolEvents = True
        Dim intRowNo As Integer = 0

        'DBへ接続する
        pEnabledCommandBoutton(Me, False, False, True)
        pShowMessageLabel(Me, Me.lblMessage, True, "PostgreSQL.接続中です...", 3)

        ' Unlike the connect button, NPGChkInput is not called before connecting.
        pRetVal = NPGConnection()
        If pRetVal = eRetCode.failed Then
            Me.panTableInfo.Enabled = False
            GoTo AutoRunApp_Exit
        End If

        'M_PARTITION_INFO の存在を確認する
        pRetVal = NPGCurrentDBTo_M_PARTITION_INFO()
        If pRetVal = eRetCode.failed Then
            GoTo AutoRunApp_Exit
        End If
        Me.panTableInfo.Enabled = True

        ClearTextBoxTableInfo()

        'テーブル一覧を取得する
        pShowMessageLabel(Me, Me.lblMessage, True, "一覧取得中です...", 3)
        Call NPGGetTABLE_PARTITION()
        ' Checks every listed table so the creation step covers the full list.
        For intRowNo = 0 To Me.lstTables.Items.Count - 1
            Me.lstTables.SetItemChecked(intRowNo, True)
        Next

        pRetVal = NPGCreatePARTITIONTable()

AutoRunApp_Exit:
        mbolEvents = False
    End Sub
#End Region

#Region "ChkData; データの検証を行う。"
    ''' <summary>
    ''' データの検証を行う。
    ''' </summary>
    ''' <param name="intRowNo">対象行</param>
    ''' <returns>args 1. eRetCode</returns>
    Private Function ChkData(ByVal intRowNo As Integer,
                            ByRef rInfTable As pinfTableNPG) As eRetCode
        ' Fills rInfTable from the edit boxes and from the stored columns of grid row intRowNo,
        ' and flags bolChageData when the values differ. It then checks, in order: blank start
        ' value, start value not a date for month/year types, interval type unset, interval number
        ' zero, and a per-type range. The first failing check sets the message and moves focus;
        ' any message, including one from a caught exception, gives eRetCode.failed and an error
        ' box.
        Dim strMsg As String = ""
        Dim strMsgCap As String = ""

        Dim bolDateType As Boolean = False
        Dim dblIntervalNum As Double = pIn2Number(Me.txtIntervalNum.Text)
        Dim dateIni As Date = Now

        Dim strType As String = Me.cmbIntervalType.Text

        ' bolDateType is True only for the month and year types; the number type and any other
        ' text leave it False.
        Select Case strType
            Case mMSG_TYPE_MONTH
                bolDateType = True
            Case mMSG_TYPE_YEAR
                bolDateType = True
            Case mMSG_TYPE_NUMBER
                bolDateType = False
        End Select

        Try

            rInfTable.intRowNo = intRowNo
            rInfTable.lngOID = pIn2Number(Me.txtOID.Text)
            rInfTable.strTableName = pIn2String(Me.objGrid.Item(COL_I_TABLE_NAME, intRowNo).Value, False, "", False)
            rInfTable.strDBField_Name = pIn2String(Me.objGrid.Item(COL_I_FIELD_NAME, intRowNo).Value, False, "", False)
            rInfTable.strDBField_type = pIn2String(Me.objGrid.Item(COL_I_FIELD_TYPE, intRowNo).Value, False, "", False)

            rInfTable.strINPValueStart = Me.txtStartValue.Text.Trim
            rInfTable.strINPIntervalType = Me.cmbIntervalType.Text.Trim
            rInfTable.dblINPIntervalNum = pIn2Number(Me.txtIntervalNum.Text)

            rInfTable.strINPValueStartRead = pIn2String(Me.objGrid.Item(COL_I_VALUE_START_READ, intRowNo).Value, False, "", False)
            rInfTable.strINPIntervalTypeRead = pIn2String(Me.objGrid.Item(COL_I_INTERVAL_TYPE_READ, intRowNo).Value, False, "", False)
            ' The stored interval text goes into a Double field, so the comparison below is
            ' numeric; for example, stored "3" and typed "3.0" count as equal.
            rInfTable.dblINPIntervalNumRead = pIn2String(Me.objGrid.Item(COL_I_INTERVAL_NUM_READ, intRowNo).Value, False, "", False)

            rInfTable.bolChageData = False

            ' The ElseIf chain stops at the first difference; only the Boolean result matters.
            If rInfTable.strINPValueStart <> rInfTable.strINPValueStartRead Then
                rInfTable.bolChageData = True
            ElseIf rInfTable.strINPIntervalType <> rInfTable.strINPIntervalTypeRead Then
                rInfTable.bolChageData = True
            ElseIf rInfTable.dblINPIntervalNum <> rInfTable.dblINPIntervalNumRead Then
                rInfTable.bolChageData = True
            End If

            If Me.txtStartValue.Text.Trim.Length = 0 Then
                strMsg = "開始値が未設定です."
                Me.txtStartValue.Focus()
            ElseIf pIsDate(Me.txtStartValue.Text.Trim, True) = False And bolDateType = True Then
                pRetVal = pInDateNum2Date(Me.txtStartValue.Text, dateIni)
                If pRetVal = eRetCode.ok Then
                Else
                    strMsg = "開始値が日付ではありません."
                    Me.txtStartValue.Focus()
                End If
            ElseIf Me.cmbIntervalType.Text.Trim = mMSG_TYPE_NON Then
                strMsg = "間隔が未設定です."
                Me.cmbIntervalType.Focus()
            ElseIf pIn2Number(Me.txtIntervalNum.Text) = 0 Then
                strMsg = "間隔値が未設定です.または数字でありません."
                Me.txtIntervalNum.Focus()
            Else
                '間隔チェック
                Select Case Me.cmbIntervalType.Text
                    ' Accepted intervals per type: month takes values up to 6 (for example, 7
                    ' fails and 2.5 passes); year takes values above 0 up to 1; number takes any
                    ' positive value.
                    Case mMSG_TYPE_MONTH
                        If dblIntervalNum > 6 Then
                            strMsg = "6ヵ月以内で設定してください."
                        ElseIf dblIntervalNum <= 0 Then
                            strMsg = "負の値が設定されています.."
                        End If
                    Case mMSG_TYPE_YEAR
                        If dblIntervalNum > 1 Then
                            strMsg = "1年以外は無効です."
                        ElseIf dblIntervalNum < 0 Then
                            strMsg = "負の値が設定されています.."
                        End If
                    Case mMSG_TYPE_NUMBER
                        If dblIntervalNum < 0 Then
                            strMsg = "負の値が設定されています.."
                        End If
                End Select
            End If

        Catch ex As Exception
            strMsg = "ChkData.でエラーがありました."
            strMsg += vbCrLf & " " & ex.Message
        End Try

        ' An empty message means every check passed; otherwise the result is failed and the
        ' message is shown in an error box.
        If strMsg.Length = 0 Then
            ChkData = eRetCode.ok
        Else
            If strMsgCap.Length > 0 Then
                ChkData = eRetCode.failed

                MessageBox.Show(Me, strMsg, "確認",
                MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else
                ChkData = eRetCode.failed

                MessageBox.Show(Me, strMsg, "確認",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

    End Function
#End Region

#Region "ChkDbListAutoRun; DBリストのチェック値取得"
    ''' <summary>
    ''' AutoRunの場合、起動パラメータより該当する情報を出す。
    ''' </summary>
    ''' <param name="strHost">ホスト名</param>
    ''' <param name="strDbName">DB名</param>
    ''' <param name="strPara">起動パラメータ全体(ログ用)</param>
    ''' <returns>eRetCode</returns>
    Private Function ChkDbListAutoRun(ByVal strHost As String,
                                    ByVal strDbName As String,
                                    ByVal strPara As String) As eRetCode
        ' Starts as failed; only a matching list entry turns it to ok. It runs its checks only in
        ' direct-DB-write mode and logs that it is skipping otherwise.
        ChkDbListAutoRun = eRetCode.failed

        Dim intI As Integer = 0
        Dim strWk() As String = Nothing
        Dim strMsg As String = ""

        If Me.chkDDLCreateServer.Checked = False Then
            strMsg = " 自動実行処理を指定されましたが、DDLファイル作成モードなので."
            strMsg += " 自動実行は行いません."

            strMsg += vbCrLf & " DATE / TIME : " & Now.ToString(pFORMAT_DATE_YMDTIME)
            strMsg += vbCrLf
            Call AddLog(strMsg, True, False)
            GoTo ChkDbListAutoRun_Exit
        Else
            strMsg = " 自動実行処理のチェックを開始します."
            strMsg += vbCrLf & " DATE / TIME : " & Now.ToString(pFORMAT_DATE_YMDTIME)
            strMsg += vbCrLf
            Call AddLog(strMsg, True, False)

            ' Upper-casing both inputs, and each entry's trimmed fields below, makes the host and
            ' database match case-insensitive.
            strHost = strHost.ToUpper
            strDbName = strDbName.ToUpper

            ' The connection boxes are emptied before the search, so when nothing matches they
            ' stay blank.
            Me.txtNpgSQLHostName.Text = ""
            Me.txtNpgSQLPort.Text = ""
            Me.txtNpgSQLUserName.Text = ""
            Me.txtNpgSQLPassword.Text = ""
            Me.txtNpgSQLDbName.Text = ""

            For intI = 0 To Me.lstDbList.Items.Count - 1
                strMsg = Me.lstDbList.Items(intI).ToString
                ' Each list entry is one tab-separated line. Its field positions come from the
                ' pINT_NUM_ constants. The password is not written to the log.
                strWk = strMsg.Split(CChar(vbTab))

                ' The first entry whose host and database both match fills the boxes, logs the
                ' connection details and ends the loop.
                If strHost = strWk(pINT_NUM_HOSTNAME).Trim.ToUpper Then
                    If strDbName = strWk(pINT_NUM_DBNAME).Trim.ToUpper Then
                        Me.txtNpgSQLHostName.Text = strWk(pINT_NUM_HOSTNAME).Trim
                        Me.txtNpgSQLDbName.Text = strWk(pINT_NUM_DBNAME).Trim
                        Me.txtNpgSQLUserName.Text = strWk(pINT_NUM_USERNAME).Trim
                        Me.txtNpgSQLPassword.Text = strWk(pINT_NUM_PASSWORD).Trim
                        Me.txtNpgSQLPort.Text = strWk(pINT_NUM_PORT).Trim

                        strMsg = "自動実行の処理を開始します."
                        strMsg += vbCrLf & " HOST     : " & strWk(pINT_NUM_HOSTNAME).Trim
                        strMsg += vbCrLf & " PORT     : " & strWk(pINT_NUM_PORT).Trim
                        strMsg += vbCrLf & " USER     : " & strWk(pINT_NUM_USERNAME).Trim
                        strMsg += vbCrLf & " DATABASE : " & strWk(pINT_NUM_DBNAME).Trim
                        Call AddLog(strMsg, True, False)

                        ChkDbListAutoRun = eRetCode.ok

                        Exit For
                    End If
                End If
            Next

            ' The function's own return value records whether a match was found; if not, an error
            ' line logs the upper-cased host and database and the raw parameter string.
            If ChkDbListAutoRun = eRetCode.ok Then
            Else
                strMsg = "パラメートは無効でした."
                strMsg += vbCrLf & " HOST     : " & strHost
                strMsg += vbCrLf & " DATABASE : " & strDbName
                strMsg += vbCrLf & " PARA     : " & strPara
                Call AddLog(strMsg, True, True)
            End If
        End If

ChkDbListAutoRun_Exit:

    End Function
#End Region

#Region "ClearTextBoxNPGConnect; PostgresSQL接続情報テキスト ボックスクリアー"
    ''' <summary>
    ''' PostgresSQL接続情報テキスト ボックスの初期化処理を行う。
    ''' </summary>
    Private Sub ClearTextBoxNPGConnect()
        Me.txtNpgSQLHostName.Text = ""
        ' 5432 is PostgreSQL's default port.
        Me.txtNpgSQLPort.Text = "5432"
        Me.txtNpgSQLUserName.Text = ""
        Me.txtNpgSQLPassword.Text = ""
        Me.txtNpgSQLDbName.Text = ""
    End Sub
#End Region

#Region "ClearTextBoxTableInfo; テーブル情報テキスト ボックスクリアー"
    ''' <summary>
    ''' テーブル情報テキスト ボックスの初期化処理を行う。
    ''' </summary>
    Private Sub ClearTextBoxTableInfo()
        '入力コントロールの初期化
        Me.cmdUpdate.Visible = False 'アップデートボタン
        ' The copy and direct-OK buttons are hidden and cmdExcel is shown; cmdDisConnect_Click
        ' hides cmdExcel again.
        Me.cmdCopy.Visible = False
        Me.cmdDDLDirectOK.Visible = False
        Me.cmdExcel.Visible = True

        mbolSetData = True 'コントロールのイベント発生不要(True)

        Me.txtStartValue.Text = "" '開始値
        Me.txtIntervalNum.Text = "" '間隔値
        ' Index 0 assumes the combo holds at least one item; on an empty combo this assignment
        ' would throw ArgumentOutOfRangeException.
        Me.cmbIntervalType.SelectedIndex = 0 '間隔タイプ

        mbolSetData = False 'コントロールのイベント発生不要(False)
    End Sub
#End Region

#End Region

End Class
