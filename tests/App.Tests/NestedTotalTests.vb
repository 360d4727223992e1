Imports Business.Invoice
Imports Business.Master

''' <summary>
''' Job 9: the nested totals of styles 03/14/27/28 (kind → price group → rate group), their
''' roll-up, and the 総合事業 (SO) entries kept beside them.
''' </summary>
Public Class NestedTotalTests

    ''' <summary>One count of the kind's service at the benefit rate, with user cost and office.</summary>
    Private Shared Function Line(ByVal kind As String, ByVal item As String, ByVal units As Integer, ByVal rate As Integer,
                                 Optional ByVal cost As Integer = 0, Optional ByVal office As String = "000000") As DetailInfo
        Dim detail As DetailInfo = NewDetail(NewCareService(kind, item, units), units, 1, rate, cost)
        detail.SetUserAddress(office)
        Return detail
    End Function

    ''' <summary>A caller's steps for one kind: plan and master pattern on the node, CalcTotal, roll-up.</summary>
    Private Shared Function Claim(ByVal inv As DetailInfoInvoice, ByVal basic As BasicInfo, ByVal kind As String, ByVal plan As Long) As TotalInfo
        Dim node As TotalInfo = inv.GetTotal(kind)
        node.SetPlanUnits(plan)
        node.SetSummaryPattern(ServiceKindMaster.GetInstance().GetServiceKind(kind, Ym).GetSummaryPattern())
        inv.CalcTotal(node, basic, 0, Nothing, Nothing, Nothing, inv.GetDetailForSyoguksn(kind),
                      inv.GetDetailForTokuteiSyoguksn(kind), inv.GetDetailForBaseUpksn(kind))
        Return inv.GetNewSOTotal(kind, inv.GetDetailForSyoguksn(kind))
    End Function

    Private Shared Sub AssertMoney(ByVal total As TotalInfo, ByVal money As Long, ByVal insurance As Long, ByVal user As Long)
        Assert.Equal({money, insurance, user}, MoneySplit(total))
    End Sub

    <Fact>
    Public Sub TwoBenefitRatesOfAKindAreClaimedPerGroupAndRolledUpPerKind()
        Dim basic As BasicInfo = NewBasic(NewUser(), "03")
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(Line("11", "1111", 400, 90), basic, True)
        inv.AddDetail(Line("11", "1112", 250, 80), basic, True)
        inv.CalcDetail(basic)

        Dim rolled As TotalInfo = Claim(inv, basic, "11", 16765)

        ' Kind 11 at grade 6 is 11.12 yen: one price group "111112" with a group per rate.
        Dim priceGroup As TotalInfo = rolled.GetSubTotalInfo("111112")
        ' Rate 90: floor(400 × 11.12) = 4448, insurance floor(4448 × 0.9) = 4003, user 445.
        AssertMoney(priceGroup.GetSubTotalInfo("11111290"), 4448, 4003, 445)
        ' Rate 80: floor(250 × 11.12) = 2780, insurance floor(2780 × 0.8) = 2224, user 556.
        AssertMoney(priceGroup.GetSubTotalInfo("11111280"), 2780, 2224, 556)
        ' Roll-up: floor(650 × 11.12) = 7228, insurance 4003 + 2224 = 6227, user 1001.
        AssertMoney(priceGroup, 7228, 6227, 1001)
        AssertMoney(rolled, 7228, 6227, 1001)
        Assert.Equal(650L, rolled.GetTotalUnitage())
    End Sub

    <Fact>
    Public Sub SogoJigyoKindsArePricedByGradeOrInsurerAndRolledUp()
        ' Style 28 lines get their price from StDetailFormate like 03/14/27; left at 0 they were
        ' grouped under "A10" while the nodes held 1112, and CalcTotal then failed.
        Dim basic As BasicInfo = NewBasic(NewUser(), "28")
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(Line("A1", "1111", 300, 90), basic, True)
        inv.AddDetail(Line("A2", "1111", 200, 90), basic, True)
        inv.AddDetail(Line("A4", "1111", 1000, 90, 1000), basic, True)
        inv.CalcDetail(basic)

        ' A1 by the office's grade 6: floor(300 × 11.12) = 3336, insurance 3002, user 334.
        AssertMoney(Claim(inv, basic, "A1", 5000), 3336, 3002, 334)
        ' A2 by insurer 131011: 200 × 11.40 = 2280, insurance 2052, user 228.
        AssertMoney(Claim(inv, basic, "A2", 5000), 2280, 2052, 228)
        ' A4 (flat rate) by insurer 131011: 1000 × 10.00 = 10000, insurance 9000, user 1000.
        AssertMoney(Claim(inv, basic, "A4", 5000), 10000, 9000, 1000)
    End Sub

    <Fact>
    Public Sub FlatRateGroupsGiveUpTheExcessInOrderOfTheirUserCostPerUnit()
        ' A4 at 10.00 yen, plan 1500 against 2000 limit-managed units: the group with the higher
        ' user cost per unit gives up the 500 excess. Rate 80: (0 + 200) / 1000 = 0.20 first;
        ' rate 90: 150 / 1000 = 0.15 (its one line's cost, once, not seeded and added again).
        Dim basic As BasicInfo = NewBasic(NewUser(), "28")
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(Line("A4", "1111", 500, 80, 0), basic, True)
        inv.AddDetail(Line("A4", "1112", 500, 80, 200), basic, True)
        inv.AddDetail(Line("A4", "1113", 1000, 90, 150), basic, True)
        inv.CalcDetail(basic)

        Dim rolled As TotalInfo = Claim(inv, basic, "A4", 1500)

        ' Rate 80 keeps 500: 5000, insurance 4000. Rate 90 keeps 1000: 10000, insurance 9000.
        AssertMoney(rolled, 15000, 13000, 2000)
        ' User costs 0 + 200 + 150.
        Assert.Equal(350D, rolled.GetUserWeightedAmount())
    End Sub

    <Fact>
    Public Sub SatelliteLinesOfAKindTakeTheHighestPriceOfTheirItem()
        ' A2 is priced by the line's insurer: 11.40 for the user's own ("000000"), 0 for 131012,
        ' which has no price row. Both are satellite lines of item 1111, so both take 1140.
        Dim basic As BasicInfo = NewBasic(NewUser(), "28")
        Dim inv As New DetailInfoInvoice()
        Dim other As DetailInfo = Line("A2", "1111", 400, 90, 0, "131012")
        other.SetRecapitulationSatellite("1")
        inv.AddDetail(other, basic, True)
        Dim own As DetailInfo = Line("A2", "1111", 250, 90)
        own.SetRecapitulationSatellite("1")
        inv.AddDetail(own, basic, True)

        inv.CalcDetail(basic)

        Assert.Equal({1140, 1140}, inv.GetDetailList().Cast(Of DetailInfo)().Select(Function(d) d.GetUnitPrice()))
        ' Satellite kinds share one price group "9999".
        Assert.Equal(650L, inv.GetTotal("A2").GetSubTotalInfo("A29999").GetUnitsLimitAmountManagement())

        ' A line of a lower item resets the price to its own: item 1110 has only the 0 of 131012.
        Dim lower As DetailInfo = Line("A2", "1110", 100, 90, 0, "131012")
        lower.SetRecapitulationSatellite("1")
        inv.AddDetail(lower, basic, True)
        inv.CalcDetail(basic)
        Assert.Equal({0, 0, 0}, inv.GetDetailList().Cast(Of DetailInfo)().Select(Function(d) d.GetUnitPrice()))
    End Sub

    <Fact>
    Public Sub AnAFLineIsPricedByItsInsurerOrZeroWithoutAPriceRow()
        ' The user's own AF row has payroll type 70, so the office's area type 6 price 11.12 applies.
        Dim basic As BasicInfo = NewBasic(NewUser(), "28")
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(Line("AF", "1111", 400, 90), basic, True)
        inv.AddDetail(Line("AF", "1112", 250, 90, 0, "131012"), basic, True)
        inv.CalcDetail(basic)
        Assert.Equal({1112, 0}, inv.GetDetailList().Cast(Of DetailInfo)().Select(Function(d) d.GetUnitPrice()))
    End Sub

    ''' <summary>
    ''' A style 28 claim of A2 and A4 at rates 90 and 80 whose A2 groups are claimed (CalcTotal
    ''' without the roll-up), with every rate group stored as an SO entry beside its kind node.
    ''' </summary>
    Private Shared Function SoEntries(ByRef inv As DetailInfoInvoice) As ITotalInfoInvoice
        Dim basic As BasicInfo = NewBasic(NewUser(), "28")
        inv = New DetailInfoInvoice()
        inv.AddDetail(Line("A2", "1111", 400, 90), basic, True)
        inv.AddDetail(Line("A2", "1112", 250, 80), basic, True)
        inv.AddDetail(Line("A4", "1111", 300, 90), basic, True)
        inv.AddDetail(Line("A4", "1112", 200, 80), basic, True)
        inv.CalcDetail(basic)
        Dim node As TotalInfo = inv.GetTotal("A2")
        node.SetPlanUnits(5000)
        node.SetSummaryPattern("1")
        inv.CalcTotal(node, basic, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim totals As ITotalInfoInvoice = inv.GetTotalInfoInvoice()
        For Each kind As String In {"A2", "A4"}
            For Each group As TotalInfo In New JutokuInfoProcessor().GetAllSecondGroupTotalInfoList(inv.GetTotal(kind))
                totals.AddSOTotal(group)
            Next
        Next
        Return totals
    End Function

    <Fact>
    Public Sub SoTotalSumsTheClaimsOfItsKindWhicheverEntryIsAsked()
        ' A2 rate 90: 400 × 11.40 = 4560, insurance 4104, user 456; rate 80: 250 × 11.40 = 2850,
        ' insurance 2280, user 570; the node has no money before its roll-up. The sums go on the
        ' copy, so each entry of one claim gives them, in any order, and keeps its own.
        Dim inv As DetailInfoInvoice = Nothing
        Dim totals As ITotalInfoInvoice = SoEntries(inv)
        Assert.Equal({"A2", "A2114080", "A2114090", "A4", "A4100080", "A4100090"},
                     totals.GetTotalServiceList().Cast(Of String)())
        For Each key As String In {"A2114090", "A2114080", "A2"}
            Dim so As TotalInfo = totals.GetSOTotal(key)
            Assert.Equal({6384L, 1026L}, {so.GetInsuranceAmountClaimed(), so.GetInsuranceUserWeightedAmount()})
        Next
        Assert.Equal({4104L, 456L}, {totals.GetTotal("A2114090").GetInsuranceAmountClaimed(),
                                     totals.GetTotal("A2114090").GetInsuranceUserWeightedAmount()})
    End Sub

    <Fact>
    Public Sub SoUpdateWithUnitsOutsideTheLimitRaisesEachEntryOnceAndKeepsTheirUnits()
        Dim inv As DetailInfoInvoice = Nothing
        Dim totals As ITotalInfoInvoice = SoEntries(inv)
        Dim entry = Function(key As String) CType(totals.GetHashTotalList()(key), TotalInfo)
        entry("A2114090").SetUnitsLimitAmountManagementOff(100)
        Dim incoming As TotalInfo = CType(inv.GetTotal("A2").GetSubTotalInfo("A21140").GetSubTotalInfo("A2114080").Clone(), TotalInfo)
        incoming.SetTotalUnitage(30)
        incoming.SetUnitsLimitAmountManagementOff(30)
        totals.UpdateSOTotal(incoming)

        ' The rate 80 entry merges the 30 units and the 30 outside the limit once: 250 + 30 / 30.
        ' The rate 90 entry keeps its 400 units and has 100 + 30 outside the limit.
        Assert.Equal({280L, 30L}, {entry("A2114080").GetTotalUnitage(), entry("A2114080").GetUnitsLimitAmountManagementOff()})
        Assert.Equal({400L, 130L}, {entry("A2114090").GetTotalUnitage(), entry("A2114090").GetUnitsLimitAmountManagementOff()})
    End Sub

    <Fact>
    Public Sub SoUpdatesSumTheUnitsOfTheKindsEntries()
        Dim inv As DetailInfoInvoice = Nothing
        Dim totals As ITotalInfoInvoice = SoEntries(inv)

        ' UpdateNewSOTotal gives the kind entry the sum of its entries' one-entry units:
        ' 400 + 250 and 300 + 200 (the nodes carry none).
        totals.UpdateNewSOTotal(inv.GetTotal("A2"), New ArrayList())
        totals.UpdateNewSOTotal(inv.GetTotal("A4"), New ArrayList())
        Assert.Equal({650L, 500L}, {totals.GetTotal("A2").GetUnitsLimitAmountManagement(),
                                    totals.GetTotal("A4").GetUnitsLimitAmountManagement()})

        ' UpdateSOTotal finds a flat-rate entry under the key AddSOTotal stored it by, merges the
        ' rate 90 group again (300 + 300) and spreads the kind's sum 500 + 200 + 600 = 1300.
        totals.UpdateSOTotal(inv.GetTotal("A4").GetSubTotalInfo("A41000").GetSubTotalInfo("A4100090"))
        For Each key As String In {"A4", "A4100080", "A4100090"}
            Assert.Equal(1300L, CType(totals.GetHashTotalList()(key), TotalInfo).GetUnitsLimitAmountManagement())
        Next
    End Sub

End Class
