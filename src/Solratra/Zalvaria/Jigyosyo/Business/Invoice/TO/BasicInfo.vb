' Gathers one user's invoice basic information for a service month and turns it into CSV header
' and data fields. When built, BasicInfo takes the login office and a clone of the given user. The
' two-argument constructor also loads the month-end care state and, for users who are not
' life-insurance-only, the benefit rate of the single insurance record for that month; the other
' form fields arrive through setters. Public-expense entries are BasicPublicExpense objects,
' numbered from 1 as they are added and read back by that number. The style number must be set
' before GetCalcPriod or GetCSVData, because it decides which fields those methods use or leave
' blank. CreationInfo and CreationUser are plain holders for form-creation data and user-list
' data.
Imports System.Text

Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MOffice
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MOffice.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MUser
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MUser.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.ControlMaster
Imports Solratra.Zalvaria.Jigyosyo.Business.ControlMaster.TO
Imports Solratra.Zalvaria.Jigyosyo.Util
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' 基本情報を表すエンティティクラスを表すクラス
    ''' </summary>
    Public Class BasicInfo
        Implements ICloneable

        'データ項目
        Private officeinfo As Office
        'オープン時にログイン中の事業所を取り込む。
        Private user As User
        ''' <summary>
        ''' Six-character year-month. GetFromStartEnd compares it with the first six characters of
        ''' the eight-character start and end dates and passes it to DateUtil.GetDayOfEndOfMonth.
        ''' The single-argument constructor leaves it empty until SetServiceYmm is called.
        ''' </summary>
        Private serviceYmm As String = ""
        Private invoiceYmmSeqNo As Integer = 0
        ''' <summary>
        ''' Selects the branches taken in GetCalcPriod and GetCSVData. The value "28" is the only
        ''' one that SoZeroToEmpty and isSo treat specially, and it blanks most optional CSV fields.
        ''' </summary>
        Private styleNo As String = ""
        ''' <summary>
        ''' Fixed at "01" for every instance; there is no setter, so GetRecordKindCode never returns
        ''' anything else.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "01"
        ''' <summary>
        ''' Both constructors and SetCareStateCode leave a non-Nothing object here. The care-state
        ''' getters and the two insurance-date getters dereference it without a check.
        ''' </summary>
        Private careState As UserCareState = Nothing
        ''' <summary>
        ''' Stays 0 for life-insurance-only users, and until the two-argument constructor or
        ''' SetInsureBenefitRate assigns it; GetCSVData writes it for every style except "28".
        ''' </summary>
        Private insureBenefitRate As Short = 0
        Private creationType As String = ""
        ''' <summary>
        ''' Written to the CSV only for the styles listed in GetCSVData's Select Case, and blank for
        ''' all others.
        ''' </summary>
        Private supportOfficeNo As String = ""
        ''' <summary>
        ''' GetFromStartEnd uses this only when it is eight characters long and falls in serviceYmm;
        ''' otherwise day 1 of the month is assumed. endYmd follows the same rule.
        ''' </summary>
        Private startYmd As String = ""
        Private endYmd As String = ""
        Private discontinuanceReason As String = ""
        ''' <summary>
        ''' Returned by GetCalcPriod as the period length for styles 04, 05, 06, 15, 16, 17, 22, 23
        ''' and 25.
        ''' </summary>
        Private serviceDays As Short = 0
        Private hospitalizationYmd As String = ""
        Private leavingHospitalYmd As String = ""
        ''' <summary>
        ''' Returned by GetCalcPriod for styles 07 to 10 and 18 to 21. GetCSVData writes it for
        ''' every style except "28".
        ''' </summary>
        Private hospitalizationDays As Short = 0
        Private stayingOutOvernightDays As Short = 0
        Private leavingHospital As String = ""
        Private comingHospital As String = ""

        ''' <summary>
        ''' Keyed by Short numbers assigned in AddBasicPublicExpense, starting at 1, so key order
        ''' matches insertion order and GetValueList returns entries in the order they were added.
        ''' </summary>
        Private publicExpenseList As New SortedList
        '--------------------------------------------------------------------------------
        '       コンストラクタ
        '--------------------------------------------------------------------------------
        ''' <summary>
        ''' 空のインスタンスを生成するコンストラクタ
        ''' </summary>
        ''' <param name="user">利用者情報を表すUserエンティティ</param>
        Public Sub New(ByVal user As User)
            ' The office is read once here, so a later change of login office is not seen by this
            ' instance.
            officeinfo = OfficeLedger.GetInstance().GetLoginOffice()
            ' Holds the object returned by user.Clone rather than the argument itself; every other
            ' method reads and changes only this held object.
            Me.user = CType(user.Clone, User)
            ' A blank care state keeps GetCareStateCode and the other care-state getters usable
            ' before SetCareStateCode is called.
            careState = New UserCareState("", "", "")
        End Sub

        ''' <summary>
        ''' インスタンスを生成するコンストラクタ
        ''' </summary>
        ''' <param name="user">利用者情報を表すUserエンティティ</param>
        ''' <param name="serviceYmm">サービス年月</param>
        Public Sub New(ByVal user As User, ByVal serviceYmm As String)
            Me.serviceYmm = serviceYmm
            Try
                'オフィス情報を取得する
                officeinfo = OfficeLedger.GetInstance().GetLoginOffice()

                ' After cloning, the care state is taken as of the end of the service month. If
                ' that lookup returns Nothing, a blank UserCareState is used instead.
                Me.user = CType(user.Clone, User)

                '利用者の要介護状況を取得する
                'オープン渡り処理が未確定のためとりあえず取得した月末時点のデータを設定
                careState = If(Me.user.GetUserCareStateByEndOfMonth(serviceYmm), New UserCareState("", "", ""))

                '生命保険単独以外の場合
                If Not user.IsLifeInsurance() Then
                    '保険情報 - SQU回復フェーズにおける暫定
                    Dim insures As IList = Me.user.GetUserInsurances(serviceYmm)
                    ' Exactly one insurance record must cover the month. Zero or several records
                    ' raise BusinessException with message BSN024, so Item(0) below always exists.
                    If insures.Count <> 1 Then
                        Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN024"), New System.Exception)
                    End If
                    ' The benefit rate comes from that single record, which must be a
                    ' UserInsurance or the CType fails.
                    insureBenefitRate = CType(insures.Item(0), UserInsurance).GetBenefitRate()

                    '生命保険の場合
                Else
                    ' Life-insurance-only users carry no insurance benefit rate, and the insurance
                    ' list is not consulted at all.
                    insureBenefitRate = 0
                End If

            Catch be As BusinessException
                ' Only BusinessException is caught, and it is passed straight on; other exceptions
                ' also reach the caller. Either way, a failure here yields no instance.
                Throw be
            End Try
        End Sub


        '--------------------------------------------------------------------------------
        '       取得メソッド
        '--------------------------------------------------------------------------------
        ''' <summary>
        ''' 事業所番号を取得する.
        ''' </summary>
        ''' <returns>事業所番号</returns>
        Public Function GetOfficeNo() As String
            ' Both office getters read the login office captured at construction, not the current
            ' login.
            Return officeinfo.GetOfficeNo()
        End Function

        ''' <summary>
        ''' 事業所名を取得する.
        ''' </summary>
        ''' <returns>事業所名</returns>
        Public Function GetOfficeName() As String
            Return officeinfo.GetOfficeName()
        End Function

        ''' <summary>
        ''' 被保険者番号を取得する
        ''' </summary>
        ''' <returns>被保険者番号</returns>
        Public Function GetInsuredNo() As String
            Return user.GetInsuredNo()
        End Function

        ''' <summary>
        ''' 氏名を取得する
        ''' </summary>
        ''' <returns>氏名</returns>
        Public Function GetName() As String
            Return user.GetName()
        End Function

        ''' <summary>
        ''' 保険者番号を取得する
        ''' </summary>
        ''' <returns>保険者番号</returns>
        Public Function GetInsuranceNo() As String
            Return user.GetInsuranceNo()
        End Function

        ''' <summary>
        ''' サービス年月を取得する
        ''' </summary>
        ''' <returns>サービス年月</returns>
        Public Function GetServiceYmm() As String
            Return serviceYmm
        End Function

        ''' <summary>
        ''' 請求年月連番を取得する
        ''' </summary>
        ''' <returns>請求年月連番</returns>
        Public Function GetInvoiceYmmSeqNo() As Integer
            Return invoiceYmmSeqNo
        End Function

        ''' <summary>
        ''' 様式番号を取得する
        ''' </summary>
        ''' <returns>様式番号</returns>
        Public Function GetStyleNo() As String
            Return styleNo
        End Function

        ''' <summary>
        ''' レコード種類を取得する
        ''' </summary>
        ''' <returns>レコード種類</returns>
        Public Function GetRecordKindCode() As String
            Return recordKindCode
        End Function

        ''' <summary>
        ''' 利用者の要介護状状態区分名を取得する
        ''' </summary>
        ''' <returns>要介護状状態区分名</returns>
        Public Function GetCareStateName() As String
            ' Returns whatever the current careState holds, which is blank text after the
            ' single-argument constructor.
            Return careState.GetCareStateName()
        End Function

        ''' <summary>
        ''' 利用者の要介護状状態区分コードを取得する
        ''' </summary>
        ''' <returns>要介護状状態区分コード</returns>
        Public Function GetCareStateCode() As String
            Return careState.GetCareStateCode()
        End Function

        ''' <summary>
        ''' 保険開始日付を取得する
        ''' </summary>
        ''' <returns>保険開始日付</returns>
        Public Function GetUserInsuranceStartYmd() As String
            ' Taken from the care-state period, not from an insurance record.
            ' GetUserInsuranceEndYmd does the same with the end date.
            Return careState.GetStartDate()
        End Function

        ''' <summary>
        ''' 保険終了日付を取得する
        ''' </summary>
        ''' <returns>保険終了日付</returns>
        Public Function GetUserInsuranceEndYmd() As String
            Return careState.GetEndDate()
        End Function

        ''' <summary>
        ''' 給付率を取得する
        ''' </summary>
        ''' <returns>給付率</returns>
        Public Function GetInsureBenefitRate() As Short
            Return insureBenefitRate
        End Function

        ''' <summary>
        ''' 生年月日を取得する
        ''' </summary>
        ''' <returns>生年月日</returns>
        Public Function GetBirthDay() As String
            Return user.GetBirthDay()
        End Function

        ''' <summary>
        ''' 性別区分を取得する
        ''' </summary>
        ''' <returns>性別区分</returns>
        Public Function GetSexCode() As String
            ' The Integer literals 1 and 2 are converted to the String return type. The result is
            ' "1" when IsMan is true and "2" in every other case.
            If user.IsMan() Then
                Return 1
            Else
                Return 2
            End If
        End Function

        ''' <summary>
        ''' 性別を取得する
        ''' </summary>
        ''' <returns>性別</returns>
        Public Function GetSexName() As String
            Return user.GetGenderName()
        End Function

        ''' <summary>
        ''' 対象となる公費のコレクションを取得する
        ''' </summary>
        ''' <returns>利用者が保持する公費コレクション</returns>
        Public Function GetUserPublicExpenseList() As IList
            ' Queries the held user for the service month on each call. It does not read the
            ' numbered entries kept in publicExpenseList.
            Return user.GetUserPublicExpenses(serviceYmm)
        End Function

        ''' <summary>
        ''' 基本情報（帳票）単位に抽出された公費情報のコレクションを取得する
        ''' </summary>
        ''' <returns>帳票フォーマット単位に抽出された公費情報（BasicPublicExpense）を保持する公費コレクション</returns>
        Public Function GetBasicPublicExpenseList() As IList
            ' Returns the stored entries in key order, which is the numbering
            ' AddBasicPublicExpense assigned.
            Return publicExpenseList.GetValueList()
        End Function

        ''' <summary>
        ''' 番号が指す公費を取得する
        ''' </summary>
        ''' <returns>番号が指す帳票フォーマット単位の公費情報</returns>
        Public Function GetBasicPublicExpense(ByVal no As Short) As BasicPublicExpense
            ' Numbers run from 1 to Count; a number above Count returns Nothing instead of
            ' reaching the list.
            If publicExpenseList.Count < no Then
                Return Nothing
            End If
            ' A clone is returned, so a caller changing the result, for example through
            ' SetOwnBurdenAmount, does not alter the stored entry.
            Return CType(CType(publicExpenseList.Item(no), BasicPublicExpense).Clone, BasicPublicExpense)
        End Function

        ''' <summary>
        ''' 番号が指す公費の（（様式１－２）（様式２－５）（様式３））指す’法別番号’を取得
        ''' </summary>
        ''' <returns>the lawNo of BasicPublicExpense</returns>
        Public Function GetLawNo(ByVal no As Short) As String
            ' The per-field getters below follow the same rule: a number above Count yields an
            ' empty string or 0. This lets GetCSVData and IsMorePublicAssistances read fixed slots
            ' without checking how many entries exist.
            If publicExpenseList.Count < no Then
                Return ""
            End If
            Return CType(publicExpenseList.Item(no), BasicPublicExpense).GetLawNo
        End Function

        ''' <summary>
        ''' 番号が指す公費の（（様式１－２）（様式２－５）（様式３））指す’負担者番号’を取得
        ''' </summary>
        ''' <returns>the defrayerNo of BasicPublicExpense</returns>
        Public Function GetDefrayerNo(ByVal no As Short) As String
            If publicExpenseList.Count < no Then
                Return ""
            End If
            Return CType(publicExpenseList.Item(no), BasicPublicExpense).GetDefrayerNo()
        End Function

        ''' <summary>
        ''' 指定された番号が指す公費の（（様式１－２）（様式２－５）（様式３））指す’受給者番号’を取得
        ''' </summary>
        ''' <returns>the beneficiaryNo of BasicPublicExpense</returns>
        Public Function GetBeneficiaryNo(ByVal no As Short) As String
            If publicExpenseList.Count < no Then
                Return ""
            End If
            Return CType(publicExpenseList.Item(no), BasicPublicExpense).GetBeneficiaryNo()
        End Function

        ''' <summary>
        ''' 指定された番号が指す公費の（（様式１－２）（様式２－５）（様式３））指す’給付率’を取得
        ''' </summary>
        ''' <returns>the BenefitRate of BasicPublicExpense</returns>
        Public Function GetBenefitRate(ByVal no As Short) As Short
            If publicExpenseList.Count < no Then
                Return 0
            End If
            Return CType(publicExpenseList.Item(no), BasicPublicExpense).GetBenefitRate()
        End Function

        ''' <summary>
        ''' 指定された番号が指す公費の（（様式１－２）（様式２－５）（様式３））指す’全額利用者負担額’を取得
        ''' </summary>
        ''' <returns>the OwnBurdenAmount of BasicPublicExpense</returns>
        Public Function GetOwnBurdenAmount(ByVal no As Short) As Integer
            If publicExpenseList.Count < no Then
                Return 0
            End If
            Return CType(publicExpenseList.Item(no), BasicPublicExpense).GetOwnBurdenAmount()
        End Function

        ''' <summary>
        ''' 旧措置の利用者であるかを取得する
        ''' </summary>
        ''' <returns>旧措置の利用者の場合は"2",その他の場合は"1"</returns>
        Public Function GetOldMeasure() As String
            ' Maps the user service's old-measure flag to "2" when set and "1" otherwise;
            ' SetOldMeasure accepts the same codes.
            Dim service As UserService = user.GetUserService()
            If service.IsOldMeasure() Then
                Return "2"
            End If
            Return "1"
        End Function

        ''' <summary>
        ''' 計画作成区分を取得する
        ''' </summary>
        ''' <returns>計画作成区分</returns>
        Public Function GetCreationType() As String
            Return creationType
        End Function

        ''' <summary>
        ''' 計画作成区分名を取得する
        ''' </summary>
        ''' <returns>計画作成区分名</returns>
        Public Function GetCreationTypeName() As String
            Dim creationTypeName As String = ""
            ' Looks up the plan creation type in the code-name master on every call. The first
            ' code equal to creationType supplies the name, and with no match the result is an
            ' empty string.
            Dim creationTypes As IList = CodeNameMaster.GetInstance().GetServicePlanCreationTypes()
            Dim c As CodeName
            For Each c In creationTypes
                If c.GetCode().Equals(Me.creationType) Then
                    creationTypeName = c.GetName()
                    Exit For
                End If
            Next
            Return creationTypeName
        End Function

        ''' <summary>
        ''' 支給決定事業所番号を取得する
        ''' </summary>
        ''' <returns>支給決定事業所番号</returns>
        Public Function GetSupportOfficeNo() As String
            Return supportOfficeNo
        End Function

        ''' <summary>
        ''' 開始日付を取得する
        ''' </summary>
        ''' <returns>開始日付</returns>
        Public Function GetStartYmd() As String
            Return startYmd
        End Function

        ''' <summary>
        ''' 終了日付を取得する
        ''' </summary>
        ''' <returns>終了日付</returns>
        Public Function GetEndYmd() As String
            Return endYmd
        End Function

        ''' <summary>
        ''' 開始日付及び終了日付より、対象としている日数を取得する.
        ''' </summary>
        ''' <returns>対象としている日数</returns>
        ''' <remarks>サービス年月と異なる年月の開始日付、終了日付はサービス年月の初日または終日として扱う</remarks>
        Public Function GetFromStartEnd() As Short
            Dim start As Short = 0
            Dim ended As Short = 0
            ' A start date counts only when it is eight characters after trimming and its first
            ' six characters equal serviceYmm. Otherwise the period starts on day 1.
            If Not startYmd.Equals(String.Empty) AndAlso startYmd.Trim.Length.Equals(8) AndAlso startYmd.Substring(0, 6) = serviceYmm Then
                start = CShort(startYmd.Substring(6, 2))
            Else
                start = 1
            End If
            ' Likewise, an end date that is empty, the wrong length or in another month is
            ' replaced by the last day of the service month.
            If Not endYmd.Equals(String.Empty) AndAlso endYmd.Trim.Length.Equals(8) AndAlso endYmd.Substring(0, 6) = serviceYmm Then
                ended = CShort(endYmd.Substring(6, 2))
            Else
                ended = DateUtil.GetDayOfEndOfMonth(serviceYmm)
            End If

            ' Both ends are inclusive. A start day of 10 in the service month with no end date, in
            ' a 30-day month, gives 30 - 10 + 1 = 21 days; with neither date set, the result is
            ' the length of the month.
            Return CShort(ended - start) + 1
        End Function

        ''' <summary>
        ''' 様式番号とサービス期間、計算期間日数の設定より率を計算する期間日数を取得する
        ''' </summary>
        ''' <returns>期間日数</returns>
        Public Function GetCalcPriod() As Short
            ' Each group of style numbers takes its period from a different source: the start and
            ' end dates, the service-day count set by SetServiceDays, or the hospitalization-day
            ' count set by SetHospitalizationDays.
            Select Case styleNo
                Case "03", "14", "27"
                    Return GetFromStartEnd()
                Case "04", "15", "05", "16", "06", "17", "22", "23", "25"
                    Return Me.serviceDays
                Case "07", "18", "19", "20", "21", "08", "09", "10"
                    Return Me.hospitalizationDays
                Case Else
            End Select
            ' Any style number outside these groups, including an unset empty one and "28", gives
            ' 0.
            Return 0
        End Function

        ''' <summary>
        ''' 廃止理由を取得する
        ''' </summary>
        ''' <returns>廃止理由</returns>
        Public Function GetDiscontinuaranceReason() As String
            Return discontinuanceReason
        End Function

        ''' <summary>
        ''' サービス期間日数を取得する
        ''' </summary>
        ''' <returns>サービス期間日数</returns>
        Public Function GetServiceDays() As Short
            Return serviceDays
        End Function

        ''' <summary>
        ''' 入院年月日を取得する
        ''' </summary>
        ''' <returns>入院年月日</returns>
        Public Function GetHospitalizationYmd() As String
            Return hospitalizationYmd
        End Function

        ''' <summary>
        ''' 退院年月日を取得する
        ''' </summary>
        ''' <returns>退院年月日</returns>
        Public Function GetLeavingHospitalYmd() As String
            Return leavingHospitalYmd
        End Function

        ''' <summary>
        ''' 入院期間日数を取得する
        ''' </summary>
        ''' <returns>入院期間日数</returns>
        Public Function GetHospitalizationDays() As Short
            Return hospitalizationDays
        End Function

        ''' <summary>
        ''' 外泊日数を取得する
        ''' </summary>
        ''' <returns>外泊日数</returns>
        Public Function GetStayingOutOvernightDays() As Short
            Return stayingOutOvernightDays
        End Function

        ''' <summary>
        ''' 退院先を取得する
        ''' </summary>
        ''' <returns>退院先</returns>
        Public Function GetLeavingHospital() As String
            Return leavingHospital
        End Function

        ''' <summary>
        ''' 転入先を取得する
        ''' </summary>
        ''' <returns>転入先</returns>
        Public Function GetComingHospital() As String
            Return comingHospital
        End Function

        ''' <summary>
        ''' 関連利用者を表すUserエンティティを取得する
        ''' </summary>
        ''' <returns>Userエンティティ</returns>
        Public Function GetUser() As User
            Return user
        End Function

        ''' <summary>
        ''' 関連オフィスを表すOfficeエンティティを取得する
        ''' </summary>
        ''' <returns>Officeエンティティ</returns>
        Public Function GetOffice() As Office
            Return Me.officeinfo
        End Function

        '--------------------------------------------------------------------------------
        '       設定メソッド
        '--------------------------------------------------------------------------------
        ''' <summary>
        ''' サービス年月を設定する
        ''' </summary>
        ''' <param name="serviceYmm">設定するサービス年月</param>
        Public Sub SetServiceYmm(ByVal serviceYmm As String)
            Me.serviceYmm = serviceYmm
        End Sub

        ''' <summary>
        ''' SetInvoiceYmmSeqNo
        ''' </summary>
        ''' <param name="invoiceYmmSeqNo">invoiceYmmSeqNo</param>
        Public Sub SetInvoiceYmmSeqNo(ByVal invoiceYmmSeqNo As Integer)
            Me.invoiceYmmSeqNo = invoiceYmmSeqNo
        End Sub

        ''' <summary>
        ''' SetStyleNo
        ''' </summary>
        ''' <param name="styleNo">styleNo</param>
        Public Sub SetStyleNo(ByVal styleNo As String)
            Me.styleNo = styleNo
        End Sub

        ''' <summary>
        ''' 利用者の要介護状態区分コードを設定する
        ''' </summary>
        ''' <param name="startDate">開始日付</param>
        ''' <param name="endDate">終了日付</param>
        ''' <param name="careStateCode">要介護状態区分コード</param>
        Public Sub SetCareStateCode(ByVal startDate As String, ByVal endDate As String, ByVal careStateCode As String)
            ' The care state is replaced by a new object, so the care-state code, the name and the
            ' two insurance dates all change together.
            If Not Me.careState Is Nothing Then
                careState = Nothing
            End If
            careState = New UserCareState(startDate, endDate, careStateCode)
        End Sub

        ''' <summary>
        ''' 保険給付率を設定する
        ''' </summary>
        ''' <param name="insureBenefitRate">保険給付率</param>
        Public Sub SetInsureBenefitRate(ByVal insureBenefitRate As Short)
            Me.insureBenefitRate = insureBenefitRate
        End Sub

        ''' <summary>
        ''' 指定された番号に基本情報（帳票）単位に抽出された公費情報を設定する
        ''' </summary>
        ''' <param name="publicExpense">帳票フォーマット単位に抽出された公費情報（BasicPublicExpense）</param>
        Public Function AddBasicPublicExpense(ByVal publicExpense As BasicPublicExpense) As Short
            ' The next number is Count + 1, so entries are numbered 1, 2, 3 in the order added.
            ' Entries are only ever cleared all at once, so keys never collide.
            Dim no As Short = CShort(publicExpenseList.Count + 1)
            ' The passed object itself is stored, so later changes the caller makes to it show up
            ' here.
            publicExpenseList.Add(no, publicExpense)
            Return no
        End Function

        ''' <summary>
        ''' 基本情報（帳票）単位に抽出された公費情報を全て削除する
        ''' </summary>
        ''' <remarks>利用者情報差し替え時に利用される</remarks>
        Public Sub RemoveBasicPublicExpense()
            ' Clearing resets the numbering, so the next AddBasicPublicExpense returns 1 again.
            publicExpenseList.Clear()
        End Sub

        ''' <summary>
        ''' 旧措置の利用者であるかを設定する
        ''' </summary>
        ''' <param name="oldMeasure">旧措置の利用者である場合は"2",
        ''' その他の場合は"1"</param>
        Public Sub SetOldMeasure(ByVal oldMeasure As String)
            ' Any value other than "2" clears the flag, including "1" and an empty string.
            Dim service As UserService = user.GetUserService()
            If oldMeasure.Equals("2") Then
                service.SetOldMeasure(True)
            Else
                service.SetOldMeasure(False)
            End If
            ' The changed service is handed back to the held user with SetUserService, so the user
            ' carries the new flag that GetOldMeasure reads.
            user.SetUserService(service)
        End Sub

        ''' <summary>
        ''' 計画作成区分を設定する
        ''' </summary>
        ''' <param name="creationType">計画作成区分</param>
        Public Sub SetCreationType(ByVal creationType As String)
            Me.creationType = creationType
        End Sub

        ''' <summary>
        ''' 支給決定事業所番号を設定する
        ''' </summary>
        ''' <param name="supportOfficeNo">支給決定事業所番号</param>
        Public Sub SetSupportOfficeNo(ByVal supportOfficeNo As String)
            Me.supportOfficeNo = supportOfficeNo
        End Sub

        ''' <summary>
        ''' 開始日付を設定する
        ''' </summary>
        ''' <param name="startYmd">開始日付</param>
        Public Sub SetStartYmd(ByVal startYmd As String)
            Me.startYmd = startYmd
        End Sub

        ''' <summary>
        ''' 終了日付を設定する
        ''' </summary>
        ''' <param name="endYmd">終了日付</param>
        Public Sub SetEndYmd(ByVal endYmd As String)
            Me.endYmd = endYmd
        End Sub

        ''' <summary>
        ''' 廃止理由を設定する
        ''' </summary>
        ''' <param name="discontinuaranceReason">廃止理由</param>
        Public Sub SetDiscontinuaranceReason(ByVal discontinuaranceReason As String)
            Me.discontinuanceReason = discontinuaranceReason
        End Sub

        ''' <summary>
        ''' サービス期間日数を設定する
        ''' </summary>
        ''' <param name="serviceDays">サービス期間日数</param>
        Public Sub SetServiceDays(ByVal serviceDays As Short)
            Me.serviceDays = serviceDays
        End Sub

        ''' <summary>
        ''' 入院年月日を設定する
        ''' </summary>
        ''' <param name="hospitalizationYmd">入院年月日</param>
        Public Sub SetHospitalizationYmd(ByVal hospitalizationYmd As String)
            Me.hospitalizationYmd = hospitalizationYmd
        End Sub

        ''' <summary>
        ''' 退院年月日を設定する
        ''' </summary>
        ''' <param name="leavingHospitalYmd">退院年月日</param>
        Public Sub SetLeavingHospitalYmd(ByVal leavingHospitalYmd As String)
            Me.leavingHospitalYmd = leavingHospitalYmd
        End Sub

        ''' <summary>
        ''' 入院期間日数を設定する
        ''' </summary>
        ''' <param name="hospitalizationDays">入院期間日数</param>
        Public Sub SetHospitalizationDays(ByVal hospitalizationDays As Short)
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
        ''' 退院先を設定する
        ''' </summary>
        ''' <param name="leavingHospital">退院先</param>
        Public Sub SetLeavingHospital(ByVal leavingHospital As String)
            Me.leavingHospital = leavingHospital
        End Sub

        ''' <summary>
        ''' 転入先を設定する
        ''' </summary>
        ''' <param name="comingHospital">転入先</param>
        Public Sub SetComingHospital(ByVal comingHospital As String)
            Me.comingHospital = comingHospital
        End Sub

        '--------------------------------------------------------------------------------
        '       その他のメソッド
        '--------------------------------------------------------------------------------
        ''' <summary>
        ''' 生命保険単独の利用者であり、かつ公費が複数あるかを確認する
        ''' </summary>
        ''' <returns>複数ある場合はTrue、その他の場合はFalse</returns>
        Public Function IsLifeInsuranceMore() As Boolean
            ' Returns False for any user who is not life-insurance-only, whatever public expenses
            ' are stored.
            If Not GetUser.IsLifeInsurance Then
                Return False
            End If
            Return IsMorePublicAssistances()
        End Function

        ''' <summary>
        ''' 公費が複数あるかを確認する
        ''' </summary>
        ''' <returns>複数ある場合はTrue、その他の場合はFalse</returns>
        Public Function IsMorePublicAssistances() As Boolean
            Dim isNo12 As Short = 0
            Dim i As Short
            ' Checks every slot up to DetailInfo.PublicExpenseMaxCount. Slots beyond the stored
            ' count return an empty law number and are not counted.
            For i = 1 To DetailInfo.PublicExpenseMaxCount
                If GetLawNo(i).Equals("12") Then
                    isNo12 = CShort(isNo12 + 1)
                End If
            Next
            ' Only entries with law number "12" are counted. Two such entries give True, while one
            ' "12" alongside any number of other law numbers gives False.
            If isNo12 > 1 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' CSV定義のヘッダ項目を返却する.基本情報エンティティに関係するもの
        ''' </summary>
        ''' <returns>基本情報ヘッダ項目をCSV定義に則りStringに定形化</returns>
        Public Function GetCSVHeader() As String
            ' Writes four fields in fixed order: service year-month, office number, insurance
            ' number and insured number, each formatted by CSVUtil.ToCSV.
            Dim resultCSV As New StringBuilder
            resultCSV.Append(CSVUtil.ToCSV(serviceYmm))
            resultCSV.Append(CSVUtil.ToCSV(officeinfo.GetOfficeNo()))
            resultCSV.Append(CSVUtil.ToCSV(user.GetInsuranceNo()))
            resultCSV.Append(CSVUtil.ToCSV(user.GetInsuredNo()))
            Return resultCSV.ToString()
        End Function

        ''' <summary>
        ''' CSV定義のデータ項目群を返却する.基本情報エンティティに関係するもの
        ''' </summary>
        ''' <returns>基本情報データ項目をCSV定義に則りStringに定形化</returns>
        Public Function GetCSVData() As String
            Dim resultCSV As New StringBuilder
            ' Public-expense slot 1 is written for every style, and a missing entry gives empty
            ' fields.
            resultCSV.Append(CSVUtil.ToCSV(GetDefrayerNo(1)))
            resultCSV.Append(CSVUtil.ToCSV(GetBeneficiaryNo(1)))
            ' Slots 2 and 3 are blanked for style "28" through SoZeroToEmpty. For other styles,
            ' missing slots are still empty because the getters return an empty string.
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetDefrayerNo(2))))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetBeneficiaryNo(2))))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetDefrayerNo(3))))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, GetBeneficiaryNo(3))))
            resultCSV.Append(CSVUtil.ToCSV(user.GetBirthDay()))
            ' The sex code is "1" or "2", as produced by GetSexCode.
            resultCSV.Append(CSVUtil.ToCSV(GetSexCode()))
            resultCSV.Append(CSVUtil.ToCSV(GetCareStateCode))
            ' The old-measure code is written only for style "08"; every other style gets an empty
            ' field in this position.
            If styleNo.Equals("08") Then
                resultCSV.Append(CSVUtil.ToCSV(GetOldMeasure()))
            Else
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
            End If
            resultCSV.Append(CSVUtil.ToCSV(GetUserInsuranceStartYmd()))
            ' For style "27" with care-state code "06", the end date is left empty; otherwise the
            ' care-state end date is written.
            If (styleNo.Equals("27") AndAlso "06".Equals(GetCareStateCode())) Then
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
            Else
                resultCSV.Append(CSVUtil.ToCSV(GetUserInsuranceEndYmd()))
            End If

            ' Plan creation type and support office number appear only for the listed styles.
            ' Style "28" is not listed and falls to the empty branch.
            Select Case Me.styleNo
                Case "03", "14", "04", "15", "05", "16", "06", "17", "22", "23", "25", "27"
                    resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, creationType)))
                    resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, supportOfficeNo)))
                Case Else
                    resultCSV.Append(CSVUtil.ToCSV(String.Empty))
                    resultCSV.Append(CSVUtil.ToCSV(String.Empty))
            End Select
            ' The date and reason fields pass through SoZeroToEmpty, so they are empty for style
            ' "28" and written as set for every other style.
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, startYmd)))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, endYmd)))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, discontinuanceReason)))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, hospitalizationYmd)))
            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, leavingHospitalYmd)))

            'SO共通項目 - 入退院関連情報は存在しないため、ブランクを出力
            If isSo(styleNo) Then
                ' Style "28" writes empty fields in place of the hospitalization-day and
                ' overnight-day counts.
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
            Else
                ' Other styles write both day counts through ToCSVZero, even when they are still
                ' 0.
                resultCSV.Append(CSVUtil.ToCSVZero(hospitalizationDays))
                resultCSV.Append(CSVUtil.ToCSVZero(stayingOutOvernightDays))
            End If

            resultCSV.Append(CSVUtil.ToCSV(SoZeroToEmpty(GetStyleNo, leavingHospital)))

            'SO共通項目 - 公費1の給付率以外は出力しない
            If isSo(styleNo) Then
                ' Style "28" writes only the public-expense rate of slot 1. The insurance rate and
                ' the rates of slots 2 and 3 are left empty.
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
                resultCSV.Append(CSVUtil.ToCSVZero(GetBenefitRate(1)))
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
                resultCSV.Append(CSVUtil.ToCSV(String.Empty))
            Else
                ' Other styles write the insurance benefit rate and the rates of slots 1 to 3,
                ' with 0 for missing slots.
                resultCSV.Append(CSVUtil.ToCSVZero(insureBenefitRate))
                resultCSV.Append(CSVUtil.ToCSVZero(GetBenefitRate(1)))
                resultCSV.Append(CSVUtil.ToCSVZero(GetBenefitRate(2)))
                resultCSV.Append(CSVUtil.ToCSVZero(GetBenefitRate(3)))
            End If
            ' Every branch above appends the same number of fields, 26 in all, so each column
            ' keeps its position whatever the style.
            Return resultCSV.ToString()
        End Function

        ''' <summary>
        ''' オブジェクトの内容をコピーする.
        ''' </summary>
        ''' <returns>オブジェクトが保持する全てのmemberをコピーする</returns>
        ''' <remarks>保持するフィールドをシャローコピーし、複製を返却する</remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies only the fields. The clone shares the user, the office, the
            ' care state and the publicExpenseList collection with the original, so adding or
            ' clearing public expenses on either one affects both.
            Return Me.MemberwiseClone()
        End Function


        ''' <summary>
        ''' 様式番号がSo_ShienKeikakusakuseiの場合、""を返却する
        ''' 上記以外は引数のvalueを返却する
        ''' </summary>
        ''' <param name="styleNo">String</param>
        ''' <param name="value">String</param>
        ''' <returns>""またはvalue</returns>
        Public Shared Function SoZeroToEmpty(ByVal styleNo As String, _
                                       ByVal value As String) As String
            ' Only style "28" maps the value to an empty string; every other style, including an
            ' empty one, returns the value unchanged.
            Const SoCode As String = "28"
            If SoCode.Equals(styleNo) Then
                Return String.Empty
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' 引数のstyleNoがSo_ShienKeikakusakuseiの場合、Trueを返却する
        ''' 上記以外は、Falseを返却
        ''' </summary>
        ''' <param name="styleNo">String</param>
        ''' <returns>True or False</returns>
        ''' <remarks>真偽を返却する関数</remarks>
        Public Shared Function isSo(ByVal styleNo As String) As Boolean
            ' Uses the same code "28" as SoZeroToEmpty. GetCSVData relies on both, so changing one
            ' constant without the other would make its blanking rules disagree.
            Const SoCode As String = "28"
            If SoCode.Equals(styleNo) Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class


    ''' <summary>
    ''' 帳票フォーマット単位に登録される公費情報を表すエンティティクラスを表す
    ''' </summary>
    Public Class BasicPublicExpense
        Implements ICloneable

        'データ項目
        Private lawNo As String = ""
        Private defrayerNo As String = ""
        Private beneficiaryNo As String = ""
        Private benefitRate As Short = 0
        Private ownBurdenAmount As Integer = 0

        '--------------------------------------------------------------------------------
        '       コンストラクタ
        '--------------------------------------------------------------------------------
        ''' <summary>
        ''' インスタンスを生成するコンストラクタ
        ''' </summary>
        ''' <param name="lawNo">法別番号</param>
        ''' <param name="defrayerNo">負担者番号</param>
        ''' <param name="beneficiaryNo">受給者番号</param>
        ''' <param name="benefitRate">給付率</param>
        ''' <param name="ownBurdenAmount">全額利用者負担額</param>
        Public Sub New(ByVal lawNo As String, ByVal defrayerNo As String, ByVal beneficiaryNo As String, ByVal benefitRate As Short, ByVal ownBurdenAmount As Integer)
            ' All five values are set only here; afterwards only ownBurdenAmount can change,
            ' through SetOwnBurdenAmount.
            With Me
                .lawNo = lawNo
                .defrayerNo = defrayerNo
                .beneficiaryNo = beneficiaryNo
                .benefitRate = benefitRate
                .ownBurdenAmount = ownBurdenAmount
            End With
        End Sub


        '--------------------------------------------------------------------------------
        '       取得メソッド
        '--------------------------------------------------------------------------------

        ''' <summary>
        ''' 全額利用者負担額を設定する
        ''' </summary>
        ''' <param name="ownBurdenAmount">全額利用者負担額</param>
        Public Sub SetOwnBurdenAmount(ByVal ownBurdenAmount As Integer)
            ' This is the only setter on the entry. BasicInfo.GetBasicPublicExpense hands out
            ' clones, so calling this on one of those leaves the stored entry unchanged.
            Me.ownBurdenAmount = ownBurdenAmount
        End Sub

        ''' <summary>
        ''' 法別番号を取得する
        ''' </summary>
        ''' <returns>法別番号</returns>
        Public Function GetLawNo() As String
            Return lawNo
        End Function

        ''' <summary>
        ''' 負担者番号を取得する
        ''' </summary>
        ''' <returns>負担者番号</returns>
        Public Function GetDefrayerNo() As String
            Return defrayerNo
        End Function

        ''' <summary>
        ''' 受給者番号を取得する
        ''' </summary>
        ''' <returns>受給者番号</returns>
        Public Function GetBeneficiaryNo() As String
            Return beneficiaryNo
        End Function

        ''' <summary>
        ''' 給付率を取得する
        ''' </summary>
        ''' <returns>給付率</returns>
        Public Function GetBenefitRate() As Short
            Return benefitRate
        End Function

        ''' <summary>
        ''' 全額利用者負担額を取得する
        ''' </summary>
        ''' <returns>全額利用者負担額</returns>
        Public Function GetOwnBurdenAmount() As Integer
            Return ownBurdenAmount
        End Function

        ''' <summary>
        ''' オブジェクトの内容をコピーする.
        ''' </summary>
        ''' <returns>オブジェクトが保持する全てのmemberをコピーする</returns>
        ''' <remarks>保持するフィールドをシャローコピーし、複製を返却する
        ''' フィールドに参照型は含まれない</remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Every field is a String or a number, so this shallow copy shares nothing that the
            ' clone could change in the original.
            Return Me.MemberwiseClone()
        End Function

    End Class

    ''' <summary>
    ''' 作成する帳票の情報を表すエンティティクラスを表す
    ''' </summary>
    ''' <remarks>ILedgerプロパティとして保持される</remarks>
    Public Class CreationInfo
        '項目
        Private serviceYmm As String = ""
        Private claimYmm As String = ""
        Private claimYmmSeqNo As Integer = 0
        Private styleNo As String = ""
        Private amountBilled As Long = 0

        '----------------------------------------------------------------------
        '       コンストラクタ
        '----------------------------------------------------------------------
        ''' <summary>
        ''' 空のインスタンスを生成するコンストラクタ
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' インスタンスを生成するコンストラクタ
        ''' </summary>
        ''' <param name="serviceYmm">サービス年月</param>
        ''' <param name="claimYmm">請求年月</param>
        ''' <param name="claimYmmSeqNo">請求年月連番</param>
        ''' <param name="styleNo">様式番号</param>
        ''' <param name="amountBilled">サービス実績請求額</param>
        Public Sub New(ByVal serviceYmm As String, ByVal claimYmm As String, ByVal claimYmmSeqNo As Integer, ByVal styleNo As String, ByVal amountBilled As Long)
            ' Sets all five fields at once; the parameterless constructor leaves empty strings and
            ' zeros.
            With Me
                .serviceYmm = serviceYmm
                .claimYmm = claimYmm
                .claimYmmSeqNo = claimYmmSeqNo
                .styleNo = styleNo
                .amountBilled = amountBilled
            End With
        End Sub


        '----------------------------------------------------------------------
        '       取得メソッド
        '----------------------------------------------------------------------
        ''' <summary>
        ''' サービス年月を取得する.
        ''' </summary>
        ''' <returns>サービス年月</returns>
        Public Function GetServiceYmm() As String
            Return serviceYmm
        End Function

        ''' <summary>
        ''' 請求年月を取得する.
        ''' </summary>
        ''' <returns>請求年月</returns>
        Public Function GetClaimYmm() As String
            Return claimYmm
        End Function

        ''' <summary>
        ''' 請求年月連番を取得する.
        ''' </summary>
        ''' <returns>請求年月連番</returns>
        Public Function GetClaimYmmSeqNo() As Integer
            Return claimYmmSeqNo
        End Function

        ''' <summary>
        ''' 様式番号を取得する.
        ''' </summary>
        ''' <returns>様式番号</returns>
        Public Function GetStyleNo() As String
            Return styleNo
        End Function

        ''' <summary>
        ''' サービス実績請求額を取得する.
        ''' </summary>
        ''' <returns>サービス実績請求額</returns>
        Public Function GetAmountBilled() As Long
            Return amountBilled
        End Function


        '----------------------------------------------------------------------
        '       設定メソッド
        '----------------------------------------------------------------------
        ''' <summary>
        ''' サービス年月を設定する
        ''' </summary>
        ''' <param name="serviceYmm">設定するサービス年月</param>
        Public Sub SetServiceYmd(ByVal serviceYmm As String)
            ' Despite the Ymd in its name, this writes the serviceYmm field that GetServiceYmm
            ' reads.
            Me.serviceYmm = serviceYmm
        End Sub

        ''' <summary>
        ''' 請求年月を設定する
        ''' </summary>
        ''' <param name="claimYmm">設定する請求年月</param>
        Public Sub SetClaimYmm(ByVal claimYmm As String)
            Me.claimYmm = claimYmm
        End Sub

        ''' <summary>
        ''' 請求年月連番を設定する
        ''' </summary>
        ''' <param name="claimYmmSeqNo">設定する請求年月連番</param>
        Public Sub SetClaimYmmSeqNo(ByVal claimYmmSeqNo As Integer)
            Me.claimYmmSeqNo = claimYmmSeqNo
        End Sub

        ''' <summary>
        ''' 様式番号を設定する
        ''' </summary>
        ''' <param name="styleNo">設定する様式番号</param>
        Public Sub SetStyleNo(ByVal styleNo As String)
            Me.styleNo = styleNo
        End Sub

        ''' <summary>
        ''' サービス実績請求額を設定する
        ''' </summary>
        ''' <param name="amountBilled">設定するサービス実績請求額</param>
        Public Sub SetAmountBilled(ByVal amountBilled As Long)
            Me.amountBilled = amountBilled
        End Sub

    End Class

    ''' <summary>
    ''' 作成対象の帳票一覧に使用するシンプルな利用者を表すクラス
    ''' </summary>
    Public Class CreationUser

        'データ項目
        Private user As New User
        ''' <summary>
        ''' Both transmission flags start False and change only through their setters.
        ''' </summary>
        Private untransmissionData As Boolean = False
        Private transmittedData As Boolean = False

        ''' <summary>
        ''' 被保険者番号を取得する
        ''' </summary>
        ''' <returns>被保険者番号</returns>
        Public Function GetInsuredNo() As String
            ' Name and number fields live in a User created fresh for each instance, and this
            ' class only forwards to it.
            Return user.GetInsuredNo
        End Function
        ''' <summary>
        ''' 保険者番号を取得する
        ''' </summary>
        ''' <returns>保険者番号</returns>
        Public Function GetInsuranceNo() As String
            Return user.GetInsuranceNo
        End Function
        ''' <summary>
        ''' 氏名を取得する
        ''' </summary>
        ''' <returns>氏名</returns>
        Public Function GetName() As String
            Return user.GetName
        End Function
        ''' <summary>
        ''' 氏名（ふりがな）を取得する
        ''' </summary>
        ''' <returns>氏名（ふりがな）</returns>
        Public Function GetHurigana() As String
            Return user.GetHurigana
        End Function
        ''' <summary>
        ''' 未送信データの有・無を取得する
        ''' </summary>
        ''' <returns>未送信データの有・無</returns>
        Public Function GetUntransmissionData() As Boolean
            Return untransmissionData
        End Function
        ''' <summary>
        ''' 送信済データの有・無を取得する
        ''' </summary>
        ''' <returns>送信済データの有・無</returns>
        Public Function GetTransmittedData() As Boolean
            Return transmittedData
        End Function

        ''' <summary>
        ''' 被保険者番号を設定する
        ''' </summary>
        ''' <param name="insuredNo">設定する被保険者番号</param>
        Public Sub SetInsuredNo(ByVal insuredNo As String)
            ' The setters write into that owned User, so the values set here are the ones the
            ' getters return.
            user.SetInsuredNo(insuredNo)
        End Sub
        ''' <summary>
        ''' 保険者番号を設定する
        ''' </summary>
        ''' <param name="insuranceNo">設定する保険者番号</param>
        Public Sub SetInsuranceNo(ByVal insuranceNo As String)
            user.SetInsuranceNo(insuranceNo)
        End Sub
        ''' <summary>
        ''' 氏名を設定する
        ''' </summary>
        ''' <param name="name">設定する氏名</param>
        Public Sub SetName(ByVal name As String)
            user.SetName(name)
        End Sub
        ''' <summary>
        ''' 氏名（ふりがな）を設定する
        ''' </summary>
        ''' <param name="hurigana">設定する氏名（ふりがな）</param>
        Public Sub SetHurigana(ByVal hurigana As String)
            user.SetHurigana(hurigana)
        End Sub
        ''' <summary>
        ''' 未送信データの有・無を設定する
        ''' </summary>
        ''' <param name="untransmissionData">設定する未送信データの有・無</param>
        Public Sub SetUntransmissionData(ByVal untransmissionData As Boolean)
            Me.untransmissionData = untransmissionData
        End Sub
        ''' <summary>
        ''' 送信済データの有・無を設定する
        ''' </summary>
        ''' <param name="transmittedData">設定する送信済データの有・無</param>
        Public Sub SetTransmittedData(ByVal transmittedData As Boolean)
            Me.transmittedData = transmittedData
        End Sub

    End Class

End Namespace
