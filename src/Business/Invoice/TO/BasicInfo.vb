' Holds the basic section of one user's care invoice for a service month and turns it into CSV
' text. The constructors take the login office and a clone of the user, then look up the month-end
' care state and the insurance benefit rate from the user ledger. Setters fill the remaining
' invoice fields and a SortedList of public expense entries numbered from 1. GetCSVHeader and
' GetCSVData write fields in a fixed order. SetStyleNo should be called before GetCalcPriod or
' GetCSVData, since those branch on the form number and many fields are blanked for form "28".
Imports System.Text

Namespace Business.Invoice.TO
''' <summary>
''' 請求書　基本情報クラス
''' </summary>
Public Class BasicInfo : Implements ICloneable

    '事業者・明細書番号
    Private officeinfo As Ledger.MOffice.TO.Office

    '利用者
    Private user As Ledger.MUser.TO.User

    '請求書年月 YYYYMM
    Private serviceYmm As String = ""

    '請求書年月通番
    Private invoiceYmmSeqNo As Integer = 0

    '様式番号
    Private styleNo As String = ""

    '記録種類コード"01"
    Private ReadOnly recordKindCode As String = "01"

    '利用者状態
    Private careState As Ledger.MUser.TO.UserCareState = Nothing

    '作成区分"21"居宅介護支援のみ　種類未設定のため保留
    Private creationType As String = ""

    '居宅介護支援事業所番号
    Private supportOfficeNo As String = ""

    '保険給付率0～10割
    Private insureBenefitRate As Short = 0

    '開始年月日"年月日"8桁
    Private startYmd As String = ""

    '終了年月日"年月日"8桁
    Private endYmd As String = ""

    '中止(終了)理由
    Private discontinuanceReason As String = ""

    '訪問日数
    Private serviceDays As Short = 0

    '入院年月日"年月日"8桁
    Private hospitalizationYmd As String = ""

    '退院年月日"年月日"8桁
    Private leavingHospitalYmd As String = ""

    '入院日数
    Private hospitalizationDays As Short = 0

    '外泊日数
    Private stayingOutOvernightDays As Short = 0

    '退院・退所"退院・退所年月日と退院・退所種類コードがセットで入る"
    Private leavingHospital As String = ""

    '入院時情報連携加算入院年月日
    Private comingHospital As String = ""

    '公費
    Private publicExpenseList As New SortedList
	
	'DPCコード
	Private dpcCode As String = ""
	
	'利用者の状態
	Private userCondition As String = ""
	
	'入院時情報情報連携加算2度目フラグ
	Private secondTimeFlag As Boolean = False

    '事業者NG
    Private NGFlag As String = ""
	
    ''' <summary>
    ''' 基本情報を初期化する。
    ''' </summary>
    ''' <param name="user">利用者情報</param>
    Sub New(ByVal user As Ledger.MUser.TO.User)

        'ログイン事業所情報を設定する
        officeinfo = Ledger.MOffice.OfficeLedger.GetInstance.GetLoginOffice()
        ' The clone, not the argument, is what GetUser, GetCSVData and SetOldMeasure work on
        ' afterwards.
        Me.user = DirectCast(user.Clone, Ledger.MUser.TO.User)
        ' An empty placeholder keeps GetCareStateName, GetCareStateCode and the date getters from
        ' reading Nothing; this constructor leaves the benefit rate at 0.
        Me.careState = New Ledger.MUser.TO.UserCareState("", "", "")
    End Sub

    ''' <summary>
    ''' 基本情報を初期化する。
    ''' </summary>
    ''' <param name="user">利用者情報</param>
    ''' <param name="serviceYmm">対象年月</param>
    Sub New(ByVal user As Ledger.MUser.TO.User, ByVal serviceYmm As String)

        ' Assigned before the Try, so the month is stored even if a later lookup throws.
        Me.serviceYmm = serviceYmm

        ' Only BusinessException is caught, and it is rethrown, so any failed lookup ends
        ' construction with an exception rather than a half-filled object.
        Try
            'ログイン事業所情報を設定する
            officeinfo = Ledger.MOffice.OfficeLedger.GetInstance.GetLoginOffice()
            Me.user = DirectCast(user.Clone, Ledger.MUser.TO.User)

            ' The empty-name check reads the argument, not the clone. With an empty name the rate
            ' is 0 and careState is set to an empty placeholder below.
            If String.Empty.Equals(user.GetName) Then
                '利用者がNothingであれば、保険給付率を0にする
                insureBenefitRate = 0
            Else
                '利用者状態と作成区分を設定する
                careState = Me.user.GetUserCareStateByEndOfMonth(serviceYmm)

                '生命保険加入者でないとき、保険給付率を設定する
                If user.IsLifeInsurance() = False Then
                    ' The benefit rate comes from the user's insurance records for the service
                    ' month.
                    Dim insuranceList As Collections.IList
                    insuranceList = Me.user.GetUserInsurances(serviceYmm)
                    ' Exactly one insurance record must exist for the month; none or two or more
                    ' raise the WKB024 message.
                    If insuranceList.Count <> 1 Then
                        'エラーメッセージ：請求時点で保険給付率が存在しません。登録者(accd:3)に確認してください。
                        Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance.GetUIMessage("WKB024").GetMessage, New Exception)
                    End If
                    'GET保険 保険給付率
                    insureBenefitRate = DirectCast(insuranceList(0), Ledger.MUser.TO.UserInsurance).GetBenefitRate()
                Else
                    ' Users for whom IsLifeInsurance is true get no insurance benefit rate here;
                    ' their rate comes from public expense entry 1 in the CSV.
                    insureBenefitRate = 0
                End If
            End If
            ' The month-end lookup may return Nothing, and every care state getter dereferences
            ' this field.
            If careState Is Nothing Then
                careState = New Ledger.MUser.TO.UserCareState("", "", "")
            End If
        Catch bex As BusinessException
            Throw bex
        End Try
    End Sub

    ''' <summary>
    ''' 基本情報を初期化する。
    ''' </summary>
    ''' <param name="user">利用者情報</param>
    ''' <param name="serviceYmm">対象年月</param>
    ''' <param name="styleNo">様式番号</param>
    Sub New(ByVal user As Ledger.MUser.TO.User, ByVal serviceYmm As String, ByVal styleNo As String)

        ' The chained constructor runs first, so its one-insurance check can throw before the
        ' form-specific lookup below.
        Me.New(user, serviceYmm)

        ' The styleNo argument is used only for this lookup; the styleNo field stays empty until
        ' SetStyleNo is called. This line runs even for a user with an empty name.
        careState = Me.user.GetUserCareStateByEndOfMonth(serviceYmm, styleNo)

        ' With no form-specific care state, falls back to the month-end lookup without a form
        ' number, and with none at all to the empty placeholder of the chained constructor.
        If IsNothing(careState) Then
            careState = If(Me.user.GetUserCareStateByEndOfMonth(serviceYmm), New Ledger.MUser.TO.UserCareState("", "", ""))
        End If

    End Sub
    ''' <summary>
    ''' 事業者番号を返す。
    ''' </summary>
    ''' <returns>事業者番号</returns>
    Public Function GetOfficeNo() As String
        ' Comes from the login office set in the constructor, or from the office chosen later by
        ' setOffice.
        Return officeinfo.GetOfficeNo()
    End Function

    ''' <summary>
    ''' 事業者名を返す。
    ''' </summary>
    ''' <returns>事業者名</returns>
    Public Function GetOfficeName() As String
        Return officeinfo.GetOfficeName()
    End Function

    ''' <summary>
    ''' 個別番号を返す。
    ''' </summary>
    ''' <returns>個別番号</returns>
    Public Function GetInsuredNo() As String
        Return user.GetInsuredNo()
    End Function

    ''' <summary>
    ''' 利用者名を返す。
    ''' </summary>
    ''' <returns>利用者名</returns>
    Public Function GetName() As String
        Return user.GetName()
    End Function

    ''' <summary>
    ''' 被保険者番号を返す。
    ''' </summary>
    ''' <returns>被保険者番号</returns>
    Public Function GetInsuranceNo() As String
        Return user.GetInsuranceNo()
    End Function

    ''' <summary>
    ''' 対象年月を返す。
    ''' </summary>
    ''' <returns>対象年月</returns>
    Public Function GetServiceYmm() As String
        ' Set by the constructor or SetServiceYmm; GetFromStartEnd, GetUserPublicExpenseList and
        ' the CSV header all read it.
        Return serviceYmm
    End Function

    ''' <summary>
    ''' 請求書年月通番を返す。
    ''' </summary>
    ''' <returns>請求書年月通番</returns>
    Public Function GetInvoiceYmmSeqNo() As Integer
        Return invoiceYmmSeqNo
    End Function

    ''' <summary>
    ''' 様式番号を返す。
    ''' </summary>
    ''' <returns>様式番号</returns>
    Public Function GetStyleNo() As String
        ' Empty until SetStyleNo; GetCalcPriod then returns 0 and GetCSVData takes its default
        ' branches.
        Return styleNo
    End Function

    ''' <summary>
    ''' 記録種類コードを返す。
    ''' </summary>
    ''' <returns>記録種類コード</returns>
    Public Function GetRecordKindCode() As String
        ' Fixed at "01" for every instance.
        Return recordKindCode
    End Function

    ''' <summary>
    ''' 利用者状態名を返す。
    ''' </summary>
    ''' <returns>利用者状態名</returns>
    Public Function GetCareStateName() As String
        ' careState is never Nothing after any constructor or SetCareStateCode, so no check is
        ' made here.
        Return careState.GetCareStateName()
    End Function

    ''' <summary>
    ''' 利用者状態コードを返す。
    ''' </summary>
    Public Function GetCareStateCode() As String
        Return careState.GetCareStateCode()
    End Function
    ''' <summary>
    ''' 保険加入開始日
    ''' </summary>
    Public Function GetUserInsuranceStartYmd() As String
        ' Despite the name, this returns the start date of the stored care state.
        Return careState.GetStartDate()
    End Function
    ''' <summary>
    ''' 保険加入終了日
    ''' </summary>
    Public Function GetUserInsuranceEndYmd() As String
        ' Despite the name, this returns the end date of the stored care state.
        Return careState.GetEndDate()
    End Function

    ''' <summary>
    ''' 保険給付率を返す。
    ''' </summary>
    ''' <returns>保険給付率(0～10割)</returns>
    Public Function GetInsureBenefitRate() As Short
        ' 0 for users with an empty name or with life insurance, unless SetInsureBenefitRate has
        ' been called.
        Return insureBenefitRate
    End Function

    ''' <summary>
    ''' 生年月日を返す。
    ''' </summary>
    ''' <returns>生年月日YYYYMMDD形式</returns>
    Public Function GetBirthDay() As String
        Return user.GetBirthDay
    End Function

    ''' <summary>
    ''' 性別コードを返す。
    ''' </summary>
    ''' <returns>性別コード"1"：男、"2"：女</returns>
    Public Function GetSexCode() As String
        ' Any user for whom IsMan is false, including one with no gender set, gets "2".
        If user.IsMan Then
            Return CStr(1)
        Else
            Return CStr(2)
        End If

    End Function

    ''' <summary>
    ''' 性別名を返す。
    ''' </summary>
    ''' <returns>性別名</returns>
    Public Function GetSexName() As String
        Return user.GetGenderName
    End Function

    ''' <summary>
    ''' 利用者の公費リストを返す
    ''' </summary>
    ''' <returns>公費リスト</returns>	
    Public Function GetUserPublicExpenseList() As Collections.IList
        ' Read from the user ledger each time for the current service month, separate from the
        ' invoice's own entries in publicExpenseList.
        Return user.GetUserPublicExpenses(serviceYmm)
    End Function

    ''' <summary>
    ''' 請求書の公費リストを返す
    ''' </summary>
    ''' <returns>公費リスト</returns>
    Public Function GetBasicPublicExpenseList() As Collections.IList
        ' Values come back in key order; since keys run 1, 2, 3 in the order added, this is
        ' insertion order.
        Return publicExpenseList.GetValueList
    End Function
	
    ''' <summary>
    ''' 請求書の公費情報を返す
    ''' </summary>
    ''' <returns>公費情報</returns>
    Public Function GetBasicPublicExpense(ByVal no As Short) As BasicPublicExpense
        ' Entries are looked up by key, numbered 1 to Count; any number above Count gives Nothing.
        If publicExpenseList.Count < no Then
            Return Nothing
        Else
            ' A MemberwiseClone copy is returned, so SetOwnBurdenAmount on the result does not
            ' change the stored entry.
            Return DirectCast(DirectCast(publicExpenseList(no), BasicPublicExpense).Clone, BasicPublicExpense)
        End If
    End Function
    ''' <summary>
    ''' 法別番号を返す。
    ''' </summary>
    ''' <param name="no">公費情報番号</param>
    ''' <returns>法別番号</returns>
    Public Function GetLawNo(ByVal no As Short) As String
        ' Same range rule as GetBasicPublicExpense, but it reads the stored entry directly. With
        ' two entries, GetLawNo(3) finds Count 2 below 3 and returns "".
        If publicExpenseList.Count < no Then
            Return ""
        Else
            Return DirectCast(publicExpenseList(no), BasicPublicExpense).GetLawNo
        End If
    End Function

    ''' <summary>
    ''' 公費負担者番号を返す。
    ''' </summary>
    ''' <returns>公費負担者番号</returns>
    Public Function GetDefrayerNo(ByVal no As Short) As String
        ' A number above Count gives "", which GetCSVData writes as an empty field.
        If publicExpenseList.Count < no Then
            Return ""
        Else
            Return DirectCast(publicExpenseList(no), BasicPublicExpense).GetDefrayerNo
        End If
    End Function

    ''' <summary>
    ''' 公費受給者番号を返す。
    ''' </summary>
    ''' <returns>公費受給者番号</returns>
    Public Function GetBeneficiaryNo(ByVal no As Short) As String
        ' A number above Count gives "".
        If publicExpenseList.Count < no Then
            Return ""
        Else
            Return DirectCast(publicExpenseList(no), BasicPublicExpense).GetBeneficiaryNo
        End If
    End Function

    ''' <summary>
    ''' 公費給付率
    ''' </summary>
    ''' <returns>公費給付率</returns>
    Public Function GetBenefitRate(ByVal no As Short) As Short
        ' A number above Count gives 0; GetCSVData relies on this for entries 2 and 3 when fewer
        ' exist.
        If publicExpenseList.Count < no Then
            Return 0
        Else
            Return DirectCast(publicExpenseList(no), BasicPublicExpense).GetBenefitRate
        End If
    End Function

    ''' <summary>
    ''' 利用者負担額を返す。
    ''' </summary>
    ''' <returns>利用者負担額</returns>
    Public Function GetOwnBurdenAmount(ByVal no As Short) As Integer
        ' A number above Count gives 0.
        If publicExpenseList.Count < no Then
            Return 0
        Else
            Return DirectCast(publicExpenseList(no), BasicPublicExpense).GetOwnBurdenAmount
        End If
    End Function

    ''' <summary>
    ''' 旧措置＋新規 "1","2"
    ''' </summary>
    Public Function GetOldMeasure() As String

        ' This is the reverse of SetOldMeasure: the flag gives "2", and no flag gives "1".
        If user.GetUserService().IsOldMeasure Then
            Return "2"
        Else
            Return "1"
        End If

    End Function

    ''' <summary>
    ''' 作成区分コードを返す。
    ''' </summary>
    ''' <returns>作成区分コード</returns>
    Public Function GetCreationType() As String
        Return creationType
    End Function

    ''' <summary>
    ''' 作成区分名を返す。
    ''' </summary>
    ''' <returns>作成区分名</returns>
    Public Function GetCreationTypeName() As String

        ' Stays "" when no code in the master matches, which includes the default empty
        ' creationType.
        Dim result As String = ""
        Dim list As Collections.IList = ControlMaster.CodeNameMaster.GetInstance().GetServicePlanCreationTypes
        For Each codeName As ControlMaster.TO.CodeName In list
            ' Codes are compared exactly with Equals, so the first entry whose code matches wins.
            If codeName.GetCode().Equals(creationType) = True Then
                result = codeName.GetName
                Exit For
            End If
        Next
        Return result
    End Function


    ''' <summary>
    ''' 居宅介護事業所番号を返す。
    ''' </summary>
    ''' <returns>居宅介護事業所番号</returns>
    Public Function GetSupportOfficeNo() As String
        Return supportOfficeNo
    End Function

    ''' <summary>
    ''' 開始年月日を返す。
    ''' </summary>
    ''' <returns>開始年月日("年月日"8桁)</returns>
    Public Function GetStartYmd() As String
        Return startYmd
    End Function

    ''' <summary>
    ''' 終了年月日を返す。
    ''' </summary>
    ''' <returns>終了年月日("年月日"8桁)</returns>
    Public Function GetEndYmd() As String
        Return endYmd
    End Function

    ''' <summary>
    ''' 開始・終了から算出した期間を返す。
    ''' </summary>
    ''' <returns>介護期間</returns>
    Public Function GetFromStartEnd() As Short
        ' A day is taken from a date only if it is 8 characters and in the service month;
        ' otherwise the period runs from day 1 or to the month's last day. Example: start on day
        ' 10 of the month and no end date in it, with 30 days in the month, gives 30 - 10 + 1 =
        ' 21.
        Dim _Start As Short = 0
        Dim _End As Short = 0
        If startYmd.Equals(String.Empty) = False AndAlso startYmd.Trim.Length.Equals(8) _
                                    AndAlso startYmd.Substring(0, 6) = serviceYmm Then
            ' Characters 7 and 8 of the YYYYMMDD string are the day.
            _Start = CType(startYmd.Substring(6, 2), Short)
        Else
            _Start = 1
        End If
        If endYmd.Equals(String.Empty) = False AndAlso endYmd.Trim.Length.Equals(8) _
                                    AndAlso endYmd.Substring(0, 6) = serviceYmm Then
            _End = CType(endYmd.Substring(6, 2), Short)
        Else
            ' The month's last day as returned by Util.DateUtil.GetDayOfEndOfMonth for serviceYmm.
            _End = Util.DateUtil.GetDayOfEndOfMonth(serviceYmm)
        End If
        ' Both ends are counted, so a start and end on the same day give 1.
        Return CType(_End - _Start + 1, Short)

    End Function

    ''' <summary>
    ''' 期間を返す。
    ''' </summary>
    ''' <returns>期間</returns>
    ''' <remarks>実日数、サービス提供日数、入院日数など</remarks>
    Public Function GetCalcPriod() As Short
        ' The form number decides which count is the period: a day span worked out from the dates,
        ' the service days, or the hospitalization days. Form "28" and any unlisted or empty
        ' number give 0.
        Select Case styleNo
            Case "03", "14", "27" '居宅支援
                Return GetFromStartEnd()
            Case "04", "15", "05", "16", "29", "30", "06", "17", "22", "23", "25"
                Return serviceDays
            Case "07", "18", "19", "20", "21", "08", "09", "31", "10"
                Return hospitalizationDays
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' 中止(終了)理由を返す。
    ''' </summary>
    ''' <returns>中止(終了)理由</returns>
    Public Function GetDiscontinuaranceReason() As String
        Return discontinuanceReason
    End Function

    ''' <summary>
    ''' 訪問・サービス提供日数を返す。
    ''' </summary>
    ''' <returns>訪問・サービス提供日数</returns>
    Public Function GetServiceDays() As Short
        Return serviceDays
    End Function

    ''' <summary>
    ''' 入院年月日を返す。
    ''' </summary>
    ''' <returns>入院年月日("年月日"8桁)</returns>
    Public Function GetHospitalizationYmd() As String
        Return hospitalizationYmd
    End Function

    ''' <summary>
    ''' 退院年月日を返す。
    ''' </summary>
    ''' <returns>退院年月日("年月日"8桁)</returns>
    Public Function GetLeavingHospitalYmd() As String
        Return leavingHospitalYmd
    End Function

    ''' <summary>
    ''' 入院日数を返す。
    ''' </summary>
    ''' <returns>入院日数</returns>
    Public Function GetHospitalizationDays() As Short
        Return hospitalizationDays
    End Function
    ''' <summary>
    ''' 外泊を返す。
    ''' </summary>
    ''' <returns>外泊</returns>
    Public Function GetStayingOutOvernightDays() As Short
        Return stayingOutOvernightDays
    End Function

    ''' <summary>
    ''' 退院・退所を返す。
    ''' </summary>
    ''' <returns>退院・退所年月日と退院・退所種類コード</returns>
    Public Function GetLeavingHospital() As String
        ' Holds the discharge kind code and the discharge date together in one string, written to
        ' CSV field 22 as is.
        Return leavingHospital
    End Function

    ''' <summary>
    ''' 入院時情報連携加算入院年月日を返す。
    ''' </summary>
    ''' <returns>入院年月日("年月日"8桁)</returns>
    Public Function GetComingHospital() As String
        Return comingHospital
    End Function

    ''' <summary>
    ''' 利用者を返す。
    ''' </summary>
    ''' <returns>利用者</returns>
    Public Function GetUser() As Ledger.MUser.TO.User
        ' Returns the stored clone itself, which copies made by Clone share.
        Return user
    End Function
    ''' <summary>
    ''' 事業所を返す
    ''' </summary>
    Public Function GetOffice() As Ledger.MOffice.TO.Office
        Return officeinfo
    End Function
    ''' <summary>
    ''' 対象年月を設定する。
    ''' </summary>
    ''' <param name="serviceYmm">対象年月</param>
    Public Sub SetServiceYmm(ByVal serviceYmm As String)
        ' Only the month changes; careState and insureBenefitRate are not looked up again for the
        ' new month.
        Me.serviceYmm = serviceYmm
    End Sub

    ''' <summary>
    ''' 請求書年月通番を設定する。
    ''' </summary>
    ''' <param name="invoiceYmmSeqNo">請求書年月通番</param>
    Public Sub SetInvoiceYmmSeqNo(ByVal invoiceYmmSeqNo As Integer)
        Me.invoiceYmmSeqNo = invoiceYmmSeqNo
    End Sub

    ''' <summary>
    ''' 様式番号を設定する。
    ''' </summary>
    ''' <param name="styleNo">様式番号</param>
    Public Sub SetStyleNo(ByVal styleNo As String)
        ' Drives GetCalcPriod and every form-number branch in GetCSVData.
        Me.styleNo = styleNo
    End Sub

    ''' <summary>
    ''' 利用者状態を設定する。
    ''' </summary>
    ''' <param name="startDate">開始日</param>
    ''' <param name="endDate">終了日</param>
    ''' <param name="careStateCode">利用者状態コード</param>
    Public Sub SetCareStateCode(ByVal startDate As String, ByVal endDate As String, ByVal careStateCode As String)

        If careState Is Nothing = False Then
            careState = Nothing
        End If

        ' A new care state replaces the old one; it also supplies the insurance start and end
        ' dates in CSV fields 11 and 12.
        careState = New Ledger.MUser.TO.UserCareState(startDate, endDate, careStateCode)
    End Sub

    ''' <summary>
    ''' 保険給付率を設定する。
    ''' </summary>
    ''' <param name="insureBenefitRate">保険給付率</param>
    Public Sub SetInsureBenefitRate(ByVal insureBenefitRate As Short)
        ' Overrides the rate found at construction; CSV field 23 writes it unless the form number
        ' is "28".
        Me.insureBenefitRate = insureBenefitRate
    End Sub

    ''' <summary>
    ''' 公費情報を追加する。
    ''' </summary>
    ''' <param name="publicExpense">公費情報</param>
    Public Function AddBasicPublicExpense(ByVal publicExpense As BasicPublicExpense) As Short
        ' Numbers run from Count + 1. Removal only ever clears the whole list, so keys stay 1 to n
        ' and the Add never meets a duplicate key.
        Dim no As Short = CShort(publicExpenseList.Count + 1)
        publicExpenseList.Add(no, publicExpense)
        ' The returned number is the one to pass to GetLawNo, GetDefrayerNo and the other numbered
        ' getters.
        Return no
    End Function


    ''' <summary>
    ''' 公費情報を削除する
    ''' </summary>
    Public Sub RemoveBasicPublicExpense()
        ' After clearing, the next AddBasicPublicExpense starts again at number 1.
        publicExpenseList.Clear()
    End Sub


    ''' <summary>
    ''' 旧措置・新規を設定する。"1","2"
    ''' </summary>
    Public Sub SetOldMeasure(ByVal oldMeasure As String)

        ' The service is written back with SetUserService after the change, so the update takes
        ' effect whether or not GetUserService hands out a copy.
        Dim userService As Ledger.MUser.TO.UserService = user.GetUserService()
        ' Only exactly "2" sets the old-measure flag; "1", "" or any other value clears it.
        If oldMeasure.Equals("2") = True Then
            userService.SetOldMeasure(True)
        Else
            userService.SetOldMeasure(False)
        End If
        user.SetUserService(userService)

    End Sub

    ''' <summary>
    ''' 作成区分コードを設定する。
    ''' </summary>
    ''' <param name="creationType">作成区分コード</param>
    Public Sub SetCreationType(ByVal creationType As String)
        ' Written to CSV field 13 only for the forms listed in GetCSVData; GetCreationTypeName
        ' looks up its name.
        Me.creationType = creationType
    End Sub

    ''' <summary>
    ''' 居宅介護事業所番号を設定する。
    ''' </summary>
    ''' <param name="supportOfficeNo">居宅介護事業所番号</param>
    Public Sub SetSupportOfficeNo(ByVal supportOfficeNo As String)
        Me.supportOfficeNo = supportOfficeNo
    End Sub

    ''' <summary>
    ''' 開始年月日を設定する
    ''' </summary>
    ''' <param name="startYmd">開始年月日("年月日"8桁)</param>
    Public Sub SetStartYmd(ByVal startYmd As String)
        ' Must be an 8-character YYYYMMDD string in the service month for GetFromStartEnd to use
        ' its day.
        Me.startYmd = startYmd
    End Sub


    ''' <summary>
    ''' 終了年月日を設定する
    ''' </summary>
    ''' <param name="endYmd">終了年月日("年月日"8桁)</param>
    Public Sub SetEndYmd(ByVal endYmd As String)
        ' Same format rule as SetStartYmd; otherwise GetFromStartEnd uses the month's last day.
        Me.endYmd = endYmd
    End Sub

    ''' <summary>
    ''' 中止(終了)理由を設定する
    ''' </summary>
    ''' <param name="discontinuaranceReason">中止(終了)理由</param>
    Public Sub SetDiscontinuaranceReason(ByVal discontinuaranceReason As String)
        Me.discontinuanceReason = discontinuaranceReason
    End Sub

    ''' <summary>
    ''' 訪問・サービス提供日数を設定する
    ''' </summary>
    ''' <param name="serviceDays">訪問・サービス提供日数</param>
    Public Sub SetServiceDays(ByVal serviceDays As Short)
        ' Returned by GetCalcPriod for the forms that count service days.
        Me.serviceDays = serviceDays
    End Sub

    ''' <summary>
    ''' 入院年月日を設定する
    ''' </summary>
    ''' <param name="hospitalizationYmd">入院年月日("年月日"8桁)</param>
    Public Sub SetHospitalizationYmd(ByVal hospitalizationYmd As String)
        Me.hospitalizationYmd = hospitalizationYmd
    End Sub

    ''' <summary>
    ''' 退院年月日を設定する
    ''' </summary>
    ''' <param name="leavingHospitalYmd">退院年月日("年月日"8桁)</param>
    Public Sub SetLeavingHospitalYmd(ByVal leavingHospitalYmd As String)
        Me.leavingHospitalYmd = leavingHospitalYmd
    End Sub

    ''' <summary>
    ''' 入院日数を設定する
    ''' </summary>
    ''' <param name="hospitalizationDays">入院日数</param>
    Public Sub SetHospitalizationDays(ByVal hospitalizationDays As Short)
        ' Returned by GetCalcPriod for the forms that count hospitalization days, and written to
        ' CSV field 20 unless the form is "28".
        Me.hospitalizationDays = hospitalizationDays
    End Sub

    ''' <summary>
    ''' 外泊日数を設定する
    ''' </summary>
    ''' <param name="stayingOutOvernightDays">外泊日数</param>
    Public Sub SetStayingOutOvernightDays(ByVal stayingOutOvernightDays As Short)
        Me.stayingOutOvernightDays = stayingOutOvernightDays
    End Sub

    ''' <summary>
    ''' 退院・退所を設定する
    ''' </summary>
    ''' <param name="leavingHospital">退院・退所種類コードと退院・退所年月日</param>
    Public Sub SetLeavingHospital(ByVal leavingHospital As String)
        Me.leavingHospital = leavingHospital
    End Sub

    ''' <summary>
    ''' 入院時情報連携加算入院年月日を設定する
    ''' </summary>
    ''' <param name="comingHospital">入院年月日("年月日"8桁)</param>
    Public Sub SetComingHospital(ByVal comingHospital As String)
        Me.comingHospital = comingHospital
    End Sub

    ''' <summary>
    ''' 複数公費なのか
    ''' </summary>
    Public Function IsLifeInsuranceMore() As Boolean
        ' Users without life insurance always get False; others are checked for more than one
        ' qualifying public expense entry.
        If GetUser().IsLifeInsurance() = False Then
            Return False
        Else
            Return IsMorePublicAssistances()
        End If
    End Function
    ''' <summary>
    ''' 複数公費なのか
    ''' </summary>
    Public Function IsMorePublicAssistances() As Boolean
        Dim assist As Short = 0
        ' Slots beyond Count return "" from GetLawNo, so unused slots up to
        ' DetailInfo.PublicExpenseMaxCount are never counted.
        For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
            If GetLawNo(no).Equals("12") OrElse GetLawNo(no).Equals("54") Then
                assist += 1
            End If
        Next
        ' At least two matches are needed. Law numbers "12", "54" and "" give a count of 2 and
        ' return True; "12" alone gives False.
        If assist > 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' CSV出力時のヘッダー部分を返す
    ''' </summary>
    Public Function GetCSVHeader() As String

        ' Four fields in a fixed order: service month, office number, insurance number and insured
        ' number.
        Dim builder As New StringBuilder
        builder.Append(Util.CSVUtil.ToCSV(serviceYmm))
        builder.Append(Util.CSVUtil.ToCSV(officeinfo.GetOfficeNo()))
        builder.Append(Util.CSVUtil.ToCSV(user.GetInsuranceNo()))
        builder.Append(Util.CSVUtil.ToCSV(user.GetInsuredNo()))

        Return builder.ToString()
    End Function
    ''' <summary>
    ''' CSV出力時のデータ部分を返す
    ''' </summary>
    Public Function GetCSVData() As String

        ' Fields are appended in the order of the numbered comments, so a new field must go in at
        ' its place in that order. Public expense 1's numbers are written for every form, while
        ' those of entries 2 and 3 are blanked for form "28".
        Dim builder As New StringBuilder
        '1.公費1-公費負担者番号
        builder.Append(Util.CSVUtil.ToCSV(GetDefrayerNo(1)))
        '2.公費1-公費受給者番号
        builder.Append(Util.CSVUtil.ToCSV(GetBeneficiaryNo(1)))
        '3.公費2-公費負担者番号“様式番号が28の時は空白にする"
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetDefrayerNo(2))))
        '4.公費2-公費受給者番号“様式番号が28の時は空白にする"
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetBeneficiaryNo(2))))
        '5.公費3-公費負担者番号”様式番号が28の時は空白にする"
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetDefrayerNo(3))))
        '6.公費3-公費受給者番号“様式番号が28の時は空白にする"
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetBeneficiaryNo(3))))
        '7.利用者生年月日
        builder.Append(Util.CSVUtil.ToCSV(user.GetBirthDay))
        '8.性別コード
        builder.Append(Util.CSVUtil.ToCSV(GetSexCode()))

        '9.利用者状態コード-利用者状態 2006/06/23
        builder.Append(Util.CSVUtil.ToCSV(GetCareStateCode))

        '旧措置・新規判断フラグを出力
        '10.利用者サービス種類-旧措置事業体フラグ
        If styleNo.Equals("08") Then
            ' The old-measure flag is written only for form "08"; every other form gets an empty
            ' field.
            builder.Append(Util.CSVUtil.ToCSV(GetOldMeasure))
        Else
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
        End If
        '11.保険者保険-開始日
        builder.Append(Util.CSVUtil.ToCSV(GetUserInsuranceStartYmd()))
        '2015/01/05 start
        '様式コード=27,28の場合、利用者状態が"介護状態以外(06)"の場合，保険者保険-終了日は出力不要.
        If styleNo.Equals("27") OrElse styleNo.Equals("28") Then
            ' For forms "27" and "28", a care state code of "06" leaves the end-date field empty.
            If "06".Equals(GetCareStateCode()) Then
                '12.保険者保険-終了日
                builder.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                '保険加入終了日を出力
                '12.保険者保険-終了日
                builder.Append(Util.CSVUtil.ToCSV(GetUserInsuranceEndYmd()))
            End If
            '2015/01/05 end
        Else
            '保険加入終了日を出力
            '12.保険者保険-終了日
            builder.Append(Util.CSVUtil.ToCSV(GetUserInsuranceEndYmd()))
        End If
        ' Creation type and support office number are written only for the listed forms; all
        ' others get two empty fields, keeping the column count the same.
        Select Case styleNo

            '居宅・居宅支援・通所デイ・通所リハビリ・通所特養・予防通所デイ・予防通所リハビリ
            Case "03", "14", "27", "04", "15", "05", "16", "29", "30", _
                 "06", "17", "22", "23", "25"
                '26-創設区分-種類:21-居宅/空白以外 ,"28"（訂正/居宅支援）は不要
                '基本情報.13.創作-区分
                builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, creationType)))
                '基本情報.14.創作-居宅支援事業所番号
                builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, supportOfficeNo)))

            Case Else
                '基本情報.13.創作-区分
                builder.Append(Util.CSVUtil.ToCSV(String.Empty))
                '基本情報.14.創作-居宅支援事業所番号
                builder.Append(Util.CSVUtil.ToCSV(String.Empty))

        End Select
        '15.開始年月日-年月日 "28"（訂正/居宅支援）は不要
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, startYmd)))
        '16.終了年月日-年月日 "28"（訂正/居宅支援）は不要
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, endYmd)))
        '17.中止（終了）理由-コード "28"（訂正/居宅支援）は不要
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, discontinuanceReason)))
        '18.入院年月日-年月日
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, hospitalizationYmd)))
        '19.退院年月日-年月日
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, leavingHospitalYmd)))
        ' For form "28" both day counts are empty fields; other forms write the numbers through
        ' ToCSVZero, including zero counts.
        If isSo(styleNo) Then
            '20.入院-日数 "28"（訂正/居宅支援）は不要
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
            '21.外泊-日数 "28"（訂正/居宅支援）は不要
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
        Else
            '20.入院-日数
            builder.Append(Util.CSVUtil.ToCSVZero(hospitalizationDays))
            '21.外泊
            builder.Append(Util.CSVUtil.ToCSVZero(stayingOutOvernightDays))
        End If
        '22.退院退所-退院退所種類コード-退院・退所年月日
        builder.Append(Util.CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, leavingHospital)))
        ' Form "28" writes empty fields for 23, 25 and 26; field 24 carries public expense 1's
        ' rate only when the user has life insurance.
        If isSo(styleNo) Then
            '23.保険-給付率 "28"（訂正/居宅支援）は不要
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
            If user.IsLifeInsurance() Then
                '24.生命保険公費-生命保険公費-給付率
                builder.Append(Util.CSVUtil.ToCSVZero(GetBenefitRate(1)))
            Else
                '24.生命保険公費-生命保険公費-給付率 "28"（訂正/居宅支援）は不要
                builder.Append(Util.CSVUtil.ToCSV(String.Empty))
            End If
            '25.生命保険公費-生命保険公費-利用者負担額 "28"（訂正/居宅支援）は不要
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
            '26.生命保険-利用者負担額 "28"（訂正/居宅支援）は不要
            builder.Append(Util.CSVUtil.ToCSV(String.Empty))
        Else
            '23.保険-給付率
            builder.Append(Util.CSVUtil.ToCSVZero(insureBenefitRate))
            '24.生命保険公費-生命保険公費-給付率
            builder.Append(Util.CSVUtil.ToCSVZero(GetBenefitRate(1)))
            '25.生命保険公費1給付率2
            builder.Append(Util.CSVUtil.ToCSVZero(GetBenefitRate(2)))
            '26.生命保険公費1給付率3
            builder.Append(Util.CSVUtil.ToCSVZero(GetBenefitRate(3)))
        End If

        ' Other forms write the insurance rate and the rates of public expenses 1 to 3; missing
        ' entries come back as 0 from GetBenefitRate.
        Return builder.ToString()
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone is shallow: the copy shares user, officeinfo, careState and
        ' publicExpenseList, so adding or clearing public expense entries on either one changes
        ' both. Setters that assign a new value, like SetCareStateCode, affect only the object
        ' they are called on.
        Return MyBase.MemberwiseClone
    End Function
    ''' <summary>
    ''' 項目が"28"ならEmptyにする
    ''' </summary>
    ''' <param name="styleNo">様式番号</param>
    ''' <param name="value">出力する値</param>
    Shared Function SoZeroToEmpty(ByVal styleNo As String, ByVal value As String) As String
        ' Any form number other than "28" returns the value unchanged, Nothing included; callers
        ' pass the current form number each time.
        If "28".Equals(styleNo) Then
            Return String.Empty
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' True only for exactly "28"; GetCSVData uses it to blank whole groups of numeric fields.
    ''' </summary>
    Shared Function isSo(ByVal styleNo As String) As Boolean
        If "28".Equals(styleNo) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 事業所の情報を設定する
    ''' </summary>
    ''' <param name="officeNo">事業所番号</param>
    Public Sub setOffice(ByVal officeNo As String)
        ' Replaces the login office taken in the constructor; GetOfficeNo, GetOfficeName,
        ' GetOffice and the CSV header then use this office.
        officeinfo = Ledger.MOffice.OfficeLedger.GetInstance().GetOffice(officeNo)
    End Sub

    ''' <summary>
    ''' DPCコードをセットする
    ''' </summary>
    ''' <param name="dpcCode">DPCコード</param>
    Public Sub setDpcCode(ByVal dpcCode As String)
        ' The DPC code, the user condition, the second-time flag and the NG flag are only stored
        ' and returned; neither GetCSVHeader nor GetCSVData writes any of them.
        Me.dpcCode = dpcCode
    End Sub
	
    ''' <summary>
    ''' 利用者の状態をセットする
    ''' </summary>
    ''' <param name="userCondition">利用者の状態</param>
    Public Sub setUserCondition(ByVal userCondition As String)
        Me.userCondition = userCondition
    End Sub
	
	''' <summary>
    ''' DPCコードを返す。
    ''' </summary>
    ''' <returns>DPCコード</returns>
	Public Function GetDpcCode() As String
		Return dpcCode
	End Function

	''' <summary>
    ''' 利用者の状態を返す。
    ''' </summary>
    ''' <returns>利用者の状態</returns>
	Public Function GetUserCondition() As String
		Return userCondition
	End Function
	
	''' <summary>
    ''' 入院時情報情報連携加算２度目フラグ返す。
    ''' </summary>
    ''' <returns>入院時情報情報連携加算２度目フラグ</returns>
	Public Function GetSecondTimeFlag() As Boolean
		Return secondTimeFlag
	End Function
	
	''' <summary>
    ''' 入院時情報情報連携加算２度目フラグをセットする
    ''' </summary>
    ''' <param name="secondTimeFlag"> 入院時情報情報連携加算２度目フラグ</param>
	Public Sub SetSecondTimeFlag(secondTimeFlag As Boolean)
		' Defaults to False until set.
		Me.secondTimeFlag = secondTimeFlag
	End Sub
    ''' <summary>
    ''' NGFlagを返す。
    ''' </summary>
    ''' <returns>事業者NGフラグ</returns>
    Public Function GetNGFlag() As String
        Return NGFlag
    End Function

    ''' <summary>
    ''' NGフラグをセットする
    ''' </summary>
    ''' <param name="NGFlag">事業者NGフラグ</param>
    Public Sub SetNGFlag(NGFlag As String)
        ' Stored as given; empty until set.
        Me.NGFlag = NGFlag
    End Sub
End Class
End Namespace
