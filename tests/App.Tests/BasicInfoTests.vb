' Tests how a BasicInfo built from a test user and a claim month picks its office number, care
' state, insurance benefit rate and calculation period. They also cover how it numbers its
' public-expense entries and how it derives the old-measure and creation-type values. The expected
' office, state and rate are those of the user that NewUser builds. Each test builds its own user
' and claim, so no state is shared between tests.
Imports Business

''' <summary>Job 1: the claim's basic information and its public-expense entries.</summary>
Public Class BasicInfoTests

    <Fact>
    Public Sub BasicInfoTakesOfficeCareStateRateAndNumbersThePublicExpenses()
        Dim basic As New BasicInfo(NewUser(), Ym, "03")
        basic.SetStyleNo("03")
        basic.SetStartYmd("20240410")
        Assert.Equal("1310100001", basic.GetOfficeNo())
        Assert.Equal("21", basic.GetCareStateCode())
        Assert.Equal(CShort(90), basic.GetInsureBenefitRate())
        ' style 03 takes the period from the dates: 30 - 10 + 1 = 21
        Assert.Equal(CShort(21), basic.GetCalcPriod())

        ' AddBasicPublicExpense returns the 1-based slot it assigned, and GetLawNo, GetBenefitRate
        ' and GetBasicPublicExpense read by that slot number.
        Assert.Equal(CShort(1), basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12345678", "1234567", 100, 0)))
        Assert.Equal("12", basic.GetLawNo(1))
        Assert.Equal(CShort(100), basic.GetBenefitRate(1))
        ' numbers above the count give blanks
        Assert.Equal("", basic.GetLawNo(2))
        Assert.Equal(CShort(0), basic.GetBenefitRate(2))
        Assert.Null(basic.GetBasicPublicExpense(2))
        ' one 生活保護 entry is not "more"; a second (law 54) is
        Assert.False(basic.IsMorePublicAssistances())
        ' The law 54 entry takes slot 2. With a second entry present, IsMorePublicAssistances now
        ' returns true.
        Assert.Equal(CShort(2), basic.AddBasicPublicExpense(New BasicPublicExpense("54", "54123456", "7654321", 100, 0)))
        Assert.True(basic.IsMorePublicAssistances())
        ' only life-insurance users count as IsLifeInsuranceMore
        Assert.False(basic.IsLifeInsuranceMore())
    End Sub

    <Fact>
    Public Sub RateNeedsExactlyOneInsuranceUnlessLifeInsuranceAndStyleSelectsCareState()
        Dim twice As User = NewUser()
        Dim second As New UserInsurance
        second.SetStartDate("20240401")
        second.SetBenefitRate(80)
        twice.AddUserInsurance(second)
        ' NewUser already holds one insurance. Adding a second one in force from 20240401 leaves
        ' more than one rate for the month, so construction throws with this message.
        Dim ex = Assert.Throws(Of BusinessException)(Function() New BasicInfo(twice, Ym))
        Assert.Equal("請求時点で保険給付率が存在しません。登録者(accd:3)に確認してください。", ex.Message)

        Dim none As New User
        none.SetName("無保険")
        none.AddUserCareState(New UserCareState("20230401", "", "21"))
        ' A user with a care state but no insurance fails the same way.
        Assert.Throws(Of BusinessException)(Function() New BasicInfo(none, Ym))

        ' a life-insurance user is not asked for an insurance: rate 0
        Assert.Equal(CShort(0), New BasicInfo(NewUser(90, True), Ym).GetInsureBenefitRate())

        ' a care state of the form wins; other forms fall back to the month-end state
        Dim user As User = NewUser()
        Dim soState As New UserCareState("20240101", "", "13")
        soState.SetStyleNo("28")
        user.AddUserCareState(soState)
        ' Form 28 picks the state whose style number is 28, even though the state 21 from NewUser
        ' is also in force.
        Assert.Equal("13", New BasicInfo(user, Ym, "28").GetCareStateCode())
        Assert.Equal("21", New BasicInfo(user, Ym, "04").GetCareStateCode())

        ' a user with no care state in force gets a blank one
        Assert.Equal("", New BasicInfo(New User, Ym).GetCareStateCode())
        ' Passing a style does not change the blank result when no state is in force.
        Assert.Equal("", New BasicInfo(New User, Ym, "04").GetCareStateCode())
    End Sub

    <Fact>
    Public Sub CalcPeriodComesFromDatesDaysOrHospitalDaysByStyle()
        Dim basic As BasicInfo = NewBasic(NewUser(), "03")
        basic.SetStartYmd("20240410")
        basic.SetEndYmd("20240420")
        Assert.Equal(CShort(11), basic.GetFromStartEnd()) ' 20 - 10 + 1
        ' A start date before the claim month counts from day 1, so the period runs from day 1 to
        ' day 20.
        basic.SetStartYmd("20240310")                     ' outside the month: day 1
        Assert.Equal(CShort(20), basic.GetCalcPriod())    ' 20 - 1 + 1
        basic.SetServiceDays(8)
        basic.SetHospitalizationDays(5)
        ' Once the style changes, the dates no longer matter. Style 04 takes ServiceDays, style 07
        ' takes HospitalizationDays, and style 28 gives zero.
        basic.SetStyleNo("04")
        Assert.Equal(CShort(8), basic.GetCalcPriod())
        basic.SetStyleNo("07")
        Assert.Equal(CShort(5), basic.GetCalcPriod())
        basic.SetStyleNo("28")
        Assert.Equal(CShort(0), basic.GetCalcPriod())
    End Sub

    <Fact>
    Public Sub OldMeasureChangesOnlyTheClaimsCopyOfTheUser()
        Dim user As User = NewUser()
        Dim basic As BasicInfo = NewBasic(user)
        Assert.Equal("1", basic.GetOldMeasure())
        ' The user's UserService flag stays False after "2" is set, so the claim keeps its own
        ' copy.
        basic.SetOldMeasure("2")
        Assert.Equal("2", basic.GetOldMeasure())
        Assert.False(user.GetUserService().IsOldMeasure())
        basic.SetOldMeasure("1")
        Assert.Equal("1", basic.GetOldMeasure())
    End Sub

    <Fact>
    Public Sub CreationTypeNameComesFromTheCodeNameMaster()
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.SetCreationType("2")
        Assert.Equal("被保険者自己作成", basic.GetCreationTypeName())
        ' A code missing from the code-name master yields an empty name rather than an exception.
        basic.SetCreationType("9")
        Assert.Equal("", basic.GetCreationTypeName())
    End Sub

End Class
