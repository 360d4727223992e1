''' <summary>
''' Job 7: the units of the addition lines (処遇改善 S, 特定処遇改善 T, ベースアップ等支援 B), whose
''' master unitage is the rate per mille, in the standard form (run by CalcDetail) and the Ptn1-3 forms.
''' </summary>
Public Class AdditionTests

    Private Shared Function UnitsOf(ByVal inv As DetailInfoInvoice, ByVal kind As String) As Long()
        Return {inv.GetDetailForSyoguksn(kind).GetServiceUnitage(), inv.GetDetailForTokuteiSyoguksn(kind).GetServiceUnitage(),
                inv.GetDetailForBaseUpksn(kind).GetServiceUnitage()}
    End Function

    <Fact>
    Public Sub CalcDetailRatesTheKindsUnitsAndEachPublicExpenseSlot()
        Dim user As User = NewUser()
        AddUserPublicExpense(user, "12", "15")
        Dim basic As BasicInfo = NewBasic(user)
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "1234567", 100, 0))
        Dim inv As New DetailInfoInvoice()
        Dim covered As DetailInfo = NewLine("15", "1111", 400, 1)
        covered.SetPublicExpenseCount(1, 1)
        covered.SetPublicExpenseServiceUnitage(400, 1)
        inv.AddDetail(covered, basic, True)
        inv.AddDetail(NewLine("15", "1211", 250, 1), basic, True)
        inv.AddDetail(NewLine("11", "1111", 300, 1), basic, True)
        inv.AddDetail(NewAddition("15", "S"c, 90), basic, True)
        inv.AddDetail(NewAddition("15", "T"c), basic, True)
        inv.AddDetail(NewAddition("15", "B"c), basic, True)

        inv.CalcDetail(basic)

        ' Kind 15 only: 400 + 250 = 650. S: 650 × 0.137 = 89.05 → 89, × 90% = 80.1 → 80;
        ' T: 40.95 → 41; B: 15.6 → 16.
        Assert.Equal({80L, 41L, 16L}, UnitsOf(inv, "15"))
        ' Slot 1 from its own 400 units: S 54.8 → 55, × 90% = 49.5 → 50; T 25.2 → 25; B 9.6 → 10.
        Assert.Equal({50L, 25L, 10L}, {inv.GetDetailForSyoguksn("15").GetPublicExpenseServiceUnitage(1),
                                       inv.GetDetailForTokuteiSyoguksn("15").GetPublicExpenseServiceUnitage(1),
                                       inv.GetDetailForBaseUpksn("15").GetPublicExpenseServiceUnitage(1)})
        Assert.Null(inv.GetDetailForSyoguksn("11"))
    End Sub

    ''' <summary>Kind 15: 400 + 250 managed, 50 × 2 outside the limit, with the three additions.</summary>
    Private Shared Function LimitClaim(ByRef basic As BasicInfo, ByRef total As TotalInfo) As DetailInfoInvoice
        basic = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(NewLine("15", "1111", 400, 1), basic, True)
        inv.AddDetail(NewLine("15", "1211", 250, 1), basic, True)
        inv.AddDetail(NewLine("15", "5001", 50, 2, "0"), basic, True)
        For Each type As Char In "STB"
            inv.AddDetail(NewAddition("15", type), basic, True)
        Next
        total = CType(inv.CalcDetail(basic)(0), TotalInfo)
        Return inv
    End Function

    <Fact>
    Public Sub LimitOverFormsRateThePlanUnitsPlusTheUnitsOutsideTheLimit()
        Dim basic As BasicInfo = Nothing
        Dim total As TotalInfo = Nothing
        Dim inv As DetailInfoInvoice = LimitClaim(basic, total)
        ' CalcDetail: 750 units → S 102.75 → 103, T 47.25 → 47, B 18.
        Assert.Equal({103L, 47L, 18L}, UnitsOf(inv, "15"))

        ' Plan 650 reaches the 650 managed units: each form leaves its line as it is.
        total.SetPlanUnits(650)
        Assert.Equal(103L, inv.CalcDetailInfoForSyoguksnPtn1(total, basic, inv.GetDetailForSyoguksn("15")).GetServiceUnitage())

        ' Ptn1, plan 500: 500 + 100 = 600 → S 82.2 → 82, T 37.8 → 38, B 14.4 → 14 (written back).
        total.SetPlanUnits(500)
        inv.CalcDetailInfoForSyoguksnPtn1(total, basic, inv.GetDetailForSyoguksn("15"))
        inv.CalcDetailInfoForTktSyoguksnPtn1(total, basic, inv.GetDetailForTokuteiSyoguksn("15"))
        inv.CalcDetailInfoForBaseUpksnPtn1(total, basic, inv.GetDetailForBaseUpksn("15"))
        Assert.Equal({82L, 38L, 14L}, UnitsOf(inv, "15"))

        ' Ptn2 also adds the trading volume: 600 + 200 = 800 → S 109.6 → 110, T 50.4 → 50, B 19.2 → 19.
        total.SetInsuranceTradingVolumeUnitPrice(200)
        inv.CalcDetailInfoForSyoguksnPtn2(total, basic, inv.GetDetailForSyoguksn("15"))
        inv.CalcDetailInfoForTktSyoguksnPtn2(total, basic, inv.GetDetailForTokuteiSyoguksn("15"))
        inv.CalcDetailInfoForBaseUpksnPtn2(total, basic, inv.GetDetailForBaseUpksn("15"))
        Assert.Equal({110L, 50L, 19L}, UnitsOf(inv, "15"))
    End Sub

    <Fact>
    Public Sub ExternalUseFormRatesTheUpperBoundPlusTheUnitsOutsideTheLimit()
        ' Kind 33: 542 × 30 = 16260 + 300 external-use managed units, 100 outside, bound 16355.
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetServiceDays(30)
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(NewLine("33", "1111", 542, 30), basic, True)
        inv.AddDetail(NewLine("33", "6143", 300, 1), basic, True)
        inv.AddDetail(NewLine("33", "5001", 100, 1, "0"), basic, True)
        For Each type As Char In "STB"
            inv.AddDetail(NewAddition("33", type), basic, True)
        Next
        Dim total As TotalInfo = CType(inv.CalcDetail(basic)(0), TotalInfo)

        ' 16355 + 100 = 16455 → S 2254.335 → 2254, T 1036.665 → 1037, B 394.92 → 395.
        inv.CalcDetailInfoForSyoguksnPtn3(total, basic, inv.GetDetailForSyoguksn("33"))
        inv.CalcDetailInfoForTktSyoguksnPtn3(total, basic, inv.GetDetailForTokuteiSyoguksn("33"))
        inv.CalcDetailInfoForBaseUpksnPtn3(total, basic, inv.GetDetailForBaseUpksn("33"))
        Assert.Equal({2254L, 1037L, 395L}, UnitsOf(inv, "33"))

        ' A bound that reaches the 16560 managed units leaves the line as it is.
        total.SetExternalSupplyUpperBound(16560)
        Assert.Equal(2254L, inv.CalcDetailInfoForSyoguksnPtn3(total, basic, inv.GetDetailForSyoguksn("33")).GetServiceUnitage())
    End Sub

End Class
