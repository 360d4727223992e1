Namespace Business.Invoice.TO
''' <summary>
''' 請求書作成クラス
''' </summary>
Public Class CreationInfo

    '対象年月 -[YYYYMM]
    Private serviceYmm As String = ""

    '請求年月	-[YYYYMM]
    Private claimYmm As String = ""

    '請求年月通番	-[1桁]
    Private claimYmmSeqNo As Integer = 0

    '様式番号
    Private styleNo As String = ""

    '請求額
    Private amountBilled As Long = 0


    ''' <summary>
    ''' 初期化する。
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' 初期化する。
    ''' </summary>
    ''' <param name="serviceYmm">対象年月</param>
    ''' <param name="claimYmm">請求年月</param>
    ''' <param name="claimYmmSeqNo">請求年月通番</param>
    ''' <param name="styleNo">様式番号</param>
    ''' <param name="amountBilled">請求額</param>
    Sub New(ByVal serviceYmm As String, ByVal claimYmm As String, ByVal claimYmmSeqNo As Integer, ByVal styleNo As String, ByVal amountBilled As Long)
        ' Record of one claim creation: service month and claim month as YYYYMM strings, a
        ' sequence number within the claim month, the form number, and the amount as Long. Values
        ' are stored as given, with no format or range check.
        Me.serviceYmm = serviceYmm
        Me.claimYmm = claimYmm
        Me.claimYmmSeqNo = claimYmmSeqNo
        Me.styleNo = styleNo
        Me.amountBilled = amountBilled
    End Sub


    ''' <summary>
    ''' 対象年月を返す。
    ''' </summary>
    ''' <returns> [YYYYMM]</returns>
    Public Function GetServiceYmm() As String
        ' The service month and the claim month are held separately, so either can be changed
        ' without the other.
        Return serviceYmm
    End Function

    ''' <summary>
    ''' 請求年月を返す。
    ''' </summary>
    ''' <returns>[YYYYMM]</returns>
    Public Function GetClaimYmm() As String
        Return claimYmm
    End Function

    ''' <summary>
    ''' 請求年月通番を返す。
    ''' </summary>
    ''' <returns>請求年月通番[1桁]</returns>
    Public Function GetClaimYmmSeqNo() As Integer
        Return claimYmmSeqNo
    End Function

    ''' <summary>
    ''' 様式番号を返す。
    ''' </summary>
    ''' <returns>様式番号</returns>
    Public Function GetStyleNo() As String
        Return styleNo
    End Function

    ''' <summary>
    ''' 請求額を返す。
    ''' </summary>
    ''' <returns>請求額</returns>
    Public Function GetAmountBilled() As Long
        Return amountBilled
    End Function

    ''' <summary>
    ''' 対象年月を設定する。
    ''' </summary>
    ''' <param name="serviceYmm">対象年月 YYYYMM</param>
    Public Sub SetServiceYmd(ByVal serviceYmm As String)
        Me.serviceYmm = serviceYmm
    End Sub

    ''' <summary>
    ''' 請求年月を設定する。
    ''' </summary>
    ''' <param name="claimYmm">請求年月YYYYMM</param>
    Public Sub SetClaimYmm(ByVal claimYmm As String)
        Me.claimYmm = claimYmm
    End Sub

    ''' <summary>
    ''' 請求年月通番を設定する。
    ''' </summary>
    ''' <param name="claimYmmSeqNo">請求年月通番[1桁]</param>
    Public Sub SetClaimYmmSeqNo(ByVal claimYmmSeqNo As Integer)
        ' Callers keep the sequence number to one digit; nothing here enforces that.
        Me.claimYmmSeqNo = claimYmmSeqNo
    End Sub

    ''' <summary>
    ''' 様式番号を設定する。
    ''' </summary>
    ''' <param name="styleNo">様式番号</param>
    Public Sub SetStyleNo(ByVal styleNo As String)
        Me.styleNo = styleNo
    End Sub

    ''' <summary>
    ''' 請求額を設定する。
    ''' </summary>
    ''' <param name="amountBilled">請求額</param>
    Public Sub SetAmountBilled(ByVal amountBilled As Long)
        Me.amountBilled = amountBilled
    End Sub

End Class
End Namespace
