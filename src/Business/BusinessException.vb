Namespace Business
''' <summary>
''' 業務エラーをあらわす例外クラス
''' </summary>
Public Class BusinessException
    Inherits System.Exception

    ''' <summary>
    ''' 例外クラスを作成します。
    ''' </summary>
    ''' <param name="message">エラーメッセージ</param>
    ''' <param name="innerException">起源となる例外</param>
    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
End Namespace
