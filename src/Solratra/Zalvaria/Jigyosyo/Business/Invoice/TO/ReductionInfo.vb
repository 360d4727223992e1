' Carries one reduction row: a service kind code, a reduction rate, user-burden totals before and
' after the reduction, and remarks. It also holds food-cost and special-consultation user totals
' and reductions. GetCSVData turns six of these values into a CSV fragment, and Clone gives an
' independent copy. ReductionInfoInvoice keeps clones of these objects keyed by
' GetServiceKindCode, so the code decides a row's identity there.
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource
Imports Solratra.Zalvaria.Jigyosyo.Util.CSVUtil

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    Public Class ReductionInfo
        Implements ICloneable


        ''' <summary>
        ''' Empty by default. ReductionInfoInvoice accepts the empty string as a key, so two rows
        ''' both left at the default collide there and raise BSN027.
        ''' </summary>
        Private serviceKindCode As String = ""  'サービス種類コード(02)
        ''' <summary>
        ''' Fixed for every instance, with no setter. GetCSVData does not write it.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "12" '22	レコード種別:"12"固定
        ''' <summary>
        ''' Only stored and returned here. GetCSVData does not include it.
        ''' </summary>
        Private claimInsuranceNo As String = ""  '23	保険者番号 '2012/08/23 Static-150 
        Private reductionRate As Integer = 0 '25	超過料金軽減率
        Private userWeightedTotal As Long = 0 '26	利用者負担額合計
        Private amountReduction As Long = 0 '27	減額金額
        Private userWeightedAmountAfterReduces As Long = 0 '28	利用者負担額(減額後)
        Private remarks As String = "" '29	備考
        '2012/08/10 ADD START
        Private foodCostUserWeightedTotal As Long = 0    '食事代_利用者負担額合計
        ''' <summary>
        ''' The two food-cost amounts and the two special-consultation amounts are reached only
        ''' through their getters and setters. GetCSVData leaves all four out.
        ''' </summary>
        Private foodCostAmountReduction As Long = 0      '食事代_減額金額
        '2012/08/10 ADD END
        '2012/08/29 ADD START
        Private specificUserWeightedTotal As Long = 0    '特定診療_利用者負担額合計
        Private specificAmountReduction As Long = 0      '特定診療_減額金額
        '2012/08/29 ADD END

        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function

        Public Function GetRecordKindCode() As String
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

        '2012/08/10 ADD START
        ''' <summary>
        ''' 食事代_利用者負担額合計取得 
        ''' </summary>
        Public Function GetFoodCostUserWeightedTotal() As Long
            Return foodCostUserWeightedTotal
        End Function

        ''' <summary>
        ''' 食事代_減額金額取得
        ''' </summary>
        Public Function GetFoodCostAmountReduction() As Long
            Return foodCostAmountReduction
        End Function
        '2012/08/10 ADD END

        '2012/08/29 ADD START
        ''' <summary>
        ''' 特定診療_利用者負担額合計取得
        ''' </summary>
        Public Function GetSpecificUserWeightedTotal() As Long
            Return specificUserWeightedTotal
        End Function

        ''' <summary>
        ''' 特定診療_減額金額取得
        ''' </summary>
        Public Function GetSpecificAmountReduction() As Long
            Return specificAmountReduction
        End Function
        '2012/08/29 ADD END


        Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
            ' Changing the code on an object already given to ReductionInfoInvoice does not move
            ' its entry. The invoice holds a clone under the code the object had when it was
            ' added.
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

        '2012/08/10 ADD START
        ''' <summary>
        ''' 食事代_利用者負担額合計設定
        ''' </summary>
        ''' <param name="foodCostUserWeightedTotal">食事代_利用者負担額合計</param>
        Public Sub SetFoodCostUserWeightedTotal(ByVal foodCostUserWeightedTotal As Long)
            Me.foodCostUserWeightedTotal = foodCostUserWeightedTotal
        End Sub

        ''' <summary>
        ''' 食事代_減額金額設定
        ''' </summary>
        ''' <param name="foodCostAmountReduction">食事代_減額金額</param>
        Public Sub SetFoodCostAmountReduction(ByVal foodCostAmountReduction As Long)
            Me.foodCostAmountReduction = foodCostAmountReduction
        End Sub
        '2012/08/10 ADD END

        '2012/08/29 ADD START
        ''' <summary>
        ''' 特定診療_利用者負担額合計設定
        ''' </summary>
        ''' <param name="specificUserWeightedTotal">特定診療_利用者負担額合計</param>
        Public Sub SetSpecificUserWeightedTotal(ByVal specificUserWeightedTotal As Long)
            Me.specificUserWeightedTotal = specificUserWeightedTotal
        End Sub

        ''' <summary>
        ''' 特定診療_減額金額設定
        ''' </summary>
        ''' <param name="specificAmountReduction">特定診療_減額金額</param>
        Public Sub SetSpecificAmountReduction(ByVal specificAmountReduction As Long)
            Me.specificAmountReduction = specificAmountReduction
        End Sub
        '2012/08/29 ADD END

        '★★★set,getの間の機能に影響を及ぼす場合は要注意★★★
        Public Function GetCSVData() As String
            ' Writes six fields in this order: reduction rate, service kind code, user-burden
            ' total, reduction amount, amount after reduction, then remarks. The rate comes first,
            ' ahead of the service kind code. The rate and the three amounts go through ToCSVZero,
            ' and only remarks goes through ToEndCSV. Reordering these appends changes the column
            ' layout of every row this produces.
            Dim value As New System.Text.StringBuilder
            '25	超過料金軽減率
            value.Append(ToCSVZero(reductionRate))
            '02	サービス種類コード
            value.Append(ToCSV(serviceKindCode))
            '26	利用者負担額合計
            value.Append(ToCSVZero(userWeightedTotal))
            '27	減額金額
            value.Append(ToCSVZero(amountReduction))
            '28	利用者負担額(減額後)
            value.Append(ToCSVZero(userWeightedAmountAfterReduces))
            '29	備考
            value.Append(ToEndCSV(remarks))
            Return value.ToString
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Every field is a value type or an immutable String, so the member-wise copy shares
            ' no changeable state with the original.
            Return Me.MemberwiseClone()
        End Function
    End Class
End Namespace
