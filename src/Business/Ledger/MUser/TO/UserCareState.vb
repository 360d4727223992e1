Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者の要介護状態区分情報クラス
''' </summary>
Public Class UserCareState
    Inherits PeriodRecord

    '要介護状態区分コード
    Private careStateCode As String = ""

    '要介護状態区分名称
    Private careStateName As String = ""

    '様式番号(空はどの様式にも有効)
    Private styleNo As String = ""

    ''' <summary>
    ''' 要介護状態区分情報を初期化する。
    ''' </summary>
    ''' <param name="startDate">開始年月日</param>
    ''' <param name="endDate">終了年月日</param>
    ''' <param name="careStateCode">要介護状態区分コード</param>
    Sub New(ByVal startDate As String, ByVal endDate As String, ByVal careStateCode As String)
        SetStartDate(startDate)
        SetEndDate(endDate)
        Me.careStateCode = careStateCode
    End Sub

    ''' <summary>
    ''' 要介護状態区分コードを返す。
    ''' </summary>
    Public Function GetCareStateCode() As String
        Return careStateCode
    End Function

    ''' <summary>
    ''' 要介護状態区分名称を返す。
    ''' </summary>
    Public Function GetCareStateName() As String
        Return careStateName
    End Function

    ''' <summary>
    ''' 要介護状態区分名称を設定する。
    ''' </summary>
    Public Sub SetCareStateName(ByVal careStateName As String)
        Me.careStateName = careStateName
    End Sub

    ''' <summary>
    ''' この状態区分を使う様式番号を返す。
    ''' </summary>
    Public Function GetStyleNo() As String
        Return styleNo
    End Function

    ''' <summary>
    ''' この状態区分を使う様式番号を設定する。
    ''' </summary>
    Public Sub SetStyleNo(ByVal styleNo As String)
        Me.styleNo = styleNo
    End Sub

End Class
End Namespace
