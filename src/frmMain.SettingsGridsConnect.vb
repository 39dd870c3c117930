' Saves and restores the PostgreSQL connection boxes and three control values of frmMain in two
' Shift-JIS key:value text files under the application settings path. It also builds the layouts
' of the grids objGrid and objGridM, and checks and opens the PostgreSQL connection from the
' connection boxes. Each get/save routine takes an eGetSave flag. On eGet it first resets its
' controls to defaults and then overwrites them from any matching lines. On save it deletes the
' old file and writes a new one. Both grid builders share mbolGridEventsIni, which is True only
' while a build is running, and size columns as multiples of the measured width of one letter.
Option Explicit On
Imports System.Management
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "INI_FILE_SAVE_READ"
    ''' <summary>
    ''' Loads (eGet) or saves the five connection boxes using a file named from
    ''' basFile.pGetApp2RouteExecuteName and Me.Name; for example, a name X and form frmMain give
    ''' X_frmMain_Setting.ini. Any flag value other than eGet takes the save branch.
    ''' </summary>
    Private Sub GetSaveFormPrevDBSetting(ByVal bolGet As basComm.eGetSave)
        Dim strAppPath As String = basComm.pGetPathAppPathSetting()
        Dim strFileSetting As String = ""

        Dim inf As System.IO.StreamReader
        Dim strReadLine As String
        Dim lngPosi As Integer = 0
        Dim strTitle As String
        Dim strVal As String = ""
        Dim lngVal As Double = 0
        Dim bolVal As Boolean = False

        strFileSetting = basFile.pAdd_PathFile(strAppPath, basFile.pGetApp2RouteExecuteName() & "_" & Me.Name & "_Setting.ini")

        If bolGet = basComm.eGetSave.eGet Then

            ' Defaults are set before the file check. A missing file, an empty file or a file
            ' lacking a key therefore leaves these values in place, with the port at 5432.
            txtNpgSQLHostName.Text = ""
            txtNpgSQLPort.Text = "5432"
            txtNpgSQLUserName.Text = ""
            txtNpgSQLPassword.Text = ""
            txtNpgSQLDbName.Text = ""

            If System.IO.File.Exists(strFileSetting) = False Then Exit Sub

            '   データファイル読込
            inf = New System.IO.StreamReader(strFileSetting, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    '   1行読込
                    strReadLine = inf.ReadLine()
                    ' ReadLine returns Nothing at end of file, and VB treats Nothing = "" as True.
                    ' Both blank lines and end of file therefore jump to the Loop While test,
                    ' which ends the loop only on Nothing.
                    If strReadLine = "" Then Continue Do

                    '   項目位置検査
                    lngPosi = InStr(strReadLine, ":")

                    '   項目位置検査NG
                    If lngPosi <= 0 Then Continue Do

                    strTitle = Mid(strReadLine, 1, lngPosi)
                    strVal = Mid(strReadLine, lngPosi + 1)
                    If UCase(strVal) = "TRUE" Then
                        bolVal = True
                    Else
                        bolVal = False
                    End If
                    ' lngVal holds what pIn2Number makes of the value text. Only PORT uses it, so
                    ' the port box gets that number's text rather than the raw line.
                    lngVal = basComm.pIn2Number(strVal)

                    '   各項目設定
                    Select Case strTitle
                        ' If a key appears on more than one line, the last one wins, because each
                        ' match overwrites the box.
                        Case "HOST_NAME:"
                            txtNpgSQLHostName.Text = strVal

                        Case "PORT:"
                            txtNpgSQLPort.Text = lngVal.ToString

                        Case "USER_NAME:"
                            txtNpgSQLUserName.Text = strVal

                        Case "PASSWORD:"
                            ' The stored text goes through basComm.pBase64Decord with "UTF-8", the
                            ' counterpart of the pBase64Encord call used by the save branch.
                            txtNpgSQLPassword.Text = basComm.pBase64Decord(strVal, "UTF-8")

                        Case "DB_NAME:"
                            txtNpgSQLDbName.Text = strVal


                        Case Else
                            '   スルー
                            Continue Do
                    End Select

                Loop While (strReadLine Is Nothing) = False

                '   クローズ
                inf.Close()
                ' Because of this Exit Sub, the Catch is reached only when reading throws. The
                ' boxes then keep the defaults plus any lines applied before the failure.
                Exit Sub

            Catch ex As Exception
                '   スルー
            End Try

        Else
            '   設定ファイル書込
            '   既設定ファイルがあれば削除
            '   削除不可ならスルー
            If System.IO.File.Exists(strFileSetting) Then
                ' A failed delete is swallowed here and caught by the existence test below. A file
                ' that cannot be deleted therefore keeps its old settings, and nothing is written.
                Try
                    System.IO.File.Delete(strFileSetting)

                Catch ex As Exception
                    '   スルー
                End Try

                '   削除不可ならスルー
                If System.IO.File.Exists(strFileSetting) = True Then Exit Sub

            End If

            '   データファイルオープン
            Dim outf As System.IO.StreamWriter
            ' Append is False, so the file is written from empty. The writer is created outside
            ' the Try, so an exception while opening reaches the caller.
            outf = New System.IO.StreamWriter(strFileSetting, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            '   ヘッダー書込
            Try
                outf.WriteLine("------------------------------------------------------")
                ' The header is for human readers. On load the dash lines have no colon and the
                ' date key matches no case, so both are ignored.
                outf.WriteLine("# File Make Date:" & Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                outf.WriteLine("------------------------------------------------------")

                ' Each key spelling here, colon included, must match a Case label in the eGet
                ' branch, or the value is dropped on the next load.
                outf.WriteLine("HOST_NAME:" & txtNpgSQLHostName.Text.Trim())
                outf.WriteLine("PORT:" & txtNpgSQLPort.Text.Trim())
                outf.WriteLine("USER_NAME:" & txtNpgSQLUserName.Text.Trim())
                ' The password is written through pBase64Encord with "UTF-8", so the load branch
                ' must decode it with the same encoding name.
                outf.WriteLine("PASSWORD:" & basComm.pBase64Encord(txtNpgSQLPassword.Text.Trim(), "UTF-8"))
                outf.WriteLine("DB_NAME:" & txtNpgSQLDbName.Text.Trim())

                '   クローズ
                outf.Close()

            Catch ex As Exception
                '   スルー
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Uses the same load/save scheme as GetSaveFormPrevDBSetting, for the period count and two
    ''' check boxes, in the file ending "_ControlSetting.ini".
    ''' </summary>
    Private Sub GetSaveControlSetting(ByVal bolGet As basComm.eGetSave)
        Dim strAppPath As String = basComm.pGetPathAppPathSetting()
        Dim strFileSetting As String = ""

        Dim inf As System.IO.StreamReader
        Dim strReadLine As String
        Dim lngPosi As Integer = 0
        Dim strTitle As String
        Dim strVal As String = ""
        Dim lngVal As Double = 0
        Dim bolVal As Boolean = False

        strFileSetting = basFile.pAdd_PathFile(strAppPath, basFile.pGetApp2RouteExecuteName() & "_" & Me.Name & "_ControlSetting.ini")

        If bolGet = basComm.eGetSave.eGet Then

            ' The default period count is 12, the same as the fallback below.
            txtPeriodNum.Text = "12"
            ' Both check boxes start unchecked, so a missing key or file leaves them off.
            chkDDLCreateServer.Checked = False
            chkStartYMDInput.Checked = False

            If System.IO.File.Exists(strFileSetting) = False Then Exit Sub

            '   データファイル読込
            inf = New System.IO.StreamReader(strFileSetting, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    '   1行読込
                    strReadLine = inf.ReadLine()
                    If strReadLine = "" Then Continue Do

                    '   項目位置検査
                    lngPosi = InStr(strReadLine, ":")

                    '   項目位置検査NG
                    If lngPosi <= 0 Then Continue Do

                    strTitle = Mid(strReadLine, 1, lngPosi)
                    strVal = Mid(strReadLine, lngPosi + 1)
                    ' Only a value equal to "TRUE" ignoring case sets bolVal. "True" and "true"
                    ' pass, while "1", "yes" or " True" with a leading space give False, because
                    ' the value is not trimmed.
                    If UCase(strVal) = "TRUE" Then
                        bolVal = True
                    Else
                        bolVal = False
                    End If
                    lngVal = basComm.pIn2Number(strVal)

                    '   各項目設定
                    Select Case strTitle
                        Case "PERIOD_NUM:"
                            ' A zero or negative count, e.g. -3, is replaced by 12. Whatever
                            ' pIn2Number returns for non-numeric text is subject to the same test.
                            If lngVal <= 0 Then
                                lngVal = 12
                            End If
                            txtPeriodNum.Text = lngVal.ToString

                        Case "CHK_DDLFILE:"
                            chkDDLCreateServer.Checked = bolVal

                        Case "CHK_START_YMD_INPUT:"
                            chkStartYMDInput.Checked = bolVal

                        Case Else
                            '   スルー
                            Continue Do
                    End Select

                Loop While (strReadLine Is Nothing) = False

                '   クローズ
                inf.Close()
                Exit Sub

            Catch ex As Exception
                '   スルー
            End Try

        Else
            '   設定ファイル書込
            '   既設定ファイルがあれば削除
            '   削除不可ならスルー
            If System.IO.File.Exists(strFileSetting) Then
                Try
                    System.IO.File.Delete(strFileSetting)

                Catch ex As Exception
                    '   スルー
                End Try

                '   削除不可ならスルー
                If System.IO.File.Exists(strFileSetting) = True Then Exit Sub

            End If

            '   データファイルオープン
            Dim outf As System.IO.StreamWriter
            outf = New System.IO.StreamWriter(strFileSetting, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            '   ヘッダー書込
            Try
                outf.WriteLine("------------------------------------------------------")
                outf.WriteLine("# File Make Date:" & Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                outf.WriteLine("------------------------------------------------------")

                ' The period count is written as typed, trimmed but not checked. A bad value is
                ' only corrected to 12 when it is read back.
                outf.WriteLine("PERIOD_NUM:" & txtPeriodNum.Text.Trim())
                ' Boolean.ToString writes "True" or "False", which the UCase test in the load
                ' branch reads back as the same state.
                outf.WriteLine("CHK_DDLFILE:" & chkDDLCreateServer.Checked.ToString())
                outf.WriteLine("CHK_START_YMD_INPUT:" & chkStartYMDInput.Checked.ToString())

                '   クローズ
                outf.Close()

            Catch ex As Exception
                '   スルー
            End Try

        End If
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' Rebuilds objGrid from scratch with 17 columns, discarding any rows. Columns whose index
    ''' matches one of the sized cases get a width and stay visible; the rest show only in debug
    ''' mode.
    ''' </summary>
    Private Sub GridIni()
        '   列幅計算用データ
        Const conTestWidth As String = "A"
        Dim grpNewGrC As System.Drawing.Graphics
        ' Cells use a 10-point font of the form's font family.
        Dim lngFontSize As Integer = 10

        ' mbolGridEventsIni is True only from here to the end of the routine. A call that arrives
        ' while a build is running returns without doing anything. The flag is shared with
        ' GridIniM, so neither grid is rebuilt while the other is being built.
        If mbolGridEventsIni = True Then Exit Sub
        grpNewGrC = Me.CreateGraphics

        mbolGridEventsIni = True
        basComm.pDoevents()

        '   グリッド初期化
        With objGrid
            '   クリア
            '   行
            .Rows.Clear()
            '   列
            .Columns.Clear()

            '   Edit設定
            .AllowUserToAddRows = False

            '   display設定
            '   行
            .Rows.Clear()
            '   列
            .Columns.Clear()

            .EditMode = DataGridViewEditMode.EditOnEnter
            ' RowTemplate settings apply to rows added from now on; the grid has none at this
            ' point because its rows were just cleared.
            .RowTemplate.Height = 25
            .RowTemplate.MinimumHeight = 25 'フォントサイズに対する最低制限値（フォントの大きさより小さくできない）
            .RowHeadersWidth = 20 '行ヘッダー幅

            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing 'ヘッダー幅変更なし
            ' A height of 31 pixels leaves room for the two-line headers built with vbNewLine
            ' below; GridIniM uses single-line headers and 25.
            .ColumnHeadersHeight = 31 'ヘッダー幅
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter 'ヘッダー位置：中央

            '行数をゼロにする
            .RowCount = 0
            '複数行選択不可
            .MultiSelect = False
            '行選択
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            '格子文字指定
            .DefaultCellStyle.Font = New System.Drawing.Font(Me.Font.FontFamily, lngFontSize, System.Drawing.FontStyle.Regular)

            'デフォルトのスタイルを使わないと色の変更可能
            .EnableHeadersVisualStyles = False

            ' ヘッダーセルのスタイルを設定する
            .ColumnHeadersDefaultCellStyle.BackColor = Me.BackColor

            ' 行ヘッダーセルのスタイルを設定する
            .RowHeadersDefaultCellStyle.BackColor = Me.BackColor

            '   見出し位置
            .Columns.Add("COL_" & COL_I_TABLE_OID.ToString, "TABLE_ID")
            .Columns.Add("COL_" & COL_I_TABLE_NAME.ToString, "TABLE_NAME")
            .Columns.Add("COL_" & COL_I_FIELD_NAME.ToString, "FIELD_NAME")
            .Columns.Add("COL_" & COL_I_FIELD_TYPE.ToString, "TYPE")
            .Columns.Add("COL_" & COL_I_VALUE_START.ToString, "START" & vbNewLine & "VALUE")
            .Columns.Add("COL_" & COL_I_INTERVAL_TYPE.ToString, "INTERVAL" & vbNewLine & "TYPE")
            .Columns.Add("COL_" & COL_I_INTERVAL_NUM.ToString, "INTERVAL" & vbNewLine & "NUM")
            .Columns.Add("COL_" & COL_I_VALUE_DB_START.ToString, "DB_START" & vbNewLine & "VALUE")
            .Columns.Add("COL_" & COL_I_VALUE_DB_END.ToString, "DB_END" & vbNewLine & "VALUE")
            .Columns.Add("COL_" & COL_I_PARTITION_DATA_READ.ToString, "READ" & vbNewLine & "PARTITION")
            .Columns.Add("COL_" & COL_I_VALUE_START_READ.ToString, "READ" & vbNewLine & "START_VALUE")
            .Columns.Add("COL_" & COL_I_INTERVAL_TYPE_READ.ToString, "READ" & vbNewLine & "YPE")
            .Columns.Add("COL_" & COL_I_INTERVAL_NUM_READ.ToString, "READ" & vbNewLine & "NUM")
            .Columns.Add("COL_" & COL_I_M_PARTITION_INFO_READ.ToString, "READ" & vbNewLine & "_M_PARTITION_INFO")
            .Columns.Add("COL_" & COL_I_CREATE_OK_READ.ToString, "READ" & vbNewLine & "CREATE_OK")
            .Columns.Add("COL_" & COL_I_CREATE_YMD_READ.ToString, "READ" & vbNewLine & "CREATE_YMD")
            .Columns.Add("COL_" & COL_I_CREATE_COUNT_READ.ToString, "READ" & vbNewLine & "CREATE_COUNT")

            '   列幅設定
            For Each column As DataGridViewColumn In .Columns
                '   読取専用設定
                .Columns(column.Index).ReadOnly = True

                '   各列のソートモードを禁止する
                column.SortMode = DataGridViewColumnSortMode.NotSortable

                '   値表示位置設定
                .Columns(column.Index).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                '   列幅設定
                Select Case column.Index
                    Case COL_I_TABLE_OID 'TABLE_ID
                        ' Widths are multiples of the measured width of "A" in Me.Font, not the
                        ' 10-point cell font. With "A" at 8 px, TABLE_ID gets 40, TABLE_NAME 120
                        ' and TYPE 36. The Single product is converted to the Integer Width on
                        ' assignment.
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 5
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_TABLE_NAME 'TABLE_NAME
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 15
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_FIELD_NAME 'FIELD_NAME
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 10
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_FIELD_TYPE 'TYPE
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 4.5
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_VALUE_START 'START VALUE
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 7
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_INTERVAL_TYPE, COL_I_INTERVAL_NUM 'INTERVAL
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 6
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_I_VALUE_DB_START, COL_I_VALUE_DB_END 'DB_START / DB_END
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 7
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case Else
                        ' Columns left unsized by the cases above are shown only when
                        ' mbolDebugMode is True, and they keep the DataGridView default width.
                        column.Visible = mbolDebugMode
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                End Select

            Next
            ' Freezing TABLE_NAME also freezes every column to its left, so those columns stay in
            ' view while the others scroll sideways.
            .Columns(COL_I_TABLE_NAME).Frozen = True
        End With
        ' The Graphics from CreateGraphics is needed only for MeasureString and is released once
        ' all widths are set.
        grpNewGrC.Dispose()

        basComm.pDoevents()
        ' The flag is cleared last, so the next GridIni or GridIniM call can proceed.
        mbolGridEventsIni = False

    End Sub
    ''' <summary>
    ''' Uses the same scheme as GridIni for objGridM, with six single-line columns. Each COL_R_*
    ''' constant has its own width case, so with matching indexes all six are visible.
    ''' </summary>
    Private Sub GridIniM()
        '   列幅計算用データ
        Const conTestWidth As String = "A"
        Dim grpNewGrC As System.Drawing.Graphics
        Dim lngFontSize As Integer = 10

        If mbolGridEventsIni = True Then Exit Sub
        grpNewGrC = Me.CreateGraphics

        mbolGridEventsIni = True
        basComm.pDoevents()

        '   グリッド初期化
        With objGridM
            '   クリア
            '   行
            .Rows.Clear()
            '   列
            .Columns.Clear()

            '   Edit設定
            .AllowUserToAddRows = False

            '   display設定
            '   行
            .Rows.Clear()
            '   列
            .Columns.Clear()

            .EditMode = DataGridViewEditMode.EditOnEnter
            .RowTemplate.Height = 25
            .RowTemplate.MinimumHeight = 25 'フォントサイズに対する最低制限値（フォントの大きさより小さくできない）
            .RowHeadersWidth = 20 '行ヘッダー幅

            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing 'ヘッダー幅変更なし
            ' The headers here have no line break, so 25 pixels suffices, against 31 in GridIni.
            .ColumnHeadersHeight = 25 'ヘッダー幅
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter 'ヘッダー位置：中央

            '行数をゼロにする
            .RowCount = 0
            '複数行選択不可
            .MultiSelect = False
            '行選択
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            '格子文字指定
            .DefaultCellStyle.Font = New System.Drawing.Font(Me.Font.FontFamily, lngFontSize, System.Drawing.FontStyle.Regular)

            'デフォルトのスタイルを使わないと色の変更可能
            .EnableHeadersVisualStyles = False

            ' ヘッダーセルのスタイルを設定する
            .ColumnHeadersDefaultCellStyle.BackColor = Me.BackColor

            ' 行ヘッダーセルのスタイルを設定する
            .RowHeadersDefaultCellStyle.BackColor = Me.BackColor

            '   見出し位置
            .Columns.Add("COL_" & COL_R_TABLE_OID.ToString, "TABLE_ID")
            .Columns.Add("COL_" & COL_R_TABLE_NAME.ToString, "TABLE_NAME")
            .Columns.Add("COL_" & COL_R_KEY.ToString, "KEY")
            .Columns.Add("COL_" & COL_R_FROM.ToString, "FROM")
            .Columns.Add("COL_" & COL_R_TO.ToString, "TO")
            .Columns.Add("COL_" & COL_R_EXPRESSION.ToString, "EXPRESSION")

            '   列幅設定
            For Each column As DataGridViewColumn In .Columns
                '   読取専用設定
                column.ReadOnly = True

                '   各列のソートモードを禁止する
                column.SortMode = DataGridViewColumnSortMode.NotSortable

                '   値表示位置設定
                column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                '   列幅設定
                Select Case column.Index
                    Case COL_R_TABLE_OID 'TABLE_ID
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 5
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_R_TABLE_NAME 'TABLE_NAME
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 15
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_R_KEY 'KEY
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 10
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_R_FROM, COL_R_TO 'FROM / TO
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 7
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case COL_R_EXPRESSION 'EXPRESSION
                        ' EXPRESSION is the widest column, at 20 letter widths; with "A" at 8 px
                        ' that gives 160.
                        column.Width = grpNewGrC.MeasureString(conTestWidth, Me.Font).Width * 20
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                    Case Else
                        column.Visible = mbolDebugMode
                        column.CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                End Select

            Next
            ' Freezing TABLE_NAME keeps it and every column to its left fixed during horizontal
            ' scrolling.
            .Columns(COL_R_TABLE_NAME).Frozen = True
        End With
        grpNewGrC.Dispose()

        basComm.pDoevents()
        mbolGridEventsIni = False

    End Sub
