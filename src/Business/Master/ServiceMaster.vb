Imports Business.Master.TO
Imports Business.Util

Namespace Business.Master
''' <summary>
''' サービスマスタ。保険者が総合事業のサービス種類に定める単価を Data/AreaPrice.csv から初回に読み込む。
''' </summary>
Public Class ServiceMaster

    Private Shared instance As ServiceMaster

    ''' <summary>
    ''' Loaded when the singleton is constructed; every lookup scans this list in file order.
    ''' </summary>
    Private ReadOnly rows As IList(Of Dictionary(Of String, String)) = CSVUtil.ReadDataFile("AreaPrice.csv")

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As ServiceMaster
        If instance Is Nothing Then instance = New ServiceMaster()
        Return instance
    End Function

    ''' <summary>
    ''' 保険者番号・住所地特例の保険者・サービス種類・年月の単価を返す。ない場合は単価0を返す。
    ''' </summary>
    Public Function GetAreaPriceMaster(ByVal insuranceNo As String, ByVal insurerCode As String, ByVal serviceKindCode As String, ByVal yyyymm As String) As AreaPriceMaster
        ' Nothing is passed for areaType, so AreaType is not checked and the first row matching
        ' the other keys is used.
        Dim areaPrice As AreaPriceMaster = FindAreaPrice(insuranceNo, insurerCode, serviceKindCode, yyyymm, Nothing)
        ' A missing match becomes a fresh AreaPriceMaster with unit price 0 and an empty payroll
        ' code, so this method never returns Nothing.
        Return If(areaPrice, New AreaPriceMaster)
    End Function

    ''' <summary>
    ''' 介護予防ケアマネジメント(AF)の単価を地域区分ごとに返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetAFAreaPriceMaster(ByVal insuranceNo As String, ByVal insurerCode As String, ByVal serviceKindCode As String, ByVal yyyymm As String, ByVal areaType As String) As AreaPriceMaster
        ' Unlike GetAreaPriceMaster, this also filters on AreaType and returns Nothing when no row
        ' matches; passing Nothing for areaType drops the AreaType filter.
        Return FindAreaPrice(insuranceNo, insurerCode, serviceKindCode, yyyymm, areaType)
    End Function

    ''' <summary>
    ''' Shared by both public lookups; the insurance number, insurer code and service kind must all
    ''' match exactly, and CSVUtil.FindRow adds the inclusive month range.
    ''' </summary>
    Private Function FindAreaPrice(ByVal insuranceNo As String, ByVal insurerCode As String, ByVal serviceKindCode As String, ByVal yyyymm As String, ByVal areaType As String) As AreaPriceMaster
        Dim row As Dictionary(Of String, String) = CSVUtil.FindRow(rows, yyyymm, _
            Function(r) r("InsuranceNo") = insuranceNo AndAlso r("InsurerCode") = insurerCode AndAlso _
                r("ServiceKindCode") = serviceKindCode AndAlso (areaType Is Nothing OrElse r("AreaType") = areaType))
        If row Is Nothing Then Return Nothing
        Dim areaPrice As New AreaPriceMaster
        ' The unit is hundredths of a yen, as AreaPriceMaster states, so a cell of 1090 means
        ' 10.90 yen; an empty or non-numeric cell makes CInt throw.
        areaPrice.SetUnitPrice(CInt(row("UnitPrice")))
        areaPrice.SetPayrollTypeCode(row("PayrollTypeCode"))
        Return areaPrice
    End Function

End Class
End Namespace
