Imports Business.Util
Imports Business.Util.Resource

Public Class UtilTests

    <Fact>
    Public Sub CsvFieldsQuoteTextAndKeepNumbersAndSigns()
        Assert.Equal("""02"",", CSVUtil.ToCSV("02"))
        ' ToCSV quotes text, doubles any quote inside it, and ends with a comma. Nothing becomes
        ' an empty quoted field.
        Assert.Equal("""a""""b"",", CSVUtil.ToCSV("a""b"))
        Assert.Equal(""""",", CSVUtil.ToCSV(Nothing))
        ' ToCSVZero writes numbers bare, keeping a minus sign.
        Assert.Equal("0,", CSVUtil.ToCSVZero(CShort(0)))
        Assert.Equal("-250,", CSVUtil.ToCSVZero(-250))
        ' The End forms leave off the trailing comma, for the last field of a record.
        Assert.Equal("""5%""", CSVUtil.ToEndCSV("5%"))
        Assert.Equal("12345678901", CSVUtil.ToEndCSVZero(12345678901L))
    End Sub

    <Fact>
    Public Sub HalfAjustRoundsHalfAwayFromZero()
        Assert.Equal(90.0, MathUtil.ToHalfAjust(89.5, 0))
        Assert.Equal(1480.0, MathUtil.ToHalfAjust(1479.6, 0))
        Assert.Equal(-3.0, MathUtil.ToHalfAjust(-2.5, 0))
        ' 2600 × 63 / 4000 = 40.95, which rounds to 41.
        Assert.Equal(41.0, MathUtil.ToHalfAjust(2600 * 63 / 4000.0, 0))
    End Sub

    <Fact>
    Public Sub DayOfEndOfMonthFollowsLeapYears()
        ' 2024 is a leap year and 2023 is not.
        Assert.Equal(CShort(29), DateUtil.GetDayOfEndOfMonth("202402"))
        Assert.Equal(CShort(28), DateUtil.GetDayOfEndOfMonth("202302"))
        Assert.Equal(CShort(30), DateUtil.GetDayOfEndOfMonth("202404"))
    End Sub

    <Fact>
    Public Sub MessagesPutTheArgumentsInOrder()
        ' The arguments "11" and "1111" go in order into the message's one code position, giving
        ' 111111.
        Assert.Equal("サービスコード111111は既に登録されています。",
                     UIMessageResource.GetInstance().GetUIMessage("WKB040", New String() {"11", "1111"}).GetMessage())
        Assert.Equal("請求時点で保険給付率が存在しません。登録者(accd:3)に確認してください。",
                     UIMessageResource.GetInstance().GetUIMessage("WKB024").GetMessage())
    End Sub

End Class
