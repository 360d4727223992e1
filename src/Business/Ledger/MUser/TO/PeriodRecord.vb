Namespace Business.Ledger.MUser.TO
''' <summary>
''' 開始年月日と終了年月日(YYYYMMDD、終了の空は期限なし)をもつ台帳情報の基底クラス
''' </summary>
Public MustInherit Class PeriodRecord

    '開始年月日
    Private startDate As String = ""

    '終了年月日
    Private endDate As String = ""

    ''' <summary>
    ''' 開始年月日を返す。
    ''' </summary>
    Public Function GetStartDate() As String
        Return startDate
    End Function

    ''' <summary>
    ''' 開始年月日を設定する。
    ''' </summary>
    Public Sub SetStartDate(ByVal startDate As String)
        Me.startDate = startDate
    End Sub

    ''' <summary>
    ''' 終了年月日を返す。
    ''' </summary>
    Public Function GetEndDate() As String
        Return endDate
    End Function

    ''' <summary>
    ''' 終了年月日を設定する。
    ''' </summary>
    Public Sub SetEndDate(ByVal endDate As String)
        Me.endDate = endDate
    End Sub

    ''' <summary>
    ''' 期間が fromYmd から toYmd までの日と重なるかを返す。
    ''' </summary>
    Friend Function IsInForce(ByVal fromYmd As String, ByVal toYmd As String) As Boolean
        Return String.CompareOrdinal(startDate, toYmd) <= 0 AndAlso (endDate = "" OrElse String.CompareOrdinal(endDate, fromYmd) >= 0)
    End Function

End Class
End Namespace
