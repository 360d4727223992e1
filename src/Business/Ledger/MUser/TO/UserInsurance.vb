Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者保険情報クラス
''' </summary>
Public Class UserInsurance
    Inherits PeriodRecord

    '保険給付率(百分率)
    Private benefitRate As Short = 0

    ''' <summary>
    ''' 保険給付率(百分率)を返す。
    ''' </summary>
    Public Function GetBenefitRate() As Short
        Return benefitRate
    End Function

    ''' <summary>
    ''' 保険給付率(百分率)を設定する。
    ''' </summary>
    Public Sub SetBenefitRate(ByVal benefitRate As Short)
        Me.benefitRate = benefitRate
    End Sub

End Class
End Namespace
