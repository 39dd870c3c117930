' Generates PostgreSQL range-partition DDL for the tables checked in lstTables, can run it on the
' server, and keeps each table's partition settings in _M_PARTITION_INFO. NPGWriteM_PARTITION_INFO
' saves one table's start value, interval type and interval number keyed by OID, then marks the
' matching grid row as saved. NPGCreatePARTITIONTable reads those settings back and reads the
' catalog to find each parent's key column and the bounds of its lowest- and highest-sorting
' children. It then builds a list of CREATE TABLE ... PARTITION OF statements and comments out any
' whose child name already exists. That list is run over the shared connection pNpgConn or passed
' to putCreateSQL, is always written to a log file, and each successful creation is counted back
' into _M_PARTITION_INFO.
Imports Npgsql

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "クラス内定数宣言 PARTITION作成用"

    '期間タイプの内容
#End Region

#Region "クラス内変数宣言 PARTITION作成用"
#End Region

#Region "パーティションテーブル追加用リスト項目"
#End Region

#Region "内部関数 PARTITION作成"
    '===============================================================================
    '機能：_m_partition_info の登録・更新を行う
    '
    '引数：InfTb           : I  : 書き込むテーブル情報
    '
    '返送値：成功の場合、eRetCode.ok
    '        失敗の場合、eRetCode.failed
    '===============================================================================
    Private Function NPGWriteM_PARTITION_INFO(ByVal InfTb As pinfTableNPG) As eRetCode

        ' The result starts as failed and becomes ok only after both the database write and the
        ' grid update succeed, so any exception leaves failed as the return value.
        NPGWriteM_PARTITION_INFO = eRetCode.failed

        Dim strMsg As String = ""

        'ローカル変数
        Dim blnWrite As Boolean = False
        ' One timestamp is taken up front, so ymd_insert and ymd_update on an inserted row carry
        ' exactly the same value.
        Dim datNow As Date = Now
        ' A single command object serves the existence check and the INSERT or UPDATE; Finally
        ' disposes it whichever path is taken.
        Dim cmd As New Npgsql.NpgsqlCommand

        Dim drSQL As Npgsql.NpgsqlDataReader = Nothing
        Dim sqlSQL As String = ""

        Try

            ' pNpgConn is the form's shared connection and is not opened here, so it must already
            ' be open when this runs.
            cmd.Connection = pNpgConn

            '既存データがあるか調べる
            sqlSQL = " SELECT "
            sqlSQL &= " m.oid"
            sqlSQL &= " FROM _M_PARTITION_INFO as m"
            ' The numeric OID is concatenated into the SQL text, while only the string columns
            ' below go through @ parameters.
            sqlSQL &= " WHERE m.oid       =  " & InfTb.lngOID.ToString

            cmd.CommandText = sqlSQL
            drSQL = cmd.ExecuteReader(CommandBehavior.Default)

            ' No row for this OID leads to INSERT and any row leads to UPDATE, so saving the same
            ' table twice updates its settings instead of adding a second row.
            If drSQL.HasRows() = False Then
                'データなし
                blnWrite = True
            Else
                'データあり
                blnWrite = False
            End If

            ' The reader must be closed before the connection runs another command, because Npgsql
            ' allows only one open reader per connection; ExecuteNonQuery below would fail
            ' otherwise.
            drSQL.Close()

            If blnWrite Then
                'INSERT
                sqlSQL = " InSert Into _M_PARTITION_INFO ( "
                sqlSQL &= "  oid"
                sqlSQL &= " ,table_name"
                sqlSQL &= " ,start_value"
                sqlSQL &= " ,interval_type"
                sqlSQL &= " ,interval_num"

                sqlSQL &= " ,delflg"
                sqlSQL &= " ,ymd_insert"
                sqlSQL &= " ,tanto_insert"
                sqlSQL &= " ,ymd_update"
                sqlSQL &= " ,tanto_update"
                sqlSQL &= " ,pg_update"
                sqlSQL &= " ) Values ("
                ' In the VALUES list, oid, interval_num, delflg and both timestamps are literal
                ' text and the rest are placeholders bound below; the order must match the column
                ' list above.
                sqlSQL &= "   " & InfTb.lngOID.ToString
                sqlSQL &= " ,@table_name "
                sqlSQL &= " ,@start_value "
                sqlSQL &= " ,@interval_type "
                sqlSQL &= " , " & InfTb.dblINPIntervalNum.ToString

                ' delflg is set only on insert; the UPDATE branch leaves delflg, table_name, the
                ' insert audit columns and pg_update unchanged.
                sqlSQL &= " , " & pINT_INVALID_ON.ToString
                sqlSQL &= " ,'" & datNow.ToString(pFORMAT_DATE_YMDTIME) & "'"
                sqlSQL &= " ,@tanto"
                sqlSQL &= " ,'" & datNow.ToString(pFORMAT_DATE_YMDTIME) & "'"
                sqlSQL &= " ,@tanto"
                sqlSQL &= " ,@pg_update"
                sqlSQL &= " ) "

                ' Each If(x, "") turns a Nothing string into an empty string, so these columns
                ' receive empty text rather than Nothing; @tanto appears twice in the INSERT but
                ' one named parameter serves both places.
                cmd.Parameters.AddWithValue("@table_name", If(InfTb.strTableName, ""))
                cmd.Parameters.AddWithValue("@start_value", If(InfTb.strINPValueStart, ""))
                cmd.Parameters.AddWithValue("@interval_type", If(InfTb.strINPIntervalType, ""))
                cmd.Parameters.AddWithValue("@tanto", If(mUserName, ""))
                cmd.Parameters.AddWithValue("@pg_update", If(mAPP_NAME, ""))

            Else
                'UPDATE
                sqlSQL = " UPDATE _M_PARTITION_INFO"
                sqlSQL &= " SET "
                sqlSQL &= " start_value   = @start_value "
                sqlSQL &= ",interval_type = @interval_type "
                ' interval_num is a Double written with ToString, so a fractional interval is
                ' stored as entered.
                sqlSQL &= ",interval_num  =  " & InfTb.dblINPIntervalNum.ToString

                sqlSQL &= ",ymd_update    = '" & datNow.ToString(pFORMAT_DATE_YMDTIME) & "'"
                sqlSQL &= ",tanto_update  = @tanto"

                ' The WHERE clause uses the same OID as the existence check, so it targets the row
                ' that check found.
                sqlSQL &= " WHERE oid     =  " & InfTb.lngOID.ToString

                ' Only three parameters are bound because the UPDATE text references only
                ' @start_value, @interval_type and @tanto.
                cmd.Parameters.AddWithValue("@start_value", If(InfTb.strINPValueStart, ""))
                cmd.Parameters.AddWithValue("@interval_type", If(InfTb.strINPIntervalType, ""))
                cmd.Parameters.AddWithValue("@tanto", If(mUserName, ""))
            End If

            cmd.CommandText = sqlSQL
            cmd.ExecuteNonQuery()

            ' These grid updates run only after ExecuteNonQuery succeeded; if InfTb.intRowNo is
            ' not a valid row index, the grid access throws and the method returns failed even
            ' though the row was already written.
            SetTextBoxToGridCurrRow(InfTb.intRowNo, False)
            objGrid.Item(COL_I_M_PARTITION_INFO_READ, InfTb.intRowNo).Value = pMSG_MARK_ON

            NPGWriteM_PARTITION_INFO = eRetCode.ok

        Catch ex As Exception
            strMsg = "NPGWriteM_PARTITION_INFO.でエラーがありました."
            strMsg &= vbCrLf & " " & ex.Message

            ' In auto-run mode the message box is skipped so an unattended run does not block; the
            ' error is logged with line breaks removed in both modes.
            If Me.mbolAutoRun Then
            Else
                Call MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Call AddLog(strMsg.Replace(vbCrLf, ""), True, True)
        Finally
            cmd.Dispose()
        End Try

    End Function
    '===============================================================================
    '機能：パーティション作成 :Npgsql
    '
    '引数：なし
    '
    '返送値：常に eRetCode.failed
    '===============================================================================
    Private Function NPGCreatePARTITIONTable() As eRetCode

        ' Outcomes reach the user through lstLogCreate, the written log files and the closing
        ' prompt, not through this return value.
        NPGCreatePARTITIONTable = eRetCode.failed

        Dim strMsg As String = ""

        Dim intRow As Integer = 0
        Dim intRepeatKey As Integer = 0
        Dim intRepeat1 As Integer = 0
        Dim intRepeat2 As Integer = 0

        ' Fields of inft1 are assigned straight after it is set to Nothing, which works only for a
        ' value type; each inftb.Add therefore stores a copy, and the later loop writes inft1 back
        ' with inftb.Item(intRow) = inft1. The same holds for inf and infList.
        Dim inft1 As pinfTableNPG = Nothing

        '実行ログ出力
        Dim inf As minfSQL = Nothing
        ' infList holds every output entry in order: a header comment per table, one CREATE TABLE
        ' (possibly commented out) per child, and a blank separator; it drives both the executed
        ' SQL and the text script.
        Dim infList As New List(Of minfSQL)
        Dim strSQL As String = ""

        Dim listTextFile As New List(Of String)

        Dim strSQLWork As String = ""

        'DBのパーティション範囲の開始と終了
        Dim sDbKeyFrom As String = ""
        Dim sDbKeyTo As String = ""

        Dim strUNDER_PARENT_PARTITION_CREATE As String = ""

        Dim datPartitionStart As DateTime = Now
        Dim datPartitionFrom As DateTime = Now
        Dim datPartitionTo As DateTime = Now

        'テーブル作成用Key From-toの開始と終了
        Dim sTableKeyFrom As String = ""
        Dim sTableKeyTo As String = ""
        Dim sTableName_Partition_Child As String = ""
        Dim dblPeriodNumKEISAN As Double = 0

        ' Today's date with the time removed; it caps the computed start date and is the end point
        ' of the catch-up count.
        Dim datStartYMD As Date = CDate(Now.ToString(pFORMAT_DATE_YMD))
        Dim bolStartYMDIsDate As Boolean
        Dim bolStartYMDInputNG As Boolean
        Dim bolStartYMDLater As Boolean
        Dim bolFieldDate As Boolean
        Dim strPartitionALL() As String = Nothing
        ' The number of children per table beyond the catch-up; with the inclusive loop below, 6
        ' and no catch-up give seven CREATE statements.
        Dim lngPeriodNum As Integer = CInt(pIn2Number(txtPeriodNum.Text.Trim))
        Dim lngStartYMDInActualCreatNum As Integer = 0

        Dim inftb As New List(Of pinfTableNPG)

        Dim inf_tp1 As New minfTablePart
        Dim inftp As New List(Of minfTablePart)

        Dim bolAddComment As Boolean = False

        Dim intCreateSQL As Integer = 0
        Dim intErrCount As Integer = 0

        ' Checked means the statements are executed on the server; unchecked means they are only
        ' written out through putCreateSQL.
        Dim bolDDLCreateServer As Boolean = chkDDLCreateServer.Checked
        Dim strLogFile As String = ""

        ' Checked makes the first partition start at the stored start_value instead of the start
        ' derived from existing children.
        Dim bolStartYMDForced As Boolean = chkStartYMDInput.Checked

        'DB操作用
        Dim cmdDb As New Npgsql.NpgsqlCommand
        Dim drDb As Npgsql.NpgsqlDataReader = Nothing

        Me.lstLogCreate.Items.Clear()
        Me.lstLogCreate.Sorted = False

        'ログファイル名クリアー
        Me.txtDDLCreateLogFile.Text = ""

        strMsg = "処理開始       : " & Now.ToString("yyyy/MM/dd HH:mm:ss")
        Call pPutLogListBox(strMsg, False, lstLogCreate)

        'Select through tables
        strMsg = "対象テーブル数 : " & Me.lstTables.CheckedItems.Count.ToString
        Call pPutLogListBox(strMsg, False, lstLogCreate)

        Try

            ' The first query lists every partitioned parent (pg_get_partkeydef is non-null only
            ' for those) with each child from pg_inherits; it is read once and used later to
            ' detect children that already exist.
            cmdDb.Connection = pNpgConn
            '既存のパーティションテーブル
            strSQL = " SELECT"
            strSQL &= "  pt.oid"
            strSQL &= " ,b.relname as table_name"
            strSQL &= " ,pt.relname as table_name_pt"
            strSQL &= " FROM"
            strSQL &= " " & vbTab & "pg_class b"
            strSQL &= " " & vbTab & "LEFT OUTER JOIN pg_inherits i "
            strSQL &= " " & vbTab & vbTab & "on i.inhparent = b.oid"
            strSQL &= " " & vbTab & "LEFT OUTER JOIN  pg_class pt"
            strSQL &= " " & vbTab & vbTab & "on pt.oid = i.inhrelid"
            strSQL &= " where pg_get_partkeydef(b.oid) is not null"

            cmdDb.CommandText = strSQL

            drDb = cmdDb.ExecuteReader(CommandBehavior.Default)

            If drDb.HasRows() = False Then
                'データなし
            Else

                While drDb.Read()

                    ' lngOID here holds the child's OID from pt.oid, not the parent's.
                    inf_tp1.lngOID = pIn2Number(drDb.Item("oid"))
                    ' Parent and child names are upper-cased here, and the generated child name is
                    ' upper-cased before comparison, so the existence check ignores case.
                    inf_tp1.strTableName = pIn2String(drDb.Item("table_name")).ToUpper

                    inf_tp1.strTablePart = pIn2String(drDb.Item("table_name_pt")).ToUpper
                    inftp.Add(inf_tp1)

                End While

            End If

            drDb.Close()

            ' Each checked item must hold the table name and its OID separated by a tab; an item
            ' without a tab makes strPartitionALL(1) throw and ends the whole run in the outer
            ' Catch.
            For intRow = 0 To lstTables.CheckedIndices.Count - 1
                strSQLWork = lstTables.CheckedItems(intRow)
                strPartitionALL = strSQLWork.Split(ControlChars.Tab)

                inft1.strTableName = strPartitionALL(0).Trim
                inft1.lngOID = CType(pIn2Number(strPartitionALL(1).Trim), Long)
                ' Every field is reset because inft1 is reused for each table and would otherwise
                ' carry the previous table's values.
                inft1.strINPValueStart = ""
                inft1.strINPIntervalType = ""
                inft1.dblINPIntervalNum = 0
                inft1.strDBValuePartitioKey = ""
                inft1.strDBExpression = ""
                inft1.bolSubTable = False
                inft1.strDBField_Name = ""
                inft1.strDBField_type = ""
                inft1.strDbValueStart = ""
                inft1.strDbValueEnd = ""
                inft1.strINPIntervalTypeRead = ""
                inft1.dblINPIntervalNumRead = 0

                'パーティション用前処理
                'パーティション作成用_M_PARTITION_INFOテーブルの内容取得
                strSQL = "SELECT"
                strSQL &= " m.start_value, m.interval_type, m.interval_num"
                strSQL &= " FROM _M_PARTITION_INFO as m "
                strSQL &= " WHERE m.oid = " & inft1.lngOID.ToString

                cmdDb.CommandText = strSQL
                drDb = cmdDb.ExecuteReader(CommandBehavior.Default)
                ' A missing or empty setting is only logged here; the table is still added to
                ' inftb, and later an empty start with no existing children marks it as not
                ' processable.
                If drDb.HasRows() = False Then
                    strMsg = "OID : " & inft1.lngOID.ToString & " , TABLE : " & inft1.strTableName & " _M_PARTITION_INFO が存在しない."
                    Call pPutLogListBox(strMsg, True, lstLogCreate)

                Else
                    drDb.Read()
                    inft1.strINPValueStart = pIn2String(drDb.Item("start_value"))            'start年月
                    inft1.strINPIntervalType = pIn2String(drDb.Item("interval_type"))       '期間タイプ月年数
                    inft1.dblINPIntervalNum = pIn2Number(drDb.Item("interval_num"))      '期間の年月の数

                    If inft1.strINPValueStart.Length > 0 Then
                        'OK
                    Else
                        strMsg = "OID : " & inft1.lngOID.ToString & " , TABLE : " & inft1.strTableName & " _M_PARTITION_INFO の設定が正しくない."
                        Call pPutLogListBox(strMsg, True, lstLogCreate)
                    End If
                End If
                drDb.Close()

                inftb.Add(inft1)

            Next

            ' With no checked tables nothing is generated, but the summary, the log files and the
            ' prompt below still run.
            If inftb.Count = 0 Then
            Else

                objProgressBar.Value = 0
                objProgressBar.Minimum = 0
                objProgressBar.Maximum = inftb.Count + 1
                objProgressBar.Visible = True

                ' pDoevents lets the form repaint the progress bar and the log list during the
                ' long loop.
                pDoevents()

                'inf dbのLOOP開始
                For intRow = 0 To inftb.Count - 1
                    inft1 = inftb.Item(intRow)
                    objProgressBar.Value = intRow + 1
                    pDoevents()

                    ' Two passes run the same catalog query: pass 0 sorts children ascending and
                    ' keeps the FROM value of the first, pass 1 sorts descending and keeps the TO
                    ' value of the first, together giving the range the existing partitions cover.
                    For intRepeatKey = 0 To 1

                        '1回目はASCで開始、2回目はDESCで終了のパーティション範囲を取得
                        strSQL = " SELECT"
                        strSQL &= "  pt.oid"
                        strSQL &= " ,pt.relname as table_name"
                        strSQL &= " ,pg_get_partkeydef(b.oid) as partition_key"
                        strSQL &= " ,pg_get_expr(pt.relpartbound, pt.oid, true) as exp"
                        strSQL &= " FROM"
                        strSQL &= " " & vbTab & "pg_class b"
                        strSQL &= " " & vbTab & "LEFT OUTER JOIN pg_inherits i "
                        strSQL &= " " & vbTab & vbTab & "on i.inhparent = b.oid"
                        strSQL &= " " & vbTab & "LEFT OUTER JOIN  pg_class pt "
                        strSQL &= " " & vbTab & vbTab & "on pt.oid = i.inhrelid"
                        strSQL &= " WHERE b.oid = " & inft1.lngOID.ToString
                        ' ORDER BY 4 sorts on the text returned by pg_get_expr, not on the bound
                        ' values; for keys written as yyyyMMdd or yyyy-mm-dd, text order matches
                        ' date order, e.g. '20240101' before '20240201'.
                        strSQL &= " ORDER BY 4 "
                        If intRepeatKey = 0 Then strSQL &= " ASC" Else strSQL &= " DESC"

                        cmdDb.CommandText = strSQL
                        drDb = cmdDb.ExecuteReader(CommandBehavior.Default)

                        ' No rows means the OID is not in pg_class; the fields keep their reset
                        ' values, so strDbValueStart stays empty.
                        If drDb.HasRows() = False Then
                            drDb.Close()
                        Else

                            drDb.Read()

                            '親パーティションのパーティションキーとか分割タイプを取得とか
                            inft1.strDBValuePartitioKey = pIn2String(drDb.Item("partition_key")).ToLower.Replace(" ", "")
                            ' Because of the LEFT JOINs, a parent with no children still returns
                            ' one row with a null exp; an empty expression leaves bolSubTable
                            ' False and skips the bound parsing.
                            inft1.strDBExpression = pIn2String(drDb.Item("exp")).ToLower
                            If inft1.strDBExpression.Length = 0 Then
                                inft1.bolSubTable = False
                            Else
                                inft1.bolSubTable = True
                            End If

                            drDb.Close()

                            '親テーブルのパーティションキーとかDBから取得
                            strSQLWork = inft1.strDBValuePartitioKey.Replace("range", "")
                            strSQLWork = strSQLWork.Replace("(", "")
                            strSQLWork = strSQLWork.Replace(")", "")
                            inft1.strDBField_Name = strSQLWork
                            inft1.strDBField_type = NPGgetTableFieldNmToType(inft1.lngOID, inft1.strTableName, inft1.strDBField_Name)

                            ' Field name and type are stored before this check, so they are known
                            ' even for a parent without children.
                            If inft1.strDBExpression.Length = 0 Then
                                Continue For
                            End If

                            If inft1.strDBExpression.Length = 0 Then
                                Continue For
                            Else
                                '()内をパースする
                                '"for values from ('20220101') to ('20210912')"
                                pRetVal = pGetPartitionExpressionDate(inft1.strDBExpression, sDbKeyFrom, sDbKeyTo)
                                ' If parsing fails, Exit For leaves the two-pass loop, so a
                                ' failure on pass 0 also skips pass 1 and strDbValueEnd stays
                                ' empty.
                                If pRetVal = eRetCode.failed Then
                                    Exit For
                                End If

                                ' Children bounded 20240101–20240201 and 20240201–20240301 give a
                                ' start bound of 20240101 from pass 0 and an end bound of 20240301
                                ' from pass 1.
                                If intRepeatKey = 0 Then
                                    inft1.strDbValueStart = sDbKeyFrom
                                Else
                                    inft1.strDbValueEnd = sDbKeyTo
                                End If

                            End If

                        End If

                    Next

                    'パーティション作成用_M_PARTITION_INFOの内容
                    inftb.Item(intRow) = inft1

                    bolStartYMDInputNG = False

                    ' The start key is chosen here: with no existing children it is the stored
                    ' start_value, and the table is rejected if that is empty as well; with
                    ' children it is the end of the highest child, so new partitions follow on
                    ' from the existing ones.
                    If inft1.strDbValueStart.Length = 0 Then
                        If inft1.strINPValueStart.Length = 0 Then
                            bolStartYMDInputNG = True
                        Else
                            sDbKeyFrom = inft1.strINPValueStart
                        End If
                    Else
                        ' chkUnderCreate switches a table that already has children back to its
                        ' stored start_value instead of the end of its existing range.
                        If chkUnderCreate.Checked Then
                            '更に下のパーティションを作る場合
                            sDbKeyFrom = inft1.strINPValueStart

                        Else
                            sDbKeyFrom = inft1.strDbValueEnd
                        End If
                    End If

                    ' Rejected tables produce only a comment entry; its second line starts with #,
                    ' but the trimmed entry begins with --, so the execution loop skips the whole
                    ' entry.
                    If bolStartYMDInputNG Then
                        strSQL = "-- OID : " & inft1.lngOID.ToString & ",TABLE : " & inft1.strTableName

                        strSQL &= vbCrLf & "# データの不備のため処理しない."

                        inf.lngOID = inft1.lngOID
                        inf.strTableName = inft1.strTableName
                        inf.cmdSQL = strSQL
                        inf.bolCreateOK = False
                        infList.Add(inf)

                    Else

                        ' The header begins with --, so it goes into the script but is never
                        ' executed.
                        strSQL = "-- Crate PARTITION OF TABLE : " & inft1.strTableName

                        inf.lngOID = inft1.lngOID
                        inf.strTableName = inft1.strTableName
                        inf.cmdSQL = strSQL
                        inf.bolCreateOK = False
                        infList.Add(inf)

                        ' Month and Year need a date start and are counted in months or years;
                        ' Number uses plain arithmetic on the stored start.
                        Select Case inft1.strINPIntervalType
                            Case mMSG_TYPE_MONTH
                                bolStartYMDLater = True
                            Case mMSG_TYPE_YEAR
                                bolStartYMDLater = True
                            Case mMSG_TYPE_NUMBER
                                bolStartYMDLater = False
                        End Select

                        ' A key column whose type name contains date or timestamp gets bounds
                        ' written as yyyy-MM-dd; any other type gets yyyyMMdd text.
                        If inft1.strDBField_type.ToLower.IndexOf("date") > -1 Then
                            bolFieldDate = True
                        ElseIf inft1.strDBField_type.ToLower.Replace(" ", "").IndexOf("timestamp") > -1 Then
                            bolFieldDate = True
                        Else
                            bolFieldDate = False
                        End If
                        ' For Month and Year, a start that is not a date is converted from its
                        ' numeric form by pInDateNum2Date and rewritten as yyyy/MM/dd so the date
                        ' check below can accept it; Number keeps its numeric start.
                        If pIsDate(sDbKeyFrom, True) = False Then
                            bolStartYMDIsDate = False
                            '数値も年月に変換
                            If Not bolStartYMDLater Then
                                'OK
                            Else
                                pRetVal = pInDateNum2Date(sDbKeyFrom, datPartitionFrom)
                                If pRetVal = eRetCode.failed Then
                                Else
                                    sDbKeyFrom = datPartitionFrom.ToString("yyyy/MM/dd")
                                End If
                            End If
                        End If

                        ' After this check, bolStartYMDIsDate is True exactly when sDbKeyFrom parses
                        ' as a date, whichever branch ran above.
                        If pIsDate(sDbKeyFrom, True) Then
                            bolStartYMDIsDate = True
                            ' The start keeps only its date part and is capped at today: an
                            ' existing end of 2025/01/01 with today 2024/04/10 restarts at
                            ' 2024/04/10, and children that already exist are then emitted
                            ' commented out instead of being created again.
                            datPartitionStart = CDate(CDate(sDbKeyFrom).ToString(pFORMAT_DATE_YMD))
                            If datPartitionStart > datStartYMD Then
                                datPartitionStart = datStartYMD
                            End If
                        End If

                        dblPeriodNumKEISAN = inft1.dblINPIntervalNum

                        lngStartYMDInActualCreatNum = 0
                        ' The forced start replaces the derived one and is applied after the cap,
                        ' so it may lie after today; numeric key columns go through
                        ' pInDateNum2Date, date columns are parsed directly, and a failed numeric
                        ' conversion leaves datPartitionStart as it was.
                        If bolStartYMDForced Then
                            '開始年月を入力値に併せる
                            If Not bolFieldDate Then
                                pRetVal = pInDateNum2Date(inft1.strINPValueStart, datPartitionFrom)
                                If pRetVal = eRetCode.failed Then
                                Else
                                    datPartitionStart = CDate(datPartitionFrom.ToString("yyyy/MM/dd"))
                                End If
                            Else
                                datPartitionStart = CDate(CDate(inft1.strINPValueStart).ToString("yyyy/MM/dd"))
                            End If
                        End If

                        ' This is the catch-up count: the whole intervals (of the interval number
                        ' of months or years) from the start date to today are added to the loop.
                        ' With a start of 2024/01/01, today 2024/04/10, Month type, interval 1 and
                        ' a period number of 6, it gives 3, and the loop makes ten children.
                        If datStartYMD > datPartitionStart Then
                            ' Number tables get no catch-up, and none is added when the start is
                            ' today or later.
                            Select Case inft1.strINPIntervalType
                                Case mMSG_TYPE_MONTH
                                    lngStartYMDInActualCreatNum = Fix(DateDiff(DateInterval.Month, datPartitionStart, datStartYMD, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / dblPeriodNumKEISAN)
                                Case mMSG_TYPE_YEAR
                                    lngStartYMDInActualCreatNum = Fix(DateDiff(DateInterval.Year, datPartitionStart, datStartYMD, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / dblPeriodNumKEISAN)
                                Case mMSG_TYPE_NUMBER
                                    '算数の差は求めない
                            End Select
                        End If

                        ' The upper bound is inclusive, so each table gets lngPeriodNum +
                        ' lngStartYMDInActualCreatNum + 1 iterations.
                        For intRepeat1 = 0 To lngPeriodNum + lngStartYMDInActualCreatNum

                            ' When the start is not a date, Month and Year tables log an error and
                            ' add one to intErrCount on every iteration, so the count grows by the
                            ' number of iterations; Number tables still get their keys.
                            If bolStartYMDIsDate = False Then
                                Select Case inft1.strINPIntervalType
                                    Case mMSG_TYPE_MONTH
                                        strMsg = "--> ERROR : 型.期間と入力値に不整合がありました. : " & inft1.strINPIntervalType.ToString
                                        Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
                                        intErrCount += 1
                                        Continue For
                                    Case mMSG_TYPE_YEAR
                                        strMsg = "--> ERROR : 型.期間と入力値に不整合がありました. : " & inft1.strINPIntervalType.ToString
                                        Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
                                        intErrCount += 1
                                        Continue For
                                    Case mMSG_TYPE_NUMBER
                                        ' Number keys: iteration 0 runs from the stored start to
                                        ' start + interval, and each later iteration i from start
                                        ' + interval × i to that value plus interval. With start
                                        ' 100 and interval 50 this gives 100–150, 150–200 and
                                        ' 200–250, with children suffixed _000100, _000150 and
                                        ' _000200. The keys come from start_value, not from
                                        ' sDbKeyFrom.
                                        If intRepeat1 = 0 Then
                                            sTableKeyFrom = pIn2Number(inft1.strINPValueStart).ToString
                                            '＝IN2_NUMBER(H5) + J$5*(COLUMN()-5+1 )
                                            sTableKeyTo = pIn2Number(sTableKeyFrom) + inft1.dblINPIntervalNum * (intRepeat1 + 1)
                                        Else
                                            '＝IN2_NUMBER(H5) + J$5*(E6-H5)
                                            sTableKeyFrom = pIn2Number(inft1.strINPValueStart).ToString + inft1.dblINPIntervalNum * intRepeat1
                                            ' Using + between the start's text and a Double makes
                                            ' Visual Basic add the two numbers, so sTableKeyFrom
                                            ' holds the sum, not joined text.
                                            sTableKeyTo = pIn2Number(sTableKeyFrom) + inft1.dblINPIntervalNum
                                        End If
                                        ' The child name is the parent name plus the lower key
                                        ' padded to six digits.
                                        sTableName_Partition_Child = inft1.strTableName & "_" & pIn2Number(sTableKeyFrom).ToString("000000")
                                End Select
                            Else
                                Select Case inft1.strINPIntervalType
                                    Case mMSG_TYPE_MONTH
                                        ' Both bounds are moved to the first of the month: start
                                        ' plus i×N months, and start plus (i+1)×N months. With
                                        ' start 2024/01/15 and N 3, iteration 0 gives
                                        ' 2024/01/01–2024/04/01 and iteration 1 gives
                                        ' 2024/04/01–2024/07/01, so neighbouring children share a
                                        ' bound.
                                        datPartitionFrom = CDate(DateAdd(DateInterval.Month, CInt(intRepeat1 * dblPeriodNumKEISAN), datPartitionStart).ToString("yyyy/MM") & "/01")
                                        datPartitionTo = CDate(DateAdd(DateInterval.Month, (intRepeat1 + 1) * dblPeriodNumKEISAN, datPartitionStart).ToString("yyyy/MM") & "/01")
                                        ' Date-typed keys get bounds such as 2024-01-01; other
                                        ' keys get 20240101.
                                        If Not bolFieldDate Then
                                            sTableKeyFrom = datPartitionFrom.ToString("yyyyMMdd")
                                            sTableKeyTo = datPartitionTo.ToString("yyyyMMdd")
                                        Else
                                            sTableKeyFrom = datPartitionFrom.ToString("yyyy/MM/dd").Replace("/", "-")
                                            sTableKeyTo = datPartitionTo.ToString("yyyy/MM/dd").Replace("/", "-")
                                        End If
                                        ' The child name is the parent name plus the lower bound
                                        ' as yyyyMMdd, e.g. _20240101.
                                        sTableName_Partition_Child = inft1.strTableName & "_" & datPartitionFrom.ToString("yyyyMMdd")
                                    Case mMSG_TYPE_YEAR
                                        ' Year works the same way on 1 January: start 2022/06/01
                                        ' with N 2 gives 2022/01/01–2024/01/01, then
                                        ' 2024/01/01–2026/01/01.
                                        datPartitionFrom = CDate(DateAdd(DateInterval.Year, CInt(intRepeat1 * dblPeriodNumKEISAN), datPartitionStart).ToString("yyyy") & "/01/01")
                                        datPartitionTo = CDate(DateAdd(DateInterval.Year, (intRepeat1 + 1) * dblPeriodNumKEISAN, datPartitionStart).ToString("yyyy") & "/01/01")
                                        If Not bolFieldDate Then
                                            sTableKeyFrom = datPartitionFrom.ToString("yyyyMMdd")
                                            sTableKeyTo = datPartitionTo.ToString("yyyyMMdd")
                                        Else
                                            sTableKeyFrom = datPartitionFrom.ToString("yyyy/MM/dd").Replace("/", "-")
                                            sTableKeyTo = datPartitionTo.ToString("yyyy/MM/dd").Replace("/", "-")
                                        End If
                                        sTableName_Partition_Child = inft1.strTableName & "_" & datPartitionFrom.ToString("yyyyMMdd")
                                    Case mMSG_TYPE_NUMBER
                                        ' Same Number arithmetic as the branch for a non-date
                                        ' start.
                                        If intRepeat1 = 0 Then
                                            sTableKeyFrom = pIn2Number(inft1.strINPValueStart).ToString
                                            '＝IN2_NUMBER(H5) + J$5*(COLUMN()-5+1 )
                                            sTableKeyTo = pIn2Number(sTableKeyFrom) + inft1.dblINPIntervalNum * (intRepeat1 + 1)
                                        Else
                                            '＝IN2_NUMBER(H5) + J$5*(E6-H5)
                                            sTableKeyFrom = pIn2Number(inft1.strINPValueStart).ToString + inft1.dblINPIntervalNum * intRepeat1
                                            sTableKeyTo = pIn2Number(sTableKeyFrom) + inft1.dblINPIntervalNum
                                        End If
                                        sTableName_Partition_Child = inft1.strTableName & "_" & pIn2Number(sTableKeyFrom).ToString("000000")
                                End Select
                            End If

                            bolAddComment = False
                            strUNDER_PARENT_PARTITION_CREATE = ""
                            '既存のパーティションはコメントにする
                            sTableName_Partition_Child = sTableName_Partition_Child.ToUpper
                            For intRepeat2 = 0 To inftp.Count - 1
                                inf_tp1 = inftp.Item(intRepeat2)
                                If sTableName_Partition_Child = inf_tp1.strTablePart Then
                                    strUNDER_PARENT_PARTITION_CREATE = "-- "
                                    Exit For
                                End If
                            Next

                            strSQL = strUNDER_PARENT_PARTITION_CREATE
                            ' PostgreSQL range bounds include FROM and exclude TO, so consecutive
                            ' children built on shared bounds neither overlap nor leave gaps.
                            strSQL &= "CREATE TABLE " & sTableName_Partition_Child
                            strSQL &= "  PARTITION OF " & inft1.strTableName
                            strSQL &= "  FOR VALUES FROM ('" & sTableKeyFrom & "') TO ('" & sTableKeyTo & "');"

                            ' Every entry starts with bolCreateOK False; only the execution loop
                            ' sets it to True.
                            inf.lngOID = inft1.lngOID
                            inf.strTableName = inft1.strTableName
                            inf.cmdSQL = strSQL
                            inf.bolCreateOK = False
                            infList.Add(inf)

                        Next

                    End If

                    strSQL = ""

                    '行間の空白行
                    inf.lngOID = inft1.lngOID
                    inf.strTableName = inft1.strTableName
                    inf.cmdSQL = strSQL
                    inf.bolCreateOK = False
                    infList.Add(inf)

                Next

            End If

            ' Every entry, executed or not, is added trimmed to listTextFile, which becomes both
            ' the script passed to putCreateSQL and the PARTITION_SQL log.
            For intRow = 0 To infList.Count - 1
                inf = infList.Item(intRow)
                strSQLWork = inf.cmdSQL.Trim
                listTextFile.Add(strSQLWork)
                'コメント行
                If strSQLWork.IndexOf("--") = 0 Then
                Else
                    '空白行
                    If strSQLWork.Length = 0 Then
                    Else

                        ' Comment entries (starting with --) and blank separators never reach this
                        ' point, so only CREATE statements are executed.
                        If bolDDLCreateServer = False Then
                        Else
                            Call pPutLogListBox("SQL : " & inf.cmdSQL, False, lstLogCreate)
                            ' Each statement runs in its own Try, so a failure such as a range
                            ' overlapping an existing partition is logged and counted while the
                            ' remaining statements still run.
                            Try
                                cmdDb.CommandText = inf.cmdSQL
                                cmdDb.ExecuteNonQuery()
                                intCreateSQL += 1
                                inf.bolCreateOK = True
                                inf.datCreate = Now
                            Catch ex As Exception
                                strMsg = "--> ERROR : " & ex.Message
                                Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
                                intErrCount += 1
                            End Try
                        End If
                    End If
                End If
                ' Writing inf back is what carries bolCreateOK and datCreate to the create_count
                ' update below.
                infList.Item(intRow) = inf
            Next

            If intCreateSQL = 0 Then
                strMsg = "PARTITION TABLEの追加はありませんでした."
                Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), False, lstLogCreate)
            Else
                strMsg = "PARTITION TABLEを " & intCreateSQL & " テーブル追加しました."
                Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), False, lstLogCreate)
            End If

            If intErrCount = 0 Then
            Else
                strMsg = "処理エラーがありました." & intErrCount.ToString & " 件 "
                Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
            End If

        Catch ex As Exception
            ' An exception outside the per-statement Try stops generation and execution, but the
            ' entries collected so far are still written out below.
            strMsg = "NPGCreatePARTITIONTable.でエラーがありました."
            strMsg &= vbCrLf & " " & ex.Message

            If Me.mbolAutoRun Then
            Else
                Call MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
        Finally
            ' cmdDb is disposed here and replaced by a new command before the bookkeeping updates.
            cmdDb.Dispose()
        End Try


        ' putCreateSQL receives the script only when nothing was executed on the server.
        If bolDDLCreateServer Then
        Else
            Call putCreateSQL(listTextFile)
        End If

        ' Bookkeeping runs only if at least one CREATE succeeded.
        If intCreateSQL = 0 Then
        Else
            Try
                cmdDb = New Npgsql.NpgsqlCommand
                cmdDb.Connection = pNpgConn

                strSQL = "UPDATE _M_PARTITION_INFO"
                strSQL &= " SET "
                strSQL &= "  create_count = 0"
                ' Null counters are set to 0 first because null + 1 stays null in SQL, which would
                ' leave the counter unset.
                strSQL &= " WHERE create_count is null"

                cmdDb.CommandText = strSQL
                cmdDb.ExecuteNonQuery()

                ' create_count rises once for each child created successfully, so a table that
                ' gained three partitions in this run has its count raised by 3 and create_ok_flg
                ' set to 1; tables with no success are left unchanged.
                For intRow = 0 To infList.Count - 1
                    inf = infList.Item(intRow)
                    If inf.bolCreateOK Then
                    Else
                        Continue For
                    End If
                    '_M_PARTITION_INFO create_ok_flgを更新
                    strSQL = "UPDATE _M_PARTITION_INFO"
                    strSQL &= " SET "
                    strSQL &= "  create_ok_flg = 1"
                    strSQL &= " ,create_ymd    = current_timestamp"
                    strSQL &= " ,create_count  = create_count + 1"
                    strSQL &= " WHERE oid = " & inf.lngOID

                    cmdDb.CommandText = strSQL
                    cmdDb.ExecuteNonQuery()

                Next

            Catch ex As Exception
                strMsg = "NPGCreatePARTITIONTable.でエラーがありました."
                strMsg &= vbCrLf & " " & ex.Message

                If Me.mbolAutoRun Then
                Else
                    Call MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                Call pPutLogListBox(strMsg.Replace(vbCrLf, ""), True, lstLogCreate)
            Finally
                cmdDb.Dispose()
            End Try
        End If

        'ログ
        Call pLogPutToFile(listTextFile, "PARTITION_SQL", False)

        ' Both the generated SQL and the list-box log are saved; the log file name ends up in
        ' strLogFile, which is shown in txtDDLCreateLogFile and offered for opening below.
        Call pListBoxLogPutToFileLog(Me, lstLogCreate, False, False, "PARTITION_Error", strLogFile, "")
        txtDDLCreateLogFile.Text = strLogFile

        If Me.mbolAutoRun Then
        Else
            ' Only interactive runs with at least one error ask about the log; pOpenExplorer opens
            ' it on any answer other than No.
            If intErrCount = 0 Then
            Else
                strMsg = "処理エラーがありました."
                strMsg &= vbCrLf & "ログファイルを開きますか"
                Dim ret As MsgBoxResult = MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Error)

                If ret = MsgBoxResult.No Then
                Else
                    '   開くExplorer
                    Call pOpenExplorer(strLogFile)
                End If
            End If
        End If

        ' The progress bar is hidden at the end even if it was never shown because no tables were
        ' checked.
        objProgressBar.Visible = False

    End Function

#End Region


End Class
