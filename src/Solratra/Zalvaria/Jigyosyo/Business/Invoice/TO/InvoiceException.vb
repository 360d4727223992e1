' Exception type for invoice processing that passes a message, and optionally an inner cause,
' straight to the base Exception constructors.
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' Excetionクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class InvoiceException
        Inherits Exception

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
