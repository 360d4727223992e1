Imports Business.Util

Namespace Business.Master
''' <summary>
''' 外部サービス利用型の支給限度単位数マスタ。Data/ExternalServicePayLimit.csv を初回に読み込む。
''' </summary>
Public Class ExternalServiceKindPayLimitMaster

    ''' <summary>
    ''' Shared by every caller and created on the first GetInstance call, so the CSV is read at most
    ''' once per instance.
    ''' </summary>
    Private Shared instance As ExternalServiceKindPayLimitMaster

    ''' <summary>
    ''' Filled while the constructor runs, so a missing file or an empty file throws out of
    ''' GetInstance.
    ''' </summary>
    Private ReadOnly rows As IList(Of Dictionary(Of String, String)) = CSVUtil.ReadDataFile("ExternalServicePayLimit.csv")

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As ExternalServiceKindPayLimitMaster
        If instance Is Nothing Then instance = New ExternalServiceKindPayLimitMaster()
        Return instance
    End Function

    ''' <summary>
    ''' サービス種類・要介護状態区分・年月の支給限度単位数を返す。ない場合は0を返す。
    ''' </summary>
    Public Function GetExternalServiceUnitage(ByVal serviceKindCode As String, ByVal careStateCode As String, ByVal yyyymm As String) As Integer
        ' The first row in file order whose month range holds yyyymm and whose kind and care-state
        ' codes match wins; later overlapping rows are never reached.
        Dim row As Dictionary(Of String, String) = CSVUtil.FindRow(rows, yyyymm, _
            Function(r) r("ServiceKindCode") = serviceKindCode AndAlso r("CareStateCode") = careStateCode)
        ' A missing row yields 0, not Nothing; an empty or non-numeric Unitage cell makes CInt
        ' throw.
        Return If(row Is Nothing, 0, CInt(row("Unitage")))
    End Function

End Class
End Namespace
