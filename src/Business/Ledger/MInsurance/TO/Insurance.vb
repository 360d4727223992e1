Namespace Business.Ledger.MInsurance.TO
''' <summary>
''' 保険者情報クラス
''' </summary>
Public Class Insurance
    Inherits MUser.TO.PeriodRecord

    'サービス種類ごとの保険者サービス情報
    Private ReadOnly insuranceServices As New Dictionary(Of String, InsuranceService)

    ''' <summary>
    ''' サービス種類の保険者サービス情報を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetInsuranceService(ByVal serviceKindCode As String) As InsuranceService
        Dim insuranceService As InsuranceService = Nothing
        ' TryGetValue leaves the variable Nothing when the kind is missing, so this returns
        ' Nothing instead of throwing.
        insuranceServices.TryGetValue(serviceKindCode, insuranceService)
        Return insuranceService
    End Function

    ''' <summary>
    ''' 保険者サービス情報を追加する。
    ''' </summary>
    Public Sub AddInsuranceService(ByVal insuranceService As InsuranceService)
        ' The dictionary is keyed by kind code, so a second service of the same kind replaces the
        ' first rather than being added.
        insuranceServices(insuranceService.GetServiceKindCode()) = insuranceService
    End Sub

End Class
End Namespace
