''' <summary>特定入所者介護サービス費 (record 11): the details, their invoice and the totals.</summary>
Public Class SpecificImprisonedPersonTests

    ' A detail of 30 days (unless given) at the unit cost, the user paying the burden limit a day.
    ' An empty room type makes it a food item, any other a room item.
    Private Shared Function NewItem(ByVal item As String, ByVal unitCost As Integer, ByVal limit As Integer,
                                    ByVal roomType As String, Optional ByVal days As Short = 30) As SpecificImprisonedPersonDetail
        ' The room type is set on the master row's control configuration, and the invoice reads it
        ' from there when it sorts details into food days and room days.
        Dim service As CareService = NewCareService("59", item)
        service.GetControlConfiguration().SetServiceRoomType(roomType)
        Dim d As New SpecificImprisonedPersonDetail
        d.SetServiceItemCode(item)
        d.SetCareService(service)
        d.SetCostUnitPrice(unitCost)
        d.SetAmountLoadLimit(limit)
        d.SetDays(days)
        ' The amounts are worked out here and not by the detail. For the food item, cost is 1445 ×
        ' 30 = 43350, the user pays 300 × 30 = 9000, and insurance gets the rest, (1445 − 300) ×
        ' 30 = 34350.
        d.SetAmountCost(unitCost * days)
        d.SetUserWeightedAmount(limit * days)
        d.SetInsuranceAmountClaimed((unitCost - limit) * days)
        Return d
    End Function

    Private Shared Function FoodAndRoom() As SpecificImprisonedPersonInvoice
        Dim inv As New SpecificImprisonedPersonInvoice
        ' The second argument is the day limit. A detail whose days exceed it throws and is not
        ' added, as DaysOverTheLimitsAreRefused shows.
        inv.AddImprisonedPersonDetail(NewItem("5111", 1445, 300, ""), 30)
        inv.AddImprisonedPersonDetail(NewItem("5123", 1000, 370, "1"), 30)
        Return inv
    End Function

    <Fact>
    Public Sub FoodAndRoomAreTotalledAndWritten()
        Dim inv As SpecificImprisonedPersonInvoice = FoodAndRoom()
        ' The first argument is the food-day limit and the second the room-day limit. Both details
        ' have 30 days, so this passes without throwing.
        inv.CheckImprisonedPersonDetail(30, 30)

        Dim total As SpecificImprisonedPerson = inv.CalcImprisonedPerson()

        ' food 1445 × 30 = 43350 (user 300 × 30 = 9000, insurance 34350);
        ' room 1000 × 30 = 30000 (user 370 × 30 = 11100, insurance 18900).
        ' totals: 73350, 34350 + 18900 = 53250, 9000 + 11100 = 20100.
        Dim food As SpecificImprisonedPersonDetail = DirectCast(inv.GetImprisonedPersonDetailList()(0), SpecificImprisonedPersonDetail)
        ' The shared fields are kind, item, unit cost, burden limit and days, three unset zeros,
        ' then cost and insurance, three more zeros, and the user amount.
        Dim fields As String = """59"",""5111"",1445,300,30,0,0,0,43350,34350,0,0,0,9000,"
        ' The detail form starts with "01" and ends with eleven empty quoted fields and a closing
        ' empty field.
        Assert.Equal("""01""," & fields & String.Concat(Enumerable.Repeat(""""",", 11)) & """""", food.GetCSVData())
        ' The summary form reuses the food detail's fields after "99". It then writes the cost,
        ' insurance and user totals of both items and nine zeros.
        Assert.Equal("""99""," & fields & "73350,53250,20100,0,0,0,0,0,0,0,0,0", total.GetCSVData(food))
        ' The invoice keeps the totals that CalcImprisonedPerson worked out.
        Assert.Equal(20100L, inv.GetImprisonedPerson().GetUserWeightedAmountTotal())
    End Sub

    <Fact>
    Public Sub DaysOverTheLimitsAreRefused()
        Dim inv As SpecificImprisonedPersonInvoice = FoodAndRoom()

        ' a detail of 31 days against a limit of 30 is not stored
        Dim add As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.AddImprisonedPersonDetail(NewItem("5111", 1445, 300, "", 31), 30))
        ' The message names the detail as kind-item and includes the limit passed to the add.
        Assert.Equal("59-5111の日数が限度の30日を超えています。", add.Message)
        ' The refused detail left the list unchanged.
        Assert.Equal(2, inv.GetImprisonedPersonDetailList().Count)
        ' 30 food days against 29, then 30 room days against 29
        Dim food As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.CheckImprisonedPersonDetail(29, 30))
        ' Each limit is checked only against the days of its own item type. Food days of 30 break
        ' a food limit of 29, while the room limit of 30 still holds.
        Assert.Equal("食費コードの日数が限度の29日を超えています。", food.Message)
        Dim room As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.CheckImprisonedPersonDetail(30, 29))
        Assert.Equal("居住費コードの日数が限度の29日を超えています。", room.Message)
    End Sub

    <Fact>
    Public Sub RemovingRenumbersAndUpdateReplacesBySequence()
        Dim inv As SpecificImprisonedPersonInvoice = FoodAndRoom()
        ' This third detail gets sequence 3 and has 10 days.
        inv.AddImprisonedPersonDetail(NewItem("5124", 1000, 370, "1", 10), 30)

        ' Removing sequence 2 (item 5123) moves 5124 up to sequence 2.
        inv.RemoveImprisonedPersonDetail(inv.GetImprisonedPersonDetail(2))
        Dim changed As SpecificImprisonedPersonDetail = NewItem("5125", 1000, 370, "1", 5)
        changed.SetRecordSeqNo(2)
        ' The update finds its target by record sequence number, so it replaces 5124. It runs the
        ' same 30-day check as an add.
        inv.UpdateImprisonedPersonDetail(changed, 30)

        ' 5111, 5123, 5124 → remove seq 2 → 5111 (1), 5124 (2) → seq 2 becomes 5125 of 5 days
        Dim list As IList = inv.GetImprisonedPersonDetailList()
        Assert.Equal(2, list.Count)
        Assert.Equal("5125", DirectCast(list(1), SpecificImprisonedPersonDetail).GetServiceItemCode())
        Assert.Equal(CShort(2), DirectCast(list(1), SpecificImprisonedPersonDetail).GetRecordSeqNo())
        ' costs 43350 + 1000 × 5
        Assert.Equal(48350L, inv.CalcImprisonedPerson().GetCostAmountTotal())
    End Sub

    <Fact>
    Public Sub StoredDetailKeepsItsServiceKind()
        ' a preventive (69) item stays 69 once stored and listed
        Dim inv As New SpecificImprisonedPersonInvoice
        Dim d As SpecificImprisonedPersonDetail = NewItem("5111", 1445, 300, "")
        ' This overrides, on the detail, the kind 59 taken from the master row.
        d.SetServiceKindCode("69")
        inv.AddImprisonedPersonDetail(d, 30)

        Dim listed As SpecificImprisonedPersonDetail = DirectCast(inv.GetImprisonedPersonDetailList()(0), SpecificImprisonedPersonDetail)
        Assert.StartsWith("""01"",""69"",""5111"",", listed.GetCSVData())
        Dim stored As SpecificImprisonedPersonDetail = inv.GetImprisonedPersonDetail(1)
        stored.SetDays(31)
        ' The update is refused against the 30-day limit, and the message uses the detail's own
        ' kind 69, not the master's 59.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.UpdateImprisonedPersonDetail(stored, 30))
        Assert.Equal("69-5111の日数が限度の30日を超えています。", ex.Message)
    End Sub

End Class
