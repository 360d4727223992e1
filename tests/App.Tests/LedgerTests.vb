Imports Business.Ledger.MOffice

''' <summary>
''' Each test asks for the month given by Ym, which is not shown here. The expectations only hold if
''' Ym falls within the April that the dates and inline comments describe.
''' </summary>
Public Class LedgerTests

    <Fact>
    Public Sub UserRecordsAreTheOnesInForceThatMonth()
        Dim user As New User
        ' 要支援2 ends on 10 April, 要介護1 starts on 11 April, 要介護2 only in May.
        user.AddUserCareState(New UserCareState("20230401", "20240410", "13"))
        user.AddUserCareState(New UserCareState("20240411", "20240430", "21"))
        user.AddUserCareState(New UserCareState("20240501", "", "22"))
        ' The end-of-month lookup picks the record in force on the month's last day,
        ' 20240411–20240430, so it answers "21". The start-of-month lookup on the next line picks
        ' the one covering the 1st, which is "13".
        Assert.Equal("21", user.GetUserCareStateByEndOfMonth(Ym).GetCareStateCode())
        Assert.Equal("13", user.GetUserCareStateByStartOfMonth(Ym).GetCareStateCode())
        ' An empty end date leaves the record open-ended, so it answers May and any later month.
        Assert.Equal("22", user.GetUserCareStateByEndOfMonth("202405").GetCareStateCode())
        ' When no record covers the month, the lookup returns Nothing rather than raising.
        Assert.Null(user.GetUserCareStateByStartOfMonth("202303"))
        Dim preventive As New UserCareState("20240401", "", "13")
        preventive.SetStyleNo("14")
        user.AddUserCareState(preventive)
        ' The style argument narrows the search to records with that style number. The match
        ' returned is the very instance that was added, and a style that no record carries gives
        ' Nothing.
        Assert.Same(preventive, user.GetUserCareStateByEndOfMonth(Ym, "14"))
        Assert.Null(user.GetUserCareStateByEndOfMonth(Ym, "03"))

        ' Two insurances touch April (one ends, one starts), one only May.
        For Each period As String() In {New String() {"20230401", "20240415"}, New String() {"20240416", "20240531"}, New String() {"20240601", ""}}
            Dim insurance As New UserInsurance
            insurance.SetStartDate(period(0))
            insurance.SetEndDate(period(1))
            user.AddUserInsurance(insurance)
        Next
        ' An insurance counts when its period overlaps any day of the month. Both the one ending
        ' on the 15th and the one starting on the 16th touch April, while only the second reaches
        ' May.
        Assert.Equal(2, user.GetUserInsurances(Ym).Count)
        Assert.Equal(1, user.GetUserInsurances("202405").Count)
        Assert.Equal(0, user.GetUserInsurances("202303").Count)

        Dim reduction As New UserSocialWelfareReduction
        reduction.SetStartDate("20240501")
        reduction.SetReductionRate(250)
        user.AddUserSocialWelfareReduction(reduction)
        ' With no end date set, the reduction starting 20240501 answers May with its rate, but not
        ' the month before.
        Assert.Null(user.GetUserSocialWelfareReduction(Ym))
        Assert.Equal(250, user.GetUserSocialWelfareReduction("202405").GetReductionRate())
    End Sub

    <Fact>
    Public Sub CloneKeepsItsOwnUserService()
        Dim user As User = NewUser()
        Dim basic As BasicInfo = NewBasic(user)
        basic.SetOldMeasure("2")
        Assert.Equal("2", basic.GetOldMeasure())
        ' Setting the old-measure flag on the BasicInfo must not reach the User it was built from,
        ' so the BasicInfo holds its own UserService.
        Assert.False(user.GetUserService().IsOldMeasure())
    End Sub

    <Fact>
    Public Sub LoginOfficeIsTheOfficeMarkedInTheShippedFile()
        Dim ledger As OfficeLedger = OfficeLedger.GetInstance()
        Assert.Equal("1310100001", ledger.GetLoginOffice().GetOfficeNo())
        Assert.Equal("さくら介護ステーション", ledger.GetLoginOffice().GetOfficeName())
        Assert.True(ledger.GetOfficeService("1310100001", "11", Ym).IsSocialWelfareReduction())
        ' For a kind the office does not provide, the lookup answers Nothing. On the next line the
        ' same happens for a month before the kind is in force.
        Assert.Null(ledger.GetOfficeService("1310100001", "12", Ym))
        Assert.Null(ledger.GetOfficeService("1310100001", "A1", "201403"))
        ' This overload is reached through the office itself and takes the style "04" as a third
        ' argument. It returns a Short discount rate.
        Assert.Equal(CShort(10), ledger.GetOffice("1310100002").GetOfficeService("11", Ym, "04").GetDiscountRate())
        ' A BasicInfo made by NewBasic carries the login office's number.
        Assert.Equal("1310100001", NewBasic(NewUser()).GetOfficeNo())
    End Sub

End Class
