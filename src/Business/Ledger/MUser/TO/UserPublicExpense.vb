Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者公費情報クラス
''' </summary>
Public Class UserPublicExpense
    Inherits PeriodRecord

    '公費
    Private publicExpense As New Master.TO.PublicExpense

    ''' <summary>
    ''' 公費を返す。
    ''' </summary>
    Public Function GetPublicExpense() As Master.TO.PublicExpense
        ' Returns the held object itself, so a caller that changes it changes this record.
        Return publicExpense
    End Function

    ''' <summary>
    ''' 公費を設定する。
    ''' </summary>
    Public Sub SetPublicExpense(ByVal publicExpense As Master.TO.PublicExpense)
        ' Stores the reference; in the sample the covered services are added before this call, and
        ' any later change to that object still shows through here.
        Me.publicExpense = publicExpense
    End Sub

End Class
End Namespace
