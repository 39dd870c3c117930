Imports System.Reflection
Imports velraTra

Public Class StartTests

    ''' <summary>
    ''' Job 1 with job 13's save on close: what one session leaves (connection, period count, check
    ''' boxes, DB list, window bounds) comes back when the program starts through its own Main.
    ''' </summary>
    <Fact>
    Public Sub StartRestoresWhatTheLastSessionSaved()
        CreateTestDb()
        Dim f = OpenConnected()
        f.txtPeriodNum.Text = "6"
        f.chkDDLCreateServer.Checked = True
        ' The bounds are set to a non-default rectangle so that the restored window can be
        ' recognised by comparing Rectangle.ToString texts.
        f.Bounds = New Drawing.Rectangle(40, 30, 1100, 700)
        Pump()
        f.cmdClose.PerformClick()
        Assert.False(f.Visible)
        ' Closing through cmdClose saves the settings file, and the password must not follow a
        ' PASSWORD: key in it, although the restarted form shows the password again.
        Assert.DoesNotContain("PASSWORD:" & Password, IO.File.ReadAllText(IO.Path.Combine(AppDir, "Setting", "velraTra_frmMain_Setting.ini")))

        Dim seen As String() = Nothing
        ' Invoke below does not return while the started form is open. A 200 ms timer on the same
        ' message loop therefore waits for a visible frmMain, copies its restored values once and
        ' closes it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim g = Application.OpenForms.OfType(Of frmMain).FirstOrDefault()
                If g Is Nothing OrElse Not g.Visible Then Return
                timer.Stop()
                seen = {g.txtNpgSQLHostName.Text, g.txtNpgSQLPort.Text, g.txtNpgSQLUserName.Text, g.txtNpgSQLPassword.Text,
                        g.txtNpgSQLDbName.Text, g.txtPeriodNum.Text, g.chkDDLCreateServer.Checked.ToString, g.chkStartYMDInput.Checked.ToString,
                        String.Join(",", g.lstDbList.Items.Cast(Of String)), g.Bounds.ToString}
                g.Close()
            End Sub
        timer.Start()
        GetType(frmMain).GetMethod("Main", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
        timer.Dispose()

        ' The DB list entry joins host, user, password, database and port with tabs, with the port
        ' last. chkStartYMDInput was never checked, so False is its saved state.
        Assert.Equal({Host, "5432", "postgres", Password, TestDb, "6", "True", "False",
                      $"{Host}{vbTab}postgres{vbTab}{Password}{vbTab}{TestDb}{vbTab}5432",
                      New Drawing.Rectangle(40, 30, 1100, 700).ToString}, seen)
    End Sub

End Class
