Namespace Business.Master.TO
''' <summary>
''' 公費マスタ情報クラス
''' </summary>
Public Class PublicExpense

    '法別番号
    Private lawNo As String = ""

    '対象サービス(PublicExpenseService)の一覧
    Private publicExpenseServices As IList = New ArrayList

    ''' <summary>
    ''' 法別番号を返す。
    ''' </summary>
    Public Function GetLawNo() As String
        ' Starts as an empty string until SetLawNo is called.
        Return lawNo
    End Function

    ''' <summary>
    ''' 法別番号を設定する。
    ''' </summary>
    Public Sub SetLawNo(ByVal lawNo As String)
        Me.lawNo = lawNo
    End Sub

    ''' <summary>
    ''' 対象サービス(PublicExpenseService)の一覧を返す。
    ''' </summary>
    Public Function GetPublicExpenseServices() As IList
        ' Returns the live list, not a copy, so adding or removing items changes this
        ' PublicExpense; the list is untyped, so items are cast by callers.
        Return publicExpenseServices
    End Function

    ''' <summary>
    ''' 対象サービス(PublicExpenseService)の一覧を設定する。
    ''' </summary>
    Public Sub SetPublicExpenseServices(ByVal publicExpenseServices As IList)
        ' The list reference is replaced, so the caller's list is shared from then on; passing
        ' Nothing makes the getter return Nothing.
        Me.publicExpenseServices = publicExpenseServices
    End Sub

End Class
End Namespace
