Option Explicit On

''' <summary>
''' 共通の型・定数・変換関数
''' </summary>
Module basComm

    ''' <summary>
    ''' 処理結果
    ''' </summary>
    Public Enum eRetCode
        ok = 0
        failed = 1
    End Enum

    ''' <summary>
    ''' 設定の取得(eGet)・保存(eSave)
    ''' </summary>
    Public Enum eGetSave
        eGet = 0
        eSave = 1
    End Enum

    ''' <summary>
    ''' 直前の処理結果
    ''' </summary>
    Public pRetVal As eRetCode = eRetCode.ok

    ''' <summary>
    ''' データベース接続情報
    ''' </summary>
    Public Structure pinfDbSetting
        Public strHostName As String
        Public strDBname As String
        Public strUserName As String
        Public strPassword As String
        ''' <summary>
        ''' The port is a Long here, but pNPGDbConnection narrows it with CInt for the connection
        ''' builder and writes it back as text into the DB list entry.
        ''' </summary>
        Public lngPort As Long
    End Structure

    ''' <summary>
    ''' グリッドの登録済み(ON)・未登録(OFF)の表示。OFF は空文字で、何か入っていれば登録済みと見なされる。
    ''' </summary>
    Public Const pMSG_MARK_ON As String = "○"
    Public Const pMSG_MARK_OFF As String = ""

    ''' <summary>
    ''' 新規登録時の delflg (有効)
    ''' </summary>
    Public Const pINT_INVALID_ON As Integer = 0

    ''' <summary>
    ''' In a .NET custom format the slashes are the current culture's date separator, so this text
    ''' follows the culture's separator. The partition code writes it straight into SQL literals.
    ''' </summary>
    Public Const pFORMAT_DATE_YMDTIME As String = "yyyy/MM/dd HH:mm:ss"
    Public Const pFORMAT_DATE_YMD As String = "yyyy/MM/dd"
    ''' <summary>
    ''' Eight digits with no separators, the exact pattern pInDateNum2Date parses. For example,
    ''' 20240301 reads as 2024/03/01, while 2024301 fails.
    ''' </summary>
    Public Const pFORMAT_DATE_YMD_NUM As String = "yyyyMMdd"
    ''' <summary>
    ''' Pads to at least five digits, so 42 becomes 00042. Longer numbers are not cut.
    ''' </summary>
    Public Const pFORMAT_NUM5 As String = "00000"

    ''' <summary>
    ''' 数値に変換する。空・DBNull・Nothing・数値でないものは 0。
    ''' </summary>
    Public Function pIn2Number(ByVal objValue As Object) As Double
        ' OrElse stops at the first true test, so IsDBNull and IsNumeric never see Nothing.
        ' IsNumeric also accepts numeric text, so "12.5" gives 12.5.
        If objValue Is Nothing OrElse IsDBNull(objValue) OrElse Not IsNumeric(objValue) Then Return 0
        Return CDbl(objValue)
    End Function

    ''' <summary>
    ''' 文字列に変換する。DBNull・Nothing は strNull。
    ''' </summary>
    ''' <param name="bolTrim">前後の空白を除く</param>
    ''' <param name="strNull">DBNull・Nothing の時の値</param>
    ''' <param name="bolUpper">大文字にする</param>
    Public Function pIn2String(ByVal objValue As Object,
                               Optional ByVal bolTrim As Boolean = False,
                               Optional ByVal strNull As String = "",
                               Optional ByVal bolUpper As Boolean = False) As String
        ' strNull is kept only when objValue is Nothing or DBNull. The trim and upper-case steps
        ' below still apply to it, so a strNull of " ab " with both flags set gives "AB".
        Dim strRet As String = strNull
        If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) Then strRet = objValue.ToString
        If bolTrim Then strRet = strRet.Trim
        If bolUpper Then strRet = strRet.ToUpper
        Return strRet
    End Function

    ''' <summary>
    ''' 日付として読めるか。yyyyMMdd の数字は日付としない(pInDateNum2Date で変換する)。
    ''' </summary>
    ''' <param name="bolTrim">前後の空白を除いて調べる</param>
    Public Function pIsDate(ByVal strValue As String, Optional ByVal bolTrim As Boolean = False) As Boolean
        ' Passing through pIn2String turns a Nothing argument into text before Trim is called.
        ' Without bolTrim, the value goes to IsDate unchanged.
        If bolTrim Then strValue = pIn2String(strValue).Trim
        Return IsDate(strValue)
    End Function

    ''' <summary>
    ''' yyyyMMdd の数字を日付にする。
    ''' </summary>
    Public Function pInDateNum2Date(ByVal strValue As String, ByRef datValue As Date) As eRetCode
        ' After trimming, only exactly eight digits in year, month, day order pass, and the
        ' calendar is checked, so 20240230 fails. On failure the ByRef datValue becomes
        ' Date.MinValue, so callers must check the returned code.
        If Date.TryParseExact(pIn2String(strValue).Trim, pFORMAT_DATE_YMD_NUM,
                              Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None, datValue) Then
            Return eRetCode.ok
        End If
        Return eRetCode.failed
    End Function

    ''' <summary>
    ''' IPアドレスとして正しいか。
    ''' </summary>
    Public Function pIsIpAddress(ByVal strHost As String) As eRetCode
        Dim ipAddress As System.Net.IPAddress = Nothing
        ' Also requires the parsed address to print back as the same text, ignoring case. This
        ' rejects input that TryParse reads loosely, such as "1", which parses as 0.0.0.1.
        If System.Net.IPAddress.TryParse(strHost, ipAddress) AndAlso
           String.Compare(ipAddress.ToString, strHost, True) = 0 Then
            Return eRetCode.ok
        End If
        Return eRetCode.failed
    End Function

    ''' <summary>
    ''' 指定した文字コードのバイト列を Base64 にする。
    ''' </summary>
    Public Function pBase64Encord(ByVal strValue As String, ByVal strEncoding As String) As String
        ' The same encoding name must be given to pBase64Decord. GetEncoding throws for an unknown
        ' name, and the exception reaches the caller.
        Return Convert.ToBase64String(System.Text.Encoding.GetEncoding(strEncoding).GetBytes(strValue))
    End Function

    ''' <summary>
    ''' pBase64Encord の逆。
    ''' </summary>
    Public Function pBase64Decord(ByVal strValue As String, ByVal strEncoding As String) As String
        ' FromBase64String throws on text that is not valid Base64. Decoding with a different
        ' encoding from the one used to encode gives different text.
        Return System.Text.Encoding.GetEncoding(strEncoding).GetString(Convert.FromBase64String(strValue))
    End Function

    Public Function pGetUserName() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' プログラムのバージョン
    ''' </summary>
    ''' <param name="bolRevision">リビジョンまで付ける</param>
    Public Function pGetAppVersion(Optional ByVal bolRevision As Boolean = False) As String
        Dim objVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' ToString(3) gives major.minor.build, such as 1.2.3, and ToString(4) adds the revision,
        ' as in 1.2.3.4.
        Return objVersion.ToString(If(bolRevision, 4, 3))
    End Function

    ''' <summary>
    ''' デバッガで実行中ならデバックモード
    ''' </summary>
    Public Function pGetDebugMode() As Boolean
        ' Checked on every call, so attaching a debugger after start-up changes the answer.
        Return Debugger.IsAttached
    End Function

    Public Sub pDoevents()
        ' Processes pending window messages so the form repaints during long loops. Any event
        ' handler, including clicks, can run inside this call.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' 設定ファイルのフォルダ(プログラムのフォルダの Setting)。無ければ作る。
    ''' </summary>
    Public Function pGetPathAppPathSetting() As String
        ' CreateDirectory does nothing if the folder exists and returns its info either way. Each
        ' call therefore both ensures the folder and yields its full path.
        Return IO.Directory.CreateDirectory(basFile.pAdd_PathFile(basFile.pGetAppPath(), "Setting")).FullName
    End Function

    ''' <summary>
    ''' ログのフォルダ(プログラムのフォルダの Log)。無ければ作る。
    ''' </summary>
    Public Function pGetFolderAppPathLog() As String
        ' pLogPutToFile calls this for every log, so the Log folder is made on the first write.
        Return IO.Directory.CreateDirectory(basFile.pAdd_PathFile(basFile.pGetAppPath(), "Log")).FullName
    End Function

End Module
