Imports Business.Util.Resource

''' <summary>社会福祉法人軽減 (record 12): CreateReduction on a computed claim, and its store.</summary>
Public Class ReductionTests

    ' A claim of the login office 1310100001 built as a caller does: one line per kind
    ' (400 units, then 250 units for the first kind), totals calculated, then the reduction.
    Private Shared Function NewClaim(ByVal basic As BasicInfo, ByVal ParamArray kinds() As String) As DetailInfoInvoice
        basic.SetServiceDays(8)
        Dim inv As New DetailInfoInvoice()
        For Each kind As String In kinds
            inv.AddDetail(NewDetail(NewCareService(kind, "1111", 400), 400, userCost:=429), basic, True)
        Next
        inv.AddDetail(NewDetail(NewCareService(kinds(0), "1112", 250), 250, userCost:=268), basic, True)
        For Each t As TotalInfo In inv.CalcDetail(basic)
            t.SetPlanUnits(16765)
            Dim k As String = t.GetServiceKindCode()
            inv.CalcTotal(t, basic, 0, Nothing, Nothing, Nothing, inv.GetDetailForSyoguksn(k),
                          inv.GetDetailForTokuteiSyoguksn(k), inv.GetDetailForBaseUpksn(k))
        Next
        Return inv
    End Function

    ' A user with a reduction record of 250 per mille from 2023-04.
    Private Shared Function ReducedUser() As User
        Dim user As User = NewUser()
        Dim record As New UserSocialWelfareReduction
        record.SetStartDate("20230401")
        record.SetReductionRate(250)
        record.SetClaimInsuranceNo("131011")
        record.SetReferenceColumn("軽減")
        user.AddUserSocialWelfareReduction(record)
        Return user
    End Function

    ' Food (item 5111) 9000 yen and room (item 5123) 11100 yen user amounts.
    Private Shared Function FoodAndRoom() As IList
        Dim list As New ArrayList
        For Each pair As String() In {New String() {"5111", "9000"}, New String() {"5123", "11100"}}
            Dim d As New SpecificImprisonedPersonDetail
            d.SetServiceItemCode(pair(0))
            d.SetUserWeightedAmount(CLng(pair(1)))
            list.Add(d)
        Next
        Return list
    End Function

    <Fact>
    Public Sub CreateReductionReducesTheUserShareAtTheRatePerMille()
        Dim basic As BasicInfo = NewBasic(ReducedUser())
        Dim inv As DetailInfoInvoice = NewClaim(basic, "15")

        Dim list As IList = inv.GetTotalInfoInvoice().CreateReduction(basic, FoodAndRoom())

        ' kind 15: user share 697 (sanity claim); 697 × 250 / 1000 = 174.25 → 174, after 523.
        ' specific: 9000 + 11100 = 20100; 20100 × 250 / 1000 = 5025.
        Dim r As ReductionInfo = DirectCast(list(0), ReductionInfo)
        Assert.Equal(1, list.Count)
        Assert.Equal("250,""15"",697,174,523,""軽減""", r.GetCSVData())
        Assert.Equal(20100L, r.GetSpecificUserWeightedTotal())
        Assert.Equal(5025L, r.GetSpecificAmountReduction())
        Assert.Equal("131011", inv.GetReductionInfoInvoice().GetReduction("15").GetClaimInsuranceNo())
    End Sub

    <Fact>
    Public Sub PublicAssistanceLimitsTheSpecificReductionToRoomItems()
        Dim basic As BasicInfo = NewBasic(ReducedUser())
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131011", "1234567", 100, 0))
        Dim inv As DetailInfoInvoice = NewClaim(basic, "15")

        Dim r As ReductionInfo = DirectCast(inv.GetTotalInfoInvoice().CreateReduction(basic, FoodAndRoom())(0), ReductionInfo)

        ' law 12: food 5111 (3rd character "1") is left out, room 5123 counts:
        ' 11100 × 250 / 1000 = 2775; the specific total still holds both, 20100.
        Assert.Equal(2775L, r.GetSpecificAmountReduction())
        Assert.Equal(20100L, r.GetSpecificUserWeightedTotal())
    End Sub

    <Fact>
    Public Sub OnlyReducingServicesAreListedInKindOrder()
        Dim basic As BasicInfo = NewBasic(ReducedUser())
        ' 15, 13 and 11 lines; the office reduces 11 and 15 but not 13.
        Dim inv As DetailInfoInvoice = NewClaim(basic, "15", "13", "11")

        inv.GetTotalInfoInvoice().CreateReduction(basic, Nothing)

        Dim kinds As New List(Of String)
        For Each r As ReductionInfo In inv.GetReductionInfoInvoice().GetReductionList()
            kinds.Add(r.GetServiceKindCode())
        Next
        Assert.Equal({"11", "15"}, kinds)
    End Sub

    <Fact>
    Public Sub StoreRefusesADuplicateKindAndAnUnknownOne()
        Dim basic As BasicInfo = NewBasic(ReducedUser())
        Dim inv As DetailInfoInvoice = NewClaim(basic, "15")
        inv.GetTotalInfoInvoice().CreateReduction(basic, Nothing)
        Dim messages As UIMessageResource = UIMessageResource.GetInstance()

        ' a second run without RemoveAllReduction adds kind 15 again
        Dim dup As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.GetTotalInfoInvoice().CreateReduction(basic, Nothing))
        Assert.Equal(messages.GetUIMessage("WKB027").GetMessage(), dup.Message)
        Dim missing As Exception = Assert.ThrowsAny(Of Exception)(Sub() inv.GetReductionInfoInvoice().GetReduction("11"))
        Assert.Equal(messages.GetUIMessage("WKB028").GetMessage(), missing.Message)
    End Sub

End Class
