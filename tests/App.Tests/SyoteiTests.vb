''' <summary>Job 12: 所定疾患施設療養費 (record 13) through its invoice, CSV and CalcTotal mode 3.</summary>
Public Class SyoteiTests

    <Fact>
    Public Sub Mode3PutsTheRecordTotalIntoTheKindTotal()
        Dim basic = NewBasic(NewUser())
        Dim inv As New DetailInfoInvoice
        ' FacilityClaim has already run mode 0 on one 800-unit kind 51 line, so t enters mode 3
        ' with that line's money.
        Dim t = FacilityClaim(basic, inv)

        Dim r As New RecuperationEmergencySyotei
        r.SetTreatmentEmergencyTotal(300)
        Dim syoInv As New RecuperationEmergencySyoteiInvoice
        syoInv.SetRecuperationSyoteiEmergency(r)
        ' The record's totals are copied into t before CalcTotal. Mode 3 then adds them to the
        ' kind total.
        CType(syoInv, IRecuperationEmergencySyoteiInvoice).SetRecuperationToTotalInfo(t)
        ' The Syotei invoice goes in the third invoice slot, and all other slots are Nothing.
        inv.CalcTotal(t, basic, 3, Nothing, Nothing, syoInv, Nothing, Nothing, Nothing)

        ' The stored kind total is checked, not t.
        Dim stored = inv.GetTotal("51")
        ' 300 units × 10 = 3000: insurance floor(3000 × 0.9) = 2700, user 300.
        Assert.Equal(300, stored.GetInsuranceTradingVolumeUnitPrice())
        Assert.Equal(2700, stored.GetInsuranceTradingVolumeAmountClaimed())
        Assert.Equal(300, stored.GetInsuranceTradingVolumeUserWeightedAmount())
        Assert.Equal(7718, stored.GetInsuranceAmountClaimed())   ' mode 0 kept: floor(floor(800 × 10.72) × 0.9)
    End Sub

    <Fact>
    Public Sub TheInvoiceKeepsTheSyoteiRecordAndItsFortyNineFieldLayout()
        ' Shadowing (not overriding) members: a caller of the Syotei invoice gets them all typed
        ' as Syotei, so kind 13, the Syotei fields and the 49-field records come out.
        Dim r As New RecuperationEmergencySyotei
        r.SetTreatmentEmergencyTotal(300)
        r.SetTreatmentEmergencySyoteiUnits(120)
        r.SetTreatmentEmergencySyoteiDays(3)
        r.SetTreatmentEmergencySyoteiSubTotal(1500)
        Dim syoInv As New RecuperationEmergencySyoteiInvoice
        syoInv.SetRecuperationSyoteiEmergency(r)
        Dim page As New RecuperationEmergencySyoteiDetail
        page.SetHouseCallDays(2)
        page.SetSyoteiWoundName("肺炎", 1)
        page.SetSyoteiStartDate("20240410", 1)
        syoInv.AddDetail(page)

        ' Because the member is shadowed, the record comes back typed as Syotei, so record kind 13
        ' is used.
        Dim got = syoInv.GetRecuperationEmergencySyotei()
        Assert.Equal("13", got.GetRecordKindCode())
        Dim page1 = syoInv.GetDetail(1)
        ' The summary takes the first page and the day totals summed over every page of the
        ' invoice.
        Dim summary = got.GetCSVData(page1, syoInv.GetTotalHouseCallDays(), syoInv.GetTotalHospitalDays())
        ' Splitting on commas works here only because no field holds a comma.
        Assert.Equal(49, summary.Split(","c).Length)
        ' ... field 40 the base total, 41-46 other-facility names and dates, then units, days, sub-total.
        Assert.EndsWith(",300,""肺炎"","""","""",""20240410"","""","""",120,3,1500", summary)
        Assert.StartsWith("99,", summary)
        Dim detail = page1.GetCSVData()
        Assert.Equal(49, detail.Split(","c).Length)
        ' Where the summary writes the base total, the detail writes an empty quoted field. It
        ' also writes three empty fields where the summary writes units, days and sub-total.
        Assert.EndsWith(","""",""肺炎"","""","""",""20240410"","""","""","""","""",""""", detail)
        Assert.StartsWith("""01"",", detail)
    End Sub

    <Fact>
    Public Sub PagesAreRenumberedAfterARemoval()
        Dim syoInv As New RecuperationEmergencySyoteiInvoice
        For Each days As Short In {3S, 1S, 4S}
            Dim page As New RecuperationEmergencySyoteiDetail
            page.SetHouseCallDays(days)
            page.SetHospitalDays(1)
            syoInv.AddDetail(page)
        Next
        ' Removing the 3-day page leaves the 1-day and 4-day pages, renumbered 1 and 2.
        syoInv.RemoveDetail(syoInv.GetDetail(1))
        Assert.Equal(1S, syoInv.GetDetail(1).GetSeqNo())
        Assert.Equal(5, syoInv.GetTotalHouseCallDays())   ' 1 + 4
        Assert.Equal(2, syoInv.GetTotalHospitalDays())    ' 1 + 1
        ' The next page is numbered one past the remaining count.
        Assert.Equal(3S, syoInv.AddDetail(New RecuperationEmergencySyoteiDetail))

        ' the stored page keeps its own other-facility wound names
        Dim copy = syoInv.GetDetail(1)
        copy.SetSyoteiWoundName("骨折", 1)
        ' GetDetail returns a copy, so changing it leaves the stored page's names empty.
        Assert.Equal("", syoInv.GetDetail(1).GetSyoteiWoundName(1))
        copy.SetSeqNo(4)
        ' UpdateDetail matches on sequence number, and no page has number 4.
        Assert.Equal("更新する情報が存在しません。", Assert.Throws(Of Business.BusinessException)(Sub() syoInv.UpdateDetail(copy)).Message)   ' EKB001
    End Sub

End Class