#End Region

#Region "Postgre"
    ''' <summary>
    ''' Checks the connection boxes in a fixed order and stops at the first problem: host, port
    ''' range, DB name, user, password, then host as an IP address. On a problem it focuses that
    ''' box, shows a message, logs it and returns failed. Otherwise it returns ok silently.
    ''' </summary>
    Private Function NPGChkInput() As basComm.eRetCode
        '------------------------------------------------------------------
        '   メンテナンス
        '	機能概要：入力内容チェック(メンテナンス)
        '------------------------------------------------------------------
        NPGChkInput = basComm.eRetCode.ok
        Dim strErrMsg As String = ""
        Dim strHostName As String = basComm.pIn2String(txtNpgSQLHostName.Text.Trim(), False, "", False)
        ' strPort holds the text of pIn2Number's result, so CDbl below reads that number rather
        ' than the raw box; e.g. "70000" fails the upper bound.
        Dim strPort As String = basComm.pIn2Number(txtNpgSQLPort.Text.Trim())
        Dim strDbName As String = basComm.pIn2String(txtNpgSQLDbName.Text.Trim(), False, "", False)
        Dim strUserName As String = basComm.pIn2String(txtNpgSQLUserName.Text.Trim(), False, "", False)
        Dim strPassword As String = basComm.pIn2String(txtNpgSQLPassword.Text.Trim(), False, "", False)

        ' The port tests apply only when the port box has text, so an empty port passes, while a
        ' value above 65535 or below 1 is rejected. The host is tested with pIsIpAddress only
        ' after every field has been filled.
        Try

            '   入力部

            '   Host
            If strHostName.Length = 0 Then
                strErrMsg = "Host Name.が未設定です."
                txtNpgSQLHostName.Focus()

                '   Port
            ElseIf CDbl(strPort) > 65535 And txtNpgSQLPort.Text.Trim.Length > 0 Then
                strErrMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()

                '   Port
            ElseIf CDbl(strPort) < 1 And txtNpgSQLPort.Text.Trim.Length > 0 Then
                strErrMsg = "Port.が正しくありません."
                txtNpgSQLPort.Focus()

                '   DB_NAME
            ElseIf strDbName.Length = 0 Then
                strErrMsg = "DB Name.が未設定です."
                txtNpgSQLDbName.Focus()

                '   USER_NAME
            ElseIf strUserName.Length = 0 Then
                strErrMsg = "User Name.が未設定です."
                txtNpgSQLUserName.Focus()

                '   Password
            ElseIf strPassword.Length = 0 Then
                strErrMsg = "Password.が未設定です."
                txtNpgSQLPassword.Focus()

                '   IP Address
            ElseIf basComm.pIsIpAddress(strHostName) = basComm.eRetCode.failed Then
                strErrMsg = "Host Name.がIPAddressとして正しくありません."
                txtNpgSQLHostName.Focus()

            End If

        Catch ex As Exception
            ' An exception raised by any check becomes the message, with ex.Message appended, and
            ' takes the same failure path as a failed check.
            strErrMsg = "NPGChkInput.でエラーがありました."
            strErrMsg &= vbNewLine & " " & ex.Message

        End Try

        If strErrMsg.Length = 0 Then
            '   OK動作
            Exit Function
        End If

        '   エラー後処理
        MessageBox.Show(Me, strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' The focus set by the failing branch stays on that box after the message box closes,
        ' letting the user correct it.
        NPGChkInput = basComm.eRetCode.failed
        ' Line breaks in the message are replaced with "." so an exception message is logged as a
        ' single line.
        Call AddLog(strErrMsg.Replace(vbNewLine, "."), False, True)

    End Function

    ''' <summary>
    ''' Opens the PostgreSQL connection from the current box values. It runs none of the checks in
    ''' NPGChkInput, and its return value is the result code of basPostgreSQL.pNPGDbConnection.
    ''' </summary>
    Private Function NPGConnection() As basComm.eRetCode
        '------------------------------------------------------------------
        '　機能：データーベース接続
        '   引数：
        '   戻値：EXIT_SUCCESS　：正常終了
        '　　　：EXIT_FAILURE　：異常終了
        '------------------------------------------------------------------
        '   ローカル
        NPGConnection = basComm.eRetCode.failed
        Dim infDbSetting As New basComm.pinfDbSetting
        Dim strDbOpen As String = ""
        Dim lstDatabase As New List(Of String)

        ' lstDbList is hidden before the attempt. Afterwards, the text returned in strDbOpen is
        ' added to it whether or not the connection succeeded.
        lstDbList.Visible = False

        '   ストア内容作成
        infDbSetting.strHostName = basComm.pIn2String(txtNpgSQLHostName.Text.Trim(), False, "", False)
        infDbSetting.strDBname = basComm.pIn2String(txtNpgSQLDbName.Text.Trim(), False, "", False)
        infDbSetting.strUserName = basComm.pIn2String(txtNpgSQLUserName.Text.Trim(), False, "", False)
        infDbSetting.strPassword = basComm.pIn2String(txtNpgSQLPassword.Text.Trim(), False, "", False)
        ' lngPort comes from pIn2Number, so the port is passed as a number rather than as the box
        ' text.
        infDbSetting.lngPort = basComm.pIn2Number(txtNpgSQLPort.Text.Trim())

        '   データベース接続
        NPGConnection = basPostgreSQL.pNPGDbConnection(infDbSetting, basPostgreSQLPartition.pNpgConn, lstDatabase, True, strDbOpen)
        basCommForm.pAddListBoxItem(strDbOpen, lstDbList, True, False, True, False, False, False, True)

        '   データベース接続ログ
        If NPGConnection = basComm.eRetCode.ok Then
            ' The host and database name are logged only on success; the password is not written
            ' to the log.
            Call AddLog("PostgreSQL.に接続しました.", True, False)
            Call AddLog(infDbSetting.strHostName & " : " & infDbSetting.strDBname, False, False)
        End If

    End Function

#End Region

End Class
