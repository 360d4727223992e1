''' <summary>Job 13: 特定診療費 (record 04): the line list, PE assignment, CalcTotal mode 2 and the CSV records.</summary>
Public Class SpecificConsultationTests

    Private Shared Function Line(name As String, unitage As Integer, count As Short, Optional idNo As String = "") As SpecificConsultation
        Dim s As New SpecificConsultation
        s.SetWoundName(name)
        s.SetIdentificationNo(idNo)
        s.SetUnitage(unitage)
        s.SetServiceCount(count)
        s.SetServiceUnitage(unitage * count)
        Return s
    End Function

    ''' <summary>Lines 50 × 4 = 200 and 30 × 2 = 60 on a kind 51 claim; runs mode 0, then mode 2 as a caller does.</summary>
    Private Shared Function RunMode2(basic As BasicInfo, ByRef consInv As SpecificConsultationInvoice) As TotalInfo
        Dim inv As New DetailInfoInvoice
        Dim t = FacilityClaim(basic, inv)
        consInv = New SpecificConsultationInvoice
        consInv.AddConsultation(Line("褥瘡", 50, 4, "0012"))
        consInv.AddConsultation(Line("感染対策", 30, 2))
        consInv.UpdatePublicExpenseConsultation(basic)
        CType(consInv, ISpecificConsultationInvoice).SetConsultationToTotalInfo(t)
        inv.CalcTotal(t, basic, 2, Nothing, consInv, Nothing, Nothing, Nothing, Nothing)
        Return inv.GetTotal("51")
    End Function

    <Fact>
    Public Sub Mode2ChargesTheLinesAtTenYenAUnit()
        Dim consInv As SpecificConsultationInvoice = Nothing
        Dim t = RunMode2(NewBasic(NewUser()), consInv)
        ' 260 units × 10 = 2600: insurance floor(2600 × 0.9) = 2340, user 260.
        Assert.Equal(260, t.GetInsuranceTradingVolumeUnitPrice())
        Assert.Equal(2340, t.GetInsuranceTradingVolumeAmountClaimed())
        Assert.Equal(260, t.GetInsuranceTradingVolumeUserWeightedAmount())
        Assert.Equal(7718, t.GetInsuranceAmountClaimed())   ' mode 0 kept: floor(floor(800 × 10.72) × 0.9)
    End Sub

    <Fact>
    Public Sub PublicExpenseAt100TakesTheUserShare()
        Dim basic = NewBasic(NewUser())
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "1234567", 100, 0))
        Dim consInv As SpecificConsultationInvoice = Nothing
        Dim t = RunMode2(basic, consInv)
        Assert.Equal(4S, consInv.GetSpecificConsultation(1).GetPublicExpenseCount(1))
        Assert.Equal(260, consInv.GetTotalPublicExpenseServiceUnitage(1))   ' 200 + 60
        ' PE1 = 2600 - 2340 = 260, user 0.
        Assert.Equal(2340, t.GetInsuranceTradingVolumeAmountClaimed())
        Assert.Equal(260, t.GetPublicExpenseTradingVolumeAmountClaimed(1))
        Assert.Equal(0, t.GetInsuranceTradingVolumeUserWeightedAmount())
    End Sub

    <Fact>
    Public Sub EachLineGoesToTheFirstPublicExpenseOfTheHighestRate()
        ' Unlike the detail lines (UpdatePublicExpenseDetailInfo stops at PE1), the scan goes on
        ' past a PE at the insurance rate: PE1 at 90 is skipped, PE2 at 100 taken, PE3 at 100 is
        ' not higher than 100 and stays empty.
        Dim basic = NewBasic(NewUser())
        For Each rate As Short In {90S, 100S, 100S}
            basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "1234567", rate, 0))
        Next
        Dim consInv As SpecificConsultationInvoice = Nothing
        Dim t = RunMode2(basic, consInv)
        Assert.Equal(0, consInv.GetTotalPublicExpenseServiceUnitage(1))
        Assert.Equal(260, consInv.GetTotalPublicExpenseServiceUnitage(2))
        Assert.Equal(0, consInv.GetTotalPublicExpenseServiceUnitage(3))
        ' PE2 = 2600 - 2340 - 0 = 260, user 0.
        Assert.Equal(260, t.GetPublicExpenseTradingVolumeAmountClaimed(2))
        Assert.Equal(0, t.GetInsuranceTradingVolumeUserWeightedAmount())
    End Sub

    <Fact>
    Public Sub LinesAreNumberedListedByNameAndSummed()
        Dim consInv As New SpecificConsultationInvoice
        Assert.Equal(1S, consInv.AddConsultation(Line("褥瘡", 50, 4)))
        Assert.Equal(2S, consInv.AddConsultation(Line("感染対策", 30, 2)))
        Assert.Equal(3S, consInv.AddConsultation(Line("褥瘡", 10, 1)))
        Assert.Equal(New Object() {"感染対策", "褥瘡"}, consInv.GetWoundNameList().Cast(Of Object).ToArray())
        Assert.Equal(270, consInv.GetTotalServiceUnitage())   ' 200 + 60 + 10

        consInv.RemoveConsultation(consInv.GetSpecificConsultation(1))
        Dim first = consInv.GetSpecificConsultation(1)
        Assert.Equal("感染対策", first.GetWoundName())
        first.SetServiceUnitage(90)
        first.SetPublicExpenseServiceUnitage(90, 1)
        Assert.Equal(0, consInv.GetTotalPublicExpenseServiceUnitage(1))   ' the copy has its own slots
        consInv.UpdateConsultation(first)
        Assert.Equal(100, consInv.GetTotalServiceUnitage())   ' 90 + 10
        Assert.Equal(2S, CType(consInv.GetSpecificConsultationList()(1), SpecificConsultation).GetSeqNo())

        Dim ex = Assert.Throws(Of Business.BusinessException)(Function() consInv.GetSpecificConsultation(3))
        Assert.Equal("対象の明細情報が存在しません。", ex.Message)   ' WKB029
    End Sub

    <Fact>
    Public Sub DetailAndSummaryRecords()
        Dim s = Line("褥瘡", 50, 4, "0012")
        s.SetSeqNo(1)
        s.SetPublicExpenseCount(4, 1)
        s.SetPublicExpenseServiceUnitage(200, 1)
        s.SetRecapitulation("摘要")
        ' seq, name, id characters 3-4, unitage, count, units, blank share, 3 × (count, units, blank share), remarks.
        Assert.Equal("""01"",""褥瘡"",""12"",50,4,200,"""",4,200,"""",0,0,"""",0,0,"""",""摘要""", s.GetCSVData())
        ' The summary form writes 99 and the shares given.
        Assert.Equal("99,""褥瘡"",""12"",50,4,200,260,4,200,30,0,0,0,0,0,0,""摘要""", s.GetCSVData(260, New Long() {0, 30, 0, 0}))
    End Sub

End Class
