' Main window for working with PostgreSQL tables through two grids, a DDL panel and an Excel
' export. Load restores saved form, server, database-list and control settings, then sets up
' controls. The first Shown event builds both grids, applies the layout and reads the /S:, /H: and
' /D: command-line switches. With /S:AUTO plus a host and a database, it checks them, runs
' AutoRunApp and closes the form. On closing, settings are saved only outside auto-run, while the
' log list and database list are saved every time. mbolEvents and mbolShown are shared flags that
' gate reentry and layout.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the first Shown event. Resize does nothing while it is False, and it keeps Shown's
    ''' initialization from running twice.
    ''' </summary>
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Reentry guard for cmdExcel_Click: set at the start and cleared at the end, so a second click
    ''' during an export returns at once.
    ''' </summary>
    Private mbolEvents As Boolean = False
    Private mbolGridEventsIni As Boolean = False
    Private mbolReadData As Boolean = False
    Private mbolSetData As Boolean = False
    ''' <summary>
    ''' Set by /S:AUTO and cleared again when host or database is missing. While True, FormClosing
    ''' skips saving settings and Shown closes the form when it finishes.
    ''' </summary>
    Private mbolAutoRun As Boolean = False
    Private mbolPutExcel As Boolean = False
    ''' <summary>
    ''' Matched against the uppercased argument up to and including its first colon, so these must
    ''' stay uppercase and end with ":".
    ''' </summary>
    Private mKEY_PARA_START As String = "/S:"
    Private mKEY_PARA_HOST As String = "/H:"
    Private mKEY_PARA_DB As String = "/D:"
    Private mSPACE100 As String = Space(100)
    ''' <summary>
    ''' Resize compares ClientSize against these and, if it is smaller, sets the form's outer Width
    ''' or Height to them.
    ''' </summary>
    Private Const mMIN_WIDTH As Integer = 1024
    Private Const mMIN_HEIGHT As Integer = 600
    Private Const mMSG_TYPE_NON As String = "-"
    Private Const mMSG_TYPE_MONTH As String = "Month"
    Private Const mMSG_TYPE_YEAR As String = "Year"
    Private Const mMSG_TYPE_NUMBER As String = "Number"

    Private mAPP_NAME As String = basFile.pGetAppExeName()
    Private mbolDebugMode As Boolean = False

    Private mUserName As String = basComm.pGetUserName()

    '------------------------------------------------------------
    ' integer
    '------------------------------------------------------------
    Private Const COL_I_TABLE_OID As Integer = 0
    Private Const COL_I_TABLE_NAME As Integer = 1
    Private Const COL_I_FIELD_NAME As Integer = 2
    Private Const COL_I_FIELD_TYPE As Integer = 3
    Private Const COL_I_VALUE_START As Integer = 4
    Private Const COL_I_INTERVAL_TYPE As Integer = 5
    Private Const COL_I_INTERVAL_NUM As Integer = 6
    Private Const COL_I_VALUE_DB_START As Integer = 7
    Private Const COL_I_VALUE_DB_END As Integer = 8
    Private Const COL_I_PARTITION_DATA_READ As Integer = 9
    Private Const COL_I_VALUE_START_READ As Integer = 10
    Private Const COL_I_INTERVAL_TYPE_READ As Integer = 11
    Private Const COL_I_INTERVAL_NUM_READ As Integer = 12
    Private Const COL_I_M_PARTITION_INFO_READ As Integer = 13
    Private Const COL_I_CREATE_OK_READ As Integer = 14
    Private Const COL_I_CREATE_YMD_READ As Integer = 15
    Private Const COL_I_CREATE_COUNT_READ As Integer = 16
    '------------------------------------------------------------

    '------------------------------------------------------------
    ' integer
    '------------------------------------------------------------
    Private Const COL_R_TABLE_OID As Integer = 0
    Private Const COL_R_TABLE_NAME As Integer = 1
    Private Const COL_R_KEY As Integer = 2
    Private Const COL_R_FROM As Integer = 3
    Private Const COL_R_TO As Integer = 4
    Private Const COL_R_EXPRESSION As Integer = 5
    '------------------------------------------------------------

    'Windowsフォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdLog As System.Windows.Forms.Button

    ''' <summary>
    ''' InitializeComponent must run before any handler touches the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Auto-run closes without writing form, server or control settings, so the values saved from
    ''' the last interactive session stay as they were.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If mbolAutoRun Then
            ' NOP
        Else
            basCommForm.pGetSaveFormSetting(basComm.eGetSave.eSave, Me, , , True, , , , , )
            GetSaveFormPrevDBSetting(basComm.eGetSave.eSave)
            ' ---------------------------------------------
            ' 各コントロール設定保管
            GetSaveControlSetting(basComm.eGetSave.eSave)
            ' ---------------------------------------------
        End If

        ' The log and the database list are written on every close, auto-run included.
        basCommForm.pLogListBoxPutToFile(lstLog)

        basPostgreSQL.pGetSaveFormDBListPostgreSQL(basComm.eGetSave.eSave, lstDbList)

    End Sub

    ''' <summary>
    ''' Saved settings and the database list are restored before SetCombBox and
    ''' ClearTextBoxTableInfo run. Grids are not built here; Shown does that.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' バージョン付加
        Me.Text = Me.Text & " ver : " & basComm.pGetAppVersion(True)

        ' 退避しておいた設定値を画面に設定する
        basCommForm.pGetSaveFormSetting(basComm.eGetSave.eGet, Me, True, , True, , , , , )

        ' 以前設定したデータベースサーバの設定を取得する
        GetSaveFormPrevDBSetting(basComm.eGetSave.eGet)

        ' データベースリストを取得する
        basPostgreSQL.pGetSaveFormDBListPostgreSQL(basComm.eGetSave.eGet, lstDbList)

        ' ---------------------------------------------
        ' 各コントロール設定取得
        GetSaveControlSetting(basComm.eGetSave.eGet)
        ' ---------------------------------------------

        ' コンボボックス設定
        SetCombBox()

        ' テキストボックスクリア
        ClearTextBoxTableInfo()

        'キーのイベントを取得するには、
        ' フォームのKeyPreviewプロパティーをTrueにする
        Me.KeyPreview = True

        '-------------------------------------------------------------------
        ' コントロール初期設定 
        '-------------------------------------------------------------------
        lstDbList.Visible = False
        ' The database dropdown list sits just below panPostgreSQL, aligned to its left edge, and
        ' starts hidden.
        lstDbList.Top = panPostgreSQL.Top + panPostgreSQL.Height + 5
        lstDbList.Left = panPostgreSQL.Left

        ' With OwnerDrawFixed the items are painted only by a DrawItem handler, not by the list
        ' box itself.
        lstLog.DrawMode = DrawMode.OwnerDrawFixed
        lstLogCreate.DrawMode = DrawMode.OwnerDrawFixed

        ' cmdClose_Click reads this Enabled state to decide whether unsaved changes can exist.
        panTableInfo.Enabled = False

        txtRowNo.Visible = False
        cmdExcel.Visible = False

        objProgressBar.Visible = False
        lblMessage.Visible = False
        lblMessageStatus.Visible = False

        ' Read last. Shown uses it to keep the window unminimized during auto-run.
        mbolDebugMode = basComm.pGetDebugMode() ' デバックモード

    End Sub

