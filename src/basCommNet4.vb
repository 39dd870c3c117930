' Thin wrappers over .NET helpers that URL-decode a string, returning the input unchanged if
' decoding throws, and join a folder and a file name.
Option Explicit On
Option Strict On

Module basCommNet4

    ''' <summary>
    ''' URLデコード
    ''' </summary>
    ''' <param name="strIn">URLエンコードされた文字列</param>
    ''' <returns>文字列</returns>
    Public Function pURLDecode(strIn As String) As String
        Dim strRet As String = strIn
        Try
            strRet = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' フォルダとファイル名を、このプラットフォームの区切り文字でつなぐ
    ''' </summary>
    Public Function pAdd_PathFileNet(strPath As String, strFile As String) As String
        ' If strFile is an absolute path, Path.Combine returns it alone and drops strPath.
        Return System.IO.Path.Combine(strPath, strFile)
    End Function

End Module
