Namespace Business.Ledger.MOffice.TO
''' <summary>
''' 事業所サービス情報クラス
''' </summary>
Public Class OfficeService

    'サービス種類コード
    Private serviceKindCode As String = ""

    '地域区分コード
    Private areaType As String = ""

    '割引率(百分率)
    Private discountRate As Short = 0

    '社会福祉法人等軽減を行うか
    Private socialWelfareReduction As Boolean = False

    'サービス種類
    Private serviceKind As New Master.TO.ServiceKind

    '開始年月
    Private startYm As String = ""

    '終了年月
    Private endYm As String = ""

    ''' <summary>
    ''' サービス種類コードを返す。
    ''' </summary>
    Public Function GetServiceKindCode() As String
        Return serviceKindCode
    End Function

    ''' <summary>
    ''' サービス種類コードを設定する。
    ''' </summary>
    Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
        Me.serviceKindCode = serviceKindCode
    End Sub

    ''' <summary>
    ''' 地域区分コードを返す。
    ''' </summary>
    Public Function GetAreaType() As String
        Return areaType
    End Function

    ''' <summary>
    ''' 地域区分コードを設定する。
    ''' </summary>
    Public Sub SetAreaType(ByVal areaType As String)
        Me.areaType = areaType
    End Sub

    ''' <summary>
    ''' 割引率(百分率)を返す。
    ''' </summary>
    Public Function GetDiscountRate() As Short
        Return discountRate
    End Function

    ''' <summary>
    ''' 割引率(百分率)を設定する。
    ''' </summary>
    Public Sub SetDiscountRate(ByVal discountRate As Short)
        Me.discountRate = discountRate
    End Sub

    ''' <summary>
    ''' 社会福祉法人等軽減を行うかを返す。
    ''' </summary>
    Public Function IsSocialWelfareReduction() As Boolean
        Return socialWelfareReduction
    End Function

    ''' <summary>
    ''' 社会福祉法人等軽減を行うかを設定する。
    ''' </summary>
    Public Sub SetSocialWelfareReduction(ByVal socialWelfareReduction As Boolean)
        Me.socialWelfareReduction = socialWelfareReduction
    End Sub

    ''' <summary>
    ''' サービス種類を返す。
    ''' </summary>
    Public Function GetServiceKind() As Master.TO.ServiceKind
        Return serviceKind
    End Function

    ''' <summary>
    ''' サービス種類を設定する。
    ''' </summary>
    Public Sub SetServiceKind(ByVal serviceKind As Master.TO.ServiceKind)
        Me.serviceKind = serviceKind
    End Sub

    ''' <summary>
    ''' 開始年月を返す。
    ''' </summary>
    Public Function GetStartYm() As String
        Return startYm
    End Function

    ''' <summary>
    ''' 開始年月を設定する。
    ''' </summary>
    Public Sub SetStartYm(ByVal startYm As String)
        Me.startYm = startYm
    End Sub

    ''' <summary>
    ''' 終了年月を返す。
    ''' </summary>
    Public Function GetEndYm() As String
        Return endYm
    End Function

    ''' <summary>
    ''' 終了年月を設定する。
    ''' </summary>
    Public Sub SetEndYm(ByVal endYm As String)
        Me.endYm = endYm
    End Sub

End Class
End Namespace
