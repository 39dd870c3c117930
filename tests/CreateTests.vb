Imports velraTra

''' <summary>Issue 4's jobs: 作成 in both modes, the log buttons, the DDL panel, Excel and the unattended run.</summary>
Public Class CreateTests

    ''' <summary>
    ''' Path of the DDL file that file mode writes to the desktop, named with today's date; the
    ''' tests read it back, and the direct-mode test deletes it first so it can prove that no file
    ''' is written.
    ''' </summary>
    Private ReadOnly SqlFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop),
                                                          "createPartitionSQL_" & Today.ToString("yyyyMMdd") & ".txt")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a freshly recreated
    ''' database with the four seeded tables.
    ''' </summary>
    Public Sub New()
        CreateTestDb()
    End Sub

    ''' <summary>The statement that creates a child, named after its lower bound (yyyyMMdd, or six digits for a number).</summary>
    Private Shared Function Child(table As String, from As String, upTo As String, Optional suffix As String = Nothing) As String
        ' Without a suffix, the child's name is the lower bound with its hyphens removed; with
        ' one, the suffix names it. For example, Child("orders", "0", "500", "000000") gives
        ' "CREATE TABLE ORDERS_000000  PARTITION OF orders  FOR VALUES FROM ('0') TO ('500');",
        ' with the two spaces kept.
        Return $"CREATE TABLE {table.ToUpper}_{If(suffix, from.Replace("-", ""))}  PARTITION OF {table}  FOR VALUES FROM ('{from}') TO ('{upTo}');"
    End Function

    ''' <summary>
    ''' Checks exactly the named tables and unchecks the rest, matching on the text before the first
    ''' tab of each list item.
    ''' </summary>
    Private Shared Sub Check(f As frmMain, ParamArray tables() As String)
        For i = 0 To f.lstTables.Items.Count - 1
            f.lstTables.SetItemChecked(i, tables.Contains(CStr(f.lstTables.Items(i)).Split(ControlChars.Tab)(0)))
        Next
    End Sub

    ''' <summary>
    ''' DDL-file mode writes the SQL file and creates nothing: from the last child's end, from the
    ''' stored start with 作業中 (existing children commented out) or with 変更.
    ''' </summary>
    <Fact>
    Public Sub CreateInFileModeWritesTheSqlFile()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "1")
        f.cmdDDL.PerformClick()
        f.txtPeriodNum.Text = "1"
        ' With nothing checked, the click only shows this message, which Answer acknowledges with
        ' OK.
        Assert.Equal({"処理対象が選択されていません."}, Answer(Sub() f.cmdDDLCleate.PerformClick()))

        ' sales_archive was never registered, so it has no settings row and is expected to be
        ' skipped and logged as an error.
        Check(f, "sales", "sales_archive")
        Dim texts As List(Of String) = Nothing
        ' The first Yes confirms the run and the second agrees to open the file, so the recorded
        ' explorer call is the DDL file's path.
        Assert.Equal({SqlFile}, Opened(Sub() texts = Answer(Sub() f.cmdDDLCleate.PerformClick(), DialogResult.Yes, DialogResult.Yes)))
        Assert.Equal({"PARTITIONテーブルを作成します.", "DDLを作成しました." & vbCrLf & "ファイルを開きますか?"}, texts)
        Dim sql = IO.File.ReadAllLines(SqlFile, Text.Encoding.GetEncoding("Shift-JIS"))
        ' sales's last child ends at Month(-1), so Range(-1, 3) expects the children -1→0, 0→1 and
        ' 1→2.
        Assert.Equal(Enumerable.Range(-1, 3).Select(Function(m) Child("sales", Month(m), Month(m + 1))), sql.Where(Function(l) l.StartsWith("CREATE")))
        Assert.Contains("# データの不備のため処理しない.", sql)
        Assert.Contains(f.lstLogCreate.Items.Cast(Of String), Function(l) l.StartsWith("[ERROR] : ") AndAlso l.Contains("sales_archive _M_PARTITION_INFO が存在しない."))
        ' File mode changes nothing in the database: sales still has only its two seeded children.
        Assert.Equal(2, Query("SELECT * FROM pg_inherits WHERE inhparent = 'sales'::regclass").Count)

        ' Starting from the stored start Month(-3), the two children that already exist come out
        ' commented with "-- ", followed by the first new one.
        f.chkUnderCreate.Checked = True
        ' No to opening the file, so only its contents are checked.
        Answer(Sub() f.cmdDDLCleate.PerformClick(), DialogResult.Yes, DialogResult.No)
        sql = IO.File.ReadAllLines(SqlFile, Text.Encoding.GetEncoding("Shift-JIS"))
        Assert.Equal({"-- " & Child("sales", Month(-3), Month(-2)), "-- " & Child("sales", Month(-2), Month(-1)), Child("sales", Month(-1), Month(0))},
                     sql.Where(Function(l) l.Contains("CREATE")).Take(3))

        f.chkUnderCreate.Checked = False
        f.chkStartYMDInput.Checked = True
        Answer(Sub() f.cmdDDLCleate.PerformClick(), DialogResult.Yes, DialogResult.No)
        Assert.StartsWith("-- " & Child("sales", Month(-3), Month(-2)), IO.File.ReadAllLines(SqlFile, Text.Encoding.GetEncoding("Shift-JIS")).First(Function(l) l.Contains("CREATE")))
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Direct mode creates the children of Month (one and two months wide), Year and Number tables
    ''' in PostgreSQL, logs and counts a failing statement while the rest go on, updates the
    ''' counters and writes the logs that 処理ログ opens.
    ''' </summary>
    <Fact>
    Public Sub CreateDirectlyInTheDatabase()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "1")
        Register(f, "events", "Year", "1")
        Register(f, "orders", "Number", "500")
        SelectTable(f, "sales_archive")
        Assert.Empty(Apply(f, Month(-5), "Month", "2"))
        f.cmdDDL.PerformClick()
        f.txtPeriodNum.Text = "2"
        ' Deleted so that the check below proves direct mode writes no DDL file.
        IO.File.Delete(SqlFile)
        f.chkDDLCreateServer.Checked = True
        Check(f, "sales", "events", "orders", "sales_archive")

        Dim texts As List(Of String) = Nothing
        ' One statement fails, so the only path opened is the error log.
        Dim errorLog = Assert.Single(Opened(Sub() texts = Answer(Sub() f.cmdDDLCleate.PerformClick(), DialogResult.Yes, DialogResult.Yes)))
        Assert.Equal({"PARTITIONテーブルを作成します." & vbCrLf & "DBに直接書き込みします.", "処理エラーがありました." & vbCrLf & "ログファイルを開きますか"}, texts)
        Assert.False(IO.File.Exists(SqlFile))

        Dim children = Query("SELECT c.relname FROM pg_inherits i JOIN pg_class c ON c.oid = i.inhrelid ORDER BY 1")
        ' Children after the seeded prior-year child: this year and the next two.
        Assert.Equal(Enumerable.Range(Today.Year, 3).Select(Function(y) $"events_{y}0101"), children.Where(Function(c) c.StartsWith("events_") AndAlso c > $"events_{Today.Year - 1}0101"))
        ' The child named orders_000500 fails (checked below), so only the seeded orders_000000
        ' remains.
        Assert.Equal({"orders_000000", "orders_001000"}, children.Where(Function(c) c.StartsWith("orders_")))
        ' Range(-3, 6) covers the two seeded children plus four new ones, matching the create
        ' count of 4 for SALES.
        Assert.Equal(Enumerable.Range(-3, 6).Select(Function(m) "sales_" & Month(m).Replace("-", "")), children.Where(Function(c) c.StartsWith("sales_2")))
        ' The start is Month(-5) and the interval two months, so the five children begin at -5,
        ' -3, -1, 1 and 3; the next check confirms a two-month width.
        Assert.Equal({-5, -3, -1, 1, 3}.Select(Function(m) "sales_archive_" & Month(m).Replace("-", "")), children.Where(Function(c) c.StartsWith("sales_archive_")))
        Assert.Equal($"FOR VALUES FROM ('{Month(3)}') TO ('{Month(5)}')", Query($"SELECT pg_get_expr(relpartbound, oid) FROM pg_class WHERE relname = 'sales_archive_{Month(3).Replace("-", "")}'").Single())
        ' The create counts 3 + 1 + 4 + 5 add up to the 13 tables reported in the log.
        Assert.Equal({"EVENTS|1|3", "ORDERS|1|1", "SALES|1|4", "SALES_ARCHIVE|1|5"}, Query("SELECT upper(table_name), create_ok_flg, create_count FROM _m_partition_info ORDER BY 1"))
        Assert.Equal(Query("SELECT count(*) FROM _m_partition_info WHERE create_ymd IS NOT NULL"), {"4"})

        Assert.Equal(errorLog, f.txtDDLCreateLogFile.Text)
        Dim errorLines = IO.File.ReadAllLines(errorLog)
        Assert.Contains(errorLines, Function(l) l.StartsWith("[ERROR] : --> ERROR : ") AndAlso l.Contains("orders_000500"))
        Assert.Contains("PARTITION TABLEを 13 テーブル追加しました.", errorLines)
        Assert.Contains("[ERROR] : 処理エラーがありました.1 件 ", errorLines)
        ' OpenForm cleared the Log folder, so the single SQL log belongs to this run; it keeps the
        ' orders statement commented out.
        Dim sqlLog = Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(AppDir, "Log"), "PARTITION_SQL_*.log"))
        Assert.Contains("-- " & Child("orders", "0", "500", "000000"), IO.File.ReadAllLines(sqlLog))

        Assert.Equal({errorLog}, Opened(Sub() f.cmdOpenDDLFileLog.PerformClick()))
        Assert.Equal({IO.Path.Combine(AppDir, "Log")}, Opened(Sub() f.cmdLog.PerformClick()))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub DdlPanelControls()
        Dim f = OpenConnected()
        f.cmdDDL.PerformClick()
        Assert.True(f.panDDL.Visible)
        f.cmdSelectAll.PerformClick()
        ' The seeded database has four partitioned tables.
        Assert.Equal(4, f.lstTables.CheckedItems.Count)
        f.cmdUnSelectAll.PerformClick()
        Assert.Equal(0, f.lstTables.CheckedItems.Count)
        ' Checking a box turns only that box light green; unchecking it returns it to the panel's
        ' color.
        For Each box In {f.chkUnderCreate, f.chkDDLCreateServer, f.chkStartYMDInput}
            box.Checked = True
            Assert.Equal(Drawing.Color.LightGreen, box.BackColor)
            Assert.Equal(1, {f.chkUnderCreate, f.chkDDLCreateServer, f.chkStartYMDInput}.Count(Function(b) b.BackColor = Drawing.Color.LightGreen))
            box.Checked = False
            Assert.Equal(f.panDDL.BackColor, box.BackColor)
        Next
        f.cmdCloseDDL.PerformClick()
        Assert.False(f.panDDL.Visible)
        f.Dispose()
    End Sub

    ''' <summary>Excel出力 writes the table list and every table's partitions, and opens the workbook.</summary>
    <Fact>
    Public Sub ExcelHoldsTablesAndPartitions()
        Dim f = OpenConnected()
        SelectTable(f, "orders")
        Assert.True(f.cmdExcel.Visible)
        ' The export shows no message and opens exactly one workbook.
        Dim book = Assert.Single(Opened(Sub() Assert.Empty(Answer(Sub() f.cmdExcel.PerformClick()))))
        Assert.EndsWith(".xlsx", book)
        ' The grid keeps orders selected (row 1) after the export.
        Assert.Equal(1, f.objGrid.CurrentCell.RowIndex)
        Using wb As New ClosedXML.Excel.XLWorkbook(book)
            Dim tables = wb.Worksheet("TABLE")
            Assert.Equal({"TABLE_ID", "TABLE_NAME", "FIELD_NAME", "TYPE", "START VALUE"}, Enumerable.Range(1, 5).Select(Function(c) tables.Cell(1, c).GetString()))
            ' Rows 2 to 5 hold the four tables in name order, and the blank sixth row shows
            ' nothing follows.
            Assert.Equal({"events", "orders", "sales", "sales_archive", ""}, Enumerable.Range(2, 5).Select(Function(r) tables.Cell(r, 2).GetString()))
            Dim parts = wb.Worksheet("PARTITION")
            Assert.Equal({"PARENT_TABLE", "TABLE_ID", "TABLE_NAME"}, Enumerable.Range(1, 3).Select(Function(c) parts.Cell(1, c).GetString()))
            ' sales has two partitions and the other tables one each; sales_archive has none.
            Assert.Equal({"events", "orders", "sales", "sales", ""}, Enumerable.Range(2, 5).Select(Function(r) parts.Cell(r, 1).GetString()))
            Assert.Equal("orders_000000", parts.Cell(3, 3).GetString())
            Assert.Equal("FOR VALUES FROM (0) TO (1000)", parts.Cell(3, 7).GetString())
        End Using
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the program under mono with the automatic-run switches, fails the test if it takes
    ''' longer than two minutes, and returns the newest program log by write time, because earlier
    ''' runs' logs stay in the folder.
    ''' </summary>
    Private Shared Function RunAuto(db As String) As String
        Dim run = Process.Start(New ProcessStartInfo("mono", $"""{IO.Path.Combine(AppDir, "velraTra.exe")}"" /S:AUTO /H:{Host} /D:{db}") With {.UseShellExecute = False})
        Assert.True(run.WaitForExit(120000))
        Return IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.Combine(AppDir, "Log"), "velraTra_*.log").OrderBy(Function(p) IO.File.GetLastWriteTime(p)).Last())
    End Function

    ''' <summary>
    ''' The unattended run finds the saved DB-list entry, creates the partitions and closes by
    ''' itself; an unknown database, or DDL-file mode saved, only logs why.
    ''' </summary>
    <Fact>
    Public Sub UnattendedRunCreatesPartitionsAndCloses()
        Dim f = OpenConnected()
        Register(f, "sales", "Month", "1")
        f.txtPeriodNum.Text = "1"
        f.chkDDLCreateServer.Checked = False
        ' Closing the window keeps the settings entered, which the automatic run reads.
        f.Close()

        ' With DDL-file mode saved, the automatic run only logs the reason.
        Assert.Contains("DDLファイル作成モードなので.", RunAuto(TestDb))
        ' keepSettings stops OpenForm from wiping the saved settings before direct mode is
        ' switched on.
        f = OpenForm(keepSettings:=True)
        f.chkDDLCreateServer.Checked = True
        f.Close()
        Assert.Contains("パラメートは無効でした.", RunAuto("nosuchdb"))

        Dim log = RunAuto(TestDb)
        Assert.Contains("自動実行の処理を開始します.", log)

        ' Range(-3, 5) is the two seeded children plus three created from Month(-1).
        Assert.Equal(Enumerable.Range(-3, 5).Select(Function(m) "sales_" & Month(m).Replace("-", "")),
                     Query("SELECT c.relname FROM pg_inherits i JOIN pg_class c ON c.oid = i.inhrelid WHERE i.inhparent = 'sales'::regclass ORDER BY 1"))
        ' Exactly one error log, from the failing run against the unknown database.
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(AppDir, "Log"), "PARTITION_Error_*.log"))
    End Sub

End Class