#Region "frmMain_Shown イベント生成順 200"
    ''' <summary>
    ''' The one-time block is guarded by mbolShown, but the final re-enabling of buttons and
    ''' resetting of cursors runs on every Shown event.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        If mbolShown Then
        Else
            mbolShown = True
            '-------------------------------------------------------------------
            basCommForm.pEnabledCommandBoutton(Me, False, False, True)
            ' Command buttons stay disabled and a busy message shows while the grids are built and
            ' arguments are processed.
            basCommForm.pShowMessageLabel(Me, lblMessage, True, "準備中です...", 3)
            '-------------------------------------------------------------------
            ' set grid Header
            GridIni()
            ' set grid Header
            GridIniM()

            ' Called directly after mbolShown becomes True, because earlier Resize events returned
            ' without laying anything out.
            frmMain_Resize(sender, e)
            '-------------------------------------------------------------------

            ' コマンドライン引数は，文字列配列で取得します
            Dim ArgCmdArray As String() = Nothing
            Dim work As String = ""
            Dim intCounter As Integer = 0
            Dim intPos As Integer = 0
            Dim para_name As String = ""
            Dim para_value As String = ""
            Dim hostName As String = ""
            Dim dbName As String = ""
            Dim para_all As String = ""

            Try

                ' Element 0 is the program path, so a length of 1 means no arguments and the loop
                ' starts at 1.
                ArgCmdArray = Environment.GetCommandLineArgs

                '-----------------------------------------------------------------
                'show
                '-----------------------------------------------------------------
                If ArgCmdArray.Length = 1 Then
                    'NOP
                Else

                    '-----------------------------------------------------------------
                    ' Loop start
                    '-----------------------------------------------------------------
                    For intCounter = 1 To ArgCmdArray.Length - 1

                        If intCounter = 1 Then
                            ' Rebuilds the arguments in their original case, each with a leading
                            ' space. For example, "/S:auto" and "/H:db1" give " /S:auto /H:db1",
                            ' which is passed to ChkDbListAutoRun.
                            para_all = " " & ArgCmdArray(intCounter)
                        Else
                            para_all = para_all & " " & ArgCmdArray(intCounter)
                        End If

                        work = ArgCmdArray(intCounter).ToUpper

                        ' InStr is 1-based and returns 0 when there is no colon, so such arguments
                        ' are ignored. The split is at the first colon: "/D:A:B" gives name "/D:"
                        ' and value "A:B".
                        intPos = InStr(work, ":")

                        If intPos = 0 Then
                            '-----------------------------------------------------------------
                            ' ↓↓↓ 無処理 ↓↓↓
                            '-----------------------------------------------------------------
                        Else

                            para_name = Mid(work, 1, intPos)
                            para_value = Mid(work, intPos + 1)

                            ' Unknown switch names are ignored. A repeated /H: or /D: overwrites
                            ' the earlier value.
                            Select Case para_name

                                Case mKEY_PARA_START

                                    Select Case para_value
                                        ' The value is already uppercased, so "auto" in any case
                                        ' turns auto-run on.
                                        Case "AUTO"
                                            mbolAutoRun = True
                                        Case Else
                                            ' ↓↓↓ 無処理 ↓↓↓
                                    End Select

                                Case mKEY_PARA_HOST

                                    hostName = para_value

                                Case mKEY_PARA_DB

                                    dbName = para_value

                            End Select
                        End If

                    Next
                    '-----------------------------------------------------------------
                    ' Loop end
                    '-----------------------------------------------------------------

                    '-----------------------------------------------------------------
                    ' 自動起動処理
                    '-----------------------------------------------------------------
                    If mbolAutoRun Then

                        ' Both host and database are required. Otherwise auto-run is cancelled,
                        ' the form stays open, and closing saves settings as usual.
                        If (hostName.Length = 0 Or dbName.Length = 0) Then
                            mbolAutoRun = False
                        Else

                            ' On failed, AutoRunApp is skipped but mbolAutoRun stays True, so the
                            ' form still closes at the end of Shown without saving settings.
                            basComm.pRetVal = ChkDbListAutoRun(hostName, dbName, para_all)
                            If basComm.pRetVal = basComm.eRetCode.failed Then
                                ' ↓↓↓ 無処理 ↓↓↓
                            Else

                                If mbolDebugMode Then
                                    ' ↓↓↓ 無処理 ↓↓↓
                                Else
                                    ' Minimizing also makes Resize skip layout while AutoRunApp
                                    ' runs.
                                    Me.WindowState = FormWindowState.Minimized
                                End If

                                AutoRunApp()
                            End If
                        End If
                    Else
                        ' ↓↓↓ 無処理 ↓↓↓
                    End If
                    '-----------------------------------------------------------------
                    ' 自動起動処理
                    '-----------------------------------------------------------------
                End If

                '-----------------------------------------------------------------
                'show
                '-----------------------------------------------------------------

            Catch ex As Exception
                ' Any exception from parsing or auto-run is logged. Execution then continues to
                ' re-enable buttons and, if mbolAutoRun is still True, to close.
                Call AddLog("frmMain_Shown.でエラーがありました. " & ex.Message, True, True)
            End Try
            '-------------------------------------------------------------------
            ' コマンドライン引数 ここまで 
            '-------------------------------------------------------------------

        End If

        '-------------------------------------------------------------------
        basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        basCommForm.pShowMessageLabel(Me, lblMessage, False, "接続中です...", 3)
        ' Both grid cursors are set back to the form's cursor once the busy phase ends.
        objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor
        '-------------------------------------------------------------------

        If mbolAutoRun Then
            ' Closing raises FormClosing, which sees mbolAutoRun and skips saving settings.
            Me.Close()
        Else
            ' ↓↓↓ 無処理 ↓↓↓
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Lays out the buttons, table panel, both grids and the DDL panel from the current client
    ''' size, using panPostgreSQL's Top and Left as the uniform margins.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        '----------------------------------------------------------
        ' ウィンドウの最小化等
        If mbolShown = False Then
            Exit Sub
        End If
        '----------------------------------------------------------

        '----------------------------------------------------------
        If Me.WindowState = FormWindowState.Minimized Then
            ' A minimized window has a tiny client area, and laying it out would shrink every
            ' control.
            Exit Sub
        End If
        ' ウィンドウの最小化等
        '----------------------------------------------------------

        '----------------------------------------------------------
        Dim bufSize As Size = ClientSize
        Dim intPanelHeigh As Integer = 0
        Dim bufTop As Integer = 0
        Dim bufLeft As Integer = 0

        bufTop = panPostgreSQL.Top
        bufLeft = panPostgreSQL.Left
        '----------------------------------------------------------

        If bufSize.Width < mMIN_WIDTH Then
            ' Setting Width raises a nested Resize, and ClientSize is read again so the new size
            ' is used below.
            Me.Width = mMIN_WIDTH
            bufSize = ClientSize
        End If

        If bufSize.Height < mMIN_HEIGHT Then
            Me.Height = mMIN_HEIGHT
            bufSize = ClientSize
        End If

        ' Buttons are right-aligned from Close leftwards, each one margin apart. For example,
        ' width 1008, margin 8 and a Close button 80 wide give Left 920.
        cmdClose.Left = bufSize.Width - bufLeft - cmdClose.Width
        cmdMin.Left = cmdClose.Left - bufLeft - cmdMin.Width
        cmdExcel.Left = cmdMin.Left - bufLeft - cmdExcel.Width

        ' The table panel fills from its top down to the status bar.
        intPanelHeigh = bufSize.Height - panTableInfo.Top - objStatus.Height

        Dim bufGridHeight As Integer = intPanelHeigh - objGrid.Top

        panTableInfo.Height = intPanelHeigh
        panTableInfo.Width = bufSize.Width - panTableInfo.Left - bufLeft

        ' The grid area is split in two. With 400 pixels and a margin of 10, objGrid gets 200,
        ' objGridM gets 180, and objGridM starts 210 below objGrid's top.
        Me.objGrid.Height = CInt(bufGridHeight / 2)
        Me.objGridM.Height = CInt(bufGridHeight / 2 - (bufTop * 2))
        Me.objGridM.Top = Me.objGrid.Top + Me.objGrid.Height + bufTop

        Me.objGrid.Width = Me.panTableInfo.Width - (bufLeft * 2)
        Me.objGridM.Width = Me.objGrid.Width

        Me.panDDL.Left = Me.panTableInfo.Left
        ' Adding panTableInfo.Top lines panDDL's top up with objGridM when both are measured from
        ' the form.
        Me.panDDL.Top = Me.panTableInfo.Top + Me.objGridM.Top
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        ' Starts as Yes, so the form closes without asking unless the table panel is enabled and
        ' cmdUpdate is visible. MessageBox's DialogResult Yes and No have the same numeric values
        ' as MsgBoxResult.
        Dim reply As MsgBoxResult = MsgBoxResult.Yes
        Dim strMsg As String = ""

        If panTableInfo.Enabled = False Then
            ' ↓↓↓ 無処理 ↓↓↓
        Else
            If cmdUpdate.Visible = False Then
                ' ↓↓↓ 無処理 ↓↓↓
            Else
                strMsg = "保存されていません."
                strMsg = strMsg & vbCrLf & "終了しますか?"

                reply = System.Windows.Forms.MessageBox.Show(Me, strMsg, "確認",
                                System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
            End If
        End If

        If reply = MsgBoxResult.No Then
            Exit Sub
        End If

        ' Close raises FormClosing, which does the saving.
        Me.Close()

    End Sub

    Private Sub cmdCloseDDL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCloseDDL.Click
        Me.panDDL.Visible = False
    End Sub

    Private Sub cmdDDL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDDL.Click
        ' Brought to front so the DDL panel draws over the grids it overlaps.
        Me.panDDL.BringToFront()
        Me.panDDL.Visible = True
        Me.txtPeriodNum.Focus()
    End Sub

    Private Sub cmdMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMin.Click
        ' Fixed outer size just above mMIN_WIDTH and mMIN_HEIGHT. Setting it raises Resize, which
        ' redoes the layout.
        Me.Width = 1034
        Me.Height = 610
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click

        If mbolEvents Then
            Exit Sub
        End If
        mbolEvents = True

        ' With an empty grid nothing is exported, but buttons and cursors are still reset below.
        If Me.objGrid.RowCount = 0 Then
            ' ↓↓↓ 無処理 ↓↓↓
        Else
            '-------------------------------------------------------------------
            basCommForm.pEnabledCommandBoutton(Me, False, False, True)
            basCommForm.pShowMessageLabel(Me, lblMessage, True, "出力中です...", 3)
            ' The result is kept in the shared basComm.pRetVal and is not checked here.
            basComm.pRetVal = PutExcel()
            '-------------------------------------------------------------------
        End If

        '-------------------------------------------------------------------
        basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        basCommForm.pShowMessageLabel(Me, lblMessage, False, "接続中です...", 3)
        objGrid.Cursor = Me.Cursor
        Me.objGridM.Cursor = Me.Cursor
        '-------------------------------------------------------------------
        mbolEvents = False

    End Sub

End Class
