''' <summary>
''' Builds the input of a claim as a caller does: a user with the ledger records of 202404,
''' care services (master rows) and detail lines. The login office of the shipped data is
''' 1310100001 (area grade 2級地: kind 11 is 11.12 yen a unit, kind 15 is 10.72).
''' </summary>
Public Module TestData

    Public Const Ym As String = "202404"

    ''' <summary>A user in care level 要介護1 (21) from 2023-04 with one insurance at the given rate.</summary>
    Public Function NewUser(Optional ByVal benefitRate As Short = 90, Optional ByVal lifeInsurance As Boolean = False) As User
        Dim user As New User
        user.SetName("山田 太郎")
        user.SetHurigana("ヤマダ タロウ")
        user.SetInsuredNo("0000012345")
        user.SetInsuranceNo("131011")
        user.SetBirthDay("19400101")
        user.SetMan(True)
        user.SetLifeInsurance(lifeInsurance)
        user.AddUserCareState(New UserCareState("20230401", "", "21"))
        Dim insurance As New UserInsurance
        insurance.SetStartDate("20230401")
        insurance.SetBenefitRate(benefitRate)
        user.AddUserInsurance(insurance)
        Return user
    End Function

    ''' <summary>Gives the user a public expense of the law number that covers the detail lines of the kinds.</summary>
    Public Sub AddUserPublicExpense(ByVal user As User, ByVal lawNo As String, ByVal ParamArray kinds() As String)
        Dim publicExpense As New PublicExpense
        publicExpense.SetLawNo(lawNo)
        For Each kind As String In kinds
            Dim service As New PublicExpenseService
            service.SetServiceKindCode(kind)
            service.SetDetails(True)
            publicExpense.GetPublicExpenseServices().Add(service)
        Next
        Dim userPublicExpense As New UserPublicExpense
        userPublicExpense.SetStartDate("20230401")
        userPublicExpense.SetPublicExpense(publicExpense)
        user.AddUserPublicExpense(userPublicExpense)
    End Sub

    ''' <summary>A claim's basic information for the user in 202404 on the given form.</summary>
    Public Function NewBasic(ByVal user As User, Optional ByVal styleNo As String = "04") As BasicInfo
        Dim basic As New BasicInfo(user, Ym, styleNo)
        basic.SetStyleNo(styleNo)
        Return basic
    End Function

    ''' <summary>A service master row: limit-managed (supply type 1) and counted as a service day (2).</summary>
    Public Function NewCareService(ByVal kind As String, ByVal item As String, Optional ByVal unitage As Integer = 0) As CareService
        Dim service As New CareService
        service.SetServiceKindCode(kind)
        service.SetServiceItemCode(item)
        service.SetUnitage(unitage)
        service.SetUnitageType("01")
        service.SetCalcUnit("01")
        service.SetTerminalCareSystem("2")
        service.GetControlConfiguration().SetSupplyLimitType("1")
        service.GetControlConfiguration().SetServiceDayType("2")
        Return service
    End Function

    ''' <summary>A line of count × unitage units on a service master row of the supply limit type ("0": outside the limit).</summary>
    Public Function NewLine(ByVal kind As String, ByVal item As String, ByVal unitage As Integer, ByVal count As Short,
                            Optional ByVal supplyType As String = "1", Optional ByVal userCost As Integer = 0) As DetailInfo
        Dim service As CareService = NewCareService(kind, item, unitage)
        service.GetControlConfiguration().SetSupplyLimitType(supplyType)
        Return NewDetail(service, unitage, count, 90, userCost)
    End Function

    ''' <summary>An addition line of the kind at 0 units: S 処遇改善 137‰ (with the ratio), T 特定処遇改善 63‰, B ベースアップ等支援 24‰.</summary>
    Public Function NewAddition(ByVal kind As String, ByVal type As Char, Optional ByVal ratio As Integer = 0) As DetailInfo
        Dim service As CareService = NewCareService(kind, "6" & type & "00", If(type = "S"c, 137, If(type = "T"c, 63, 24)))
        service.SetSyoguksn(type = "S"c)
        service.SetTokuteiSyoguksn(type = "T"c)
        service.SetBaseupSienKsn(type = "B"c)
        service.SetUnitageSyoguksn(ratio)
        Return NewDetail(service, 0)
    End Function

    ''' <summary>The money of a total, its insurance claim and its user share.</summary>
    Public Function MoneySplit(ByVal total As TotalInfo) As Long()
        Return {total.GetInsuranceTotalMoney(), total.GetInsuranceAmountClaimed(), total.GetInsuranceUserWeightedAmount()}
    End Function

    ''' <summary>A detail line of the service: count × unitage units at the benefit rate.</summary>
    Public Function NewDetail(ByVal service As CareService, ByVal unitage As Integer, Optional ByVal count As Short = 1,
                              Optional ByVal benefitRate As Integer = 90, Optional ByVal userCost As Integer = 0) As DetailInfo
        Dim detail As New DetailInfo
        detail.SetServiceKindCode(service.GetServiceKindCode())
        detail.SetServiceItemCode(service.GetServiceItemCode())
        detail.SetCareService(service)
        detail.SetUnitage(unitage)
        detail.SetServiceCount(count)
        detail.SetServiceUnitage(unitage * count)
        detail.SetBenefitRate(benefitRate)
        detail.SetUserCost(userCost)
        detail.SetUserAddress("000000")
        Return detail
    End Function

    ''' <summary>A kind 51 claim (10.72 yen) of one 800-unit line, after CalcDetail and CalcTotal mode 0.</summary>
    Public Function FacilityClaim(ByVal basic As BasicInfo, ByVal inv As DetailInfoInvoice) As TotalInfo
        basic.SetServiceDays(8)
        inv.AddDetail(NewDetail(NewCareService("51", "1111", 800), 800), basic, True)
        Dim t As TotalInfo = CType(inv.CalcDetail(basic)(0), TotalInfo)
        t.SetPlanUnits(16765)
        Return inv.CalcTotal(t, basic, 0, Nothing, Nothing, Nothing,
                             inv.GetDetailForSyoguksn("51"), inv.GetDetailForTokuteiSyoguksn("51"), inv.GetDetailForBaseUpksn("51"))
    End Function

End Module
