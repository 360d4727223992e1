' Holds one reduction claim entry for a single service kind: a rate, the user-borne total, the
' reduction amount, the amount after reduction and remarks. It also holds food-cost and
' specific-consultation totals, which are only stored and returned. Values are set one at a time
' through the setters and read back through the matching getters, with no check on range or on
' consistency between them. GetCSVData turns the rate, the service kind code, the three main
' amounts and the remarks into one CSV fragment. Clone gives the copies that ReductionInfoInvoice
' stores and hands out.
Imports System.Text
Imports Business.Util

Namespace Business.Invoice.TO
    ''' <summary>
    ''' All fields are strings or value types, so the shallow MemberwiseClone in Clone already
    ''' yields a copy that shares nothing changeable with the source.
    ''' </summary>
    Public Class ReductionInfo
        Implements ICloneable

        'サービス区分略称
        Private serviceKindCode As String = ""
        '記録種別コード
        Private ReadOnly recordKindCode As String = "12"
        '請求保険者番号
        Private claimInsuranceNo As String = ""
        '減免率
        Private reductionRate As Integer = 0
        '利用者負担額合計
        Private userWeightedTotal As Long = 0
        '減免額
        Private amountReduction As Long = 0
        '減免適用後利用者負担額
        Private userWeightedAmountAfterReduces As Long = 0
        '摘要
        Private remarks As String = ""
        '食事代利用者負担額合計
        Private foodCostUserWeightedTotal As Long
        '食事代減免額
        Private foodCostAmountReduction As Long = 0
        '特定診療費利用者負担額合計
        Private specificUserWeightedTotal As Long = 0
        '特定診療費減免額
        Private specificAmountReduction As Long = 0

        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function
        Public Function GetRecordKindCode() As String
            ' The record kind code is fixed at "12" by a ReadOnly initializer and has no setter,
            ' so every instance returns the same value.
            Return recordKindCode
        End Function
        Public Function GetClaimInsuranceNo() As String
            Return claimInsuranceNo
        End Function
        Public Function GetReductionRate() As Integer
            Return reductionRate
        End Function
        Public Function GetUserWeightedTotal() As Long
            Return userWeightedTotal
        End Function
        Public Function GetAmountReduction() As Long
            Return amountReduction
        End Function
        Public Function GetUserWeightedAmountAfterReduces() As Long
            Return userWeightedAmountAfterReduces
        End Function
        Public Function GetRemarks() As String
            Return remarks
        End Function
        Public Function GetFoodCostUserWeightedTotal() As Long
            Return foodCostUserWeightedTotal
        End Function
        Public Function GetFoodCostAmountReduction() As Long
            Return foodCostAmountReduction
        End Function
        Public Function GetSpecificUserWeightedTotal() As Long
            Return specificUserWeightedTotal
        End Function
        Public Function GetSpecificAmountReduction() As Long
            Return specificAmountReduction
        End Function

        ''' <summary>
        ''' ReductionInfoInvoice uses this code as its key when the object is added. Changing it on
        ''' the caller's object afterwards does not move the stored entry, because the collection
        ''' keeps a clone made under the old code.
        ''' </summary>
        Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
            Me.serviceKindCode = serviceKindCode
        End Sub
        Public Sub SetClaimInsuranceNo(ByVal claimInsuranceNo As String)
            Me.claimInsuranceNo = claimInsuranceNo
        End Sub
        Public Sub SetReductionRate(ByVal reductionRate As Integer)
            Me.reductionRate = reductionRate
        End Sub
        Public Sub SetUserWeightedTotal(ByVal userWeightedTotal As Long)
            Me.userWeightedTotal = userWeightedTotal
        End Sub
        Public Sub SetAmountReduction(ByVal amountReduction As Long)
            Me.amountReduction = amountReduction
        End Sub
        Public Sub SetUserWeightedAmountAfterReduces(ByVal userWeightedAmountAfterReduces As Long)
            Me.userWeightedAmountAfterReduces = userWeightedAmountAfterReduces
        End Sub
        Public Sub SetRemarks(ByVal remarks As String)
            Me.remarks = remarks
        End Sub
        Public Sub SetFoodCostUserWeightedTotal(ByVal foodCostUserWeightedTotal As Long)
            Me.foodCostUserWeightedTotal = foodCostUserWeightedTotal
        End Sub
        Public Sub SetFoodCostAmountReduction(ByVal foodCostAmountReduction As Long)
            Me.foodCostAmountReduction = foodCostAmountReduction
        End Sub
        Public Sub SetSpecificUserWeightedTotal(ByVal specificUserWeightedTotal As Long)
            Me.specificUserWeightedTotal = specificUserWeightedTotal
        End Sub
        Public Sub SetSpecificAmountReduction(ByVal specificAmountReduction As Long)
            Me.specificAmountReduction = specificAmountReduction
        End Sub
        ''' <summary>
        ''' CSV形式の減免請求の情報データに変換します
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetCSVData() As String

            Dim sb As New StringBuilder

            'データをCSV形式に変換
            sb.Append(CSVUtil.ToCSVZero(reductionRate))
            ' Fields are appended in a fixed order: rate, service kind code, user total,
            ' reduction, amount after reduction, remarks. A consumer reading the record by
            ' position depends on this order.
            sb.Append(CSVUtil.ToCSV(serviceKindCode))
            sb.Append(CSVUtil.ToCSVZero(userWeightedTotal))
            sb.Append(CSVUtil.ToCSVZero(amountReduction))
            sb.Append(CSVUtil.ToCSVZero(userWeightedAmountAfterReduces))
            ' Remarks are the final field and go through ToEndCSV, while every earlier field goes
            ' through ToCSV or ToCSVZero.
            sb.Append(CSVUtil.ToEndCSV(remarks))

            Return sb.ToString

        End Function

        ''' <summary>
        ''' オブジェクトの複製を作成します
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class
End Namespace
