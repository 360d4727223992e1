Namespace Business.Master.TO
''' <summary>
''' 地域単価情報クラス(単価は100分の1円単位)
''' </summary>
Public Class AreaPriceMaster

    '単価
    Private unitPrice As Integer = 0

    '人件費割合区分コード
    Private payrollTypeCode As String = ""

    ''' <summary>
    ''' 単価を返す。
    ''' </summary>
    Public Function GetUnitPrice() As Integer
        Return unitPrice
    End Function

    ''' <summary>
    ''' 単価を設定する。
    ''' </summary>
    Public Sub SetUnitPrice(ByVal unitPrice As Integer)
        Me.unitPrice = unitPrice
    End Sub

    ''' <summary>
    ''' 人件費割合区分コードを返す。
    ''' </summary>
    Public Function GetPayrollTypeCode() As String
        Return payrollTypeCode
    End Function

    ''' <summary>
    ''' 人件費割合区分コードを設定する。
    ''' </summary>
    Public Sub SetPayrollTypeCode(ByVal payrollTypeCode As String)
        Me.payrollTypeCode = payrollTypeCode
    End Sub

End Class
End Namespace
