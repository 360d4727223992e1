''' <summary>
''' Job 10: CalcTotalFixed re-splits a nested (style 03) kind 15 total (10.72 yen) from the user
''' cost of its lines, after the caller's CalcDetail, plan units, summary pattern and CalcTotal.
''' </summary>
Public Class CalcTotalFixedTests

    Private Shared Function Fixed(ByVal basic As BasicInfo, ByVal plan As Long, ByVal ParamArray lines() As DetailInfo) As TotalInfo
        Dim inv As New DetailInfoInvoice()
        For Each line As DetailInfo In lines
            inv.AddDetail(line, basic, True)
        Next
        inv.UpdatePublicExpenseDetailInfo(basic, New Hashtable, True)
        inv.CalcDetail(basic)
        Dim node As TotalInfo = inv.GetTotal("15")
        node.SetPlanUnits(plan)
        node.SetSummaryPattern("1")
        inv.CalcTotal(node, basic, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        inv.GetTotalInfoInvoice().CalcTotalFixed(node, basic, 0, Nothing, "15")
        Return inv.GetTotal("15")
    End Function

    Private Shared Function Line(ByVal item As String, ByVal units As Integer, ByVal rate As Integer, ByVal cost As Integer) As DetailInfo
        Return NewDetail(NewCareService("15", item, units), units, 1, rate, cost)
    End Function

    <Fact>
    Public Sub OverLimitUnitsComeOffTheDearestLineAndTheUserPaysForWhatIsLeft()
        ' Plan 500 of 650: 429 / 400 = 1.0725 > 268 / 250 = 1.072, so D1 gives up the 150 units.
        Dim total As TotalInfo = Fixed(NewBasic(NewUser(), "03"), 500, Line("1111", 400, 90, 429), Line("1211", 250, 90, 268))

        ' floor(500 × 10.72) = 5360; user floor(250 × 429 / 400) + 268 = 536; insurance 4824.
        Assert.Equal({5360L, 4824L, 536L}, MoneySplit(total))
    End Sub

    <Fact>
    Public Sub EachRateGroupIsClaimedFromItsOwnMoneyAndTheUserCostOfItsLines()
        Dim total As TotalInfo = Fixed(NewBasic(NewUser(), "03"), 16765,
                                       Line("1111", 400, 90, 429), Line("1112", 100, 90, 108), Line("1211", 250, 80, 536))

        ' Kind: floor(750 × 10.72) = 8040, user 429 + 108 + 536 = 1073, insurance 6967.
        Assert.Equal({8040L, 6967L, 1073L}, MoneySplit(total))
        Dim priceGroup As TotalInfo = total.GetSubTotalInfo("151072")
        ' Rate 90: floor(500 × 10.72) = 5360 - 537 = 4823; rate 80: floor(250 × 10.72) = 2680 - 536 = 2144.
        Assert.Equal({4823L, 537L}, {priceGroup.GetSubTotalInfo("15107290").GetInsuranceAmountClaimed(),
                                     priceGroup.GetSubTotalInfo("15107290").GetInsuranceUserWeightedAmount()})
        Assert.Equal(2144L, priceGroup.GetSubTotalInfo("15107280").GetInsuranceAmountClaimed())
        Assert.Equal({6967L, 1073L}, {priceGroup.GetInsuranceAmountClaimed(), priceGroup.GetInsuranceUserWeightedAmount()})
    End Sub

    <Fact>
    Public Sub OverLimitWithTwoPublicExpensesInARateGroupIsRefused()
        ' The caller gives line D2 both slots (law 21 at 95, law 12 at 100): 250 + 250 units stay
        ' within plan 500, which CalcTotal accepts; over the limit CalcTotalFixed refuses them.
        Dim basic As BasicInfo = NewBasic(NewUser(), "03")
        basic.AddBasicPublicExpense(New BasicPublicExpense("21", "21131015", "1111111", 95, 0))
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "2222222", 100, 0))
        Dim d2 As DetailInfo = Line("1211", 250, 90, 0)
        For slot As Short = 1 To 2
            d2.SetPublicExpenseCount(1, slot)
            d2.SetPublicExpenseServiceUnitage(250, slot)
        Next

        Dim ex = Assert.Throws(Of Business.BusinessException)(Sub() Fixed(basic, 500, Line("1111", 400, 90, 0), d2))
        Assert.Equal("限度額を超える明細に複数の公費があるため計算できません。", ex.Message)
    End Sub

End Class
