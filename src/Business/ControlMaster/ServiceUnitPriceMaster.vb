Imports Business.Util

Namespace Business.ControlMaster
''' <summary>
''' 地域区分単価マスタ。Data/AreaUnitPrice.csv を初回に読み込む。単価は100分の1円単位(1072は10.72円)。
''' </summary>
Public Class ServiceUnitPriceMaster

    Private Shared instance As ServiceUnitPriceMaster

    ''' <summary>
    ''' Read by the field initializer when the single instance is built; every lookup scans these
    ''' rows.
    ''' </summary>
    Private ReadOnly rows As IList(Of Dictionary(Of String, String)) = CSVUtil.ReadDataFile("AreaUnitPrice.csv")

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As ServiceUnitPriceMaster
        If instance Is Nothing Then instance = New ServiceUnitPriceMaster()
        Return instance
    End Function

    ''' <summary>
    ''' サービス種類・地域区分・年月の1単位の単価を返す。ない場合は0を返す。
    ''' </summary>
    Public Function GetAreaUnitPrice(ByVal serviceKindCode As String, ByVal areaType As String, ByVal yyyymm As String) As Integer
        ' The row must match both the service kind and the area type; CSVUtil.FindRow decides
        ' which of the matching rows applies to the month.
        Dim row As Dictionary(Of String, String) = CSVUtil.FindRow(rows, yyyymm, _
            Function(r) r("ServiceKindCode") = serviceKindCode AndAlso r("AreaType") = areaType)
        ' No match gives 0 rather than an exception; non-numeric UnitPrice text makes CInt throw.
        Return If(row Is Nothing, 0, CInt(row("UnitPrice")))
    End Function

End Class
End Namespace
