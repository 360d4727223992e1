''' <summary>
''' サービス種類コードの分類
''' </summary>
Public Class ServiceKindInfo

    ''' <summary>
    ''' 総合事業の定額(月額包括)のサービス種類かを返す。UpdateSOTotal が別扱いする A4, A8, AA, AC, AE。
    ''' </summary>
    Public Shared Function IsSogoTeigaku(ByVal serviceKindCode As String) As Boolean
        Return New String() {"A4", "A8", "AA", "AC", "AE"}.Contains(serviceKindCode)
    End Function

    ''' <summary>
    ''' 総合事業のうち限度額管理の対象外のサービス種類かを返す。
    ''' </summary>
    Public Shared Function IsSogoManagementOff(ByVal serviceKindCode As String) As Boolean
        ' The 総合事業 kinds outside the benefit-limit management: the other living-support
        ' services (A9 to AE) and care management (AF). The home-visit and day-service kinds
        ' A1 to A8 stay under it.
        Return New String() {"A9", "AA", "AB", "AC", "AD", "AE", "AF"}.Contains(serviceKindCode)
    End Function

End Class
