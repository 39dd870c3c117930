' Lists the database's partitioned tables on the main form and keeps the _M_PARTITION_INFO
' management table in step with them. NPGGetTABLE_PARTITION first calls NPGCheck_M_PARTITION_INFO
' so that registrations point at current table OIDs. It then reads every partitioned table with
' its registration, and only after that reader is closed does it query each table's lowest and
' highest partition bound and its key column type through NPGgetTableFieldNmToType, filling
' lstTables and objGrid. NPGGetTABLE_PARTITION_Expression fills objGridM with the child partitions
' of one table, and NPGCopyMPARTITON_INFO copies one grid row's split settings to matching rows
' through NPGWriteM_PARTITION_INFO. Each method's command uses the shared connection pNpgConn, and
' outer errors are shown in a dialog unless mbolAutoRun is set, then logged.
Option Explicit On
Option Infer On

Imports velraTra.basComm
Imports velraTra.basCommForm
Imports velraTra.basPostgreSQL
Imports velraTra.basPostgreSQLPartition

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' NPGGetTABLE_PARTITION
    ''' テーブル情報の取得
    '''
    ''' </summary>

    Private Function NPGGetTABLE_PARTITION() As eRetCode

        ' The result stays failed unless the whole Try block finishes, so any exception leaves it
        ' failed.
        NPGGetTABLE_PARTITION = eRetCode.failed

        Dim intCnt As Integer = 0                     'カウント
        Dim strERR As String = ""                     'エラー情報
        Dim strDbName As String = Me.txtNpgSQLDbName.Text.Trim
        Dim strExpIs As String = ""
        Dim intRowNo As Integer = 0
        Dim intOrderKey As Integer = 0
        Dim strStartValueTo As String = ""
        Dim strEndValueTo As String = ""

        Dim pinfTableRQ As New pinfTableNPG     'テーブル情報
        Dim lstTableRQ As New List(Of pinfTableNPG)
        Dim lngCnt As Integer = 0

        ' cmdNpg is reused for every query below; each new CommandText replaces the previous one.
        Dim cmdNpg As New Npgsql.NpgsqlCommand
        Dim drNpg As Npgsql.NpgsqlDataReader = Nothing
        Dim strSql As String = ""

        ' Both grids and the table list are emptied first, so each call rebuilds them from the
        ' database instead of appending.
        Call GridIni()
        Call GridIniM()

        Me.lstTables.Items.Clear()
        ' Sorting is off while items are added and is switched back on after the Try block, so the
        ' list ends up sorted by item text even when loading stops part way.
        Me.lstTables.Sorted = False

        ' Runs before the main query because that query joins _M_PARTITION_INFO on oid, and this
        ' call first moves registrations to the current OID of each same-named table. Its result
        ' goes to pRetVal and is not checked, so loading goes on either way.
        pRetVal = NPGCheck_M_PARTITION_INFO()

        Try

            cmdNpg.Connection = pNpgConn

            '処理対象の取得
            strSql = "SELECT " & vbCrLf
            strSql = strSql & " c.oid" & vbCrLf
            strSql = strSql & " ,c.relname" & vbCrLf
            strSql = strSql & " ,m.oid as moid" & vbCrLf
            strSql = strSql & " ,m.start_value, m.interval_type, m.interval_num" & vbCrLf
            strSql = strSql & " ,m.create_ok_flg, m.create_ymd, m.create_count" & vbCrLf
            strSql = strSql & " FROM pg_class as c" & vbCrLf
            ' The LEFT OUTER JOIN keeps tables that have no management row; their m columns come
            ' back null.
            strSql = strSql & "    LEFT OUTER JOIN _M_PARTITION_INFO as m" & vbCrLf
            strSql = strSql & "    ON c.oid = m.oid" & vbCrLf
            ' relkind 'p' limits the rows to partitioned parent tables.
            strSql = strSql & " WHERE  c.relkind = 'p' " & vbCrLf
            strSql = strSql & " ORDER BY c.relname" & vbCrLf

            If mbolDebugMode = False Then
            Else
                ' In debug mode the SQL text is written to a file under the given name before it
                ' runs.
                pPutStringToFile(strSql, "001_NPGGetTABLE_PARTITION", False)
            End If

            ' Line breaks added for the debug file are turned into spaces before execution.
            cmdNpg.CommandText = strSql.Replace(vbCrLf, " ")

            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

            With pinfTableRQ

                If drNpg.HasRows = False Then
                    strERR = strDbName & ".にテーブルはありませんでした."
                    Call AddLog(strERR, False, True)
                Else

                    ' Rows are collected into lstTableRQ first because the per-table queries below
                    ' need their own readers on pNpgConn, and Npgsql allows only one open reader
                    ' per connection.
                    Do While drNpg.Read

                        'OID
                        .lngOID = pIn2String(drNpg("oid"), False, "", False)
                        'テーブル名称
                        .strTableName = pIn2String(drNpg("relname"), False, "", False)

                        'INP　パーティションii分割のスタート値
                        .strINPValueStart = pIn2String(drNpg("start_value"), False, "", False)
                        'INP　分割タイプ
                        .strINPIntervalType = pIn2String(drNpg("interval_type"), False, "", False)
                        '実行　最大の分割数
                        .dblINPIntervalNum = pIn2Number(drNpg("interval_num"))

                        'M_PARTITION_INFO登録済
                        If pIn2Number(drNpg("moid")) = 0 Then
                            ' A moid of 0, which is how a missing join row reads here, marks the
                            ' table as not registered in _M_PARTITION_INFO.
                            .bolDbDataRead = False
                        Else
                            .bolDbDataRead = True
                        End If

                        '処理中
                        .intCreateOk = pIn2Number(drNpg("create_ok_flg"))

                        '処理日時
                        .strCreateYMD = pIn2String(drNpg("create_ymd"), False, "", False)

                        '作成件数
                        .intCreateCount = pIn2Number(drNpg("create_count"))

                        lstTableRQ.Add(pinfTableRQ)

                        '処理対象
                        Me.lstTables.Items.Add(.strTableName & vbTab & mSPACE100 & .lngOID.ToString)

                    Loop
                End If
                ' Closed before the per-table queries, which reuse cmdNpg on the same connection.
                drNpg.Close()
            End With

            If lstTableRQ.Count = 0 Then
                '処理対象なし
            Else

                For intCnt = 0 To lstTableRQ.Count - 1

                    pinfTableRQ = lstTableRQ.Item(intCnt)

                    With pinfTableRQ

                        ' Partition details are reset per table so that a table with no
                        ' partitions, or a failed bound parse, shows empty values rather than
                        ' leftovers from the previous table.
                        .strDBValuePartitioKey = ""
                        .strDBExpression = ""

                        .bolSubTable = False
                        .strDBField_Name = ""
                        .strDBField_type = ""

                        .strDbValueStart = ""
                        .strDbValueEnd = ""

                        ' Two passes over the same query: pass 0 sorts the bound expressions
                        ' ascending and takes the start value from the first row, pass 1 sorts
                        ' descending and takes the end value, giving the span of all partitions.
                        ' The order is by the expression text (column 4), not by the parsed value.
                        For intOrderKey = 0 To 1

                            '頭と末尾をみる
                            strSql = " SELECT" & vbCrLf
                            strSql += "  pt.oid" & vbCrLf
                            strSql += " ,pt.relname as table_name" & vbCrLf
                            strSql += " ,pg_get_partkeydef(b.oid) as partition_key" & vbCrLf
                            strSql += " ,pg_get_expr(pt.relpartbound, pt.oid, true) as exp" & vbCrLf
                            strSql += " FROM" & vbCrLf
                            strSql += " " & vbTab & "pg_class b" & vbCrLf
                            ' The LEFT OUTER JOINs keep one row for the parent even when it has no
                            ' child partitions; that row has null partition columns.
                            strSql += " " & vbTab & "LEFT OUTER JOIN pg_inherits i " & vbCrLf
                            strSql += " " & vbTab & vbTab & "on i.inhparent = b.oid" & vbCrLf
                            strSql += " " & vbTab & "LEFT OUTER JOIN  pg_class pt " & vbCrLf
                            strSql += " " & vbTab & vbTab & "on pt.oid = i.inhrelid" & vbCrLf
                            strSql += " WHERE b.oid = " & .lngOID.ToString & vbCrLf
                            strSql += " ORDER BY 4 "
                            If intOrderKey = 0 Then
                                strSql += " ASC" & vbCrLf
                            Else
                                strSql += " DESC" & vbCrLf
                            End If

                            If mbolDebugMode = False Then
                            Else
                                ' Only the first per-table query is written to the debug file;
                                ' lngCnt stops the rest.
                                If lngCnt = 0 Then
                                    lngCnt += 1
                                    pPutStringToFile(strSql, "002_NPGGetTABLE_PARTITION", False)
                                End If
                            End If

                            cmdNpg.CommandText = strSql.Replace(vbCrLf, " ")

                            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

                            With pinfTableRQ

                                ' No row at all means no pg_class row matched the OID; start and
                                ' end then stay empty.
                                If drNpg.HasRows = False Then
                                    drNpg.Close()
                                Else
                                    ' Only the first row is read: with the ORDER BY it holds the
                                    ' lowest or highest bound expression.
                                    drNpg.Read()

                                    'パーティションキー(表記)
                                    .strDBValuePartitioKey = pIn2String(drNpg("partition_key"), False, "", False).ToLower.Replace(" ", "")

                                    'パーティションキー(値)
                                    .strDBExpression = pIn2String(drNpg("exp"), False, "", False).ToLower

                                    ' An empty bound expression means the row had no child
                                    ' partition, so the table is flagged as not yet split.
                                    If .strDBExpression.Length = 0 Then
                                        .bolSubTable = False
                                    Else
                                        .bolSubTable = True
                                    End If

                                    ' Closed before NPGgetTableFieldNmToType, which executes its
                                    ' own command on pNpgConn.
                                    drNpg.Close()

                                    'PAルーションキーの項目
                                    strExpIs = .strDBValuePartitioKey.Replace("range", "")
                                    ' Example: pg_get_partkeydef returns RANGE (col_a);
                                    ' lowercasing and dropping spaces gave range(col_a), and
                                    ' removing range and both brackets leaves col_a as the key
                                    ' column name.
                                    strExpIs = strExpIs.Replace("(", "")
                                    strExpIs = strExpIs.Replace(")", "")

                                    ' The type lookup runs in every pass that found a row, so it
                                    ' is done twice per table.
                                    .strDBField_Name = strExpIs

                                    'PAルーションキーの項目の型
                                    .strDBField_type = NPGgetTableFieldNmToType(.lngOID, .strTableName, .strDBField_Name)

                                    If .strDBExpression.Length = 0 Then

                                    Else
                                        If .strDBExpression.Length = 0 Then
                                            'IGNORE
                                        Else

                                            '項目スタート・エンドの値を取得
                                            pRetVal = pGetPartitionExpressionDate(.strDBExpression, strStartValueTo, strEndValueTo)

                                            ' If the bound cannot be parsed the pass loop ends, so
                                            ' any later pass is skipped and its start or end stays
                                            ' empty; the table is still added to the grid.
                                            If pRetVal = eRetCode.failed Then
                                                Exit For
                                            End If

                                            ' pGetPartitionExpressionDate returns both bounds of
                                            ' one partition; pass 0 keeps only its lower bound and
                                            ' pass 1 only its upper bound.
                                            If intOrderKey = 0 Then
                                                .strDbValueStart = strStartValueTo
                                            Else
                                                .strDbValueEnd = strEndValueTo
                                            End If
                                        End If

                                    End If

                                End If
                            End With
                        Next

                        ' Stores the filled entry back at its index in lstTableRQ.
                        lstTableRQ(intCnt) = pinfTableRQ

                        ' The row label is formatted from intRowNo before it is refreshed;
                        ' intRowNo then becomes the index of the last grid row, which every cell
                        ' write below uses.
                        Me.objGrid.Rows.Add("ROW_" & Format(intRowNo, pFORMAT_NUM5))

                        intRowNo = Me.objGrid.RowCount - 1

                        'OID_パーティション元
                        Me.objGrid.Item(COL_I_TABLE_OID, intRowNo).Value = .lngOID
                        'テーブル名称_パーティション元
                        Me.objGrid.Item(COL_I_TABLE_NAME, intRowNo).Value = .strTableName

                        'キー項目
                        Me.objGrid.Item(COL_I_FIELD_NAME, intRowNo).Value = .strDBField_Name
                        'キー項目タイプ
                        Me.objGrid.Item(COL_I_FIELD_TYPE, intRowNo).Value = .strDBField_type

                        'INP　パーティションii分割のスタート値
                        Me.objGrid.Item(COL_I_VALUE_START, intRowNo).Value = .strINPValueStart
                        'INP　分割タイプ
                        Me.objGrid.Item(COL_I_INTERVAL_TYPE, intRowNo).Value = .strINPIntervalType
                        'INP　最大の分割数
                        Me.objGrid.Item(COL_I_INTERVAL_NUM, intRowNo).Value = .dblINPIntervalNum

                        'パーティション対象項目-スタート値
                        If .strDbValueStart.Length = 0 Then
                        Else
                            ' Types whose data_type text contains timestamp, such as timestamp
                            ' with time zone from information_schema, go through
                            ' pConvTimeStampWithZoneToDate; other types are shown as parsed. The
                            ' end value is written only when a start value exists.
                            If .strDBField_type.ToLower.IndexOf("timestamp") = -1 Then
                                Me.objGrid.Item(COL_I_VALUE_DB_START, intRowNo).Value = .strDbValueStart
                                'パーティション対象項目-エンド値　
                                Me.objGrid.Item(COL_I_VALUE_DB_END, intRowNo).Value = .strDbValueEnd
                            Else
                                Me.objGrid.Item(COL_I_VALUE_DB_START, intRowNo).Value = pConvTimeStampWithZoneToDate(.strDbValueStart)
                                Me.objGrid.Item(COL_I_VALUE_DB_END, intRowNo).Value = pConvTimeStampWithZoneToDate(.strDbValueEnd)
                            End If
                        End If

                        'パーティションテーブルフラグ
                        If .bolSubTable = False Then '非
                            Me.objGrid.Item(COL_I_PARTITION_DATA_READ, intRowNo).Value = pMSG_MARK_OFF
                            ' Tables without any child partition are highlighted light yellow.
                            Me.objGrid.Rows(intRowNo).DefaultCellStyle.BackColor = Color.LightYellow
                        Else
                            Me.objGrid.Item(COL_I_PARTITION_DATA_READ, intRowNo).Value = pMSG_MARK_ON
                        End If

                        'INP　パーティションii分割のスタート値_READ
                        Me.objGrid.Item(COL_I_VALUE_START_READ, intRowNo).Value = .strINPValueStart
                        'INP　分割タイプ_READ
                        Me.objGrid.Item(COL_I_INTERVAL_TYPE_READ, intRowNo).Value = .strINPIntervalType
                        'INP　最大の分割数_READ
                        Me.objGrid.Item(COL_I_INTERVAL_NUM_READ, intRowNo).Value = .dblINPIntervalNum

                        'M_ PARTITION_INFO 登録状況
                        If .bolDbDataRead = False Then
                            ' The mark shows whether the join found a _M_PARTITION_INFO row for
                            ' this OID.
                            Me.objGrid.Item(COL_I_M_PARTITION_INFO_READ, intRowNo).Value = pMSG_MARK_OFF
                        Else
                            Me.objGrid.Item(COL_I_M_PARTITION_INFO_READ, intRowNo).Value = pMSG_MARK_ON
                        End If

                        '作成情報の取得
                        'OK_FLG,YMD
                        Me.objGrid.Item(COL_I_CREATE_OK_READ, intRowNo).Value = .intCreateOk
                        Me.objGrid.Item(COL_I_CREATE_YMD_READ, intRowNo).Value = .strCreateYMD
                        Me.objGrid.Item(COL_I_CREATE_COUNT_READ, intRowNo).Value = .intCreateCount

                        If .intCreateOk = 0 Then
                            'IGNORE
                        Else
                            ' A non-zero create_ok_flg colours the row light blue; this runs after
                            ' the yellow step and so replaces yellow on the same row.
                            Me.objGrid.Rows(intRowNo).DefaultCellStyle.BackColor = Color.LightBlue
                        End If

                    End With

                Next intCnt

                If Me.objGrid.Rows.Count = 0 Then
                Else
                    ' Shows the first grid row in the input boxes; skipped when no table was
                    ' listed.
                    Call SetGridCurrRowToTextBox(0, False) '初期値の画面表示
                End If

            End If

            ' Reached only after every table has been queried and added to the grid.
            NPGGetTABLE_PARTITION = eRetCode.ok

        Catch ex As Exception
            strERR = "NPGGetTABLE_PARTITION.でエラーがありました."
            strERR = strERR & vbCrLf & " " & ex.Message
            ' In automatic runs no dialog is shown, so the error goes only to the log.
            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Call AddLog(strERR.Replace(vbCrLf, ""), True, True)
        End Try

        'テーブル情報設定可能
        Me.lstTables.Sorted = True

    End Function
    ''' <summary>
    ''' NPGGetTABLE_PARTITION_Expression
    ''' テーブル情報の取得
    '''
    ''' </summary>
    Private Function NPGGetTABLE_PARTITION_Expression(ByVal lngOID As Long) As eRetCode

        ' Fills objGridM with one row per child partition of the table whose OID is lngOID, and
        ' returns ok unless an exception occurs.
        NPGGetTABLE_PARTITION_Expression = eRetCode.failed

        Dim strERR As String = ""                     'エラー情報
        Dim intRowNo As Integer = 0
        Dim strExpIs As String = ""

        Dim strStartValueTo As String = ""
        Dim strEndValueTo As String = ""

        Dim cmdNpg As New Npgsql.NpgsqlCommand
        Dim drNpg As Npgsql.NpgsqlDataReader = Nothing
        Dim strSql As String = ""

        ' Only the detail grid is cleared; objGrid keeps what NPGGetTABLE_PARTITION loaded.
        Call GridIniM()

        Try
            cmdNpg.Connection = pNpgConn

            strSql = " SELECT"
            strSql += " pt.oid"
            strSql += " ,pt.relname as table_name"
            strSql += " ,pg_get_partkeydef(b.oid) as partition_key"
            strSql += " ,pg_get_expr(pt.relpartbound, pt.oid, true) as partition_expression"
            strSql += " FROM"
            strSql += " " & vbTab & "pg_class b"
            ' INNER JOINs drop the parent-only row, so a table with no partitions leaves objGridM
            ' empty.
            strSql += " " & vbTab & "INNER JOIN pg_inherits i "
            strSql += " " & vbTab & vbTab & "on i.inhparent = b.oid"
            strSql += " " & vbTab & "INNER JOIN  pg_class pt "
            strSql += " " & vbTab & vbTab & "on pt.oid = i.inhrelid"
            strSql += " WHERE b.oid = " & lngOID.ToString
            ' Sorted descending by the bound expression text, so the highest bound is listed
            ' first.
            strSql += " ORDER BY partition_expression desc"

            cmdNpg.CommandText = strSql

            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

            With drNpg

                If .HasRows = False Then
                Else

                    Do While drNpg.Read

                        Me.objGridM.Rows.Add("ROW_" & Format(intRowNo, pFORMAT_NUM5))

                        intRowNo = Me.objGridM.RowCount - 1

                        'オリジナルのテーブル
                        Me.objGridM.Item(COL_R_TABLE_OID, intRowNo).Value = pIn2String(drNpg("oid"), False, "", False)
                        Me.objGridM.Item(COL_R_TABLE_NAME, intRowNo).Value = pIn2String(drNpg("table_name"), False, "", False)
                        ' The key definition is shown as pg_get_partkeydef returns it, without the
                        ' lowercasing and space removal used in NPGGetTABLE_PARTITION.
                        Me.objGridM.Item(COL_R_KEY, intRowNo).Value = pIn2String(drNpg("partition_key"), False, "", False)

                        'パーティション分割の範囲を定義する値
                        strExpIs = pIn2String(drNpg("partition_expression"), False, "", False)
                        ' pRetVal is not checked here; the From and To cells get whatever
                        ' strStartValueTo and strEndValueTo hold after the call, and the raw
                        ' expression goes to COL_R_EXPRESSION.
                        pRetVal = pGetPartitionExpressionDate(strExpIs, strStartValueTo, strEndValueTo)
                        Me.objGridM.Item(COL_R_FROM, intRowNo).Value = strStartValueTo
                        Me.objGridM.Item(COL_R_TO, intRowNo).Value = strEndValueTo

                        Me.objGridM.Item(COL_R_EXPRESSION, intRowNo).Value = strExpIs
                    Loop

                End If

            End With

            drNpg.Close()

            NPGGetTABLE_PARTITION_Expression = eRetCode.ok

        Catch ex As Exception

            strERR = "NPGGetTABLE_PARTITION_Expression.でエラーがありました."

            strERR = strERR & vbCrLf & " " & ex.Message

            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Call AddLog(strERR.Replace(vbCrLf, ""), True, True)
        End Try

    End Function

    ''' <summary>
    ''' NPGgetTableFieldNmToType
    ''' 項目の型を取得する.
    ''' </summary>
    Private Function NPGgetTableFieldNmToType(ByVal lngOID As Long, ByVal strTableName As String, ByVal strField As String) As String
        ' Holds the data_type text; it stays empty when no column matches or the query fails, so
        ' callers get an empty string instead of an exception.
        Dim strResult As String = ""                 'タイプ
        Dim strMsg As String = ""

        Dim cmdNpg As New Npgsql.NpgsqlCommand
        Dim drNpg As Npgsql.NpgsqlDataReader = Nothing
        Dim strSQL As String = ""

        Try

            cmdNpg.Connection = pNpgConn

            strSQL = " SELECT "
            strSQL += " c.column_name as COLUMN_NAME"
            strSQL += " ,c.data_type  as DATA_TYPE"
            strSQL += " ,c.ordinal_position "
            strSQL += " ,c.NUMERIC_PRECISION        as NUM_PRECISION"
            strSQL += " ,c.NUMERIC_SCALE            as NUM_SCALE"
            strSQL += " ,c.CHARACTER_MAXIMUM_LENGTH as DATA_LENGTH"
            strSQL += " ,0  as DATA_SCALE"
            strSQL += " ,c.IS_NULLABLE    as NULLABLE"
            strSQL += " ,c.COLUMN_DEFAULT as DATA_DEFAULT "
            strSQL += " ,pk.column_name  as PK_NANE"
            strSQL += " ,( SELECT d.description "
            strSQL += "   FROM pg_description as d "
            strSQL += "   WHERE d.objoid   = t.relid "
            strSQL += "   AND   d.objsubid = c.ordinal_position "
            strSQL += "  ) as COMMENTS "
            ' Rows come from the user table whose relid is lngOID, joined to
            ' information_schema.columns by table name and filtered to strField; the constraint
            ' joins add the primary key column and the subquery adds the column comment, neither
            ' of which is read here.
            strSQL += " FROM pg_stat_user_tables as t"
            strSQL += "  LEFT OUTER JOIN information_schema.columns as c"
            strSQL += "    ON  t.relname= c.table_name"
            strSQL += "  LEFT OUTER JOIN information_schema.table_constraints as tc"
            strSQL += "    ON  tc.table_name       = @table_name "
            strSQL += "    AND tc.constraint_type  = 'PRIMARY KEY'"
            strSQL += "  LEFT OUTER JOIN information_schema.constraint_column_usage as pk"
            strSQL += "    ON  tc.table_catalog    = pk.table_catalog "
            strSQL += "    AND tc.table_schema     = pk.table_schema "
            strSQL += "    AND tc.table_name       = @table_name "
            strSQL += "    AND tc.constraint_name  = pk.constraint_name "
            strSQL += "    AND c.column_name       = pk.column_name  "
            strSQL += " WHERE t.relid       =  " & lngOID.ToString
            strSQL += " AND   c.column_name = @column_name "

            cmdNpg.CommandText = strSQL
            ' Names go in as parameters; If(x, "") turns a Nothing argument into an empty string.
            cmdNpg.Parameters.AddWithValue("@table_name", If(strTableName, ""))
            cmdNpg.Parameters.AddWithValue("@column_name", If(strField, ""))

            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

            With drNpg

                If .HasRows = False Then
                    strMsg = " フィールド情報取得に失敗しました."
                    Call AddLog(strMsg, False, True)
                Else
                    .Read()
                    ' Only the first matching row's DATA_TYPE is returned, the information_schema
                    ' type name such as integer or timestamp with time zone, which
                    ' NPGGetTABLE_PARTITION searches for timestamp.
                    strResult = strResult & pIn2String(drNpg("DATA_TYPE"), False, "", False)
                End If
                .Close()

            End With

        Catch ex As Exception

            strMsg = "NPGgetTableFieldNmToType.でエラーがありました."
            strMsg = strMsg & vbCrLf & " " & ex.Message
            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Call AddLog(strMsg.Replace(vbCrLf, ""), True, True)
        Finally
            ' The command is disposed whether or not the query succeeded.
            cmdNpg.Dispose()
        End Try

        Return strResult

    End Function
    ''' <summary>
    ''' NPGCurrentDBTo_M_PARTITION_INFO
    ''' 管理テーブルの存在チェック.
    ''' </summary>
    Private Function NPGCurrentDBTo_M_PARTITION_INFO() As eRetCode

        ' Returns ok only when pg_tables lists the management table; a missing table is reported
        ' and returns failed without raising an exception.
        NPGCurrentDBTo_M_PARTITION_INFO = eRetCode.failed

        Dim strERR As String = ""                     'エラー情報

        Dim cmdNpg As New Npgsql.NpgsqlCommand
        Dim drNpg As Npgsql.NpgsqlDataReader = Nothing
        Dim strSql As String = ""

        Try

            cmdNpg.Connection = pNpgConn

            strSql = "SELECT "
            strSql += " *"
            strSql += " FROM  pg_tables "
            ' The name is compared in lowercase because PostgreSQL stores unquoted identifiers
            ' such as _M_PARTITION_INFO in lowercase in its catalog.
            strSql += " WHERE tablename = '_m_partition_info'"

            cmdNpg.CommandText = strSql

            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

            With drNpg

                If .HasRows = False Then
                    strERR = " _M_PARTITION_INFO.管理テーブルが存在しません."
                    strERR = strERR & vbCrLf & "管理者に連絡してください."
                    If mbolAutoRun = True Then
                    Else
                        MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Call AddLog(strERR, False, True)
                Else

                    ' The row contents are not used; existence alone decides the result.
                    .Read()

                    NPGCurrentDBTo_M_PARTITION_INFO = eRetCode.ok
                End If
                .Close()

            End With

        Catch ex As Exception

            strERR = "NPGCurrentDBTo_M_PARTITION_INFO.でエラーがありました."

            strERR = strERR & vbCrLf & " " & ex.Message

            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Call AddLog(strERR.Replace(vbCrLf, ""), True, True)
        Finally
            cmdNpg.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' NPGCheck_M_PARTITION_INFO
    ''' 管理ファイルのOIDとテーブル存在の比較
    ''' </summary>
    Private Function NPGCheck_M_PARTITION_INFO() As eRetCode

        ' Upper-cases the stored table names, then for each partitioned table whose upper-cased
        ' name is registered moves the management rows with that name to the table's current OID.
        ' Returns ok unless an outer exception occurs; failures of single OID updates are only
        ' logged.
        NPGCheck_M_PARTITION_INFO = eRetCode.failed

        Dim strERR As String = ""                     'エラー情報
        Dim strDbName As String = ""
        Dim strTableGet As String = ""

        Dim pinfTableRQ As New pinfTableNPG     'テーブル情報
        Dim lstTableRQ As New List(Of pinfTableNPG)
        Dim intTable As Integer = 0

        Dim cmdNpg As New Npgsql.NpgsqlCommand
        Dim drNpg As Npgsql.NpgsqlDataReader = Nothing
        Dim strSql As String = ""

        Try

            cmdNpg.Connection = pNpgConn

            strSql = "SELECT "
            strSql = strSql & " oid,table_name"
            strSql = strSql & " FROM _M_PARTITION_INFO"

            cmdNpg.CommandText = strSql

            drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

            With pinfTableRQ

                If drNpg.HasRows = False Then
                    strERR = strDbName & ".にテーブルはありませんでした."
                    Call AddLog(strERR, False, True)
                Else

                    Do While drNpg.Read

                        'OID
                        .lngOID = pIn2String(drNpg("oid"), False, "", False)
                        'テーブル名称
                        .strTableName = pIn2String(drNpg("table_name"), False, "", False).ToUpper

                        lstTableRQ.Add(pinfTableRQ)

                    Loop
                End If
                drNpg.Close()
            End With

            If lstTableRQ.Count = 0 Then
                '処理対象なし
            Else
                '大文字に統一する

                'UPDATE table_name
                For intTable = 0 To lstTableRQ.Count - 1

                    pinfTableRQ = lstTableRQ.Item(intTable)

                    ' Each row is rewritten by oid with its upper-cased name, so the later
                    ' UPPER(c.relname) join matches names stored in any case. Example: a row
                    ' stored as sales_log becomes SALES_LOG.
                    strSql = "UPDATE _M_PARTITION_INFO "
                    strSql = strSql & " SET "
                    'TABLE_NAMEを大文字に統一
                    strSql = strSql & " table_name = @table_name "
                    strSql = strSql & " WHERE oid  = " & pinfTableRQ.lngOID.ToString

                    cmdNpg.CommandText = strSql
                    ' Parameters are cleared each pass because cmdNpg is reused; without this,
                    ' @table_name would be added again.
                    cmdNpg.Parameters.Clear()
                    cmdNpg.Parameters.AddWithValue("@table_name", If(pinfTableRQ.strTableName, "").ToUpper)

                    cmdNpg.ExecuteNonQuery()

                Next intTable

                ' The list is reused for the second phase, now holding current OID and name pairs
                ' of registered tables.
                lstTableRQ.Clear()
                cmdNpg.Parameters.Clear()

                strSql = "SELECT "
                strSql = strSql & "  c.oid"
                strSql = strSql & " ,c.relname"
                strSql = strSql & " ,m.table_name"
                strSql = strSql & " FROM pg_class as c"
                strSql = strSql & " LEFT OUTER JOIN ("
                strSql = strSql & "    SELECT "
                strSql = strSql & "        table_name "
                strSql = strSql & "    FROM _M_PARTITION_INFO"
                ' GROUP BY gives one row per registered name, so a pg_class row is not repeated
                ' when several management rows share its name.
                strSql = strSql & "    GROUP BY table_name "
                strSql = strSql & " ) as m"
                ' Compares the upper-cased catalog name with the names upper-cased in the first
                ' phase.
                strSql = strSql & "    ON UPPER(c.relname) = m.table_name "
                strSql = strSql & " WHERE  c.relkind = 'p' "
                strSql = strSql & " ORDER BY c.relname"

                cmdNpg.CommandText = strSql

                drNpg = cmdNpg.ExecuteReader(CommandBehavior.Default)

                With pinfTableRQ

                    If drNpg.HasRows = False Then
                        strERR = strDbName & ".にテーブルはありませんでした."
                        Call AddLog(strERR, False, True)
                    Else

                        Do While drNpg.Read

                            strTableGet = pIn2String(drNpg("table_name"), False, "", False)

                            ' Rows whose table_name reads as empty had no registration and are
                            ' skipped.
                            If strTableGet.Length = 0 Then
                                'IGNORE
                            Else
                                'OID
                                .lngOID = pIn2String(drNpg("oid"), False, "", False)
                                'テーブル名称
                                .strTableName = pIn2String(drNpg("relname"), False, "", False).ToUpper

                                lstTableRQ.Add(pinfTableRQ)

                            End If

                        Loop
                    End If
                    drNpg.Close()
                End With

                If lstTableRQ.Count = 0 Then
                    '処理対象なし
                Else

                    'UPDATE oid
                    For intTable = 0 To lstTableRQ.Count - 1

                        pinfTableRQ = lstTableRQ.Item(intTable)
                        ' Each UPDATE has its own Try, so a failed table is logged and the loop
                        ' continues with the next one.
                        Try
                            strSql = "UPDATE _M_PARTITION_INFO "
                            strSql = strSql & " SET "
                            '新しいOIDを設定
                            strSql = strSql & " oid = " & pinfTableRQ.lngOID.ToString
                            ' Example: if a registered table now has OID 20001, rows for that name
                            ' still holding another OID are set to 20001; rows already at 20001
                            ' are untouched because of the <> test.
                            strSql = strSql & " WHERE oid        <> " & pinfTableRQ.lngOID.ToString
                            strSql = strSql & " AND   table_name = @table_name "

                            cmdNpg.CommandText = strSql
                            cmdNpg.Parameters.Clear()
                            cmdNpg.Parameters.AddWithValue("@table_name", If(pinfTableRQ.strTableName, ""))

                            cmdNpg.ExecuteNonQuery()

                        Catch ex As Exception

                            strERR = pinfTableRQ.strTableName & ".の更新に失敗しました."
                            Call AddLog(strERR, False, True)

                            strERR = "ERR : " & ex.Message & " のエラーがありました."

                            Call AddLog(strERR, False, True)
                        End Try

                    Next intTable

                End If

            End If

            NPGCheck_M_PARTITION_INFO = eRetCode.ok

        Catch ex As Exception

            strERR = "NPGWriteM_PARTITION_INFO.でエラーがありました."

            strERR = strERR & vbCrLf & " " & ex.Message

            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Call AddLog(strERR.Replace(vbCrLf, ""), True, True)
        Finally
            cmdNpg.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' NPGCopyMPARTITON_INFO
    ''' </summary>
    Private Function NPGCopyMPARTITON_INFO(ByVal intRowNoCurr As Integer) As eRetCode

        ' Copies the split start value, interval type and interval count of grid row intRowNoCurr
        ' to other objGrid rows with the same key column name and type, saving each through
        ' NPGWriteM_PARTITION_INFO.
        NPGCopyMPARTITON_INFO = eRetCode.failed

        Dim strERR As String = ""

        Dim pCurrInfo As New pinfTableNPG
        Dim pLoopInfo As New pinfTableNPG

        Dim cmdNpg As New Npgsql.NpgsqlCommand

        'C_RANGEグリッドデータ
        pCurrInfo.lngOID = pIn2Number(Me.objGrid.Item(COL_I_TABLE_OID, intRowNoCurr).Value)
        ' Only the key column, its type and the three INP values are read from the source row.
        pCurrInfo.strDBField_Name = pIn2String(Me.objGrid.Item(COL_I_FIELD_NAME, intRowNoCurr).Value, False, "", False) 'パーティションキーの項目
        pCurrInfo.strDBField_type = pIn2String(Me.objGrid.Item(COL_I_FIELD_TYPE, intRowNoCurr).Value, False, "", False) 'パーティションキーの項目のタイプ

        pCurrInfo.strINPValueStart = pIn2String(Me.objGrid.Item(COL_I_VALUE_START, intRowNoCurr).Value, False, "", False)
        pCurrInfo.strINPIntervalType = pIn2String(Me.objGrid.Item(COL_I_INTERVAL_TYPE, intRowNoCurr).Value, False, "", False)
        pCurrInfo.dblINPIntervalNum = pIn2String(Me.objGrid.Item(COL_I_INTERVAL_NUM, intRowNoCurr).Value, False, "", False)

        Try
            cmdNpg.Connection = pNpgConn

            ' intRowNO is declared by this For through type inference and is separate from
            ' intRowNoCurr.
            For intRowNO = 0 To Me.objGrid.Rows.Count - 1

                'PARTITON指定した行はIGNORE
                If intRowNoCurr = intRowNO Then
                    Continue For
                End If

                ' Rows with any text in the registration cell are skipped, so only rows whose cell
                ' is empty receive copied values.
                If pIn2String(Me.objGrid.Item(COL_I_M_PARTITION_INFO_READ, intRowNO).Value, False, "", False).Length > 0 Then
                    'M_PARTITION_INFOに存在しているレコードはタイプ・範囲を上書きしない
                    Continue For
                End If

                ' pLoopInfo is reused; every field the write needs is set again on each pass.
                pLoopInfo.intRowNo = intRowNO
                pLoopInfo.lngOID = pIn2Number(Me.objGrid.Item(COL_I_TABLE_OID, intRowNO).Value)
                pLoopInfo.strTableName = pIn2String(Me.objGrid.Item(COL_I_TABLE_NAME, intRowNO).Value, False, "", False) 'テーブル名称
                pLoopInfo.strDBField_Name = pIn2String(Me.objGrid.Item(COL_I_FIELD_NAME, intRowNO).Value, False, "", False) 'パーティションキーの項目
                pLoopInfo.strDBField_type = pIn2String(Me.objGrid.Item(COL_I_FIELD_TYPE, intRowNO).Value, False, "", False) 'パーティションキーの項目のタイプ

                'Partion分割タイプと赤値の転記
                pLoopInfo.strINPValueStart = pCurrInfo.strINPValueStart
                pLoopInfo.strINPIntervalType = pCurrInfo.strINPIntervalType
                pLoopInfo.dblINPIntervalNum = pCurrInfo.dblINPIntervalNum

                'パーティションキーとキータイプの一致
                If pCurrInfo.strDBField_Name = pLoopInfo.strDBField_Name And
                   pCurrInfo.strDBField_type = pLoopInfo.strDBField_type Then
                    'IGNORE
                Else
                    ' Settings are copied only when both the key column name and its type match
                    ' exactly: a source keyed on col_a of type date updates only other rows keyed
                    ' on col_a of type date.
                    Continue For
                End If

                ' A failed write skips the row and leaves its grid cells unchanged; only
                ' successful rows get the new values and the light blue colour.
                pRetVal = NPGWriteM_PARTITION_INFO(pLoopInfo)

                If pRetVal = eRetCode.failed Then

                    Continue For

                Else
                    '転記したデータを反映
                    'パーティション分割のスタート値
                    Me.objGrid.Item(COL_I_VALUE_START, intRowNO).Value = pLoopInfo.strINPValueStart
                    'パーティション分割タイプ
                    Me.objGrid.Item(COL_I_INTERVAL_TYPE, intRowNO).Value = pLoopInfo.strINPIntervalType
                    'パーティション最大の分割数
                    Me.objGrid.Item(COL_I_INTERVAL_NUM, intRowNO).Value = pLoopInfo.dblINPIntervalNum
                    '処理済みの色を反映
                    Me.objGrid.Rows(intRowNO).DefaultCellStyle.BackColor = Color.LightBlue
                End If
            Next

            NPGCopyMPARTITON_INFO = eRetCode.ok
            ' Exit Function still runs the Finally block that disposes cmdNpg.
            Exit Function

        Catch ex As Exception
            strERR = "NPGCopyMPARTITON_INFO.でエラーがありました."
            strERR = strERR & vbCrLf & " " & ex.Message
            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strERR, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Errors here go to the lstLogCreate list box through pPutLogListBox instead of
            ' AddLog.
            Call pPutLogListBox(strERR.Replace(vbCrLf, ""), True, Me.lstLogCreate)

        Finally
            cmdNpg.Dispose()
        End Try

    End Function

End Class
