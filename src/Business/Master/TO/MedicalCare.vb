Namespace Business.Master.TO
''' <summary>
''' 特定診療費マスタ情報クラス
''' </summary>
Public Class MedicalCare

    '摘要記載条件
    Private remarksCondition As String = ""

    '算定回数制限
    Private limitCount As Integer = 0

    '算定期間
    Private calcPriod As String = ""

    ''' <summary>
    ''' 摘要記載条件を返す。
    ''' </summary>
    Public Function GetRemarksCondition() As String
        Return remarksCondition
    End Function

    ''' <summary>
    ''' 摘要記載条件を設定する。
    ''' </summary>
    Public Sub SetRemarksCondition(ByVal remarksCondition As String)
        Me.remarksCondition = remarksCondition
    End Sub

    ''' <summary>
    ''' 算定回数制限を返す。
    ''' </summary>
    Public Function GetLimitCount() As Integer
        Return limitCount
    End Function

    ''' <summary>
    ''' 算定回数制限を設定する。
    ''' </summary>
    Public Sub SetLimitCount(ByVal limitCount As Integer)
        Me.limitCount = limitCount
    End Sub

    ''' <summary>
    ''' 算定期間を返す。
    ''' </summary>
    Public Function GetCalcPriod() As String
        Return calcPriod
    End Function

    ''' <summary>
    ''' 算定期間を設定する。
    ''' </summary>
    Public Sub SetCalcPriod(ByVal calcPriod As String)
        Me.calcPriod = calcPriod
    End Sub

End Class
End Namespace
