Imports Business.Ledger.MOffice.TO
Imports Business.Util

Namespace Business.Ledger.MOffice
''' <summary>
''' 事業所台帳。Data/Office.csv と Data/OfficeService.csv を初回に読み込む。
''' ログイン事業所は Office.csv の Login が1の事業所(この環境が請求する事業所)。
''' </summary>
Public Class OfficeLedger

    Private Shared instance As OfficeLedger

    ''' <summary>
    ''' Keyed by office number, so a later Office.csv row with the same number replaces the earlier
    ''' office.
    ''' </summary>
    Private ReadOnly offices As New Dictionary(Of String, Office)

    ''' <summary>
    ''' Holds the last row whose Login column is 1; if no row has it, this stays Nothing and
    ''' GetLoginOffice returns Nothing.
    ''' </summary>
    Private loginOffice As Office

    Private Sub New()
        For Each row As Dictionary(Of String, String) In CSVUtil.ReadDataFile("Office.csv")
            Dim office As New Office
            office.SetOfficeNo(row("OfficeNo"))
            office.SetOfficeName(row("OfficeName"))
            office.SetBusinessOfficeType(row("BusinessOfficeType"))
            offices(office.GetOfficeNo()) = office
            If row("Login") = "1" Then loginOffice = office
        Next
        ' Office.csv must be read first, because each service is attached to an office already in
        ' the dictionary; an unknown OfficeNo makes the indexer throw KeyNotFoundException.
        For Each row As Dictionary(Of String, String) In CSVUtil.ReadDataFile("OfficeService.csv")
            Dim service As New OfficeService
            service.SetServiceKindCode(row("ServiceKindCode"))
            service.SetAreaType(row("AreaType"))
            ' CShort throws on text that isn't a number or is outside the Short range.
            service.SetDiscountRate(CShort(row("DiscountRate")))
            ' Only the exact text 1 turns the reduction on; any other value, including an empty
            ' one, turns it off.
            service.SetSocialWelfareReduction(row("SocialWelfareReduction") = "1")
            service.SetStartYm(row("StartYm"))
            service.SetEndYm(row("EndYm"))
            ' The kind is looked up for the start month only, so it reflects the master as of
            ' StartYm.
            service.SetServiceKind(Master.ServiceKindMaster.GetInstance().GetServiceKind(row("ServiceKindCode"), row("StartYm")))
            offices(row("OfficeNo")).AddOfficeService(service)
        Next
    End Sub

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As OfficeLedger
        ' The first call runs both CSV reads, and these in turn call
        ' ServiceKindMaster.GetInstance.
        If instance Is Nothing Then instance = New OfficeLedger()
        Return instance
    End Function

    ''' <summary>
    ''' ログイン事業所を返す。
    ''' </summary>
    Public Function GetLoginOffice() As Office
        Return loginOffice
    End Function

    ''' <summary>
    ''' 事業所番号の事業所を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetOffice(ByVal officeNo As String) As Office
        Dim office As Office = Nothing
        offices.TryGetValue(officeNo, office)
        Return office
    End Function

    ''' <summary>
    ''' 事業所の年月に有効なサービス種類の事業所サービスを返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetOfficeService(ByVal officeNo As String, ByVal serviceKindCode As String, ByVal yyyymm As String) As OfficeService
        ' GetOffice returns Nothing for an unknown number, and this call then throws
        ' NullReferenceException instead of returning Nothing.
        Return GetOffice(officeNo).GetOfficeService(serviceKindCode, yyyymm)
    End Function

End Class
End Namespace
