Imports Business.Master.TO
Imports Business.Util

Namespace Business.Master
''' <summary>
''' サービス種類マスタ。Data/ServiceKind.csv を初回に読み込む。
''' </summary>
Public Class ServiceKindMaster

    ''' <summary>
    ''' Created by the first GetInstance call and reused after that, so the CSV rows are read only
    ''' once.
    ''' </summary>
    Private Shared instance As ServiceKindMaster

    Private ReadOnly rows As IList(Of Dictionary(Of String, String)) = CSVUtil.ReadDataFile("ServiceKind.csv")

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As ServiceKindMaster
        If instance Is Nothing Then instance = New ServiceKindMaster()
        Return instance
    End Function

    ''' <summary>
    ''' 対象年月に有効なサービス種類を返す。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <param name="yyyymm">対象年月</param>
    Public Function GetServiceKind(ByVal serviceKindCode As String, ByVal yyyymm As String) As ServiceKind
        ' Passing Nothing as the style turns off the style filter, so any row for the code and
        ' month can match, whatever its StyleNo.
        Return GetServiceKind(serviceKindCode, yyyymm, Nothing)
    End Function

    ''' <summary>
    ''' 対象年月と様式に有効なサービス種類を返す。様式番号が空の行はどの様式にも有効。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <param name="yyyymm">対象年月</param>
    ''' <param name="styleNo">様式番号(Nothingは様式を問わない)</param>
    Public Function GetServiceKind(ByVal serviceKindCode As String, ByVal yyyymm As String, ByVal styleNo As String) As ServiceKind
        ' A row qualifies if its StyleNo is blank or equals styleNo; for styleNo "2", rows with
        ' StyleNo blank and "2" both pass, and the one earlier in the file is used.
        Dim row As Dictionary(Of String, String) = CSVUtil.FindRow(rows, yyyymm, _
            Function(r) r("ServiceKindCode") = serviceKindCode AndAlso (styleNo Is Nothing OrElse r("StyleNo") = "" OrElse r("StyleNo") = styleNo))
        ' Callers get Nothing, not an empty ServiceKind, when no row covers the month.
        If row Is Nothing Then Return Nothing
        Dim kind As New ServiceKind
        ' The code comes from the argument rather than the row; the match above makes them equal.
        kind.SetServiceKindCode(serviceKindCode)
        kind.SetSummaryPattern(row("SummaryPattern"))
        kind.SetDaysPattern(row("DaysPattern"))
        ' Only the exact text "1" counts as true; "0", a blank cell or any other text gives False.
        kind.SetLendWelfareEquipment(row("LendWelfareEquipment") = "1")
        ' This uses the same "1" rule as the line above, applied to the MunicipalityBenefit
        ' column.
        kind.SetMunicipalityBenefit(row("MunicipalityBenefit") = "1")
        Return kind
    End Function

End Class
End Namespace
