Namespace Business.Invoice.TO
    ''' <summary>
    ''' テーブルオブジェクトでの例外をあらわすクラスです
    ''' </summary>
    Public Class InvoiceException
        Inherits System.Exception

        ''' <summary>ダイアログ種別(初期値 = 警告)</summary>
        Public dialogKind As String

        ''' <summary>
        ''' 例外クラスを作成します。
        ''' </summary>
        ''' <param name="message">エラーメッセージ</param>
        Public Sub New(ByVal message As String)
            ' This constructor sets dialogKind to 警告, as the two-argument overload does.
            MyBase.New(message)
            dialogKind = "警告"
        End Sub

        ''' <summary>
        ''' 例外クラスを作成します。
        ''' </summary>
        ''' <param name="message">エラーメッセージ</param>
        ''' <param name="innerException">起源となる例外</param>
        Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
            dialogKind = "警告"
        End Sub

        ''' <summary>
        ''' 例外クラスを作成します。
        ''' </summary>
        ''' <param name="message">エラーメッセージ</param>
        ''' <param name="innerException">起源となる例外</param>
        ''' <param name="dialogKing">ダイアログ種別</param>
        Public Sub New(ByVal message As String, ByVal dialogKing As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
            ' The given value is stored as is, including Nothing.
            dialogKind = dialogKing
        End Sub

    End Class
End Namespace
