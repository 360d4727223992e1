Imports Business

''' <summary>Jobs 3 and 4: keeping the detail lines with their entry checks, and the whole-claim checks.</summary>
Public Class DetailInvoiceTests

    ''' <summary>
    ''' Resolves a UI message id with its arguments filled in, so each assertion compares the exact
    ''' text that the code under test raises.
    ''' </summary>
    Private Shared Function Message(ByVal id As String, ByVal ParamArray args() As String) As String
        Return Util.Resource.UIMessageResource.GetInstance().GetUIMessage(id, args).GetMessage()
    End Function

    ''' <summary>
    ''' Runs the action, requires an InvoiceException and compares its whole message; any other
    ''' exception type fails the test.
    ''' </summary>
    Private Shared Sub AssertInvoiceError(ByVal expected As String, ByVal action As Action)
        Assert.Equal(expected, Assert.Throws(Of InvoiceException)(action).Message)
    End Sub

    ''' <summary>
    ''' UI.InvalidDataException carries the bare message id rather than resolved text, so the id
    ''' itself is compared.
    ''' </summary>
    Private Shared Sub AssertDataError(ByVal id As String, ByVal action As Action)
        Assert.Equal(id, Assert.Throws(Of UI.InvalidDataException)(action).Message)
    End Sub

    <Fact>
    Public Sub LinesKeepSeqEqualToPositionThroughAddRemoveAndUpdate()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 500)
        Dim a As DetailInfo = NewDetail(service, 400)
        Dim b As DetailInfo = NewDetail(NewCareService("11", "1211", 500), 250)
        ' Seqs follow the position in the list, starting from 1.
        inv.AddDetail(a, basic, True)
        inv.AddDetail(b, basic, True)
        Assert.Equal(1, a.GetDetailSeq())
        Assert.Equal(2, b.GetDetailSeq())

        ' Removing the first line moves b up to position 1, and its seq is rewritten to match.
        inv.RemoveDetail(a)
        Assert.Equal("1211", inv.GetDetail(1).GetServiceItemCode())
        Assert.Equal(1, inv.GetDetail(1).GetDetailSeq())
        ' C gets seq 2 and key 3 (key 2 again would be a duplicate)
        Dim c As DetailInfo = NewDetail(service, 300)
        inv.AddDetail(c, basic, True)
        Assert.Equal(2, c.GetDetailSeq())

        ' GetDetail gives a copy: only UpdateDetail changes the stored line
        Dim copy As DetailInfo = inv.GetDetail(2)
        copy.SetUnitage(350)
        copy.SetServiceUnitage(350)
        Assert.Equal(300, inv.GetDetail(2).GetUnitage())
        ' UpdateDetail finds the stored line by the copy's seq 2 and replaces only that line, so
        ' seq 1 keeps its 250 units.
        inv.UpdateDetail(copy, basic)
        Assert.Equal(350, inv.GetDetail(2).GetUnitage())
        Assert.Equal(250, inv.GetDetail(1).GetUnitage())

        ' a bad seq: Remove and Update report WKB029
        Dim stray As DetailInfo = NewDetail(service, 400)
        ' Seq 5 is past the two stored lines, so neither call finds a line to act on.
        stray.SetDetailSeq(5)
        ' Here the error is a BusinessException, not an InvoiceException, and it carries the
        ' resolved WKB029 text.
        Assert.Equal(Message("WKB029"), Assert.Throws(Of BusinessException)(Sub() inv.RemoveDetail(stray)).Message)
        Assert.Equal(Message("WKB029"), Assert.Throws(Of BusinessException)(Sub() inv.UpdateDetail(stray, basic)).Message)

        ' a failed check leaves the list as it was; addition lines skip the checks
        Dim limited As CareService = NewCareService("11", "2111", 500)
        ' A limit of 4 against a count of 5 on the line makes the count check fail with WKB030.
        limited.SetLimitCount(4)
        AssertInvoiceError(Message("WKB030"), Sub() inv.AddDetail(NewDetail(limited, 400, 5), basic, True))
        ' Still 2 lines: the refused line was never stored.
        Assert.Equal(2, inv.GetDetailList().Count)
        ' With SetSyoguksn(True), the same count of 5 passes and the line is stored as the third.
        limited.SetSyoguksn(True)
        inv.AddDetail(NewDetail(limited, 400, 5), basic, True)
        Assert.Equal(3, inv.GetDetailList().Count)
    End Sub

    <Fact>
    Public Sub RemovingTheAdditionLinesRenumbersTheRest()
        ' Each of the three removals renumbers as RemoveDetail does, so a seq finds its line again.
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        ' Base lines and the three kinds of additions alternate, so each removal leaves gaps that
        ' renumbering has to close.
        For Each line As DetailInfo In {NewLine("11", "1111", 400, 1), NewAddition("11", "S"c), NewLine("11", "1211", 250, 1),
                                        NewAddition("11", "T"c), NewLine("11", "2111", 300, 1), NewAddition("11", "B"c),
                                        NewLine("11", "2211", 200, 1)}
            inv.AddDetail(line, basic, True)
        Next
        Dim seqs = Function() inv.GetDetailList().Cast(Of DetailInfo)().Select(Function(d) d.GetServiceItemCode() & ":" & d.GetDetailSeq())
        ' Removes the "S" addition only, and the six lines left are renumbered 1 to 6.
        inv.RemoveAllDetailForSyoguksn()
        Assert.Equal({"1111:1", "1211:2", "6T00:3", "2111:4", "6B00:5", "2211:6"}, seqs())
        ' Removes the "T" addition (item 6T00), and the lines after it shift down by one.
        inv.RemoveAllDetailForTktSyoguksn()
        Assert.Equal({"1111:1", "1211:2", "2111:3", "6B00:4", "2211:5"}, seqs())
        ' Removes 6B00, the last addition, leaving the four base lines numbered 1 to 4.
        inv.RemoveAllDetailInfoForBaseUpksn()
        Assert.Equal({"1111:1", "1211:2", "2111:3", "2211:4"}, seqs())
        ' GetDetail(4) reaches 2211 because its seq was rewritten from 7 down to 4 over the three
        ' removals.
        Assert.Equal("2211", inv.GetDetail(4).GetServiceItemCode())
    End Sub

    <Fact>
    Public Sub CheckWithBasicInfoNeedsDeathReasonLeavingDateAndStartDate()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()

        Dim nurse As CareService = NewCareService("13", "1111", 500)
        ' Remarks "05" on kind 13 is refused outright with WKB031.
        nurse.SetRemarksCondition("05")
        AssertInvoiceError(Message("WKB031"), Sub() inv.CheckBeforeAdd(nurse, basic))
        ' Remarks "24" needs a discontinuance reason in basic info, and without one WKN161 is
        ' raised.
        nurse.SetRemarksCondition("24")
        AssertDataError("WKN161", Sub() inv.CheckBeforeAdd(nurse, basic))
        ' Reason "4" meets that need, so the next call returns without throwing.
        basic.SetDiscontinuaranceReason("4")
        inv.CheckBeforeAdd(nurse, basic)

        Dim facility As CareService = NewCareService("33", "1111", 500)
        ' Kind 33 with remarks "05" needs a leaving-hospital date: a missing date and 20240501
        ' both give WKN162, while 20240415 passes.
        facility.SetRemarksCondition("05")
        AssertDataError("WKN162", Sub() inv.CheckBeforeAdd(facility, basic))
        basic.SetLeavingHospitalYmd("20240501")
        AssertDataError("WKN162", Sub() inv.CheckBeforeAdd(facility, basic))
        basic.SetLeavingHospitalYmd("20240415")
        inv.CheckBeforeAdd(facility, basic)

        ' welfare-equipment lending with an area adder needs a start date in the month (WKB062 alike)
        inv.AddDetail(NewDetail(NewCareService("17", "1001", 1000), 100), basic, True)
        Dim lend As CareService = NewCareService("17", "8001")
        ' With only the special area adder set, the lending adder is refused with WKB013 even
        ' though base item 1001 is already stored.
        lend.GetSearchConfiguration().SetSpecialAreaAdder("2")
        AssertInvoiceError(Message("WKB013"), Sub() inv.CheckBeforeAdd(lend, basic))
        lend.GetSearchConfiguration().SetSpecialAreaAdder("")
        ' Switching to the area setting "2" moves the check to the start date: 20240310 gives
        ' WKB063 and 20240405 passes.
        lend.GetSearchConfiguration().SetAreaivision("2")
        basic.SetStartYmd("20240310")
        AssertInvoiceError(Message("WKB063"), Sub() inv.CheckBeforeAdd(lend, basic))
        basic.SetStartYmd("20240405")
        inv.CheckBeforeAdd(lend, basic)
    End Sub

    <Fact>
    Public Sub AddersMayNotRepeatAndNeedTheirBaseItem()
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetStartYmd("20240401")
        Dim inv As New DetailInfoInvoice()
        Dim lend As CareService = NewCareService("17", "8001")
        ' The area setting "2" makes 8001 an adder, and no kind-17 base item is stored yet.
        lend.GetSearchConfiguration().SetAreaivision("2")
        ' kind 17 adder 8001 needs base item "10" & "01"
        AssertInvoiceError(Message("WKB064", "17", "1001"), Sub() inv.CheckBeforeAdd(lend, basic))
        inv.AddDetail(NewDetail(NewCareService("17", "1001", 1000), 100), basic, True)
        ' The adder line with 0 units is stored, and after that a second 8001 is refused with
        ' WKB040.
        inv.AddDetail(NewDetail(lend, 0), basic, True)
        AssertInvoiceError(Message("WKB040", "17", "8001"), Sub() inv.CheckBeforeAdd(lend, basic))
        ' plain items may repeat
        inv.CheckBeforeAdd(NewCareService("17", "1001"), basic)
    End Sub

    <Fact>
    Public Sub CheckUnitageRefusesNegativeOnPlainItemsAndMoreThanTheSyntheticUnit()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 500)
        ' -10 units on an item with a positive master gives WKB035, and 501 units over the
        ' synthetic unit of 500 give WKB034.
        AssertInvoiceError(Message("WKB035"), Sub() inv.AddDetail(NewDetail(service, -10), basic, True))
        AssertInvoiceError(Message("WKB034"), Sub() inv.AddDetail(NewDetail(service, 501), basic, True))
        ' Unitage type "04" lifts the upper bound, so the same 501 units are accepted.
        service.SetUnitageType("04")
        inv.AddDetail(NewDetail(service, 501), basic, True)
        ' a reduction item (negative master) may be negative down to its master
        Dim reduction As CareService = NewCareService("11", "6111", -50)
        inv.AddDetail(NewDetail(reduction, -50), basic, True)
    End Sub

    <Fact>
    Public Sub OnlyTheLendingReductionLineMayBeNegativeOnKind17()
        ' The always-true kind test in CheckUnitage refuses a plain kind-17 line with
        ' WKB035; with AndAlso the same line would still fail, as WKB038 (units -100 < slot 0).
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim lend As CareService = NewCareService("17", "1001")
        AssertInvoiceError(Message("WKB035"), Sub() inv.AddDetail(NewDetail(lend, -100), basic, True))
        ' the 業務継続計画未策定 reduction of 17/67 skips WKB035 and WKB038
        lend.GetSearchConfiguration().SetKaigoGyomuKeikakuMisakutei("2")
        ' The 業務継続計画未策定 setting caps the kind-17 synthetic unit at 0, and the -100 line is now
        ' stored.
        inv.AddDetail(NewDetail(lend, -100), basic, True)
    End Sub

    <Fact>
    Public Sub CheckLimitCountCapsCountsOrMunicipalityUnits()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 500)
        service.SetLimitCount(4)
        Dim detail As DetailInfo = NewDetail(service, 400, 4)
        ' The line's count of 4 meets the limit, but the slot-2 public count of 5 does not, and
        ' WKB030 is reported rather than the public-expense error.
        detail.SetPublicExpenseCount(5, 2)
        AssertInvoiceError(Message("WKB030"), Sub() inv.AddDetail(detail, basic, True))
        ' kind 81 (municipality benefit): the limit caps units, not counts
        Dim benefit As CareService = NewCareService("81", "1111", 400)
        ' Kind 81 reads the limit of 300 as units, so 60 units at count 5 make 300 and pass.
        benefit.SetLimitCount(300)
        inv.AddDetail(NewDetail(benefit, 60, 5), basic, True)        ' 300 units, count 5 > 4
        ' 301 units go over the 300-unit cap and give WKB049.
        AssertInvoiceError(Message("WKB049"), Sub() inv.AddDetail(NewDetail(benefit, 301), basic, True))
    End Sub

    <Fact>
    Public Sub PublicExpenseCountsAndUnitsStayWithinTheLineAndMatchForLifeInsurance()
        Dim inv As New DetailInfoInvoice()
        Dim service As CareService = NewCareService("11", "1111", 500)
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim detail As DetailInfo = NewDetail(service, 100, 2)
        ' Slot 2's public count of 3 exceeds the line's count of 2, and the slot number is the
        ' message argument.
        detail.SetPublicExpenseCount(3, 2)
        AssertInvoiceError(Message("WKB036", "2"), Sub() inv.AddDetail(detail, basic, True))
        detail = NewDetail(service, 100, 2)
        ' 100 units at count 2 make 200 service units, and 201 public units in slot 1 exceed them.
        detail.SetPublicExpenseServiceUnitage(201, 1)
        AssertInvoiceError(Message("WKB038"), Sub() inv.AddDetail(detail, basic, True))
        ' negative master: the public units may not go below the line's units
        detail = NewDetail(NewCareService("11", "6111", -50), -50)
        detail.SetPublicExpenseServiceUnitage(-60, 1)
        AssertInvoiceError(Message("WKB038"), Sub() inv.AddDetail(detail, basic, True))

        ' life insurance with one 生活保護 slot: its count and units must equal the line's
        Dim life As BasicInfo = NewBasic(NewUser(90, True))
        life.AddBasicPublicExpense(New BasicPublicExpense("12", "12345678", "1234567", 100, 0))
        detail = NewDetail(service, 100, 8)
        ' Count 5 against the line's 8 gives WKN050; at 8, units of 500 against the line's 800
        ' give WKN051, and 800 is accepted.
        detail.SetPublicExpenseCount(5, 1)
        AssertInvoiceError(Message("WKN050"), Sub() inv.AddDetail(detail, life, True))
        detail.SetPublicExpenseCount(8, 1)
        detail.SetPublicExpenseServiceUnitage(500, 1)
        AssertInvoiceError(Message("WKN051"), Sub() inv.AddDetail(detail, life, True))
        detail.SetPublicExpenseServiceUnitage(800, 1)
        inv.AddDetail(detail, life, True)
        ' with two 生活保護 slots the counts must add up (5 + 3), the units are not compared
        life.AddBasicPublicExpense(New BasicPublicExpense("54", "54123456", "7654321", 100, 0))
        ' A second public expense makes IsLifeInsuranceMore true, so the summed-count rule applies
        ' to the next line.
        Assert.True(life.IsLifeInsuranceMore())
        detail = NewDetail(service, 100, 8)
        detail.SetPublicExpenseCount(5, 1)
        detail.SetPublicExpenseCount(3, 2)
        inv.AddDetail(detail, life, True)
        ' Two stored lines, the 800-unit line and the split-count line, because each refused
        ' attempt added nothing.
        Assert.Equal(2, inv.GetDetailList().Count)
    End Sub

    <Fact>
    Public Sub UpdateChecksTheWelfareCodeMultiFloorAndDate()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim lend As CareService = NewCareService("17", "1001", 1000)
        lend.SetRemarksCondition("06")
        Dim detail As DetailInfo = NewDetail(lend, 100)
        ' Added with False, and the welfare code set afterwards is first checked by UpdateDetail.
        inv.AddDetail(detail, basic, False)
        detail.SetRecapitulationWelfareTools("99999-999999")
        Dim ex = Assert.Throws(Of InvoiceException)(Sub() inv.UpdateDetail(detail, basic))
        Assert.Equal(Message("WKB073", "17", "1001"), ex.Message)
        ' The exception carries 警告 as its dialog kind.
        Assert.Equal("警告", ex.dialogKind)
        ' AB123-456789 passes in the default month, where 99999-999999 did not.
        detail.SetRecapitulationWelfareTools("AB123-456789")
        inv.UpdateDetail(detail, basic)
        ' 201710..201805: the pattern only
        basic.SetServiceYmm("201712")
        ' Lowercase letters do not fit the pattern, giving WKB043 rather than WKB073 in this
        ' period.
        detail.SetRecapitulationWelfareTools("ab123-456789")
        AssertInvoiceError(Message("WKB043", "17", "1001"), Sub() inv.UpdateDetail(detail, basic))
        detail.SetRecapitulationWelfareTools("99999-999999")
        ' The all-digit code fits the pattern, so it passes in this period.
        inv.UpdateDetail(detail, basic)

        basic.SetServiceYmm(Ym)
        Dim room As CareService = NewCareService("53", "1111", 500)
        room.SetRemarksCondition("11")
        ' The line keeps its own kind 17 and item 1001 after SetCareService, and WKB059 reports
        ' them.
        detail.SetCareService(room)
        AssertInvoiceError(Message("WKB059", "17", "1001"), Sub() inv.UpdateDetail(detail, basic))
        detail.SetServiceKindCode("53")
        ' With the line's kind set to 53, multi-floor "1" under remarks "11" gives WK0045.
        detail.SetrecapitulationMultiFloorRoom("1")
        AssertInvoiceError(Message("WK0045", "53", "1001"), Sub() inv.UpdateDetail(detail, basic))
        room.SetRemarksCondition("19")
        detail.SetCareService(room)
        ' Remarks "19" refuses the same multi-floor value with the same message.
        AssertInvoiceError(Message("WK0045", "53", "1001"), Sub() inv.UpdateDetail(detail, basic))
    End Sub

    <Fact>
    Public Sub CheckDetailListChecksTheWholeClaim()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        ' An empty claim fails with WKB014.
        AssertInvoiceError(Message("WKB014"), Sub() inv.CheckDetailList(basic))

        ' style 04, 8 service days: 5 + 4 = 9 days > 8
        inv.AddDetail(NewDetail(NewCareService("11", "1111", 500), 400, 5), basic, True)
        inv.AddDetail(NewDetail(NewCareService("11", "1211", 500), 250, 4), basic, True)
        basic.SetServiceDays(8)
        AssertInvoiceError(Message("WKB015", "11", "8"), Sub() inv.CheckDetailList(basic))
        ' Nine service days cover the 5 + 4 days used, so the claim passes.
        basic.SetServiceDays(9)
        inv.CheckDetailList(basic)

        ' overnight counts 2 + 1 = 3 > 2 staying-out days
        Dim stay As CareService = NewCareService("21", "1111", 500)
        stay.GetControlConfiguration().SetOvernightType("1")
        basic.SetStayingOutOvernightDays(2)
        inv.AddDetail(NewDetail(stay, 100, 2), basic, True)
        inv.AddDetail(NewDetail(stay, 100, 1), basic, True)
        AssertInvoiceError(Message("WKB016", "11", "2"), Sub() inv.CheckDetailList(basic))

        ' an external-use line (kind 33, limit-managed) with a line outside limit management
        Dim external As New DetailInfoInvoice()
        ' Lines are added under the default basic info but checked under the one built with "03".
        Dim basic03 As BasicInfo = NewBasic(NewUser(), "03")
        external.AddDetail(NewDetail(NewCareService("33", "1111", 500), 400), basic, True)
        external.CheckDetailList(basic03)
        Dim off As CareService = NewCareService("51", "1111", 500)
        ' Supply limit type "0" puts this kind-51 line outside limit management, and beside the
        ' external-use line the claim fails with WKB058.
        off.GetControlConfiguration().SetSupplyLimitType("0")
        external.AddDetail(NewDetail(off, 400), basic, True)
        AssertInvoiceError(Message("WKB058"), Sub() external.CheckDetailList(basic03))

        ' style 03: a claim public expense needs a line with its count
        Dim pe As New DetailInfoInvoice()
        ' Slot 1 holds law code 12, but the only line has no public-expense count, so WKB072 names
        ' slot 1.
        basic03.AddBasicPublicExpense(New BasicPublicExpense("12", "12345678", "1234567", 100, 0))
        pe.AddDetail(NewDetail(NewCareService("11", "1111", 500), 400), basic03, True)
        AssertInvoiceError(Message("WKB072", "1"), Sub() pe.CheckDetailList(basic03))
    End Sub

    <Fact>
    Public Sub TotalServiceUnitagePerKindMustBeFrom1To999999()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice()
        Dim check As IDetailInfoInvoice = inv
        inv.AddDetail(NewDetail(NewCareService("11", "1111", 500), 400), basic, False)
        inv.AddDetail(NewDetail(NewCareService("11", "1211", 500), 250), basic, False)
        check.CheckTotalServiceUnitage(basic)                              ' 400 + 250 = 650
        ' Kind 15 totals -50, below 1, so WKB017 names kind 15 while kind 11 at 650 stays valid.
        inv.AddDetail(NewDetail(NewCareService("15", "6111", -50), -50), basic, False)
        AssertInvoiceError(Message("WKB017", "15"), Sub() check.CheckTotalServiceUnitage(basic))
        inv.AddDetail(NewDetail(NewCareService("15", "1111", 500), 50), basic, False)
        AssertInvoiceError(Message("WKB017", "15"), Sub() check.CheckTotalServiceUnitage(basic)) ' -50 + 50 = 0
        Dim big As DetailInfo = NewDetail(NewCareService("13", "1111", 500), 1)
        ' Setting the service units straight to 1,000,000 on a 1-unit line pushes kind 13 past
        ' 999,999 and gives WKB018.
        big.SetServiceUnitage(1000000)
        inv.AddDetail(big, basic, False)
        AssertInvoiceError(Message("WKB018", "13"), Sub() check.CheckTotalServiceUnitage(basic))
    End Sub

End Class
