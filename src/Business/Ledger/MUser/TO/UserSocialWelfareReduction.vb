Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者社会福祉法人等軽減情報クラス
''' </summary>
Public Class UserSocialWelfareReduction
    Inherits PeriodRecord

    '請求先保険者番号
    Private claimInsuranceNo As String = ""

    '軽減率(千分率)
    Private reductionRate As Integer = 0

    '備考
    Private referenceColumn As String = ""

    ''' <summary>
    ''' 請求先保険者番号を返す。
    ''' </summary>
    Public Function GetClaimInsuranceNo() As String
        ' The field starts as an empty string, so this returns that until SetClaimInsuranceNo is
        ' called.
        Return claimInsuranceNo
    End Function

    ''' <summary>
    ''' 請求先保険者番号を設定する。
    ''' </summary>
    Public Sub SetClaimInsuranceNo(ByVal claimInsuranceNo As String)
        ' The value is kept as passed, with no check; setting Nothing makes the getter return
        ' Nothing.
        Me.claimInsuranceNo = claimInsuranceNo
    End Sub

    ''' <summary>
    ''' 軽減率(千分率)を返す。
    ''' </summary>
    Public Function GetReductionRate() As Integer
        ' The value is returned as stored, with no conversion from thousandths.
        Return reductionRate
    End Function

    ''' <summary>
    ''' 軽減率(千分率)を設定する。
    ''' </summary>
    Public Sub SetReductionRate(ByVal reductionRate As Integer)
        ' No range check is made, so callers must pass thousandths themselves; for example, 250
        ' for a quarter.
        Me.reductionRate = reductionRate
    End Sub

    ''' <summary>
    ''' 備考を返す。
    ''' </summary>
    Public Function GetReferenceColumn() As String
        Return referenceColumn
    End Function

    ''' <summary>
    ''' 備考を設定する。
    ''' </summary>
    Public Sub SetReferenceColumn(ByVal referenceColumn As String)
        ' The value is kept as passed, and Nothing is not replaced by an empty string.
        Me.referenceColumn = referenceColumn
    End Sub

End Class
End Namespace
