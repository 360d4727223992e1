Namespace Business.Util
''' <summary>
''' 日付ユーティリティ
''' </summary>
Public Class DateUtil

    ''' <summary>
    ''' 年月(YYYYMM)の月末日を返す。
    ''' </summary>
    Public Shared Function GetDayOfEndOfMonth(ByVal yyyymm As String) As Short
        ' Expects at least six characters, year then month; for example, 202402 gives 29, and
        ' other input throws from Substring, CInt or DaysInMonth.
        Return CShort(Date.DaysInMonth(CInt(yyyymm.Substring(0, 4)), CInt(yyyymm.Substring(4, 2))))
    End Function

End Class
End Namespace
