Imports velraTra

''' <summary>
''' Issue 3's jobs on a live database: connect, select, 反映, コピー, the unlock buttons, 再読込,
''' DB切断, クリア, the DB list and the window.
''' </summary>
Public Class TableTests

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so the database is recreated before every test,
    ''' and a test may drop tables or write rows without affecting the others.
    ''' </summary>
    Public Sub New()
        CreateTestDb()
    End Sub

    <Fact>
    Public Sub ConnectListsThePartitionedTables()
        Dim f = OpenConnected()
        ' A successful connect locks the connection panel and unlocks the table panel; the failure
        ' test below checks the reverse.
        Assert.False(f.panPostgreSQL.Enabled)
        Assert.True(f.panTableInfo.Enabled)
        ' Column 1 holds the table name, and the rows come in name order.
        Assert.Equal({"events", "orders", "sales", "sales_archive"}, f.objGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
        ' Columns 2 and 3 are the partition key and its type; 7 and 8 are the lowest lower bound
        ' and the highest upper bound over the table's partitions. For sales, partitions Month(-3)
        ' to Month(-2) and Month(-2) to Month(-1) give Month(-3) and Month(-1), and a timestamp
        ' key still shows as a plain date.
        Assert.Equal({"sold_on", "timestamp with time zone", $"{Today.Year - 1}-01-01", $"{Today.Year}-01-01"},
                     {f.objGrid.Item(2, 0).Value, f.objGrid.Item(3, 0).Value, f.objGrid.Item(7, 0).Value, f.objGrid.Item(8, 0).Value})
        Assert.Equal({"order_no", "integer", "0", "1000"}, {f.objGrid.Item(2, 1).Value, f.objGrid.Item(3, 1).Value, f.objGrid.Item(7, 1).Value, f.objGrid.Item(8, 1).Value})
        Assert.Equal({"date", Month(-3), Month(-1)}, {f.objGrid.Item(3, 2).Value, f.objGrid.Item(7, 2).Value, f.objGrid.Item(8, 2).Value})
        ' sales_archive has no partitions and is shaded light yellow; sales has partitions and is
        ' not shaded.
        Assert.Equal(Drawing.Color.LightYellow, f.objGrid.Rows(3).DefaultCellStyle.BackColor)
        Assert.NotEqual(Drawing.Color.LightYellow, f.objGrid.Rows(2).DefaultCellStyle.BackColor)
        Assert.Equal(4, f.lstTables.Items.Count)
        Assert.StartsWith("sales_archive" & vbTab, CStr(f.lstTables.Items(3)))
        f.Dispose()
    End Sub

    ''' <summary>Each input check stops with its message and a log line; a wrong password and a missing management table are reported.</summary>
    <Fact>
    Public Sub ConnectRefusesBadInputAndReportsFailures()
        Dim f = OpenForm()
        ' Each refusal stops before any connection is made. Port 100000 is above the TCP maximum
        ' of 65535, and localhost is rejected because the host must be an IP address.
        Assert.Equal({"Host Name.が未設定です."}, Connect(f, ""))
        f.txtNpgSQLHostName.Text = Host
        f.txtNpgSQLPort.Text = "100000"
        Assert.Equal({"Port.が正しくありません."}, Answer(Sub() f.cmdPostgreSQLConnect.PerformClick()))
        Assert.Equal({"Host Name.がIPAddressとして正しくありません."}, Connect(f, "localhost"))
        f.txtNpgSQLUserName.Text = ""
        Assert.Equal({"User Name.が未設定です."}, Answer(Sub() f.cmdPostgreSQLConnect.PerformClick()))
        ' Each of the four refusals adds exactly one [ERROR] line to the log list.
        Assert.Equal(4, f.lstLog.Items.Cast(Of String).Count(Function(l) l.Contains("[ERROR] : ")))

        ' Only the start of the failure message is fixed. A failed connect leaves the panels as
        ' they were and adds no DB list entry.
        Dim texts = Connect(f, Host, "wrong")
        Assert.StartsWith("PostgreSQL.に接続できませんでした.", Assert.Single(texts))
        Assert.True(f.panPostgreSQL.Enabled)
        Assert.False(f.panTableInfo.Enabled)
        Assert.Empty(f.lstDbList.Items)

        ' Even with the right credentials, the connect fails when the management table is missing,
        ' and no tables are listed.
        Exec(TestDb, "DROP TABLE _m_partition_info")
        Assert.Contains("_M_PARTITION_INFO.管理テーブルが存在しません.", Assert.Single(Connect(f)))
        Assert.True(f.panPostgreSQL.Enabled)
        Assert.Equal(0, f.objGrid.RowCount)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub SelectingATableShowsItsSettingsAndPartitions()
        Dim f = OpenConnected()
        SelectTable(f, "sales")
        Assert.Equal(CStr(f.objGrid.Item(0, 2).Value), f.txtOID.Text)
        ' The start value is the lowest partition bound and is locked while partitions exist;
        ' sales_archive, which has none, leaves the box empty and editable.
        Assert.Equal(Month(-3), f.txtStartValue.Text)
        Assert.True(f.txtStartValue.ReadOnly)
        ' The partition grid lists the newest partition first. Each name is the table name, an
        ' underscore and the lower bound without dashes, and columns 3 and 4 hold the bounds.
        Assert.Equal({"sales_" & Month(-2).Replace("-", ""), "sales_" & Month(-3).Replace("-", "")},
                     f.objGridM.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
        Assert.Equal({Month(-2), Month(-1)}, {f.objGridM.Item(3, 0).Value, f.objGridM.Item(4, 0).Value})

        ' Moving to a partition row puts its bound clause, in PostgreSQL's FOR VALUES FROM ... TO
        ' ... form, into the status label.
        f.objGridM.CurrentCell = f.objGridM.Item(1, 1)
        Pump(100)
        Assert.Equal($"FOR VALUES FROM ('{Month(-3)}') TO ('{Month(-2)}')", f.lblMessageStatus.Text)
        Assert.True(f.lblMessageStatus.Visible)

        SelectTable(f, "sales_archive")
        Assert.False(f.txtStartValue.ReadOnly)
        Assert.Equal("", f.txtStartValue.Text)
        Assert.Equal(0, f.objGridM.RowCount)
        f.Dispose()
    End Sub

    ''' <summary>反映: ChkData's rules each refuse; a valid change inserts, the next updates, an unchanged one writes nothing.</summary>
    <Fact>
    Public Sub ApplyChecksTheSettingsThenWritesThem()
        Dim f = OpenConnected()
        SelectTable(f, "sales_archive")
        ' The refusals cover a missing start value, a date that does not exist (30 February), a
        ' missing interval type, and a non-numeric count. They also cover Month above 6, Year
        ' other than 1, and a negative Number; 20260101 is accepted as a start value. None of them
        ' writes a row.
        Assert.Equal({"開始値が未設定です."}, Apply(f, "", "Month", "1"))
        Assert.Equal({"開始値が日付ではありません."}, Apply(f, "2026-02-30", "Month", "1"))
        Assert.Equal({"間隔が未設定です."}, Apply(f, "20260101", "-", "1"))
        Assert.Equal({"間隔値が未設定です.または数字でありません."}, Apply(f, "2026-01-01", "Month", "x"))
        Assert.Equal({"6ヵ月以内で設定してください."}, Apply(f, "2026-01-01", "Month", "7"))
        Assert.Equal({"1年以外は無効です."}, Apply(f, "2026-01-01", "Year", "2"))
        Assert.Equal({"負の値が設定されています.."}, Apply(f, "0", "Number", "-5"))
        Assert.Empty(Query("SELECT * FROM _m_partition_info"))

        ' Query joins each row's columns with "|". The first valid apply inserts one row with
        ' delflg 0, hides cmdUpdate and sets the mark in column 13 of sales_archive's row.
        Assert.Empty(Apply(f, "2026-01-01", "Month", "1"))
        Assert.False(f.cmdUpdate.Visible)
        Assert.Equal({"sales_archive|2026-01-01|Month|1|0|velraTra.exe"},
                     Query("SELECT table_name, start_value, interval_type, interval_num, delflg, pg_update FROM _m_partition_info"))
        Assert.Equal(pMSG_MARK_ON, f.objGrid.Item(13, 3).Value)

        ' A changed interval updates that same row and stores the Windows user name as the editor.
        Assert.Empty(Apply(f, "2026-01-01", "Month", "2"))
        Assert.Equal({"2|" & Environment.UserName}, Query("SELECT interval_num, tanto_update FROM _m_partition_info"))

        ' The marker is written directly, so its surviving a repeat of the same values shows that
        ' no UPDATE ran.
        Exec(TestDb, "UPDATE _m_partition_info SET tanto_update = 'before'")
        Assert.Empty(Apply(f, "2026-01-01", "Month", "2"))
        Assert.False(f.cmdUpdate.Visible)
        Assert.Equal({"before"}, Query("SELECT tanto_update FROM _m_partition_info"))
        f.Dispose()
    End Sub

    ''' <summary>コピー goes, after a Yes, to the unregistered tables with the same key name and type only.</summary>
    <Fact>
    Public Sub CopyGoesToUnregisteredTablesWithTheSameKey()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "1")
        SelectTable(f, "orders")
        SelectTable(f, "sales")
        Assert.True(f.cmdCopy.Visible)
        ' No still shows exactly one prompt, and only the original registered row remains.
        Assert.Single(Answer(Sub() f.cmdCopy.PerformClick(), DialogResult.No))
        Assert.Single(Query("SELECT * FROM _m_partition_info"))

        ' On Yes only sales_archive matches: events shares the key name sold_on but keys on
        ' timestamp with time zone rather than date, and orders keys on integer order_no.
        Assert.Single(Answer(Sub() f.cmdCopy.PerformClick(), DialogResult.Yes))
        Assert.Equal({"sales|Month|1", "sales_archive|Month|1"},
                     Query("SELECT table_name, interval_type, interval_num FROM _m_partition_info ORDER BY 1"))
        ' Columns 5 and 6 show the copied interval and column 13 the mark, and the copied row
        ' turns light blue; events stays blank and unmarked.
        Assert.Equal({"Month", "1", pMSG_MARK_ON}, {f.objGrid.Item(5, 3).Value, f.objGrid.Item(6, 3).Value.ToString, f.objGrid.Item(13, 3).Value})
        Assert.Equal(Drawing.Color.LightBlue, f.objGrid.Rows(3).DefaultCellStyle.BackColor)
        Assert.Equal({"", pMSG_MARK_OFF}, {f.objGrid.Item(5, 0).Value, f.objGrid.Item(13, 0).Value})
        f.Dispose()
    End Sub

    <Fact>
    Public Sub UnlockButtonsToggleTheLockedBoxes()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "1")
        ' create_ok_flg is set in the database directly, so 再読込 and a fresh selection come before
        ' the form shows the interval boxes locked and the unlock button.
        Exec(TestDb, "UPDATE _m_partition_info SET create_ok_flg = 1")
        f.cmdSearch.PerformClick()
        Pump()
        SelectTable(f, "sales")
        Assert.False(f.cmbIntervalType.Enabled)
        Assert.True(f.txtIntervalNum.ReadOnly)
        Assert.True(f.cmdDDLDirectOK.Visible)
        ' Each click on cmdDDLDirectOK flips the lock on both interval boxes.
        f.cmdDDLDirectOK.PerformClick()
        Assert.True(f.cmbIntervalType.Enabled)
        Assert.False(f.txtIntervalNum.ReadOnly)
        f.cmdDDLDirectOK.PerformClick()
        Assert.True(f.txtIntervalNum.ReadOnly)

        Assert.True(f.txtStartValue.ReadOnly)
        ' Double-clicking the start value label flips its box between read-only and editable.
        Raise(f.lblStartValue, "DoubleClick")
        Assert.False(f.txtStartValue.ReadOnly)
        Raise(f.lblStartValue, "DoubleClick")
        Assert.True(f.txtStartValue.ReadOnly)
        f.Dispose()
    End Sub

    ''' <summary>再読込 lists a new table and keeps the settings of a table recreated under a new OID; then DB切断 and クリア.</summary>
    <Fact>
    Public Sub ReloadDisconnectAndClear()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "2")
        ' With the DDL panel open, notes is added and sales is dropped and recreated, which gives
        ' sales a new OID under the same name.
        f.cmdDDL.PerformClick()
        Exec(TestDb, "CREATE TABLE notes (id int, made_on date) PARTITION BY RANGE (made_on)",
             "DROP TABLE sales", "CREATE TABLE sales (id int, sold_on date) PARTITION BY RANGE (sold_on)")
        f.cmdSearch.PerformClick()
        Pump()
        Assert.False(f.panDDL.Visible)
        Assert.Equal(5, f.objGrid.RowCount)
        Assert.Equal(5, f.lstTables.Items.Count)
        SelectTable(f, "sales")
        ' The recreated sales still shows Month and 2, so the stored settings follow the table
        ' name and not the OID.
        Assert.Equal({"Month", "2"}, {f.cmbIntervalType.Text, f.txtIntervalNum.Text})

        f.cmdDisConnect.PerformClick()
        ' 切断 closes the shared connection in basPostgreSQLPartition.pNpgConn, restores the panels,
        ' hides the Excel button and empties the grid.
        Assert.Equal(ConnectionState.Closed, basPostgreSQLPartition.pNpgConn.State)
        Assert.True(f.panPostgreSQL.Enabled)
        Assert.False(f.panTableInfo.Enabled)
        Assert.False(f.cmdExcel.Visible)
        Assert.Equal(0, f.objGrid.RowCount)

        ' A non-default port shows that クリア resets the port to 5432 while emptying the other four
        ' boxes.
        f.txtNpgSQLPort.Text = "6543"
        f.cmdPostgreSQLClear.PerformClick()
        Assert.Equal({"", "5432", "", "", ""},
                     {f.txtNpgSQLHostName.Text, f.txtNpgSQLPort.Text, f.txtNpgSQLUserName.Text, f.txtNpgSQLPassword.Text, f.txtNpgSQLDbName.Text})
        f.Dispose()
    End Sub

    ''' <summary>A connect adds its entry once; a click on an entry fills the boxes, a double-click also connects.</summary>
    <Fact>
    Public Sub DbListKeepsConnectionsAndConnectsFromThem()
        Dim f = OpenConnected()
        f.cmdDisConnect.PerformClick()
        ' Connecting again with the same values leaves a single entry.
        Assert.Empty(Connect(f))
        f.cmdDisConnect.PerformClick()
        Dim entry = $"{Host}{vbTab}postgres{vbTab}{Password}{vbTab}{TestDb}{vbTab}5432"
        Assert.Equal({entry}, f.lstDbList.Items.Cast(Of String))

        f.cmdPostgreSQLClear.PerformClick()
        f.cmdPostgreSQLOpenDBlist.PerformClick()
        Assert.True(f.lstDbList.Visible)
        f.lstDbList.SelectedIndex = 0
        ' A single click fills the boxes from the entry but does not connect, so the table panel
        ' stays disabled.
        Raise(f.lstDbList, "Click")
        Assert.Equal({Host, TestDb, "postgres", Password}, {f.txtNpgSQLHostName.Text, f.txtNpgSQLDbName.Text, f.txtNpgSQLUserName.Text, f.txtNpgSQLPassword.Text})
        Assert.False(f.panTableInfo.Enabled)

        f.cmdPostgreSQLClear.PerformClick()
        ' A double-click connects without any message box, hides the list and loads all four
        ' tables.
        Assert.Empty(Answer(Sub() Raise(f.lstDbList, "DoubleClick")))
        Assert.False(f.lstDbList.Visible)
        Assert.True(f.panTableInfo.Enabled)
        Assert.Equal(4, f.objGrid.RowCount)
        f.Dispose()
    End Sub

    ''' <summary>Resize lays out both grids and the DDL panel; 最小サイズ; 終了 asks while edits are unsaved; the log list is written on close.</summary>
    <Fact>
    Public Sub WindowLayoutAndClose()
        Dim f = OpenConnected()
        f.Size = New Drawing.Size(1200, 800)
        Pump()
        ' At 1200×800 the close button sits 10 pixels from the right edge and the grid is 20
        ' narrower than its panel. The partition grid starts 10 below the grid, and the panel ends
        ' at the status strip. The DDL panel lines up with the partition grid, whose Top is
        ' measured inside the panel.
        Assert.Equal(f.ClientSize.Width - 10 - f.cmdClose.Width, f.cmdClose.Left)
        Assert.Equal(f.panTableInfo.Width - 20, f.objGrid.Width)
        Assert.Equal(f.objGrid.Top + f.objGrid.Height + 10, f.objGridM.Top)
        Assert.Equal(f.ClientSize.Height - f.objStatus.Height, f.panTableInfo.Bottom)
        Assert.Equal(f.panTableInfo.Top + f.objGridM.Top, f.panDDL.Top)
        ' 最小サイズ sets the width to exactly 1034; the height is only checked to lie between 600 and
        ' 610.
        f.cmdMin.PerformClick()
        Pump()
        Assert.Equal(1034, f.Width)
        Assert.InRange(f.Height, 600, 610)

        SelectTable(f, "sales_archive")
        f.txtIntervalNum.Text = "3"
        Assert.True(f.cmdUpdate.Visible)
        ' With the interval change unsaved, No keeps the form open and Yes closes it after the
        ' same single prompt.
        Assert.Equal({"保存されていません." & vbCrLf & "終了しますか?"}, Answer(Sub() f.cmdClose.PerformClick(), DialogResult.No))
        Assert.True(f.Visible)
        Assert.Single(Answer(Sub() f.cmdClose.PerformClick(), DialogResult.Yes))
        Assert.False(f.Visible)
        ' Exactly one velraTra_*.log file is expected in the Log folder.
        Dim logFile = Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(AppDir, "Log"), "velraTra_*.log"))
        Assert.Contains("PostgreSQL.に接続しました.", IO.File.ReadAllText(logFile))
    End Sub

End Class
