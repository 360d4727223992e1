Namespace Business.UI
''' <summary>
''' 画面で表示する入力データ不正をあらわす例外クラス。メッセージIDをそのまま保持する。
''' </summary>
Public Class InvalidDataException
    Inherits System.Exception

    ''' <summary>
    ''' 例外クラスを作成します。
    ''' </summary>
    ''' <param name="messageId">メッセージID</param>
    Public Sub New(ByVal messageId As String)
        MyBase.New(messageId)
    End Sub

End Class
End Namespace
