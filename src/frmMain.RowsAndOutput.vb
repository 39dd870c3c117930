' Moves data between the table grid objGrid and the edit controls, fills the interval-type combo
' box and the connection fields, and writes results out as a DDL text file or an Excel workbook.
' SetGridCurrRowToTextBox loads one row into the controls and locks or unlocks them from that
' row's read-flag columns. SetTextBoxToGridCurrRow writes the edits back and copies them into the
' matching _READ columns. putCreateSQL writes the DDL to a temp file and then moves it to the
' desktop. PutExcel walks objGrid row by row so that objGridM is refilled for each table, and
' PutExcelGrid writes each grid to a sheet.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills the OID, start value, interval type and interval number controls from row intRowNo. It
    ''' also sets which controls are editable or visible from the row's read-flag columns.
    ''' bollblMessage only sets whether lblMessageStatus is shown.
    ''' </summary>
    Private Sub SetGridCurrRowToTextBox(intRowNo As Integer, Optional ByVal bollblMessage As Boolean = False)
        Dim lngOId As Long = 0
        Dim strIntervalType As String = ""

        txtRowNo.Text = intRowNo.ToString

        ' mbolGridEventsIni stays True while the controls are filled, except around the
        ' NPGGetTABLE_PARTITION_Expression call. It is reset to False after the Try, so it is also
        ' cleared when an exception is logged.
        mbolGridEventsIni = True

        lblMessageStatus.Visible = bollblMessage

        Try
            txtRowNo.Text = intRowNo.ToString
            lngOId = CLng(pIn2Number(objGrid.Item(COL_I_TABLE_OID, intRowNo).Value))
            txtOID.Text = lngOId.ToString
            txtStartValue.Text = pIn2String(objGrid.Item(COL_I_VALUE_START, intRowNo).Value, False, "", False)
            strIntervalType = pIn2String(objGrid.Item(COL_I_INTERVAL_TYPE, intRowNo).Value, False, "", False)
            ' An empty interval type is shown as mMSG_TYPE_NON, the first entry that SetCombBox
            ' adds, so the combo box never shows blank text.
            If strIntervalType.Length = 0 Then
                cmbIntervalType.Text = mMSG_TYPE_NON
            Else
                cmbIntervalType.Text = strIntervalType
            End If

            txtIntervalNum.Text = pIn2String(objGrid.Item(COL_I_INTERVAL_NUM, intRowNo).Value, False, "", False)
            ' When the partition-data-read column is empty, the start value is editable on a white
            ' background. Otherwise it is read-only, takes the colours of txtOID, and is replaced
            ' by the value in COL_I_VALUE_DB_START.
            If pIn2String(objGrid.Item(COL_I_PARTITION_DATA_READ, intRowNo).Value, False, "", False).Length = 0 Then
                txtStartValue.ReadOnly = False
                txtStartValue.BackColor = Color.White
                txtStartValue.ForeColor = Color.Black
            Else
                txtStartValue.ReadOnly = True
                txtStartValue.BackColor = txtOID.BackColor
                txtStartValue.ForeColor = txtOID.ForeColor
                txtStartValue.Text = pIn2String(objGrid.Item(COL_I_VALUE_DB_START, intRowNo).Value, False, "", False)
            End If
            ' The copy button is shown only when the partition-info read column holds text.
            If pIn2String(objGrid.Item(COL_I_M_PARTITION_INFO_READ, intRowNo).Value, False, "", False).Length = 0 Then
                cmdCopy.Visible = False
            Else
                cmdCopy.Visible = True
            End If

            ' The interval type can be changed only while the create-ok read column is 0. For
            ' example, a value of 1 disables the combo box.
            If pIn2Number(objGrid.Item(COL_I_CREATE_OK_READ, intRowNo).Value) = 0 Then
                cmbIntervalType.Enabled = True
            Else
                cmbIntervalType.Enabled = False
            End If
            ' Each of these two lines assigns the result of a comparison. When the combo box is
            ' disabled, the interval number becomes read-only and the direct-DDL button is shown.
            txtIntervalNum.ReadOnly = cmbIntervalType.Enabled = False
            cmdDDLDirectOK.Visible = cmbIntervalType.Enabled = False
            mbolGridEventsIni = False

            ' The result is kept in pRetVal and is not checked here.
            pRetVal = NPGGetTABLE_PARTITION_Expression(lngOId)
            mbolGridEventsIni = True
            cmdUpdate.Visible = False
        Catch ex As Exception
            Call AddLog("SetGridCurrRowToTextBox.でエラーがありました. " & ex.Message, True, True)
        End Try

        mbolGridEventsIni = False
        Return

    End Sub

    ''' <summary>
    ''' Writes the edit controls back into row intRowNo. It then copies the new start value,
    ''' interval type and interval number into their _READ columns, so the two sets of columns
    ''' match.
    ''' </summary>
    Private Sub SetTextBoxToGridCurrRow(intRowNo As Integer, Optional ByVal bollblMessage As Boolean = False)

        lblMessageStatus.Visible = bollblMessage
        Try
            ' The start value is first stored through pIn2String. If txtStartValue is disabled, it
            ' is stored again as the trimmed raw text.
            objGrid.Item(COL_I_VALUE_START, intRowNo).Value = pIn2String(txtStartValue.Text, False, "", False)
            If txtStartValue.Enabled = True Then
            Else
                objGrid.Item(COL_I_VALUE_START, intRowNo).Value = txtStartValue.Text.Trim
            End If
            objGrid.Item(COL_I_INTERVAL_TYPE, intRowNo).Value = cmbIntervalType.Text.Trim

            ' The interval number is stored as a number, so non-numeric text goes through
            ' pIn2Number before it reaches the grid.
            objGrid.Item(COL_I_INTERVAL_NUM, intRowNo).Value = pIn2Number(txtIntervalNum.Text)

            objGrid.Item(COL_I_VALUE_START_READ, intRowNo).Value = pIn2String(objGrid.Item(COL_I_VALUE_START, intRowNo).Value, False, "", False)
            objGrid.Item(COL_I_INTERVAL_TYPE_READ, intRowNo).Value = pIn2String(objGrid.Item(COL_I_INTERVAL_TYPE, intRowNo).Value, False, "", False)
            objGrid.Item(COL_I_INTERVAL_NUM_READ, intRowNo).Value = pIn2Number(objGrid.Item(COL_I_INTERVAL_NUM, intRowNo).Value)
            cmdUpdate.Visible = False
        Catch ex As Exception
            Call AddLog("SetTextBoxToGridCurrRow.でエラーがありました. " & ex.Message, True, True)
        End Try

        Return

    End Sub
    ''' <summary>
    ''' mbolSetData is True while the items are replaced. Sorted is False so the items keep the
    ''' order they are added in, and index 0 is mMSG_TYPE_NON, which is then selected.
    ''' </summary>
    Private Sub SetCombBox()
        mbolSetData = True
        cmbIntervalType.Items.Clear()
        cmbIntervalType.Sorted = False

        cmbIntervalType.Items.Add(mMSG_TYPE_NON)

        cmbIntervalType.Items.Add(mMSG_TYPE_MONTH)
        cmbIntervalType.Items.Add(mMSG_TYPE_YEAR)
        cmbIntervalType.Items.Add(mMSG_TYPE_NUMBER)

        cmbIntervalType.SelectedIndex = 0
        mbolSetData = False
    End Sub

    ''' <summary>
    ''' Reads the selected list entry as five tab-separated fields and puts them into the connection
    ''' text boxes by the pINT_NUM_ positions. With no items, no selection, or any other field
    ''' count, the method returns without changing anything.
    ''' </summary>
    Private Sub SetDbListToTextBox()
        If lstDbList.Items.Count = 0 Then
            Return
        End If
        If lstDbList.SelectedIndex = -1 Then
            Return
        End If

        Dim strData() As String
        strData = lstDbList.Text.Split(vbTab)
        If strData.Length <> 5 Then
            Return
        End If

        txtNpgSQLHostName.Text = strData(pINT_NUM_HOSTNAME).Trim
        txtNpgSQLPort.Text = strData(pINT_NUM_PORT).Trim
        txtNpgSQLUserName.Text = strData(pINT_NUM_USERNAME).Trim
        txtNpgSQLPassword.Text = strData(pINT_NUM_PASSWORD).Trim
        txtNpgSQLDbName.Text = strData(pINT_NUM_DBNAME).Trim

    End Sub

    ''' <summary>
    ''' Writes strCmds in list order as a Shift-JIS DDL file. The file name carries a date stamp
    ''' from pFORMAT_DATE_YMD_NUM. The file is built in the temp folder and then moved to the
    ''' desktop.
    ''' </summary>
    Private Sub putCreateSQL(strCmds As System.Collections.Generic.List(Of String))

        Dim strTempFile As String = pGetPath2Temp()
        Dim strFileName As String = "createPartitionSQL_" & Now.ToString(pFORMAT_DATE_YMD_NUM) & ".txt"
        Dim strSQLFile As String = pAdd_PathFileNet(strTempFile, strFileName)
        Dim strSQLFileOK As String = pAdd_PathFileNet(pGetPath2DeskTop(), strFileName)

        Dim strMSG As String = ""
        Dim objFile As System.IO.StreamWriter = Nothing
        Dim bolFileOpen As Boolean = False

        Dim I As Integer = 0
        Dim bolProgErr As Boolean = False

        Dim intMsgAnswer As MsgBoxResult = MsgBoxResult.No

        ' Old copies in both places are deleted first. If pChk_File does not return failed
        ' afterwards, the desktop file is treated as in use. The method then reports this, with no
        ' dialog in auto-run mode, logs it to lstLogCreate, and stops before writing.
        pFileDelete(strSQLFile, "")
        pFileDelete(strSQLFileOK, "")
        pRetVal = pChk_File(strSQLFileOK)
        If pRetVal = eRetCode.failed Then
        Else
            strMSG = "出力先ファイルが使用中のようです."
            strMSG &= " " & strFileName
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            pPutLogListBox(strMSG.Replace(vbCrLf, ""), True, lstLogCreate)
            Return
        End If

        Try
            objFile = New System.IO.StreamWriter(strSQLFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            bolFileOpen = True
            objFile.WriteLine("-- ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
            objFile.WriteLine("-- Create Partition DDL")
            objFile.WriteLine("-- DATE        : " & Now.ToString(pFORMAT_DATE_YMDTIME))
            objFile.WriteLine("-- Application : " & pGetAppExeName())
            objFile.WriteLine("-- Vearkon     : " & pGetAppVersion(True))
            objFile.WriteLine("-- ++++#++++#++++#++++#++++#++++#++++#++++#++++#")
            objFile.WriteLine("")
            objFile.WriteLine("-- コメントアウトされているものは、既存データベースに存在しています.")
            objFile.WriteLine("")
            For I = 0 To strCmds.Count - 1
                objFile.WriteLine(strCmds(I))
            Next
            objFile.WriteLine("")
            objFile.WriteLine("-- End Of File")

        Catch ex As Exception
            strMSG = "putCreateSQL.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            If mbolAutoRun = False Then
                MessageBox.Show(Me, strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            AddLog(strMSG.Replace(vbCrLf, ""), True, True)
            bolProgErr = True
        Finally
            If bolFileOpen = True Then
                objFile.Close()
            End If
            pFileMove(strSQLFile, strSQLFileOK)
        End Try

        ' The offer to open the file appears only in interactive runs that had no error.
        If bolProgErr = True Or mbolAutoRun = True Then
            Return
        End If

        strMSG = "DDLを作成しました."
        strMSG += vbCrLf & "ファイルを開きますか?"
        intMsgAnswer = MessageBox.Show(Me, strMSG, "確認",
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If intMsgAnswer = MsgBoxResult.No Then
            Return
        End If

        pOpenExplorer(strSQLFileOK)

    End Sub

    ''' <summary>
    ''' Writes the table list (objGrid's visible columns) and every table's partitions to an .xlsx
    ''' file on the desktop, then opens it. The partitions are read by moving objGrid's current row
    ''' through every table, so that RowEnter fills objGridM; mbolPutExcel is True only during that
    ''' walk.
    ''' </summary>
    Private Function PutExcel() As eRetCode
        PutExcel = eRetCode.failed

        Dim strFileName As String = "partitionList_" & Now.ToString("yyyyMMdd_HHmmss") & ".xlsx"
        Dim strExcelFile As String = pAdd_PathFileNet(pGetPath2DeskTop(), strFileName)
        ' The current row is saved so the Finally block can restore it after the walk has moved
        ' the selection through every table.
        Dim intRowCurr As Integer = Me.objGrid.CurrentCell.RowIndex
        Dim intRowTable As Integer = 1
        Dim intRowPart As Integer = 1
        Dim intRowFrom As Integer = 0
        Dim strMSG As String = ""

        Try
            Using objBook As New ClosedXML.Excel.XLWorkbook
                PutExcelGrid(objBook.Worksheets.Add("TABLE"), objGrid, intRowTable, 1)

                Dim objSheetPart As ClosedXML.Excel.IXLWorksheet = objBook.Worksheets.Add("PARTITION")
                objSheetPart.Cell(1, 1).Value = "PARENT_TABLE"
                mbolPutExcel = True
                For intRow As Integer = 0 To Me.objGrid.RowCount - 1
                    Me.objGrid.CurrentCell = Me.objGrid.Item(COL_I_TABLE_NAME, intRow)
                    ' The first PutExcelGrid call puts its header in row 1 and starts its data in
                    ' row 2, hence the floor of 2. For example, if the first table writes three
                    ' partitions, intRowPart goes from 1 to 5, so rows 2 to 4 get the parent name
                    ' and the next table starts at row 5.
                    intRowFrom = Math.Max(intRowPart, 2)
                    PutExcelGrid(objSheetPart, objGridM, intRowPart, 2)
                    ' Column 1 of each row just written gets this table's name, linking each
                    ' partition row to its parent table.
                    For intRowOut As Integer = intRowFrom To intRowPart - 1
                        objSheetPart.Cell(intRowOut, 1).Value = pIn2String(Me.objGrid.Item(COL_I_TABLE_NAME, intRow).Value)
                    Next
                Next

                objBook.SaveAs(strExcelFile)
            End Using
            PutExcel = eRetCode.ok

        Catch ex As Exception
            strMSG = "PutExcel.でエラーがありました."
            strMSG &= vbCrLf & " " & ex.Message
            If mbolAutoRun = True Then
            Else
                MessageBox.Show(Me, strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Call AddLog(strMSG.Replace(vbCrLf, ""), True, True)
        Finally
            ' These steps also run on failure, so the flag never stays True and the user's row is
            ' restored.
            mbolPutExcel = False
            Me.objGrid.CurrentCell = Me.objGrid.Item(COL_I_TABLE_NAME, intRowCurr)
        End Try

        ' The file is opened only if the workbook was saved.
        If PutExcel = eRetCode.ok Then
            pOpenExplorer(strExcelFile)
        End If

    End Function

    ''' <summary>
    ''' Writes the visible columns of a grid from column intColFrom on, with the header in row 1
    ''' when intRowOut is still 1. intRowOut comes back as the next free row.
    ''' </summary>
    Private Sub PutExcelGrid(objSheet As ClosedXML.Excel.IXLWorksheet, objGridOut As DataGridView,
                             ByRef intRowOut As Integer, intColFrom As Integer)
        Dim intCol As Integer = intColFrom

        ' The header is written only while intRowOut is 1. Hidden columns are skipped both here
        ' and in the data rows, so the sheet columns stay contiguous. For example, with intColFrom
        ' 2 and three visible columns, the sheet uses columns 2 to 4.
        If intRowOut = 1 Then
            For Each column As DataGridViewColumn In objGridOut.Columns
                If column.Visible Then
                    objSheet.Cell(1, intCol).Value = column.HeaderText.Replace(vbNewLine, " ")
                    intCol += 1
                End If
            Next
            intRowOut = 2
        End If

        For Each row As DataGridViewRow In objGridOut.Rows
            intCol = intColFrom
            For Each column As DataGridViewColumn In objGridOut.Columns
                If column.Visible Then
                    ' Each cell is written as text through pIn2String, so the sheet holds strings
                    ' rather than typed values.
                    objSheet.Cell(intRowOut, intCol).Value = pIn2String(row.Cells(column.Index).Value)
                    intCol += 1
                End If
            Next
            intRowOut += 1
        Next
    End Sub

End Class
