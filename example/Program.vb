''' <summary>
''' A claim of April 2024 for one user of the login office (shipped data): home help (11) and
''' day service (15), with 生活保護 (law 12) covering the user's share. Prints the claim's records:
''' basic (01), details (02) and totals (10), each behind the header and the record kind.
''' </summary>
Module Program

    Sub Main()
        ' Every later step takes this YYYYMM text as the claim month; the user's lookups add "01"
        ' and the month's last day to it, so it must be six digits.
        Const ym As String = "202404"

        Dim user As New User
        user.SetName("山田 太郎")
        user.SetInsuredNo("0000012345")
        user.SetInsuranceNo("131011")
        user.SetBirthDay("19400101")
        user.SetMan(True)
        ' The empty end date leaves the period open, since IsInForce accepts an empty end, so this
        ' state from 20230401 is in force at the end of April 2024.
        user.AddUserCareState(New UserCareState("20230401", "", "21"))
        Dim insurance As New UserInsurance
        insurance.SetStartDate("20230401")
        ' 90 is a percentage; NewDetail sets the same 90 on every detail line.
        insurance.SetBenefitRate(90)
        user.AddUserInsurance(insurance)
        Dim publicExpense As New PublicExpense
        publicExpense.SetLawNo("12")
        ' One PublicExpenseService is added for each of the two service kinds billed below, so
        ' kinds 11 and 15 both fall under law 12.
        For Each kind As String In New String() {"11", "15"}
            Dim covered As New PublicExpenseService
            covered.SetServiceKindCode(kind)
            covered.SetDetails(True)
            publicExpense.GetPublicExpenseServices().Add(covered)
        Next
        Dim userPublicExpense As New UserPublicExpense
        userPublicExpense.SetStartDate("20230401")
        userPublicExpense.SetPublicExpense(publicExpense)
        user.AddUserPublicExpense(userPublicExpense)

        Dim basic As New BasicInfo(user, ym, "04")
        basic.SetStyleNo("04")
        basic.SetServiceDays(12)
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "1234567", 100, 0))

        Dim invoice As New DetailInfoInvoice()
        ' NewDetail gives 387 × 8 = 3096 service units for this line and 753 × 4 = 3012 for the
        ' next.
        invoice.AddDetail(NewDetail("11", "1211", 387, 8), basic, True)
        invoice.AddDetail(NewDetail("15", "1521", 753, 4), basic, True)
        ' The public-expense figures are updated only after both details are added, and the checks
        ' come after that, so each one sees the complete list.
        invoice.UpdatePublicExpenseDetailInfo(basic, New Hashtable, True)
        invoice.CheckDetailList(basic)
        CType(invoice, IDetailInfoInvoice).CheckTotalServiceUnitage(basic)

        ' CalcDetail builds the TotalInfo list from the details, and CalcTotal then fills each
        ' total; the output loops below only read what these steps leave behind.
        For Each total As TotalInfo In invoice.CalcDetail(basic)
            Dim kind As String = total.GetServiceKindCode()
            ' Every total gets the same plan units, whatever its service kind.
            total.SetPlanUnits(16765)
            ' The Syoguksn, TokuteiSyoguksn and BaseUpksn details are fetched per service kind, so
            ' each total only gets the lines of its own kind.
            invoice.CalcTotal(total, basic, 0, Nothing, Nothing, Nothing, invoice.GetDetailForSyoguksn(kind),
                              invoice.GetDetailForTokuteiSyoguksn(kind), invoice.GetDetailForBaseUpksn(kind))
        Next

        Dim header As String = basic.GetCSVHeader()
        ' Each printed line is the same header, then the record's kind code, then its data, so all
        ' three record kinds share the basic record's header.
        Console.WriteLine(header & CSVUtil.ToCSV(basic.GetRecordKindCode()) & basic.GetCSVData())
        For Each detail As DetailInfo In invoice.GetDetailList()
            ' Detail rows need the claim month and the style number of the basic record, while
            ' total rows below need only the style number.
            Console.WriteLine(header & CSVUtil.ToCSV(detail.GetRecordKindCode()) & detail.GetCSVData(ym, basic.GetStyleNo()))
        Next
        For Each total As TotalInfo In invoice.GetTotalList()
            Console.WriteLine(header & CSVUtil.ToCSV(total.GetRecordKindCode()) & total.GetCSVData(basic.GetStyleNo()))
        Next
    End Sub

    ' A detail line of a service master row: count × unitage units at the insurance rate.
    Private Function NewDetail(ByVal kind As String, ByVal item As String, ByVal unitage As Integer, ByVal count As Short) As DetailInfo
        Dim service As New CareService
        service.SetServiceKindCode(kind)
        service.SetServiceItemCode(item)
        service.SetUnitage(unitage)
        service.SetCalcUnit("01")
        service.SetTerminalCareSystem("2")
        ' Per ControlConfiguration's codes, "1" puts the line under the supply limit and "2"
        ' counts its days as service days.
        service.GetControlConfiguration().SetSupplyLimitType("1")
        service.GetControlConfiguration().SetServiceDayType("2")
        Dim detail As New DetailInfo
        detail.SetServiceKindCode(kind)
        detail.SetServiceItemCode(item)
        detail.SetCareService(service)
        detail.SetUnitage(unitage)
        detail.SetServiceCount(count)
        ' Service units are always unitage times count, e.g. 387 × 8 = 3096; a caller that changes
        ' either value must reset this too.
        detail.SetServiceUnitage(unitage * count)
        detail.SetBenefitRate(90)
        detail.SetUserAddress("000000")
        Return detail
    End Function

End Module
