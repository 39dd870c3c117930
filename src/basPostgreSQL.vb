Option Explicit On

''' <summary>
''' PostgreSQL の接続と DB リスト
''' </summary>
Module basPostgreSQL

    ''' <summary>
    ''' DB リストの1項目(タブ区切り)の中の位置
    ''' </summary>
    Public Const pINT_NUM_HOSTNAME As Integer = 0
    Public Const pINT_NUM_USERNAME As Integer = 1
    Public Const pINT_NUM_PASSWORD As Integer = 2
    Public Const pINT_NUM_DBNAME As Integer = 3
    ''' <summary>
    ''' These positions follow the String.Join order in pNPGDbConnection: host, user, password,
    ''' database, port.
    ''' </summary>
    Public Const pINT_NUM_PORT As Integer = 4

    ''' <summary>
    ''' DB リストを設定フォルダの「プログラム名_DBList.ini」から読む(eGet)・に保存する(eSave)。1行が1項目。
    ''' </summary>
    Public Sub pGetSaveFormDBListPostgreSQL(ByVal eGetSave As eGetSave, ByVal lst As ListBox)
        Dim strFile As String = pAdd_PathFile(pGetPathAppPathSetting(), pGetApp2RouteExecuteName() & "_DBList.ini")
        ' The same encoding is used for both reading and writing, so saved items read back as the
        ' same text.
        Dim objEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")

        If eGetSave = eGetSave.eSave Then
            ' Replaces the whole file with one line per list item.
            IO.File.WriteAllLines(strFile, lst.Items.Cast(Of Object).Select(Function(o) o.ToString), objEncoding)
            Return
        End If

        ' The list is cleared before the existence check, so a missing file leaves it empty rather
        ' than keeping old items.
        lst.Items.Clear()
        If Not IO.File.Exists(strFile) Then Return
        For Each strLine As String In IO.File.ReadAllLines(strFile, objEncoding)
            ' Blank lines are dropped, but kept lines are not trimmed, so the tabs between fields
            ' stay intact.
            If strLine.Trim.Length > 0 Then lst.Items.Add(strLine)
        Next
    End Sub

    ''' <summary>
    ''' 接続情報から PostgreSQL に接続する。成功すれば strDbOpen に DB リストの項目
    ''' (host TAB user TAB password TAB database TAB port)を返す。
    ''' </summary>
    ''' <param name="lstDatabase">呼び出し側の一覧(ここでは使わない)</param>
    ''' <param name="bolShowMessage">失敗の理由をメッセージで表示する</param>
    Public Function pNPGDbConnection(ByVal infDbSetting As pinfDbSetting,
                                     ByRef npgConn As Npgsql.NpgsqlConnection,
                                     ByVal lstDatabase As List(Of String),
                                     ByVal bolShowMessage As Boolean,
                                     ByRef strDbOpen As String) As eRetCode
        Dim objBuilder As New Npgsql.NpgsqlConnectionStringBuilder

        ' Cleared first so a failed connection never leaves an earlier entry in strDbOpen.
        strDbOpen = ""
        Try
            With infDbSetting
                objBuilder.Host = .strHostName
                ' CInt throws for a port outside the Integer range, and the Catch reports this
                ' like any connection failure.
                objBuilder.Port = CInt(.lngPort)
                objBuilder.Database = .strDBname
                objBuilder.Username = .strUserName
                objBuilder.Password = .strPassword
            End With
            ' npgConn is assigned before Open, so after a failed Open it holds the new, unopened
            ' connection.
            npgConn = New Npgsql.NpgsqlConnection(objBuilder.ConnectionString)
            npgConn.Open()
        Catch ex As Exception
            If bolShowMessage Then
                MessageBox.Show("PostgreSQL.に接続できませんでした." & vbCrLf & " " & ex.Message, "確認",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return eRetCode.failed
        End Try

        With infDbSetting
            ' Built only after Open succeeds, in the pINT_NUM_ order, for example host TAB user
            ' TAB password TAB sales TAB 5432.
            strDbOpen = String.Join(vbTab, .strHostName, .strUserName, .strPassword, .strDBname, .lngPort.ToString)
        End With
        Return eRetCode.ok
    End Function

End Module
