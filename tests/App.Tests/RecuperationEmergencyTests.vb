''' <summary>Job 11: 緊急時施設療養費 (record 03), its pages, CSV and CalcTotal mode 1.</summary>
Public Class RecuperationEmergencyTests

    ''' <summary>
    ''' Builds an invoice around a single record, setting only its total units and the units of
    ''' public-expense slot 1.
    ''' </summary>
    Private Shared Function Record(total As Long, pe1Units As Long) As RecuperationEmergencyInvoice
        Dim r As New RecuperationEmergency
        r.SetTreatmentEmergencyTotal(total)
        r.SetPublicExpenseServiceUnits(pe1Units, 1)
        Dim recInv As New RecuperationEmergencyInvoice
        recInv.SetRecuperationEmergency(r)
        Return recInv
    End Function

    <Fact>
    Public Sub Mode1PutsTheRecordIntoTheKindTotalAtTenYenAUnit()
        Dim basic = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice
        Dim t = FacilityClaim(basic, inv)
        Dim recInv = Record(500, 0)
        ' The record is attached to the kind node before CalcTotal is called with mode 1. The
        ' record invoice is also passed as CalcTotal's fourth argument.
        CType(recInv, IRecuperationEmergencyInvoice).SetRecuperationToTotalInfo(t)
        inv.CalcTotal(t, basic, 1, recInv, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The results are read back from the invoice by kind "51" rather than from t.
        Dim stored = inv.GetTotal("51")
        ' 500 units × 10 = 5000: insurance floor(5000 × 0.9) = 4500, user 500.
        Assert.Equal(500, stored.GetInsuranceTradingVolumeUnitPrice())
        Assert.Equal(4500, stored.GetInsuranceTradingVolumeAmountClaimed())
        Assert.Equal(500, stored.GetInsuranceTradingVolumeUserWeightedAmount())
        ' The mode 0 money stays: floor(800 × 10.72) = 8576, insurance floor(7718.4) = 7718, user 858.
        Assert.Equal(7718, stored.GetInsuranceAmountClaimed())
        Assert.Equal(858, stored.GetInsuranceUserWeightedAmount())
    End Sub

    <Fact>
    Public Sub Mode1PublicExpenseTakesTheUserShareAndIsCheckedOnTheRecord()
        Dim basic = NewBasic(NewUser())
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "1234567", 100, 0))
        Dim inv As New DetailInfoInvoice
        Dim t = FacilityClaim(basic, inv)
        Dim recInv = Record(500, 500)
        CType(recInv, IRecuperationEmergencyInvoice).SetRecuperationToTotalInfo(t)
        inv.CalcTotal(t, basic, 1, recInv, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim stored = inv.GetTotal("51")
        ' PE1 at 100 on all 500 units: PE1 = 5000 - 4500 = 500, user 0.
        Assert.Equal(4500, stored.GetInsuranceTradingVolumeAmountClaimed())
        ' Slot 1 takes what insurance leaves of the 5000 yen, 5000 − 4500 = 500, so nothing
        ' remains for the user.
        Assert.Equal(500, stored.GetPublicExpenseTradingVolumeAmountClaimed(1))
        Assert.Equal(0, stored.GetInsuranceTradingVolumeUserWeightedAmount())

        ' PE1 units 600 on a record of 500: WKB047 with the screen name of mode 1, excess 600 - 500 = 100.
        Dim overInv = Record(500, 600)
        ' The over-claiming record is attached to the same node t that the previous CalcTotal
        ' already used.
        CType(overInv, IRecuperationEmergencyInvoice).SetRecuperationToTotalInfo(t)
        Dim ex = Assert.Throws(Of InvoiceException)(Sub() inv.CalcTotal(t, basic, 1, overInv, Nothing, Nothing, Nothing, Nothing, Nothing))
        Assert.Equal("公費内訳の公費対象単位数の合計がサービス単位数を超えています。", ex.Message)
        ' Data(1) carries an ArrayList of the mode as an Integer and the excess as a Long. The
        ' element types matter, since an Integer 100 would not equal 100L.
        Assert.Equal(New Object() {1, 100L}, CType(ex.Data(1), ArrayList).ToArray())
    End Sub

    ''' <summary>
    ''' Sets only the two day counts. Every other field keeps its default, which later shows as
    ''' blank columns in the CSV.
    ''' </summary>
    Private Shared Function Page(houseCallDays As Short, hospitalDays As Short) As RecuperationEmergencyDetail
        Dim d As New RecuperationEmergencyDetail
        d.SetHouseCallDays(houseCallDays)
        d.SetHospitalDays(hospitalDays)
        Return d
    End Function

    <Fact>
    Public Sub PagesAreNumberedInOrderAndRenumberedAfterARemoval()
        Dim recInv As New RecuperationEmergencyInvoice
        ' AddDetail returns the sequence number it assigns, counting 1, 2, 3 in the order pages
        ' are added.
        Assert.Equal(1S, recInv.AddDetail(Page(3, 2)))
        Assert.Equal(2S, recInv.AddDetail(Page(1, 0)))
        Assert.Equal(3S, recInv.AddDetail(Page(4, 5)))
        Assert.Equal(8, recInv.GetTotalHouseCallDays())   ' 3 + 1 + 4
        Assert.Equal(7, recInv.GetTotalHospitalDays())    ' 2 + 0 + 5

        ' Removing page 2 moves the later pages down one place. The page with 4 house-call days
        ' becomes seq 2, and the next page added gets seq 3.
        recInv.RemoveDetail(recInv.GetDetail(2))
        Dim moved = recInv.GetDetail(2)
        Assert.Equal(2S, moved.GetSeqNo())
        Assert.Equal(4S, moved.GetHouseCallDays())
        Assert.Equal(3S, recInv.AddDetail(Page(10, 0)))

        Dim first = recInv.GetDetail(1)
        first.SetHouseCallDays(6)
        ' UpdateDetail replaces the stored page that has the same seq, and the day totals are
        ' recomputed: 6 + 4 + 10 = 20.
        recInv.UpdateDetail(first)
        Assert.Equal(20, recInv.GetTotalHouseCallDays())  ' 6 + 4 + 10
        ' The list is zero-based, so index 2 is the third page, the one added last.
        Assert.Equal(10S, CType(recInv.GetDetailList()(2), RecuperationEmergencyDetail).GetHouseCallDays())

        ' a page got from the invoice is a copy down to its wound names
        first.SetWoundName("骨折", 1)
        Assert.Equal("", recInv.GetDetail(1).GetWoundName(1))

        ' a page whose seq is past the end
        moved.SetSeqNo(4)
        ' A page whose seq is past the last stored page raises a BusinessException instead of
        ' being added.
        Assert.Equal("更新する情報が存在しません。", Assert.Throws(Of Business.BusinessException)(Sub() recInv.UpdateDetail(moved)).Message)   ' EKB001
    End Sub

    <Fact>
    Public Sub SummaryAndPageRecordsHaveFortyFields()
        ' Each setter gets a distinct value so the expected CSV shows which column it lands in.
        ' The total 550 is written as set, not summed from the parts.
        Dim r As New RecuperationEmergency
        r.SetTreatmentEmergencyUnits(400)
        r.SetTreatmentEmergencyDays(2)
        r.SetTreatmentEmergencySubTotal(3000)
        r.SetRehabilitationUnits(10)
        r.SetTreatmentUnits(20)
        r.SetOperationUnits(30)
        r.SetAnesthetizingUnits(40)
        r.SetRadiationTherapyUnits(50)
        r.SetTreatmentEmergencyTotal(550)
        Dim d = Page(3, 2)
        d.SetWoundName("骨折", 1)
        d.SetStartDate("20240401", 1)
        d.SetHouseCallMedicalInstitutionName("A病院")
        d.SetMedicalInstitutionHospitalName("B病院")
        d.SetRecapitulation("摘要", 1)
        Dim recInv As New RecuperationEmergencyInvoice
        recInv.AddDetail(d)
        ' page1 is taken back from the invoice so that it carries seq 1, which its CSV writes as
        ' the quoted "01".
        Dim page1 = recInv.GetDetail(1)
        ' Nineteen empty quoted fields, each followed by a comma, fill the remark columns after
        ' the first remark in both expected lines.
        Dim blanks19 = String.Concat(Enumerable.Repeat(""""",", 19))

        ' 99, 3 names, 3 dates, days 3 / name / days 2 / name, 8 sums, 20 remarks, total.
        Assert.Equal("99,""骨折"","""","""",""20240401"","""","""",3,""A病院"",2,""B病院"",400,2,3000,10,20,30,40,50,""摘要""," & blanks19 & "550",
                     r.GetCSVData(page1, recInv.GetTotalHouseCallDays(), recInv.GetTotalHospitalDays()))
        ' The page writes its seq and texts; the day and sum columns stay blank.
        Assert.Equal("""01"",""骨折"","""","""",""20240401"","""","""","""",""A病院"","""",""B病院""," & String.Concat(Enumerable.Repeat(""""",", 8)) &
                     """摘要""," & blanks19 & """""", page1.GetCSVData())
    End Sub

End Class
