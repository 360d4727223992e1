''' <summary>Job 6: CalcDetail on the flat path (style 04): one total per service kind.</summary>
Public Class CalcDetailTests

    <Fact>
    Public Sub LinesMakeOneTotalPerKindByItsSummaryAndDaysPattern()
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetServiceDays(20)
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(NewLine("15", "1111", 200, 2, userCost:=429), basic, True)
        Dim offLimit As DetailInfo = NewLine("15", "5001", 50, 2, "0")
        offLimit.GetCareService().GetControlConfiguration().SetServiceDayType("1")
        inv.AddDetail(offLimit, basic, True)
        inv.AddDetail(NewLine("51", "1111", 700, 3, userCost:=2252), basic, True)

        Dim totals As IList = inv.CalcDetail(basic)

        ' Kind 15 (pattern 1, days pattern 1): supply type 1 → 400 managed, type 0 → 100 outside;
        ' only the day type 2 line counts its 2 days.
        Dim t15 As TotalInfo = CType(totals(0), TotalInfo)
        Assert.Equal({"15", "90", "1072", "2"}, {t15.GetServiceKindCode(), CStr(t15.GetBenefitRate()), CStr(t15.GetUnitPrice()), CStr(t15.GetServiceDays())})
        Assert.Equal({0L, 400L, 100L}, {t15.GetTotalUnitage(), t15.GetUnitsLimitAmountManagement(), t15.GetUnitsLimitAmountManagementOff()})
        ' Kind 51 (pattern 0, days pattern 2): 700 × 3 = 2100 plain units, the claim's 20 days.
        ' Its one line's benefit rate (90), not its user cost (2252), is the total's rate.
        Dim t51 As TotalInfo = CType(totals(1), TotalInfo)
        Assert.Equal({"51", "90", "1072", "20"}, {t51.GetServiceKindCode(), CStr(t51.GetBenefitRate()), CStr(t51.GetUnitPrice()), CStr(t51.GetServiceDays())})
        Assert.Equal({2100L, 0L, 0L}, {t51.GetTotalUnitage(), t51.GetUnitsLimitAmountManagement(), t51.GetUnitsLimitAmountManagementOff()})
    End Sub

    ''' <summary>Kind 33 (pattern 2): 542 × 30 = 16260 and 300 units of the external code 336143.</summary>
    Private Shared Function ExternalUse(ByVal firstSupplyType As String) As TotalInfo
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetServiceDays(30)
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(NewLine("33", "1111", 542, 30, firstSupplyType), basic, True)
        inv.AddDetail(NewLine("33", "6143", 300, 1), basic, True)
        Dim total As TotalInfo = CType(inv.CalcDetail(basic)(0), TotalInfo)
        Assert.Equal(30, total.GetServiceDays())
        inv.CalcTotal(total, basic, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Return inv.GetTotal("33")
    End Function

    <Fact>
    Public Sub ExternalUseIsManagedUpToTheCareLevelLimitWhenItsFirstPlainLineIsManaged()
        ' The first line that is no external code decides. Managed: both lines are external-use
        ' managed units (16560), and the limit of 33 at care level 21 (16355) becomes the bound
        ' (it is kept in the plan units): 16355 × 10.72 = 175325.6 → 175325.
        Dim managed As TotalInfo = ExternalUse("1")
        Assert.Equal({16560L, 16355L, 16355L, 175325L},
                     {managed.GetExternalSupplyManagement(), managed.GetExternalSupplyUpperBound(), managed.GetTotalUnitage(), managed.GetInsuranceTotalMoney()})
        ' Not managed: no bound, every line is plain units: 16560 × 10.72 = 177523.2 → 177523.
        Dim plain As TotalInfo = ExternalUse("0")
        Assert.Equal({0L, 0L, 16560L, 177523L},
                     {plain.GetExternalSupplyManagement(), plain.GetExternalSupplyUpperBound(), plain.GetTotalUnitage(), plain.GetInsuranceTotalMoney()})
    End Sub

    <Fact>
    Public Sub ServiceDaysAreCappedToTheClaimPeriodOnStyle03Only()
        ' From 2024-04-20 to the month's end is 30 - 20 + 1 = 11 days; the lines count 8 + 7.
        For Each style As String In {"03", "04"}
            Dim basic As BasicInfo = NewBasic(NewUser(), style)
            basic.SetStartYmd("20240420")
            Dim inv As New DetailInfoInvoice()
            inv.AddDetail(NewLine("15", "1111", 100, 8), basic, True)
            inv.AddDetail(NewLine("15", "1211", 100, 7), basic, True)
            inv.CalcDetail(basic)
            Assert.Equal(If(style = "03", 11, 15), inv.GetTotal("15").GetServiceDays())
        Next
    End Sub

End Class
