Option Explicit On

''' <summary>
''' ファイル・フォルダの操作
''' </summary>
Module basFile

    ''' <summary>
    ''' プログラムのフォルダ
    ''' </summary>
    Public Function pGetAppPath() As String
        ' Uses the running assembly's location, so the Setting and Log folders are found beside
        ' the program whatever the working directory is.
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' プログラムのファイル名 (velraTra.exe)
    ''' </summary>
    Public Function pGetAppExeName() As String
        Return IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' プログラムのファイル名から拡張子を除いたもの (velraTra)
    ''' </summary>
    Public Function pGetApp2RouteExecuteName() As String
        ' Prefix for the form settings, DB list and exit log files, so renaming the program starts
        ' with new settings files.
        Return IO.Path.GetFileNameWithoutExtension(pGetAppExeName())
    End Function

    ''' <summary>
    ''' フォルダとファイル名をつなぐ
    ''' </summary>
    Public Function pAdd_PathFile(ByVal strPath As String, ByVal strFile As String) As String
        ' All path joining in these modules goes through this one call.
        Return pAdd_PathFileNet(strPath, strFile)
    End Function

    Public Function pGetPath2Temp() As String
        Return IO.Path.GetTempPath()
    End Function

    Public Function pGetPath2DeskTop() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    End Function

    ''' <summary>
    ''' ファイルがあれば削除する
    ''' </summary>
    ''' <param name="strErrMsg">削除できなかった時に表示するメッセージ(空なら表示しない)</param>
    Public Sub pFileDelete(ByVal strFile As String, ByVal strErrMsg As String)
        Try
            If IO.File.Exists(strFile) Then IO.File.Delete(strFile)
        Catch ex As Exception
            ' With an empty strErrMsg, a failed delete is silent and the method returns normally.
            If strErrMsg.Length > 0 Then MessageBox.Show(strErrMsg & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ファイルがあれば ok
    ''' </summary>
    Public Function pChk_File(ByVal strFile As String) As eRetCode
        Return If(IO.File.Exists(strFile), eRetCode.ok, eRetCode.failed)
    End Function

    Public Function pFileMove(ByVal strFrom As String, ByVal strTo As String) As eRetCode
        Try
            ' File.Move throws if strTo already exists or strFrom is missing. Here either case
            ' becomes failed rather than an exception.
            IO.File.Move(strFrom, strTo)
            Return eRetCode.ok
        Catch ex As Exception
            Return eRetCode.failed
        End Try
    End Function

    ''' <summary>
    ''' ログフォルダの「名前_日時.log」に行を書き出し、そのパスを返す
    ''' </summary>
    ''' <param name="bolAppend">同名のファイルがあれば追記する</param>
    Public Function pLogPutToFile(ByVal lstLines As IEnumerable(Of String), ByVal strName As String,
                                  Optional ByVal bolAppend As Boolean = False) As String
        ' The name carries the time to the second, for example PARTITION_SQL_20240301_093005.log.
        ' Two calls with the same strName in the same second hit one file, and bolAppend decides
        ' whether the second call adds to it or replaces it.
        Dim strFile As String = pAdd_PathFile(basComm.pGetFolderAppPathLog(),
                                              strName & "_" & Now.ToString("yyyyMMdd_HHmmss") & ".log")
        ' A new file starts with the UTF-8 byte order mark. Using closes the file even if reading
        ' lstLines throws.
        Using objFile As New IO.StreamWriter(strFile, bolAppend, System.Text.Encoding.UTF8)
            For Each strLine As String In lstLines
                objFile.WriteLine(strLine)
            Next
        End Using
        Return strFile
    End Function

    ''' <summary>
    ''' デバックモードで SQL などをログフォルダに書き出す
    ''' </summary>
    Public Sub pPutStringToFile(ByVal strText As String, ByVal strName As String,
                                Optional ByVal bolAppend As Boolean = False)
        ' A one-item array, so the text is written with a single WriteLine and its own line breaks
        ' are kept.
        pLogPutToFile({strText}, strName, bolAppend)
    End Sub

    ''' <summary>
    ''' Windows のエクスプローラーで開く
    ''' </summary>
    Public Sub pOpenExplorer(ByVal strPath As String)
        ' Quoting keeps a path that contains spaces as one argument.
        Dim objStart As New ProcessStartInfo("explorer.exe", """" & strPath & """")
        objStart.UseShellExecute = False
        Try
            Process.Start(objStart)
        Catch ex As Exception
            ' A start failure is shown to the user and not raised, so the caller continues.
            MessageBox.Show(strPath & vbCrLf & ex.Message, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Module
