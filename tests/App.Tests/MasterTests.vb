Imports Business.Master
Imports Business.ControlMaster

Public Class MasterTests

    <Fact>
    Public Sub ServiceKindMasterAnswersThePatternsInForceThatMonth()
        Dim master As ServiceKindMaster = ServiceKindMaster.GetInstance()
        Dim homeHelp As ServiceKind = master.GetServiceKind("11", Ym, "04")
        ' The three-argument form takes the style "04" last. For kind 11 both the summary and days
        ' patterns are "1".
        Assert.Equal(New String() {"11", "1", "1"}, New String() {homeHelp.GetServiceKindCode(), homeHelp.GetSummaryPattern(), homeHelp.GetDaysPattern()})
        ' The two-argument form omits the style. Kind 51 still resolves, with summary pattern "0"
        ' and days pattern "2".
        Assert.Equal(New String() {"0", "2"}, New String() {master.GetServiceKind("51", Ym).GetSummaryPattern(), master.GetServiceKind("51", Ym).GetDaysPattern()})
        Assert.Equal("2", master.GetServiceKind("33", Ym, "04").GetSummaryPattern())
        Assert.True(master.GetServiceKind("17", Ym, "04").IsLendWelfareEquipment())
        Assert.True(master.GetServiceKind("81", Ym, "04").IsMunicipalityBenefit())
        ' 総合事業 kinds start in 2015-04.
        Assert.Null(master.GetServiceKind("A1", "201503", "28"))
        ' The same kind and style that give Nothing for 201503 resolve for Ym, so the month
        ' decides whether the kind exists.
        Assert.Equal("1", master.GetServiceKind("A1", Ym, "28").GetSummaryPattern())
    End Sub

    <Fact>
    Public Sub UnitPriceMastersAnswerByGradeMonthAndInsurer()
        Dim prices As ServiceUnitPriceMaster = ServiceUnitPriceMaster.GetInstance()
        ' The price depends on both kind and grade: kind 11 gives 1112 at grade 6 and 1140 at
        ' grade 1, kind 15 gives 1072 at grade 6. These are hundredths of a yen, so 1112 means
        ' 11.12 yen a unit.
        Assert.Equal(1112, prices.GetAreaUnitPrice("11", "6", Ym))
        Assert.Equal(1140, prices.GetAreaUnitPrice("11", "1", Ym))
        Assert.Equal(1072, prices.GetAreaUnitPrice("15", "6", Ym))
        ' A month with no price row gives 0, not Nothing or an error.
        Assert.Equal(0, prices.GetAreaUnitPrice("11", "6", "201403"))

        Dim services As ServiceMaster = ServiceMaster.GetInstance()
        Assert.Equal(1140, services.GetAreaPriceMaster("131011", "000000", "A2", Ym).GetUnitPrice())
        ' The area price is looked up by insurer number. An insurer without a row still yields an
        ' object, whose unit price is 0.
        Assert.Equal(0, services.GetAreaPriceMaster("131012", "000000", "A2", Ym).GetUnitPrice())
        Assert.Equal("70", services.GetAFAreaPriceMaster("131011", "000000", "AF", Ym, "6").GetPayrollTypeCode())
        ' Unlike GetAreaPriceMaster, the AF lookup takes a grade as its last argument and returns
        ' Nothing when no row matches it. Grade 6 has the row with payroll type "70"; grade 1 has
        ' none.
        Assert.Null(services.GetAFAreaPriceMaster("131011", "000000", "AF", Ym, "1"))
    End Sub

    <Fact>
    Public Sub ExternalServiceLimitFollowsCareLevelAndMonth()
        Dim master As ExternalServiceKindPayLimitMaster = ExternalServiceKindPayLimitMaster.GetInstance()
        ' The limit is chosen by kind, care state code and month: 16355 for Ym but 16203 for
        ' 201904, and 24533 at code "25".
        Assert.Equal(16355, master.GetExternalServiceUnitage("33", "21", Ym))
        Assert.Equal(16203, master.GetExternalServiceUnitage("33", "21", "201904"))
        Assert.Equal(24533, master.GetExternalServiceUnitage("33", "25", Ym))
        ' A kind with no limit row gives 0.
        Assert.Equal(0, master.GetExternalServiceUnitage("11", "21", Ym))
    End Sub

    <Fact>
    Public Sub PlanCreationTypesComeFromTheCodeList()
        Dim names As New List(Of String)
        For Each codeName As CodeName In CodeNameMaster.GetInstance().GetServicePlanCreationTypes()
            names.Add(codeName.GetCode() & ":" & codeName.GetName())
        Next
        ' The list comes back in code order, each entry joined here as code and name.
        Assert.Equal(New String() {"1:居宅介護支援事業者作成", "2:被保険者自己作成", "3:介護予防支援事業者・地域包括支援センター作成"}, names)
    End Sub

    <Fact>
    Public Sub ServiceKindInfoSinglesOutTheSogoKinds()
        ' IsSogoTeigaku and IsSogoManagementOff are shared functions on ServiceKindInfo that take
        ' only the kind code. Each array pairs two kinds expected true with two expected false.
        Assert.Equal(New Boolean() {True, True, False, False},
                     New Boolean() {ServiceKindInfo.IsSogoTeigaku("A4"), ServiceKindInfo.IsSogoTeigaku("AE"), ServiceKindInfo.IsSogoTeigaku("A3"), ServiceKindInfo.IsSogoTeigaku("11")})
        Assert.Equal(New Boolean() {True, True, False, False},
                     New Boolean() {ServiceKindInfo.IsSogoManagementOff("AF"), ServiceKindInfo.IsSogoManagementOff("A9"), ServiceKindInfo.IsSogoManagementOff("A1"), ServiceKindInfo.IsSogoManagementOff("43")})
    End Sub

End Class
