Imports System.Reflection
Imports velraTra

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmMain as a user does, against a test database on the PostgreSQL that .ci/run starts
''' (127.0.0.1:5432, postgres/postgres).
''' </summary>
Module Driver

    Public Const Host As String = "127.0.0.1"
    Public Const Password As String = "postgres"
    Public Const TestDb As String = "velratra_test"
    Public ReadOnly AppDir As String = IO.Path.GetDirectoryName(GetType(frmMain).Assembly.Location)

    ''' <summary>First day of the month that is n months from this one, as yyyy-MM-dd.</summary>
    Public Function Month(n As Integer) As String
        Return New Date(Today.Year, Today.Month, 1).AddMonths(n).ToString("yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' A new test database with the shipped schema and four partitioned tables: sales (date key,
    ''' two monthly children ending last month), sales_archive (same key, no children), events
    ''' (timestamptz key of the same name, one yearly child) and orders (integer key, one child).
    ''' </summary>
    Public Sub CreateTestDb()
        Npgsql.NpgsqlConnection.ClearAllPools()
        Exec("postgres", "DROP DATABASE IF EXISTS " & TestDb & " WITH (FORCE)", "CREATE DATABASE " & TestDb)
        Exec(TestDb, IO.File.ReadAllText(IO.Path.Combine(AppDir, "_M_PARTITION_INFO.sql")),
             "CREATE TABLE sales (id int, sold_on date) PARTITION BY RANGE (sold_on)",
             $"CREATE TABLE sales_{Month(-3).Replace("-", "")} PARTITION OF sales FOR VALUES FROM ('{Month(-3)}') TO ('{Month(-2)}')",
             $"CREATE TABLE sales_{Month(-2).Replace("-", "")} PARTITION OF sales FOR VALUES FROM ('{Month(-2)}') TO ('{Month(-1)}')",
             "CREATE TABLE sales_archive (id int, sold_on date) PARTITION BY RANGE (sold_on)",
             "CREATE TABLE events (id int, sold_on timestamptz) PARTITION BY RANGE (sold_on)",
             $"CREATE TABLE events_{Today.Year - 1}0101 PARTITION OF events FOR VALUES FROM ('{Today.Year - 1}-01-01') TO ('{Today.Year}-01-01')",
             "CREATE TABLE orders (id int, order_no int) PARTITION BY RANGE (order_no)",
             "CREATE TABLE orders_000000 PARTITION OF orders FOR VALUES FROM (0) TO (1000)")
    End Sub

    Public Sub Exec(db As String, ParamArray sql() As String)
        Using conn As New Npgsql.NpgsqlConnection(ConnString(db))
            conn.Open()
            For Each s In sql
                Using cmd As New Npgsql.NpgsqlCommand(s, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The rows of a query in the test database, each row's columns joined with "|".</summary>
    Public Function Query(sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using conn As New Npgsql.NpgsqlConnection(ConnString(TestDb))
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand(sql, conn), dr = cmd.ExecuteReader()
                While dr.Read()
                    rows.Add(String.Join("|", Enumerable.Range(0, dr.FieldCount).Select(Function(i) dr(i).ToString())))
                End While
            End Using
        End Using
        Return rows
    End Function

    Private Function ConnString(db As String) As String
        Return $"Host={Host};Port=5432;Username=postgres;Password={Password};Database={db};Pooling=false"
    End Function

    ''' <summary>Removes the settings and logs that an earlier run left beside the program.</summary>
    Public Sub ResetAppFolders()
        For Each folder In {"Setting", "Log"}
            If IO.Directory.Exists(IO.Path.Combine(AppDir, folder)) Then IO.Directory.Delete(IO.Path.Combine(AppDir, folder), True)
        Next
    End Sub

    ''' <summary>
    ''' Opens the window (with no saved settings unless they are kept), after disposing of any
    ''' window a failed test left open.
    ''' </summary>
    Public Function OpenForm(Optional keepSettings As Boolean = False) As frmMain
        For Each leftOpen In Application.OpenForms.OfType(Of frmMain).ToList()
            leftOpen.Dispose()
        Next
        If Not keepSettings Then ResetAppFolders()
        Dim f As New frmMain
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>Opens the window and connects to the test database through the connection panel.</summary>
    Public Function OpenConnected() As frmMain
        Dim f = OpenForm()
        Assert.Empty(Connect(f))
        Return f
    End Function

    Public Function Connect(f As frmMain, Optional host As String = Driver.Host, Optional pass As String = Password) As List(Of String)
        f.txtNpgSQLHostName.Text = host
        f.txtNpgSQLPort.Text = "5432"
        f.txtNpgSQLUserName.Text = "postgres"
        f.txtNpgSQLPassword.Text = pass
        f.txtNpgSQLDbName.Text = TestDb
        Return Answer(Sub() f.cmdPostgreSQLConnect.PerformClick())
    End Function

    Public Sub Pump(Optional ms As Integer = 300)
        Dim until = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < until
    End Sub

    ''' <summary>
    ''' Runs act and answers each message box it shows with the next reply (OK once none is left);
    ''' returns the boxes' texts.
    ''' </summary>
    Public Function Answer(act As Action, ParamArray replies() As DialogResult) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form).ToList()
                    If box.Modal AndAlso box.DialogResult = DialogResult.None AndAlso Not TypeOf box Is frmMain Then
                        texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.DialogResult = If(texts.Count <= replies.Length, replies(texts.Count - 1), DialogResult.OK)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            act()
            Pump(100)
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>
    ''' Puts a recording explorer.exe first on PATH, in place of stubs/explorer.exe: each path that
    ''' the program opens is appended to this file.
    ''' </summary>
    Private ReadOnly ExplorerLog As String = PutRecordingExplorerOnPath()

    Private Function PutRecordingExplorerOnPath() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "velratra-explorer")
        Dim script = IO.Path.Combine(folder, "explorer.exe")
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(script, $"#!/bin/sh{vbLf}echo ""$1"" >> ""{folder}/calls""{vbLf}")
        Process.Start("chmod", "+x " & script).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", folder & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Return IO.Path.Combine(folder, "calls")
    End Function

    ''' <summary>Runs act and returns the paths it opened with explorer.exe.</summary>
    Public Function Opened(act As Action) As String()
        IO.File.Delete(ExplorerLog)
        act()
        For wait = 1 To 50
            If IO.File.Exists(ExplorerLog) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Threading.Thread.Sleep(100)
        Return If(IO.File.Exists(ExplorerLog), IO.File.ReadAllLines(ExplorerLog), {})
    End Function

    ''' <summary>Clicks the grid row of a table, as a user selects it.</summary>
    Public Function SelectTable(f As frmMain, table As String) As Integer
        Dim row = f.objGrid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = table).Index
        f.objGrid.CurrentCell = f.objGrid.Item(1, row)
        Pump(100)
        Return row
    End Function

    ''' <summary>Raises a mouse event such as Click or DoubleClick on a control, as the user's mouse does.</summary>
    Public Sub Raise(ctl As Control, eventName As String)
        ctl.GetType().GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(ctl, {EventArgs.Empty})
        Pump(100)
    End Sub

    ''' <summary>Enters a table's settings in the boxes and presses 反映; returns the messages shown.</summary>
    Public Function Apply(f As frmMain, start As String, type As String, num As String) As List(Of String)
        If Not f.txtStartValue.ReadOnly Then f.txtStartValue.Text = start
        f.cmbIntervalType.SelectedItem = type
        f.txtIntervalNum.Text = num
        Return Answer(Sub() f.cmdUpdate.PerformClick())
    End Function

    ''' <summary>Selects a table and presses 反映 with its interval, keeping the start the DB gives; no message may show.</summary>
    Public Sub Register(f As frmMain, table As String, type As String, num As String)
        SelectTable(f, table)
        Assert.Empty(Apply(f, "", type, num))
    End Sub

    ''' <summary>The text of a grid row's cells, joined with "|".</summary>
    Public Function RowText(grid As DataGridView, row As Integer) As String
        Return String.Join("|", grid.Rows(row).Cells.Cast(Of DataGridViewCell).Select(Function(c) If(c.Value, "").ToString()))
    End Function

End Module
