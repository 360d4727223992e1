Namespace Business.Ledger.MInsurance.TO
''' <summary>
''' 保険者サービス情報クラス
''' </summary>
Public Class InsuranceService

    'サービス種類コード
    Private serviceKindCode As String = ""

    '基準該当サービス費の割合(百分率)
    Private baseServiceExpenseRate As Integer = 0

    ''' <summary>
    ''' サービス種類コードを返す。
    ''' </summary>
    Public Function GetServiceKindCode() As String
        ' Insurance.AddInsuranceService uses this value as its dictionary key, so it must be set
        ' before the service is added.
        Return serviceKindCode
    End Function

    ''' <summary>
    ''' サービス種類コードを設定する。
    ''' </summary>
    Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
        ' Changing the code after the service is added to an Insurance doesn't move its dictionary
        ' entry; lookups still find it under the old code.
        Me.serviceKindCode = serviceKindCode
    End Sub

    ''' <summary>
    ''' 基準該当サービス費の割合(百分率)を返す。
    ''' </summary>
    Public Function GetBaseServiceExpenseRate() As Integer
        ' A whole-number percentage, e.g. 90 for 90 percent; it is 0 until set.
        Return baseServiceExpenseRate
    End Function

    ''' <summary>
    ''' 基準該当サービス費の割合(百分率)を設定する。
    ''' </summary>
    Public Sub SetBaseServiceExpenseRate(ByVal baseServiceExpenseRate As Integer)
        Me.baseServiceExpenseRate = baseServiceExpenseRate
    End Sub

End Class
End Namespace
