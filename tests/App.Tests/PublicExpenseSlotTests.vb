''' <summary>Job 5: the public-expense slots of the detail lines, filled on the first pass or re-mapped.</summary>
Public Class PublicExpenseSlotTests

    Private Shared Function Slots(ByVal line As DetailInfo) As Integer()
        Return {line.GetPublicExpenseCount(1), CInt(line.GetPublicExpenseServiceUnitage(1)),
                line.GetPublicExpenseCount(2), CInt(line.GetPublicExpenseServiceUnitage(2)),
                line.GetPublicExpenseCount(3), CInt(line.GetPublicExpenseServiceUnitage(3))}
    End Function

    <Fact>
    Public Sub FirstPassFillsEachSlotWhosePublicExpensePaysMoreThanTheRateSoFar()
        ' Slots: 1 = law 21 at 95, 2 = law 12 at 100, 3 = law 54 at 100. Law 21 covers kind 11
        ' without IsDetails, so it is passed over for the kind 11 line.
        Dim user As User = NewUser()
        AddUserPublicExpense(user, "21", "15", "11")
        AddUserPublicExpense(user, "12", "15", "11")
        AddUserPublicExpense(user, "54", "15", "11")
        Dim basic As BasicInfo = NewBasic(user)
        basic.AddBasicPublicExpense(New BasicPublicExpense("21", "21131015", "1111111", 95, 0))
        basic.AddBasicPublicExpense(New BasicPublicExpense("12", "12131015", "2222222", 100, 0))
        basic.AddBasicPublicExpense(New BasicPublicExpense("54", "54131015", "3333333", 100, 0))
        Dim inv As New DetailInfoInvoice()
        inv.GetPublicExpenseService(basic.GetBasicPublicExpense(1), basic, "11").SetDetails(False)
        inv.AddDetail(NewDetail(NewCareService("15", "1111", 200), 200, 2), basic, True)
        inv.AddDetail(NewDetail(NewCareService("11", "1111", 250), 250), basic, True)

        inv.UpdatePublicExpenseDetailInfo(basic, New Hashtable, True)

        ' Kind 15: 90 < 95 fills slot 1, 95 < 100 fills slot 2, 100 >= 100 stops at slot 3.
        Assert.Equal({2, 400, 2, 400, 0, 0}, Slots(inv.GetDetail(1)))
        ' Kind 11: slot 1 skipped (not IsDetails), 90 < 100 fills slot 2, then the scan stops.
        Assert.Equal({0, 0, 1, 250, 0, 0}, Slots(inv.GetDetail(2)))
        Assert.Null(inv.GetPublicExpenseService(basic.GetBasicPublicExpense(1), basic, "13"))
    End Sub

    <Fact>
    Public Sub ReMapMovesEachOldSlotToTheNewSlotOfTheSamePublicExpense()
        Dim law21 As New BasicPublicExpense("21", "21131015", "1111111", 95, 0)
        Dim law12 As New BasicPublicExpense("12", "12131015", "2222222", 100, 0)
        Dim basic As BasicInfo = NewBasic(NewUser())
        basic.AddBasicPublicExpense(law12)
        basic.AddBasicPublicExpense(law21)
        Dim line As DetailInfo = NewDetail(NewCareService("15", "1111", 200), 200, 2)
        line.SetPublicExpenseCount(2, 1)
        line.SetPublicExpenseServiceUnitage(400, 1)
        line.SetPublicExpenseCount(1, 2)
        line.SetPublicExpenseServiceUnitage(200, 2)
        Dim inv As New DetailInfoInvoice()
        inv.AddDetail(line, basic, True)

        ' The old claim had law 21 in slot 1 and law 12 in slot 2; the new one has them swapped.
        Dim oldSlots As New Hashtable From {{"1", law21}, {"2", law12}}
        inv.UpdatePublicExpenseDetailInfo(basic, oldSlots, False)

        Assert.Equal({1, 200, 2, 400, 0, 0}, Slots(inv.GetDetail(1)))
    End Sub

End Class
