' Loads message texts keyed by ID from UIMessage.csv into one shared instance, created on the
' first GetInstance call, and formats them with positional arguments into UIMessage objects that
' carry only the final text. The private constructor reads the file, so GetInstance is the only
' way to reach the messages.
Namespace Business.Util.Resource
''' <summary>
''' 画面メッセージリソース。Data/UIMessage.csv のメッセージを初回に読み込む。
''' </summary>
Public Class UIMessageResource

    Private Shared instance As UIMessageResource

    Private ReadOnly messages As New Dictionary(Of String, String)

    Private Sub New()
        For Each row As Dictionary(Of String, String) In CSVUtil.ReadDataFile("UIMessage.csv")
            ' A later row with the same MessageId overwrites the earlier one instead of failing.
            messages(row("MessageId")) = row("Message")
        Next
    End Sub

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As UIMessageResource
        If instance Is Nothing Then instance = New UIMessageResource()
        Return instance
    End Function

    ''' <summary>
    ''' メッセージを返す。
    ''' </summary>
    ''' <param name="messageId">メッセージID</param>
    Public Function GetUIMessage(ByVal messageId As String) As UIMessage
        Return GetUIMessage(messageId, New String() {})
    End Function

    ''' <summary>
    ''' 引数を順に埋め込んだメッセージを返す。
    ''' </summary>
    ''' <param name="messageId">メッセージID</param>
    ''' <param name="args">埋め込む値</param>
    Public Function GetUIMessage(ByVal messageId As String, ByVal args As String()) As UIMessage
        ' An unknown messageId makes the dictionary lookup throw KeyNotFoundException. Each {n}
        ' placeholder takes args(n), so "{0}件" with {"3"} gives "3件".
        Return New UIMessage(String.Format(messages(messageId), args))
    End Function

End Class

''' <summary>
''' 画面メッセージ
''' </summary>
Public Class UIMessage

    Private ReadOnly message As String

    Sub New(ByVal message As String)
        Me.message = message
    End Sub

    ''' <summary>
    ''' メッセージ本文を返す。
    ''' </summary>
    Public Function GetMessage() As String
        Return message
    End Function

End Class
End Namespace
