Namespace Business.Invoice.TO
''' <summary>
''' 請求書　公費情報クラス
''' </summary>
Public Class BasicPublicExpense
    Implements ICloneable

    '法別番号
    Private lawNo As String = ""

    '公費負担者番号
    Private defrayerNo As String = ""

    '公費受給者番号
    Private beneficiaryNo As String = ""

    '公費給付率
    Private benefitRate As Short = 0

    '利用者負担額
    Private ownBurdenAmount As Integer = 0

    ''' <summary>
    ''' 公費情報を初期化する。
    ''' </summary>
    ''' <param name="lawNo">法別番号</param>
    ''' <param name="defrayerNo">公費負担者番号</param>
    ''' <param name="beneficiaryNo">公費受給者番号</param>
    ''' <param name="benefitRate">公費給付率</param>
    ''' <param name="ownBurdenAmount">利用者負担額</param>
    Sub New(ByVal lawNo As String, ByVal defrayerNo As String, ByVal beneficiaryNo As String, ByVal benefitRate As Short, ByVal ownBurdenAmount As Integer)
        ' One public-expense entry of a claim. Everything except the user burden amount is fixed
        ' at construction; BasicInfo numbers entries in the order they are added.
        Me.lawNo = lawNo
        Me.defrayerNo = defrayerNo
        Me.beneficiaryNo = beneficiaryNo
        Me.benefitRate = benefitRate
        Me.ownBurdenAmount = ownBurdenAmount
    End Sub

    ''' <summary>
    ''' 利用者負担額を設定する。
    ''' </summary>
    ''' <param name="ownBurdenAmount">利用者負担額</param>
    Public Sub SetOwnBurdenAmount(ByVal ownBurdenAmount As Integer)
        ' The only field that can change after construction.
        Me.ownBurdenAmount = ownBurdenAmount
    End Sub

    ''' <summary>
    ''' 法別番号を返す。
    ''' </summary>
    ''' <returns>法別番号</returns>
    Public Function GetLawNo() As String
        Return lawNo
    End Function

    ''' <summary>
    ''' 公費負担者番号を返す。
    ''' </summary>
    ''' <returns>公費負担者番号</returns>
    Public Function GetDefrayerNo() As String
        Return defrayerNo
    End Function

    ''' <summary>
    ''' 公費受給者番号を返す。
    ''' </summary>
    ''' <returns>公費受給者番号</returns>
    Public Function GetBeneficiaryNo() As String
        Return beneficiaryNo
    End Function

    ''' <summary>
    ''' 公費給付率を返す。
    ''' </summary>
    ''' <returns>公費給付率</returns>
    Public Function GetBenefitRate() As Short
        Return benefitRate
    End Function

    ''' <summary>
    ''' 利用者負担額を返す。
    ''' </summary>
    ''' <returns>利用者負担額</returns>
    Public Function GetOwnBurdenAmount() As Integer
        Return ownBurdenAmount
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' All fields are strings or numbers, so the memberwise copy is independent of the
        ' original.
        Return MyBase.MemberwiseClone
    End Function

End Class
End Namespace
