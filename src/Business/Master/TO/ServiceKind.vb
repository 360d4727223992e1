Namespace Business.Master.TO
''' <summary>
''' サービス種類マスタ情報クラス
''' </summary>
Public Class ServiceKind

    'サービス種類コード
    Private serviceKindCode As String = ""

    '集計パターン(0:通常 1:限度額管理 2:外部サービス利用型)
    Private summaryPattern As String = ""

    '日数パターン(1:明細の回数 2:基本情報の日数)
    Private daysPattern As String = ""

    '福祉用具貸与であるか
    Private lendWelfareEquipment As Boolean = False

    '市町村特別給付であるか
    Private municipalityBenefit As Boolean = False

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
    ''' 集計パターン(0:通常 1:限度額管理 2:外部サービス利用型)を返す。
    ''' </summary>
    Public Function GetSummaryPattern() As String
        Return summaryPattern
    End Function

    ''' <summary>
    ''' 集計パターン(0:通常 1:限度額管理 2:外部サービス利用型)を設定する。
    ''' </summary>
    Public Sub SetSummaryPattern(ByVal summaryPattern As String)
        Me.summaryPattern = summaryPattern
    End Sub

    ''' <summary>
    ''' 日数パターン(1:明細の回数 2:基本情報の日数)を返す。
    ''' </summary>
    Public Function GetDaysPattern() As String
        Return daysPattern
    End Function

    ''' <summary>
    ''' 日数パターン(1:明細の回数 2:基本情報の日数)を設定する。
    ''' </summary>
    Public Sub SetDaysPattern(ByVal daysPattern As String)
        Me.daysPattern = daysPattern
    End Sub

    ''' <summary>
    ''' 福祉用具貸与であるかを返す。
    ''' </summary>
    Public Function IsLendWelfareEquipment() As Boolean
        Return lendWelfareEquipment
    End Function

    ''' <summary>
    ''' 福祉用具貸与であるかを設定する。
    ''' </summary>
    Public Sub SetLendWelfareEquipment(ByVal lendWelfareEquipment As Boolean)
        Me.lendWelfareEquipment = lendWelfareEquipment
    End Sub

    ''' <summary>
    ''' 市町村特別給付であるかを返す。
    ''' </summary>
    Public Function IsMunicipalityBenefit() As Boolean
        Return municipalityBenefit
    End Function

    ''' <summary>
    ''' 市町村特別給付であるかを設定する。
    ''' </summary>
    Public Sub SetMunicipalityBenefit(ByVal municipalityBenefit As Boolean)
        Me.municipalityBenefit = municipalityBenefit
    End Sub

End Class
End Namespace
