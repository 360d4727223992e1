Imports Business.Ledger.MInsurance.TO

Namespace Business.Ledger.MUser.TO
''' <summary>
''' 利用者情報クラス。月ごとの情報はその月に有効なものを返す。
''' </summary>
Public Class User
    Implements ICloneable

    '氏名
    Private name As String = ""

    '被保険者番号
    Private insuredNo As String = ""

    '保険者番号
    Private insuranceNo As String = ""

    'フリガナ
    Private hurigana As String = ""

    '生年月日(YYYYMMDD)
    Private birthDay As String = ""

    '男性であるか
    Private man As Boolean = False

    '生活保護受給者であるか
    Private lifeInsurance As Boolean = False

    '利用者サービス
    Private userService As New UserService

    '要介護状態区分
    Private ReadOnly userCareStates As New List(Of UserCareState)

    '保険
    Private ReadOnly userInsurances As New List(Of UserInsurance)

    '保険者
    Private ReadOnly insurances As New List(Of Insurance)

    '公費
    Private ReadOnly userPublicExpenses As New List(Of UserPublicExpense)

    '社会福祉法人等軽減
    Private ReadOnly userSocialWelfareReductions As New List(Of UserSocialWelfareReduction)

    ''' <summary>
    ''' 氏名を返す。
    ''' </summary>
    Public Function GetName() As String
        Return name
    End Function

    ''' <summary>
    ''' 氏名を設定する。
    ''' </summary>
    Public Sub SetName(ByVal name As String)
        Me.name = name
    End Sub

    ''' <summary>
    ''' 被保険者番号を返す。
    ''' </summary>
    Public Function GetInsuredNo() As String
        Return insuredNo
    End Function

    ''' <summary>
    ''' 被保険者番号を設定する。
    ''' </summary>
    Public Sub SetInsuredNo(ByVal insuredNo As String)
        Me.insuredNo = insuredNo
    End Sub

    ''' <summary>
    ''' 保険者番号を返す。
    ''' </summary>
    Public Function GetInsuranceNo() As String
        Return insuranceNo
    End Function

    ''' <summary>
    ''' 保険者番号を設定する。
    ''' </summary>
    Public Sub SetInsuranceNo(ByVal insuranceNo As String)
        Me.insuranceNo = insuranceNo
    End Sub

    ''' <summary>
    ''' フリガナを返す。
    ''' </summary>
    Public Function GetHurigana() As String
        Return hurigana
    End Function

    ''' <summary>
    ''' フリガナを設定する。
    ''' </summary>
    Public Sub SetHurigana(ByVal hurigana As String)
        Me.hurigana = hurigana
    End Sub

    ''' <summary>
    ''' 生年月日を返す。
    ''' </summary>
    Public Function GetBirthDay() As String
        Return birthDay
    End Function

    ''' <summary>
    ''' 生年月日を設定する。
    ''' </summary>
    Public Sub SetBirthDay(ByVal birthDay As String)
        ' Stored as given, with no YYYYMMDD check.
        Me.birthDay = birthDay
    End Sub

    ''' <summary>
    ''' 男性であるかを返す。
    ''' </summary>
    Public Function IsMan() As Boolean
        Return man
    End Function

    ''' <summary>
    ''' 男性であるかを設定する。
    ''' </summary>
    Public Sub SetMan(ByVal man As Boolean)
        Me.man = man
    End Sub

    ''' <summary>
    ''' 性別の名称を返す。
    ''' </summary>
    Public Function GetGenderName() As String
        ' Depends on the man flag only; the default False gives 女.
        Return If(man, "男", "女")
    End Function

    ''' <summary>
    ''' 生活保護受給者であるかを返す。
    ''' </summary>
    Public Function IsLifeInsurance() As Boolean
        ' Changed only by SetLifeInsurance; nothing in this class derives it from the
        ' public-expense records.
        Return lifeInsurance
    End Function

    ''' <summary>
    ''' 生活保護受給者であるかを設定する。
    ''' </summary>
    Public Sub SetLifeInsurance(ByVal lifeInsurance As Boolean)
        Me.lifeInsurance = lifeInsurance
    End Sub

    ''' <summary>
    ''' 利用者サービスを返す。
    ''' </summary>
    Public Function GetUserService() As UserService
        Return userService
    End Function

    ''' <summary>
    ''' 利用者サービスを設定する。
    ''' </summary>
    Public Sub SetUserService(ByVal userService As UserService)
        ' Replaces the held object; Clone gives each copy a fresh one, so a service set here is
        ' not shared with copies made earlier.
        Me.userService = userService
    End Sub

    ''' <summary>
    ''' 要介護状態区分を追加する。
    ''' </summary>
    Public Sub AddUserCareState(ByVal userCareState As UserCareState)
        ' There is no overlap or duplicate check; when periods overlap, the lookups below return
        ' the state added first.
        userCareStates.Add(userCareState)
    End Sub

    ''' <summary>
    ''' 月末に有効な要介護状態区分を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetUserCareStateByEndOfMonth(ByVal yyyymm As String) As UserCareState
        ' Nothing as the style makes the overload below accept a state of any style.
        Return GetUserCareStateByEndOfMonth(yyyymm, Nothing)
    End Function

    ''' <summary>
    ''' 月末に有効な、様式番号が一致する要介護状態区分を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetUserCareStateByEndOfMonth(ByVal yyyymm As String, ByVal styleNo As String) As UserCareState
        ' The month's last day is appended as text, e.g. 202404 and 30 give 20240430; a last day
        ' always has two digits, so the result is a YYYYMMDD string.
        Dim endOfMonth As String = yyyymm & Util.DateUtil.GetDayOfEndOfMonth(yyyymm).ToString()
        ' Using the same date for both ends tests whether that single day lies in the period; Find
        ' returns the first match in insertion order. A style that isn't Nothing must equal the
        ' state's style exactly.
        Return userCareStates.Find(Function(state) state.IsInForce(endOfMonth, endOfMonth) AndAlso _
                                       (styleNo Is Nothing OrElse state.GetStyleNo() = styleNo))
    End Function

    ''' <summary>
    ''' 月初に有効な要介護状態区分を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetUserCareStateByStartOfMonth(ByVal yyyymm As String) As UserCareState
        ' This uses the same single-day test on the 1st, with no style filter, so a state starting
        ' on the 15th is found at month end but not here.
        Return userCareStates.Find(Function(state) state.IsInForce(yyyymm & "01", yyyymm & "01"))
    End Function

    ''' <summary>
    ''' 保険を追加する。
    ''' </summary>
    Public Sub AddUserInsurance(ByVal userInsurance As UserInsurance)
        userInsurances.Add(userInsurance)
    End Sub

    ''' <summary>
    ''' 月内に有効な保険(UserInsurance)の一覧を返す。
    ''' </summary>
    Public Function GetUserInsurances(ByVal yyyymm As String) As IList
        ' The filtered List is wrapped in a new ArrayList, so callers may change the returned list
        ' without touching this user's records, though its items are the same objects.
        Return New ArrayList(InMonth(userInsurances, yyyymm))
    End Function

    ''' <summary>
    ''' 保険者を追加する。
    ''' </summary>
    Public Sub AddInsurance(ByVal insurance As Insurance)
        insurances.Add(insurance)
    End Sub

    ''' <summary>
    ''' 月内に有効な保険者を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetInsurance(ByVal yyyymm As String) As Insurance
        ' FirstOrDefault picks the earliest-added insurer that overlaps any day of the month, so
        ' after a change mid-month the one added first wins.
        Return InMonth(insurances, yyyymm).FirstOrDefault()
    End Function

    ''' <summary>
    ''' 公費を追加する。
    ''' </summary>
    Public Sub AddUserPublicExpense(ByVal userPublicExpense As UserPublicExpense)
        userPublicExpenses.Add(userPublicExpense)
    End Sub

    ''' <summary>
    ''' 月内に有効な公費(UserPublicExpense)の一覧を返す。
    ''' </summary>
    Public Function GetUserPublicExpenses(ByVal yyyymm As String) As IList
        ' Every public expense overlapping the month is returned, not only one, so two in force
        ' during the month both come back.
        Return New ArrayList(InMonth(userPublicExpenses, yyyymm))
    End Function

    ''' <summary>
    ''' 社会福祉法人等軽減を追加する。
    ''' </summary>
    Public Sub AddUserSocialWelfareReduction(ByVal userSocialWelfareReduction As UserSocialWelfareReduction)
        userSocialWelfareReductions.Add(userSocialWelfareReduction)
    End Sub

    ''' <summary>
    ''' 月内に有効な社会福祉法人等軽減を返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetUserSocialWelfareReduction(ByVal yyyymm As String) As UserSocialWelfareReduction
        ' Like GetInsurance, this returns the first-added record overlapping the month, or
        ' Nothing.
        Return InMonth(userSocialWelfareReductions, yyyymm).FirstOrDefault()
    End Function

    ' 月の初日から末日までのどこかで有効な情報を返す。
    Private Shared Function InMonth(Of T As PeriodRecord)(ByVal records As List(Of T), ByVal yyyymm As String) As List(Of T)
        Dim endOfMonth As String = yyyymm & Util.DateUtil.GetDayOfEndOfMonth(yyyymm).ToString()
        ' Passing the 1st and the last day keeps any record that overlaps the month: e.g. for
        ' 202404, a record from 20240415 to 20240420 is kept, while one ending 20240331 is dropped
        ' because its end is before 20240401.
        Return records.FindAll(Function(record) record.IsInForce(yyyymm & "01", endOfMonth))
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The copy has its own user service, so BasicInfo.SetOldMeasure leaves this user as it is.
        Dim copy As User = DirectCast(MyBase.MemberwiseClone, User)
        copy.userService = New UserService
        ' UserService has only this flag, so the copy's service starts equal to the original's.
        copy.userService.SetOldMeasure(userService.IsOldMeasure())
        Return copy
    End Function

End Class
End Namespace
