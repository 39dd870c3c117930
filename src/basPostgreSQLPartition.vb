Option Explicit On

''' <summary>
''' パーティションテーブルの管理用
''' </summary>
Module basPostgreSQLPartition

    ''' <summary>
    ''' 接続中の PostgreSQL
    ''' </summary>
    Public pNpgConn As Npgsql.NpgsqlConnection

    ''' <summary>
    ''' パーティション元テーブルの情報。値型なので、リストから取り出したものを直しても元は変わらない。
    ''' </summary>
    Public Structure pinfTableNPG
        ''' <summary>
        ''' Grid row the table came from. NPGWriteM_PARTITION_INFO puts the registered mark back
        ''' into this row.
        ''' </summary>
        Public intRowNo As Integer
        Public lngOID As Long
        Public strTableName As String
        Public strDBField_Name As String
        Public strDBField_type As String
        Public strINPValueStart As String
        Public strINPIntervalType As String
        Public dblINPIntervalNum As Double
        Public strINPValueStartRead As String
        Public strINPIntervalTypeRead As String
        Public dblINPIntervalNumRead As Double
        Public bolChageData As Boolean
        Public bolDbDataRead As Boolean
        Public intCreateOk As Integer
        Public strCreateYMD As String
        Public intCreateCount As Integer
        ''' <summary>
        ''' Key definition lower-cased with spaces removed, such as range(ymd). The field name is
        ''' this text with "range" and the parentheses taken out.
        ''' </summary>
        Public strDBValuePartitioKey As String
        Public strDBExpression As String
        ''' <summary>
        ''' True when the catalog gave a non-empty bound expression, that is, when the parent
        ''' already has at least one child.
        ''' </summary>
        Public bolSubTable As Boolean
        ''' <summary>
        ''' Lower bound of the first child in text order; strDbValueEnd holds the upper bound of the
        ''' last. Both are empty when there are no children.
        ''' </summary>
        Public strDbValueStart As String
        Public strDbValueEnd As String
    End Structure

    ''' <summary>
    ''' "FOR VALUES FROM ('2024-01-01') TO ('2024-02-01')" から開始と終了の値を引用符なしで取り出す。
    ''' FROM ... TO ... が無ければ(DEFAULT など) failed で、どちらも空になる。
    ''' </summary>
    Public Function pGetPartitionExpressionDate(ByVal strExpression As String,
                                                ByRef strFrom As String, ByRef strTo As String) As eRetCode
        ' The first group is lazy and stops at the first closing parenthesis after FROM, while the
        ' second is greedy and runs to the last one. For "for values from ('20240101') to
        ' ('20240201')" the groups hold '20240101' and '20240201'.
        Dim objMatch As Text.RegularExpressions.Match =
            Text.RegularExpressions.Regex.Match(pIn2String(strExpression), "FROM\s*\((.*?)\)\s*TO\s*\((.*)\)",
                                                Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Both outputs are cleared before the match test, so a failed parse never leaves values
        ' from an earlier call.
        strFrom = ""
        strTo = ""
        If Not objMatch.Success Then Return eRetCode.failed

        ' Spaces are removed first and then the single quotes, so " '2024-01-01' " becomes
        ' 2024-01-01.
        strFrom = objMatch.Groups(1).Value.Trim.Trim("'"c)
        strTo = objMatch.Groups(2).Value.Trim.Trim("'"c)
        Return eRetCode.ok
    End Function

    ''' <summary>
    ''' "2024-01-01 00:00:00+09" のような timestamp の値を日付部分だけにする。
    ''' </summary>
    Public Function pConvTimeStampWithZoneToDate(ByVal strValue As String) As String
        ' Splitting on the first space keeps the date part, so "2024-01-01 00:00:00+09" gives
        ' 2024-01-01. Text with no space comes back whole.
        Return pIn2String(strValue).Trim.Split(" "c)(0)
    End Function

End Module
