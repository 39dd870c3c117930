Option Explicit On
Option Strict On

Module basCommNet4

    ''' <summary>
    ''' URLデコード
    ''' </summary>
    ''' <param name="strIn">URLエンコードされた文字列</param>
    ''' <returns>文字列</returns>
    Public Function pURLDecode(strIn As String) As String
        ' Starts as the input, so a decoding exception returns the text unchanged.
        Dim strRet As String = strIn
        Try
            strRet = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try
        Return strRet
    End Function

End Module
