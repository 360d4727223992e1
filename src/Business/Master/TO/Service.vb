Namespace Business.Master.TO
''' <summary>
''' サービスマスタ情報クラス
''' </summary>
Public Class Service

    'サービス種類コード
    Private serviceKindCode As String = ""

    'サービス項目コード
    Private serviceItemCode As String = ""

    '端末連動区分
    Private terminalCareSystem As String = ""

    '算定単位
    Private calcUnit As String = ""

    '算定期間
    Private calcPriod As String = ""

    '単位数(加算サービスは千分率)
    Private unitage As Integer = 0

    '処遇改善加算の割合(百分率)
    Private unitageSyoguksn As Integer = 0

    '単位数識別
    Private unitageType As String = ""

    '算定回数制限
    Private limitCount As Integer = 0

    '摘要記載条件
    Private remarksCondition As String = ""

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
    ''' サービス項目コードを返す。
    ''' </summary>
    Public Function GetServiceItemCode() As String
        Return serviceItemCode
    End Function

    ''' <summary>
    ''' サービス項目コードを設定する。
    ''' </summary>
    Public Sub SetServiceItemCode(ByVal serviceItemCode As String)
        Me.serviceItemCode = serviceItemCode
    End Sub

    ''' <summary>
    ''' 端末連動区分を返す。
    ''' </summary>
    Public Function GetTerminalCareSystem() As String
        Return terminalCareSystem
    End Function

    ''' <summary>
    ''' 端末連動区分を設定する。
    ''' </summary>
    Public Sub SetTerminalCareSystem(ByVal terminalCareSystem As String)
        Me.terminalCareSystem = terminalCareSystem
    End Sub

    ''' <summary>
    ''' 算定単位を返す。
    ''' </summary>
    Public Function GetCalcUnit() As String
        Return calcUnit
    End Function

    ''' <summary>
    ''' 算定単位を設定する。
    ''' </summary>
    Public Sub SetCalcUnit(ByVal calcUnit As String)
        Me.calcUnit = calcUnit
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

    ''' <summary>
    ''' 単位数(加算サービスは千分率)を返す。
    ''' </summary>
    Public Function GetUnitage() As Integer
        Return unitage
    End Function

    ''' <summary>
    ''' 単位数(加算サービスは千分率)を設定する。
    ''' </summary>
    Public Sub SetUnitage(ByVal unitage As Integer)
        Me.unitage = unitage
    End Sub

    ''' <summary>
    ''' 処遇改善加算の割合(百分率)を返す。
    ''' </summary>
    Public Function GetUnitageSyoguksn() As Integer
        Return unitageSyoguksn
    End Function

    ''' <summary>
    ''' 処遇改善加算の割合(百分率)を設定する。
    ''' </summary>
    Public Sub SetUnitageSyoguksn(ByVal unitageSyoguksn As Integer)
        Me.unitageSyoguksn = unitageSyoguksn
    End Sub

    ''' <summary>
    ''' 単位数識別を返す。
    ''' </summary>
    Public Function GetUnitageType() As String
        Return unitageType
    End Function

    ''' <summary>
    ''' 単位数識別を設定する。
    ''' </summary>
    Public Sub SetUnitageType(ByVal unitageType As String)
        Me.unitageType = unitageType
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

End Class
End Namespace
