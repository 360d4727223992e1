Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者サービス情報クラス
''' </summary>
Public Class UserService

    '旧措置入所者であるか
    Private oldMeasure As Boolean = False

    ''' <summary>
    ''' 旧措置入所者であるかを返す。
    ''' </summary>
    Public Function IsOldMeasure() As Boolean
        Return oldMeasure
    End Function

    ''' <summary>
    ''' 旧措置入所者であるかを設定する。
    ''' </summary>
    Public Sub SetOldMeasure(ByVal oldMeasure As Boolean)
        Me.oldMeasure = oldMeasure
    End Sub

End Class
End Namespace
