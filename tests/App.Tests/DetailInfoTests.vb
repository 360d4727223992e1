''' <summary>Job 2: one detail line and the per-line master limits on DetailInfoInvoice.</summary>
Public Class DetailInfoTests

    <Fact>
    Public Sub DetailLineGivesCodeRecordKindRecapitulationAndAverageCost()
        ' Kind "11" and item "1111" join into the six-character service code asserted below, and
        ' 500 is the master unitage, above the line's 400 units.
        Dim service As CareService = NewCareService("11", "1111", 500)
        service.SetRemarksCondition("01")
        ' The line has 400 units and a user cost of 429, the two numbers the average user price
        ' divides.
        Dim detail As DetailInfo = NewDetail(service, 400, userCost:=429)
        ' An empty user address gives record kind "02"; the six-digit address set later switches
        ' the same line to "14".
        detail.SetUserAddress("")
        detail.SetRecapitulationTime("T")
        detail.SetRecapitulationSatellite("1")
        detail.SetRecapitulationDiscountRate("5")
        detail.SetRecapitulationDate("D")
        Assert.Equal("111111", detail.GetServiceCode())
        Assert.Equal("02", detail.GetRecordKindCode())
        Assert.Equal("ST/T/D/5%", detail.GetRecapitulation())     ' the date after the time (remarks 19/11 put it first, below)
        Assert.Equal(1.0725, detail.GetaverageUserPriceDouble(), 10) ' 429 / 400
        detail.SetUserAddress("131016")
        Assert.Equal("14", detail.GetRecordKindCode())
        ' Zero units would make the average divide by zero, so the average is reported as 0
        ' instead.
        detail.SetUnitage(0)
        Assert.Equal(0.0, detail.GetaverageUserPriceDouble())
    End Sub

    <Fact>
    Public Sub CsvUnitageIsBlankForRateTypesExceptOnKindAF()
        Dim service As CareService = NewCareService("A2", "1111", 500)
        Dim detail As DetailInfo = NewDetail(service, 400)
        ' Before a unitage type is set, the CSV field carries the line's units as they are.
        Assert.Equal("400", detail.GetCSVUnitage())
        service.SetUnitageType("05")
        detail.SetCareService(service)
        ' Unitage type "05" on kind A2 leaves the CSV units field empty.
        Assert.Equal("", detail.GetCSVUnitage())
        Dim af As CareService = NewCareService("AF", "1111", 500)
        af.SetUnitageType("05")
        ' Kind AF keeps its units in the CSV even with type "05", which the other kinds blank.
        Assert.Equal("400", NewDetail(af, 400).GetCSVUnitage())
    End Sub

    <Fact>
    Public Sub SyntheticUnitScalesByBaseRateThenDiscountAndIsZeroForAdders()
        Dim user As User = NewUser()
        Dim insurance As New Insurance
        insurance.SetStartDate("20230401")
        Dim insuranceService As New InsuranceService
        insuranceService.SetServiceKindCode("11")
        ' The base expense rate of 90 for kind 11, valid from 20230401, is the first factor in the
        ' type-2 office case below.
        insuranceService.SetBaseServiceExpenseRate(90)
        insurance.AddInsuranceService(insuranceService)
        user.AddInsurance(insurance)
        Dim basic As BasicInfo = NewBasic(user)
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 505)

        ' login office (type 1, no discount): the master as it is
        Assert.Equal(505, inv.GetSyntheticUnit(service, basic))
        ' office type 2, discount 10: 505 * 90% = 454.5 -> 455, 455 * 90% = 409.5 -> 410 (each step rounded)
        basic.setOffice("1310100002")
        Assert.Equal(410, inv.GetSyntheticUnit(service, basic))
        ' a negative master is left as it is
        service.SetUnitage(-50)
        ' -50 is scaled by neither the 90% rate nor the discount, even with the type-2 office
        ' still set.
        Assert.Equal(-50, inv.GetSyntheticUnit(service, basic))
        ' an addition setting caps at 0; 業務継続計画未策定 only on kinds 17/67
        service.GetSearchConfiguration().SetKaigoGyomuKeikakuMisakutei("2")
        ' Kind 11 does not react to the 業務継続計画未策定 setting, so the result stays -50.
        Assert.Equal(-50, inv.GetSyntheticUnit(service, basic))
        service.GetSearchConfiguration().SetSpecialAreaAdder("2")
        ' Adding the special area adder caps the -50 at 0 on kind 11.
        Assert.Equal(0, inv.GetSyntheticUnit(service, basic))
        Dim lend As CareService = NewCareService("17", "1001", 500)
        lend.GetSearchConfiguration().SetKaigoGyomuKeikakuMisakutei("2")
        ' On kind 17 the 業務継続計画未策定 setting alone caps the 500 master at 0, with a fresh basic info
        ' at the login office.
        Assert.Equal(0, inv.GetSyntheticUnit(lend, NewBasic(user)))
    End Sub

    <Fact>
    Public Sub LimitCountFollowsOvernightPeriodItemAndSettings()
        Dim basic As BasicInfo = NewBasic(NewUser())
        ' Ten staying-out nights and eight service days are the two basic-info counts that the
        ' limit falls back on.
        basic.SetStayingOutOvernightDays(10)
        basic.SetServiceDays(8)
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("21", "1111", 500)
        ' Overnight type "1" makes the limit the smaller of the master limit and the staying-out
        ' days.
        service.GetControlConfiguration().SetOvernightType("1")
        service.SetLimitCount(6)
        Assert.Equal(6, inv.GetLimitCount(service, basic))   ' min(10, 6)
        service.SetLimitCount(0)
        Assert.Equal(10, inv.GetLimitCount(service, basic))  ' limit 0: the staying-out days
        basic.SetStayingOutOvernightDays(4)
        service.SetLimitCount(6)
        Assert.Equal(4, inv.GetLimitCount(service, basic))   ' min(4, 6)

        Dim plain As CareService = NewCareService("11", "1111", 500)
        plain.SetLimitCount(2)
        ' The calc period is read before the plain master limit, and with the period cleared the
        ' master's 2 comes back.
        plain.SetCalcPriod("16")
        Assert.Equal(12, inv.GetLimitCount(plain, basic))    ' half-year: 6 * 2
        plain.SetCalcPriod("06")
        ' Period "06" lifts the limit to 99 whatever the master count.
        Assert.Equal(99, inv.GetLimitCount(plain, basic))
        plain.SetCalcPriod("")
        Assert.Equal(2, inv.GetLimitCount(plain, basic))
        ' Kind 51 item 6357 gets a limit of 15 with no limit count set on its master here.
        Assert.Equal(15, inv.GetLimitCount(NewCareService("51", "6357", 500), basic))
        plain.SetLimitCount(0)
        ' A zero master limit with no period means no cap, reported as 99.
        Assert.Equal(99, inv.GetLimitCount(plain, basic))
        ' Calc unit "02" turns the zero-limit case into the service-day count from basic info.
        plain.SetCalcUnit("02")
        Assert.Equal(8, inv.GetLimitCount(plain, basic))     ' style 04: the service days
        plain.GetSearchConfiguration().SetAreaivision("2")
        ' The area setting "2" takes over from the calc unit and caps the line at 1.
        Assert.Equal(1, inv.GetLimitCount(plain, basic))
    End Sub

    <Fact>
    Public Sub ModifyCopyRecapitulationClearsThePartsTheRemarksConditionDoesNotUse()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 500)
        service.SetRemarksCondition("01")
        ' Each case starts from a fresh line that holds all five recapitulation parts.
        Dim detail As DetailInfo = Filled(service)
        ' Remarks "01" keeps only the time and the discount, and the kept parts are joined with
        ' slashes.
        inv.ModifyCopyRecapitulation(basic, detail)
        Assert.Equal("T/5%", detail.GetRecapitulation())       ' date, welfare code and multi-floor go

        service.SetRemarksCondition("19")
        detail = Filled(service)
        ' Multi-floor "1" survives remarks 19 and sits between the date and the discount.
        detail.SetrecapitulationMultiFloorRoom("1")
        inv.ModifyCopyRecapitulation(basic, detail)
        Assert.Equal("D/1/5%", detail.GetRecapitulation())     ' time and welfare code go; the date leads
        ' multi-floor "2" is cleared on style 04 from 200604
        detail = Filled(service)
        inv.ModifyCopyRecapitulation(basic, detail)
        Assert.Equal("", detail.GetRecapitulationMultiFloorRoom())

        Dim facility As CareService = NewCareService("33", "1111", 500)
        facility.SetRemarksCondition("06")
        ' Kind 33 with external kind 17 and remarks "06" keeps the welfare code alone, so no slash
        ' appears.
        facility.GetControlConfiguration().SetExternalServiceKindCode("17")
        detail = Filled(facility)
        inv.ModifyCopyRecapitulation(basic, detail)
        Assert.Equal("W", detail.GetRecapitulation())          ' welfare code stays, discount goes
    End Sub

    ''' <summary>
    ''' Builds a 400-unit line with time T, date D, welfare code W, multi-floor "2" and discount "5"
    ''' (shown as 5%), so each case shows which parts ModifyCopyRecapitulation drops.
    ''' </summary>
    Private Shared Function Filled(ByVal service As CareService) As DetailInfo
        Dim detail As DetailInfo = NewDetail(service, 400)
        detail.SetRecapitulationTime("T")
        detail.SetRecapitulationDate("D")
        detail.SetRecapitulationWelfareTools("W")
        detail.SetrecapitulationMultiFloorRoom("2")
        detail.SetRecapitulationDiscountRate("5")
        Return detail
    End Function

End Class
