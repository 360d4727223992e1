''' <summary>
''' Job 17: the detail subsets and yes/no questions that other outputs ask of a claim.
''' </summary>
Public Class DetailSubsetTests

    ''' <summary>A line of 100 units whose service master row the caller may adjust first.</summary>
    Private Shared Function Line(ByVal kind As String, ByVal item As String, Optional ByVal adjust As Action(Of CareService) = Nothing) As DetailInfo
        Dim service As CareService = NewCareService(kind, item, 100)
        If adjust IsNot Nothing Then adjust(service)
        Return NewDetail(service, 100)
    End Function

    Private Shared Function NewInvoice(ByVal basic As BasicInfo, ByVal ParamArray lines() As DetailInfo) As DetailInfoInvoice
        Dim inv As New DetailInfoInvoice()
        For Each detail As DetailInfo In lines
            inv.AddDetail(detail, basic, True)
        Next
        Return inv
    End Function

    Private Shared Function Items(ByVal lines As IList) As String()
        Return lines.Cast(Of DetailInfo)().Select(Function(d) If(d Is Nothing, "-", d.GetServiceItemCode())).ToArray()
    End Function

    <Fact>
    Public Sub EmergencyAndRoomLinesAreSelectedByTheirControlConfigurationWithoutAdditions()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim addition As DetailInfo = Line("51", "6100", Sub(s)
                                                            s.SetSyoguksn(True)
                                                            s.GetControlConfiguration().SetEmergencyCalcType("1")
                                                            s.GetControlConfiguration().SetServiceRoomType("1")
                                                        End Sub)
        Dim inv As DetailInfoInvoice = NewInvoice(basic,
            Line("51", "5111", Sub(s) s.GetControlConfiguration().SetEmergencyCalcType("1")),
            Line("51", "5112", Sub(s) s.GetControlConfiguration().SetEmergencyCalcType("2")),
            Line("51", "5113", Sub(s) s.GetControlConfiguration().SetServiceRoomType("1")),
            Line("51", "5114"), addition)

        Assert.Equal({"5111"}, Items(inv.GetEmergencyTreatmentDetail()))
        Assert.Equal({"5112"}, Items(inv.GetEmergencyTreatmentDetailSyotei()))
        Assert.True(inv.ExistsEmergencyDetail())
        ' The room-type lines are the stored lines themselves.
        Dim room As IList = inv.GetImprisonedPersonDetail()
        Assert.Equal({"5113"}, Items(room))
        CType(room(0), DetailInfo).SetUserCost(7)
        Assert.Equal(7, inv.GetDetail(3).GetUserCost())

        ' An emergency addition alone does not make an emergency claim.
        Assert.False(NewInvoice(basic, Line("51", "5114"), addition).ExistsEmergencyDetail())
    End Sub

    <Fact>
    Public Sub PrintListTakesTheLinesWithoutAnOfficeAndResidenceListTheOthers()
        ' "000000" and an empty office both mean the claiming office (record 02); only a line at
        ' another insurer's office (record 14) is a residence line.
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim noOffice As DetailInfo = Line("11", "1112")
        noOffice.SetUserAddress("")
        Dim elsewhere As DetailInfo = Line("11", "1113")
        elsewhere.SetUserAddress("131012")
        Dim inv As DetailInfoInvoice = NewInvoice(basic, Line("11", "1111"), noOffice, elsewhere)

        Assert.Equal({"02", "02", "14"}, inv.GetDetailList().Cast(Of DetailInfo)().Select(Function(d) d.GetRecordKindCode()))
        Assert.Equal({"1111", "1112"}, Items(inv.GetPrintDetailInfoList()))
        Assert.Equal({"1113"}, Items(inv.GetResidenceList()))
        Assert.Equal("131012", inv.GetResidenceDetail(3).GetUserAddress())
    End Sub

    <Fact>
    Public Sub ExistsQuestionsLookAtTheBaseLinesOnly()
        Dim basic As BasicInfo = NewBasic(NewUser())
        Dim outsideLimit As Action(Of CareService) = Sub(s) s.GetControlConfiguration().SetSupplyLimitType("0")
        Dim byFacility As Action(Of CareService) = Sub(s) s.SetFacilityTypeSyoguksnByServiceKindCode(True)

        ' Kind 33 (external use, pattern 2) under the limit with a code that is not an EPA code.
        Assert.True(NewInvoice(basic, Line("33", "1111")).ExistsExternalServiceDetail(basic))
        Assert.False(NewInvoice(basic, Line("11", "1111")).ExistsExternalServiceDetail(basic))
        Assert.True(NewInvoice(basic, Line("11", "1111", outsideLimit)).ExistsSupplyLimitOffDetail(Ym))
        Assert.False(NewInvoice(basic, Line("11", "1111")).ExistsSupplyLimitOffDetail(Ym))

        Assert.True(NewInvoice(basic, Line("11", "1111", byFacility)).ExistsFacilityTypeSyoguksnDetail())
        ' A flagged 処遇改善 line: ignored by the first question, counted by the two that skip
        ' only their own addition kind.
        Dim flaggedAddition As DetailInfo = Line("11", "6269", Sub(s)
                                                                 s.SetSyoguksn(True)
                                                                 s.SetFacilityTypeSyoguksnByServiceKindCode(True)
                                                             End Sub)
        Dim inv As DetailInfoInvoice = NewInvoice(basic, Line("11", "1111"), flaggedAddition)
        Assert.Equal({False, True, True}, {inv.ExistsFacilityTypeSyoguksnDetail(),
                                           inv.ExistsFacilityTypeTktSyoguksnDetail(),
                                           inv.ExistsFacilityTypeBaseUpksnDetail()})
    End Sub

    <Fact>
    Public Sub AdditionLookupsGiveOneEntryPerKindWithNothingWhereThereIsNone()
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetServiceDays(2)
        Dim inv As DetailInfoInvoice = NewInvoice(basic,
            Line("11", "1111"), Line("15", "1111"),
            Line("11", "6269", Sub(s) s.SetSyoguksn(True)),
            Line("15", "6278", Sub(s) s.SetTokuteiSyoguksn(True)))
        inv.CalcDetail(basic)

        ' Kinds in key order 11, 15.
        Assert.Equal({"6269", "-"}, Items(inv.GetDetailListForSyoguksn()))
        Assert.Equal({"-", "6278"}, Items(inv.GetDetailListForTokuteiSyoguksn()))
        Assert.Equal({"-", "-"}, Items(inv.GetDetailListForBaseUpksn()))
        ' Without facility types each kind is one group, so only group 1 has the addition.
        Assert.Equal({"6269", "-"}, Items(inv.GetDetailListForSyoguksn(1)))
        Assert.Equal({"-", "-"}, Items(inv.GetDetailListForSyoguksn(2)))
        Assert.Equal({"-", "6278"}, Items(inv.GetDetailListForTktSyoguksn(1)))
    End Sub

End Class
