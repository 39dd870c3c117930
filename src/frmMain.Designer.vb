Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panPostgreSQL = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtNpgSQLHostName = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtNpgSQLPort = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtNpgSQLDbName = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtNpgSQLUserName = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtNpgSQLPassword = New System.Windows.Forms.TextBox()
        Me.cmdPostgreSQLConnect = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLOpenDBlist = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLClear = New System.Windows.Forms.Button()
        Me.lstDbList = New System.Windows.Forms.ListBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdLog = New System.Windows.Forms.Button()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.cmdMin = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.panTableInfo = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtOID = New System.Windows.Forms.TextBox()
        Me.txtRowNo = New System.Windows.Forms.TextBox()
        Me.lblStartValue = New System.Windows.Forms.Label()
        Me.txtStartValue = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbIntervalType = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtIntervalNum = New System.Windows.Forms.TextBox()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdDDLDirectOK = New System.Windows.Forms.Button()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdDisConnect = New System.Windows.Forms.Button()
        Me.cmdDDL = New System.Windows.Forms.Button()
        Me.objGrid = New System.Windows.Forms.DataGridView()
        Me.objGridM = New System.Windows.Forms.DataGridView()
        Me.panDDL = New System.Windows.Forms.Panel()
        Me.lstTables = New System.Windows.Forms.CheckedListBox()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.cmdUnSelectAll = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPeriodNum = New System.Windows.Forms.TextBox()
        Me.cmdDDLCleate = New System.Windows.Forms.Button()
        Me.chkUnderCreate = New System.Windows.Forms.CheckBox()
        Me.chkDDLCreateServer = New System.Windows.Forms.CheckBox()
        Me.chkStartYMDInput = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lstLogCreate = New System.Windows.Forms.ListBox()
        Me.txtDDLCreateLogFile = New System.Windows.Forms.TextBox()
        Me.cmdOpenDDLFileLog = New System.Windows.Forms.Button()
        Me.cmdCloseDDL = New System.Windows.Forms.Button()
        Me.objStatus = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.panPostgreSQL.SuspendLayout()
        Me.panTableInfo.SuspendLayout()
        Me.panDDL.SuspendLayout()
        Me.objStatus.SuspendLayout()
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.objGridM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panPostgreSQL
        '
        Me.panPostgreSQL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panPostgreSQL.Location = New System.Drawing.Point(10, 10)
        Me.panPostgreSQL.Name = "panPostgreSQL"
        Me.panPostgreSQL.Size = New System.Drawing.Size(620, 82)
        Me.panPostgreSQL.TabIndex = 0
        Me.panPostgreSQL.Controls.Add(Me.Label24)
        Me.panPostgreSQL.Controls.Add(Me.Label19)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLHostName)
        Me.panPostgreSQL.Controls.Add(Me.Label20)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPort)
        Me.panPostgreSQL.Controls.Add(Me.Label21)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLDbName)
        Me.panPostgreSQL.Controls.Add(Me.Label22)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLUserName)
        Me.panPostgreSQL.Controls.Add(Me.Label23)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPassword)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLConnect)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLOpenDBlist)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLClear)
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.Label24.Location = New System.Drawing.Point(6, 6)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(120, 14)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "PostgreSQL"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(6, 30)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(70, 14)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "Host Name"
        '
        'txtNpgSQLHostName
        '
        Me.txtNpgSQLHostName.Location = New System.Drawing.Point(80, 26)
        Me.txtNpgSQLHostName.Name = "txtNpgSQLHostName"
        Me.txtNpgSQLHostName.Size = New System.Drawing.Size(120, 19)
        Me.txtNpgSQLHostName.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(210, 30)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 14)
        Me.Label20.TabIndex = 3
        Me.Label20.Text = "Port"
        '
        'txtNpgSQLPort
        '
        Me.txtNpgSQLPort.Location = New System.Drawing.Point(270, 26)
        Me.txtNpgSQLPort.Name = "txtNpgSQLPort"
        Me.txtNpgSQLPort.Size = New System.Drawing.Size(60, 19)
        Me.txtNpgSQLPort.TabIndex = 4
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(340, 30)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(56, 14)
        Me.Label21.TabIndex = 5
        Me.Label21.Text = "DB Name"
        '
        'txtNpgSQLDbName
        '
        Me.txtNpgSQLDbName.Location = New System.Drawing.Point(400, 26)
        Me.txtNpgSQLDbName.Name = "txtNpgSQLDbName"
        Me.txtNpgSQLDbName.Size = New System.Drawing.Size(96, 19)
        Me.txtNpgSQLDbName.TabIndex = 6
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(6, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 14)
        Me.Label22.TabIndex = 7
        Me.Label22.Text = "User Name"
        '
        'txtNpgSQLUserName
        '
        Me.txtNpgSQLUserName.Location = New System.Drawing.Point(80, 52)
        Me.txtNpgSQLUserName.Name = "txtNpgSQLUserName"
        Me.txtNpgSQLUserName.Size = New System.Drawing.Size(120, 19)
        Me.txtNpgSQLUserName.TabIndex = 8
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(210, 56)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(56, 14)
        Me.Label23.TabIndex = 9
        Me.Label23.Text = "Password"
        '
        'txtNpgSQLPassword
        '
        Me.txtNpgSQLPassword.PasswordChar = "*"c
        Me.txtNpgSQLPassword.Location = New System.Drawing.Point(270, 52)
        Me.txtNpgSQLPassword.Name = "txtNpgSQLPassword"
        Me.txtNpgSQLPassword.Size = New System.Drawing.Size(120, 19)
        Me.txtNpgSQLPassword.TabIndex = 10
        '
        'cmdPostgreSQLConnect
        '
        Me.cmdPostgreSQLConnect.Location = New System.Drawing.Point(506, 3)
        Me.cmdPostgreSQLConnect.Name = "cmdPostgreSQLConnect"
        Me.cmdPostgreSQLConnect.Size = New System.Drawing.Size(108, 24)
        Me.cmdPostgreSQLConnect.TabIndex = 11
        Me.cmdPostgreSQLConnect.Text = "PostgreSQLへ接続"
        '
        'cmdPostgreSQLOpenDBlist
        '
        Me.cmdPostgreSQLOpenDBlist.Location = New System.Drawing.Point(506, 28)
        Me.cmdPostgreSQLOpenDBlist.Name = "cmdPostgreSQLOpenDBlist"
        Me.cmdPostgreSQLOpenDBlist.Size = New System.Drawing.Size(108, 24)
        Me.cmdPostgreSQLOpenDBlist.TabIndex = 12
        Me.cmdPostgreSQLOpenDBlist.Text = "DBリスト"
        '
        'cmdPostgreSQLClear
        '
        Me.cmdPostgreSQLClear.Location = New System.Drawing.Point(506, 53)
        Me.cmdPostgreSQLClear.Name = "cmdPostgreSQLClear"
        Me.cmdPostgreSQLClear.Size = New System.Drawing.Size(108, 24)
        Me.cmdPostgreSQLClear.TabIndex = 13
        Me.cmdPostgreSQLClear.Text = "クリア"
        '
        'lstDbList
        '
        Me.lstDbList.Location = New System.Drawing.Point(10, 97)
        Me.lstDbList.Name = "lstDbList"
        Me.lstDbList.Size = New System.Drawing.Size(620, 124)
        Me.lstDbList.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.BackColor = System.Drawing.Color.LightYellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMessage.Font = New System.Drawing.Font(Me.Font.FontFamily, 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblMessage.Padding = New System.Windows.Forms.Padding(8)
        Me.lblMessage.Location = New System.Drawing.Point(380, 250)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(200, 24)
        Me.lblMessage.TabIndex = 2
        '
        'cmdLog
        '
        Me.cmdLog.Location = New System.Drawing.Point(640, 10)
        Me.cmdLog.Name = "cmdLog"
        Me.cmdLog.Size = New System.Drawing.Size(80, 28)
        Me.cmdLog.TabIndex = 3
        Me.cmdLog.Text = "処理ログ"
        '
        'lstLog
        '
        Me.lstLog.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstLog.HorizontalScrollbar = True
        Me.lstLog.Location = New System.Drawing.Point(640, 42)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(368, 52)
        Me.lstLog.TabIndex = 4
        '
        'cmdExcel
        '
        Me.cmdExcel.Location = New System.Drawing.Point(748, 10)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(80, 28)
        Me.cmdExcel.TabIndex = 5
        Me.cmdExcel.Text = "Excel出力"
        '
        'cmdMin
        '
        Me.cmdMin.Location = New System.Drawing.Point(838, 10)
        Me.cmdMin.Name = "cmdMin"
        Me.cmdMin.Size = New System.Drawing.Size(80, 28)
        Me.cmdMin.TabIndex = 6
        Me.cmdMin.Text = "最小サイズ"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(928, 10)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(80, 28)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "終了"
        '
        'panTableInfo
        '
        Me.panTableInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panTableInfo.Location = New System.Drawing.Point(10, 100)
        Me.panTableInfo.Name = "panTableInfo"
        Me.panTableInfo.Size = New System.Drawing.Size(998, 445)
        Me.panTableInfo.TabIndex = 8
        Me.panTableInfo.Controls.Add(Me.Label4)
        Me.panTableInfo.Controls.Add(Me.txtOID)
        Me.panTableInfo.Controls.Add(Me.txtRowNo)
        Me.panTableInfo.Controls.Add(Me.lblStartValue)
        Me.panTableInfo.Controls.Add(Me.txtStartValue)
        Me.panTableInfo.Controls.Add(Me.Label2)
        Me.panTableInfo.Controls.Add(Me.cmbIntervalType)
        Me.panTableInfo.Controls.Add(Me.Label3)
        Me.panTableInfo.Controls.Add(Me.txtIntervalNum)
        Me.panTableInfo.Controls.Add(Me.cmdUpdate)
        Me.panTableInfo.Controls.Add(Me.cmdCopy)
        Me.panTableInfo.Controls.Add(Me.cmdDDLDirectOK)
        Me.panTableInfo.Controls.Add(Me.cmdSearch)
        Me.panTableInfo.Controls.Add(Me.cmdDisConnect)
        Me.panTableInfo.Controls.Add(Me.cmdDDL)
        Me.panTableInfo.Controls.Add(Me.objGrid)
        Me.panTableInfo.Controls.Add(Me.objGridM)
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 14)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "OID"
        '
        'txtOID
        '
        Me.txtOID.ReadOnly = True
        Me.txtOID.Location = New System.Drawing.Point(38, 8)
        Me.txtOID.Name = "txtOID"
        Me.txtOID.Size = New System.Drawing.Size(70, 19)
        Me.txtOID.TabIndex = 1
        '
        'txtRowNo
        '
        Me.txtRowNo.Location = New System.Drawing.Point(112, 8)
        Me.txtRowNo.Name = "txtRowNo"
        Me.txtRowNo.Size = New System.Drawing.Size(30, 19)
        Me.txtRowNo.TabIndex = 2
        '
        'lblStartValue
        '
        Me.lblStartValue.Location = New System.Drawing.Point(150, 12)
        Me.lblStartValue.Name = "lblStartValue"
        Me.lblStartValue.Size = New System.Drawing.Size(46, 14)
        Me.lblStartValue.TabIndex = 3
        Me.lblStartValue.Text = "開始値"
        '
        'txtStartValue
        '
        Me.txtStartValue.Location = New System.Drawing.Point(198, 8)
        Me.txtStartValue.Name = "txtStartValue"
        Me.txtStartValue.Size = New System.Drawing.Size(110, 19)
        Me.txtStartValue.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(318, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 14)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "間隔タイプ"
        '
        'cmbIntervalType
        '
        Me.cmbIntervalType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIntervalType.Location = New System.Drawing.Point(382, 8)
        Me.cmbIntervalType.Name = "cmbIntervalType"
        Me.cmbIntervalType.Size = New System.Drawing.Size(90, 20)
        Me.cmbIntervalType.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(482, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 14)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "間隔値"
        '
        'txtIntervalNum
        '
        Me.txtIntervalNum.Location = New System.Drawing.Point(528, 8)
        Me.txtIntervalNum.Name = "txtIntervalNum"
        Me.txtIntervalNum.Size = New System.Drawing.Size(60, 19)
        Me.txtIntervalNum.TabIndex = 8
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(600, 5)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(70, 26)
        Me.cmdUpdate.TabIndex = 9
        Me.cmdUpdate.Text = "反映"
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(676, 5)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(70, 26)
        Me.cmdCopy.TabIndex = 10
        Me.cmdCopy.Text = "コピー"
        '
        'cmdDDLDirectOK
        '
        Me.cmdDDLDirectOK.Location = New System.Drawing.Point(752, 5)
        Me.cmdDDLDirectOK.Name = "cmdDDLDirectOK"
        Me.cmdDDLDirectOK.Size = New System.Drawing.Size(110, 26)
        Me.cmdDDLDirectOK.TabIndex = 11
        Me.cmdDDLDirectOK.Text = "強制実行クリア"
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(6, 38)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(80, 26)
        Me.cmdSearch.TabIndex = 12
        Me.cmdSearch.Text = "再読込"
        '
        'cmdDisConnect
        '
        Me.cmdDisConnect.Location = New System.Drawing.Point(92, 38)
        Me.cmdDisConnect.Name = "cmdDisConnect"
        Me.cmdDisConnect.Size = New System.Drawing.Size(80, 26)
        Me.cmdDisConnect.TabIndex = 13
        Me.cmdDisConnect.Text = "DB切断"
        '
        'cmdDDL
        '
        Me.cmdDDL.Location = New System.Drawing.Point(178, 38)
        Me.cmdDDL.Name = "cmdDDL"
        Me.cmdDDL.Size = New System.Drawing.Size(130, 26)
        Me.cmdDDL.TabIndex = 14
        Me.cmdDDL.Text = "パーティション作成"
        '
        'objGrid
        '
        Me.objGrid.Location = New System.Drawing.Point(10, 72)
        Me.objGrid.Name = "objGrid"
        Me.objGrid.Size = New System.Drawing.Size(976, 180)
        Me.objGrid.TabIndex = 15
        '
        'objGridM
        '
        Me.objGridM.Location = New System.Drawing.Point(10, 262)
        Me.objGridM.Name = "objGridM"
        Me.objGridM.Size = New System.Drawing.Size(976, 160)
        Me.objGridM.TabIndex = 16
        '
        'panDDL
        '
        Me.panDDL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panDDL.Visible = False
        Me.panDDL.Location = New System.Drawing.Point(10, 362)
        Me.panDDL.Name = "panDDL"
        Me.panDDL.Size = New System.Drawing.Size(988, 172)
        Me.panDDL.TabIndex = 9
        Me.panDDL.Controls.Add(Me.lstTables)
        Me.panDDL.Controls.Add(Me.cmdSelectAll)
        Me.panDDL.Controls.Add(Me.cmdUnSelectAll)
        Me.panDDL.Controls.Add(Me.Label5)
        Me.panDDL.Controls.Add(Me.txtPeriodNum)
        Me.panDDL.Controls.Add(Me.cmdDDLCleate)
        Me.panDDL.Controls.Add(Me.chkUnderCreate)
        Me.panDDL.Controls.Add(Me.chkDDLCreateServer)
        Me.panDDL.Controls.Add(Me.chkStartYMDInput)
        Me.panDDL.Controls.Add(Me.Label6)
        Me.panDDL.Controls.Add(Me.lstLogCreate)
        Me.panDDL.Controls.Add(Me.txtDDLCreateLogFile)
        Me.panDDL.Controls.Add(Me.cmdOpenDDLFileLog)
        Me.panDDL.Controls.Add(Me.cmdCloseDDL)
        '
        'lstTables
        '
        Me.lstTables.CheckOnClick = True
        Me.lstTables.Location = New System.Drawing.Point(6, 6)
        Me.lstTables.Name = "lstTables"
        Me.lstTables.Size = New System.Drawing.Size(300, 158)
        Me.lstTables.TabIndex = 0
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Location = New System.Drawing.Point(312, 6)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(80, 26)
        Me.cmdSelectAll.TabIndex = 1
        Me.cmdSelectAll.Text = "全選択"
        '
        'cmdUnSelectAll
        '
        Me.cmdUnSelectAll.Location = New System.Drawing.Point(312, 36)
        Me.cmdUnSelectAll.Name = "cmdUnSelectAll"
        Me.cmdUnSelectAll.Size = New System.Drawing.Size(80, 26)
        Me.cmdUnSelectAll.TabIndex = 2
        Me.cmdUnSelectAll.Text = "全解除"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(312, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 14)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "作成期間数"
        '
        'txtPeriodNum
        '
        Me.txtPeriodNum.Location = New System.Drawing.Point(312, 88)
        Me.txtPeriodNum.Name = "txtPeriodNum"
        Me.txtPeriodNum.Size = New System.Drawing.Size(60, 19)
        Me.txtPeriodNum.TabIndex = 4
        '
        'cmdDDLCleate
        '
        Me.cmdDDLCleate.Location = New System.Drawing.Point(312, 130)
        Me.cmdDDLCleate.Name = "cmdDDLCleate"
        Me.cmdDDLCleate.Size = New System.Drawing.Size(80, 32)
        Me.cmdDDLCleate.TabIndex = 5
        Me.cmdDDLCleate.Text = "作成"
        '
        'chkUnderCreate
        '
        Me.chkUnderCreate.Location = New System.Drawing.Point(404, 8)
        Me.chkUnderCreate.Name = "chkUnderCreate"
        Me.chkUnderCreate.Size = New System.Drawing.Size(144, 22)
        Me.chkUnderCreate.TabIndex = 6
        Me.chkUnderCreate.Text = "作業中"
        '
        'chkDDLCreateServer
        '
        Me.chkDDLCreateServer.Location = New System.Drawing.Point(404, 34)
        Me.chkDDLCreateServer.Name = "chkDDLCreateServer"
        Me.chkDDLCreateServer.Size = New System.Drawing.Size(144, 22)
        Me.chkDDLCreateServer.TabIndex = 7
        Me.chkDDLCreateServer.Text = "DBに直接書き込み"
        '
        'chkStartYMDInput
        '
        Me.chkStartYMDInput.Location = New System.Drawing.Point(404, 60)
        Me.chkStartYMDInput.Name = "chkStartYMDInput"
        Me.chkStartYMDInput.Size = New System.Drawing.Size(144, 22)
        Me.chkStartYMDInput.TabIndex = 8
        Me.chkStartYMDInput.Text = "変更"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(556, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 14)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "作成ログ"
        '
        'lstLogCreate
        '
        Me.lstLogCreate.HorizontalScrollbar = True
        Me.lstLogCreate.Location = New System.Drawing.Point(556, 22)
        Me.lstLogCreate.Name = "lstLogCreate"
        Me.lstLogCreate.Size = New System.Drawing.Size(340, 112)
        Me.lstLogCreate.TabIndex = 10
        '
        'txtDDLCreateLogFile
        '
        Me.txtDDLCreateLogFile.ReadOnly = True
        Me.txtDDLCreateLogFile.Location = New System.Drawing.Point(556, 140)
        Me.txtDDLCreateLogFile.Name = "txtDDLCreateLogFile"
        Me.txtDDLCreateLogFile.Size = New System.Drawing.Size(250, 19)
        Me.txtDDLCreateLogFile.TabIndex = 11
        '
        'cmdOpenDDLFileLog
        '
        Me.cmdOpenDDLFileLog.Location = New System.Drawing.Point(812, 137)
        Me.cmdOpenDDLFileLog.Name = "cmdOpenDDLFileLog"
        Me.cmdOpenDDLFileLog.Size = New System.Drawing.Size(84, 26)
        Me.cmdOpenDDLFileLog.TabIndex = 12
        Me.cmdOpenDDLFileLog.Text = "処理ログ"
        '
        'cmdCloseDDL
        '
        Me.cmdCloseDDL.Location = New System.Drawing.Point(904, 6)
        Me.cmdCloseDDL.Name = "cmdCloseDDL"
        Me.cmdCloseDDL.Size = New System.Drawing.Size(76, 26)
        Me.cmdCloseDDL.TabIndex = 13
        Me.cmdCloseDDL.Text = "閉じる"
        '
        'objStatus
        '
        Me.objStatus.AutoSize = False
        Me.objStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessageStatus})
        Me.objStatus.Location = New System.Drawing.Point(0, 549)
        Me.objStatus.Name = "objStatus"
        Me.objStatus.Size = New System.Drawing.Size(1018, 22)
        Me.objStatus.TabIndex = 10
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(200, 16)
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(0, 17)
        '
        'objToolTip
        '
        Me.objToolTip.SetToolTip(Me.lblStartValue, "ダブルクリックで開始値を変更できます.")
        Me.objToolTip.SetToolTip(Me.chkUnderCreate, "既存のパーティションより前も、開始値から作成します.")
        Me.objToolTip.SetToolTip(Me.chkStartYMDInput, "開始年月を開始値に合わせます.")
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(1018, 571)
        Me.Controls.Add(Me.lstDbList)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.panDDL)
        Me.Controls.Add(Me.panPostgreSQL)
        Me.Controls.Add(Me.cmdLog)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.cmdMin)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.panTableInfo)
        Me.Controls.Add(Me.objStatus)
        Me.Name = "frmMain"
        Me.Text = "PostgreSQL パーティション管理"
        CType(Me.objGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.objGridM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panPostgreSQL.ResumeLayout(False)
        Me.panPostgreSQL.PerformLayout()
        Me.panTableInfo.ResumeLayout(False)
        Me.panTableInfo.PerformLayout()
        Me.panDDL.ResumeLayout(False)
        Me.panDDL.PerformLayout()
        Me.objStatus.ResumeLayout(False)
        Me.objStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents panPostgreSQL As System.Windows.Forms.Panel
    Friend WithEvents txtNpgSQLPort As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtNpgSQLDbName As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtNpgSQLHostName As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cmdPostgreSQLClear As System.Windows.Forms.Button
    Friend WithEvents cmdPostgreSQLOpenDBlist As System.Windows.Forms.Button
    Friend WithEvents cmdPostgreSQLConnect As System.Windows.Forms.Button
    Friend WithEvents lstDbList As System.Windows.Forms.ListBox
    Friend WithEvents objStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents objProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblMessageStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents panTableInfo As System.Windows.Forms.Panel
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents objGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cmdDisConnect As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents objGridM As System.Windows.Forms.DataGridView
    Friend WithEvents txtStartValue As System.Windows.Forms.TextBox
    Friend WithEvents lblStartValue As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalNum As System.Windows.Forms.TextBox
    Friend WithEvents cmbIntervalType As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRowNo As System.Windows.Forms.TextBox
    Friend WithEvents txtOID As System.Windows.Forms.TextBox
    Friend WithEvents cmdMin As System.Windows.Forms.Button
    Friend WithEvents cmdDDL As System.Windows.Forms.Button
    Friend WithEvents panDDL As System.Windows.Forms.Panel
    Friend WithEvents cmdCloseDDL As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents txtPeriodNum As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdDDLCleate As System.Windows.Forms.Button
    Friend WithEvents cmdUnSelectAll As System.Windows.Forms.Button
    Friend WithEvents cmdSelectAll As System.Windows.Forms.Button
    Friend WithEvents lstTables As System.Windows.Forms.CheckedListBox
    Friend WithEvents lstLogCreate As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkUnderCreate As System.Windows.Forms.CheckBox
    Friend WithEvents chkDDLCreateServer As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents txtDDLCreateLogFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpenDDLFileLog As System.Windows.Forms.Button
    Friend WithEvents cmdDDLDirectOK As System.Windows.Forms.Button
    Friend WithEvents cmdExcel As System.Windows.Forms.Button
    Friend WithEvents chkStartYMDInput As System.Windows.Forms.CheckBox

End Class
