Namespace Business.Master.TO
''' <summary>
''' 公費対象サービス情報クラス
''' </summary>
Public Class PublicExpenseService

    'サービス種類コード
    Private serviceKindCode As String = ""

    '明細を公費の対象とするか
    Private details As Boolean = False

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
    ''' 明細を公費の対象とするかを返す。
    ''' </summary>
    Public Function IsDetails() As Boolean
        Return details
    End Function

    ''' <summary>
    ''' 明細を公費の対象とするかを設定する。
    ''' </summary>
    Public Sub SetDetails(ByVal details As Boolean)
        Me.details = details
    End Sub

End Class
End Namespace
