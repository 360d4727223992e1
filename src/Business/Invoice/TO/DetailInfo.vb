' Holds one invoice detail line and turns it into a CSV row. Callers fill it through the setters,
' then call GetCSVData, which writes the codes, counts and unit totals and adds two derived
' values. GetCSVUnitage decides whether the unit count column is printed, and GetRecapitulation
' joins the calculation items into one slash-separated field. GetRecapitulation, GetCSVUnitage and
' the Is… flag methods all read careService, so SetCareService must be called before any of them.
' Whether a service office is set changes both the record kind code and the number of CSV columns.
Imports System.Text
Imports Business.Master
Imports Business.Master.TO
Imports Business.Util

Namespace Business.Invoice.TO
    ''' <summary>
    ''' 請求明細情報
    ''' </summary>
    Public Class DetailInfo
        Implements ICloneable

        ''' <summary>
        ''' 公費上限数
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared PublicExpenseMaxCount As Short = 3

        ''' <summary>
        ''' Sequence number of the detail line. Nothing in this class reads it for the CSV output.
        ''' </summary>
        Private detailSeq As Integer = 0                    '明細SEQ
        Private serviceKindCode As String = ""              'サービス種類コード
        Private serviceItemCode As String = ""              'サービス項目コード
        ''' <summary>
        ''' Default record kind code. GetRecordKindCode returns it only when no service office is
        ''' set, and returns "14" otherwise.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "02"    '情報区分
        Private unitage As Integer = 0                      '単位数
        Private serviceCount As Short = 0                   '回数
        Private serviceUnitage As Integer = 0               '単位数[サービス提供単位数]
        ''' <summary>
        ''' Declaring with upper bound 3 gives four slots, indices 0 to 3. GetCSVData writes only
        ''' slots 1 to 3, one per public expense, so slot 0 never reaches the CSV. Any index outside
        ''' 0 to 3 passed to the Get/Set methods throws IndexOutOfRangeException.
        ''' </summary>
        Private publicExpenseCount() As Short = New Short(3) {}             '回数[公費対象回数]
        ''' <summary>
        ''' Parallel to publicExpenseCount and indexed the same way. Slot n holds the unit total for
        ''' the public expense whose count is in publicExpenseCount(n).
        ''' </summary>
        Private publicExpenseServiceUnitage() As Integer = New Integer(3) {}    '単位数[公費対象単位数]
        ''' <summary>
        ''' The six calculation-item strings below are joined by GetRecapitulation. An empty string
        ''' means the item is absent, and each one must stay non-Nothing, because the joining code
        ''' calls Equals on it.
        ''' </summary>
        Private recapitulationTime As String = ""           '算定項目(時間)
        Private recapitulationDate As String = ""           '算定項目(日にち)
        Private recapitulationWelfareTools As String = ""   '算定項目(福祉用具記号)
        Private recapitulationSatellite As String = ""      '算定項目(サテライト)
        Private recapitulationDiscountRate As String = ""   '算定項目(割引率)
        Private recapitulationMultiFloorRoom As String = "" '算定項目(１人室・４階以上フラグ)
        ''' <summary>
        ''' Stays Nothing until SetCareService is called. GetRecapitulation, GetCSVUnitage and the
        ''' Is… delegating methods dereference it, so they throw NullReferenceException before then.
        ''' </summary>
        Private careService As CareService = Nothing        '介護サービス
        ''' <summary>
        ''' Service office code. "000000" and the empty string both count as "not set":
        ''' GetRecordKindCode then returns "02", and GetCSVData leaves out the office column.
        ''' </summary>
        Private userAddress As String = ""                  'サービス事業所
        Private benefitRate As Integer = 0                  '給付率
        Private unitPrice As Integer = 0                    '単価
        Private userCost As Integer = 0                     '利用者負担額
        Private enterpriseService As EnterpriseService = Nothing '自走サービス
        ''' <summary>
        ''' Recomputed and overwritten on every call to GetaverageUserPriceDouble, so the value
        ''' stored by SetaverageUserPrice is not returned.
        ''' </summary>
        Private averageUserPrice As Double = 0.0
        Private minusUnitage As Long = 0
        ''' <summary>
        ''' Defaults to none until SetHaveSyoguFlag is called.
        ''' </summary>
        Private haveSyoguFlag As syogukaizennMode = syogukaizennMode.none
        Private serviceName As String = ""
        Private pinkFlag As Boolean = False

        ''' <summary>
        ''' Explicit values 0 to 3. Code that stores or compares this mode as a number depends on
        ''' these values staying fixed.
        ''' </summary>
        Public Enum syogukaizennMode
            hyojun = 0
            hokensya = 1
            noneTokuteiOrbaseUp = 2
            none = 3
        End Enum

        ''' <summary>
        ''' 明細SEQの取得
        ''' </summary>
        ''' <returns>明細SEQ</returns>
        ''' <remarks></remarks>
        Public Function GetDetailSeq() As Integer
            Return detailSeq
        End Function

        ''' <summary>
        ''' サービス種類コードの取得
        ''' </summary>
        ''' <returns>サービス種類コード</returns>
        ''' <remarks></remarks>
        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function

        ''' <summary>
        ''' サービス項目コードの取得
        ''' </summary>
        ''' <returns>サービス項目コード</returns>
        ''' <remarks></remarks>
        Public Function GetServiceItemCode() As String
            Return serviceItemCode
        End Function

        ''' <summary>
        ''' サービスコードの取得
        ''' </summary>
        ''' <returns>サービスコード</returns>
        ''' <remarks></remarks>
        Public Function GetServiceCode() As String
            ' Service code is the kind code followed by the item code, with no separator. For
            ' example, kind "AB" and item "1234" give "AB1234".
            Return serviceKindCode & serviceItemCode
        End Function

        ''' <summary>
        ''' 情報区分の取得 
        ''' </summary>
        ''' <returns>情報区分</returns>
        ''' <remarks>サービス事業所が入力されている時は"14"とする。</remarks>
        Public Function GetRecordKindCode() As String

            ' Uses the getter rather than the field directly. If userAddress were set to Nothing,
            ' the Equals call here would throw NullReferenceException.
            If (GetUserAddress().Equals("000000") OrElse GetUserAddress().Equals(String.Empty)) Then
                Return recordKindCode
            Else
                Return "14"
            End If

        End Function

        ''' <summary>
        ''' 単位数の取得
        ''' </summary>
        ''' <returns>単位数</returns>
        ''' <remarks></remarks>
        Public Function GetUnitage() As Integer
            Return unitage
        End Function

        ''' <summary>
        ''' 回数の取得
        ''' </summary>
        ''' <returns>回数</returns>
        ''' <remarks></remarks>
        Public Function GetServiceCount() As Short
            Return serviceCount
        End Function

        ''' <summary>
        ''' 単位数[サービス提供単位数]の取得
        ''' </summary>
        ''' <returns>単位数[サービス提供単位数]</returns>
        ''' <remarks></remarks>
        Public Function GetServiceUnitage() As Integer
            Return serviceUnitage
        End Function

        ''' <summary>
        ''' 回数[公費対象回数]の取得
        ''' </summary>
        ''' <returns>回数[公費対象回数]</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseCount(ByVal no As Short) As Short
            ' The index must be 0 to 3. GetCSVData reads only 1 to 3.
            Return publicExpenseCount(no)
        End Function

        ''' <summary>
        ''' 単位数[公費対象単位数]の取得
        ''' </summary>
        ''' <returns>単位数[公費対象単位数]</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseServiceUnitage(ByVal no As Short) As Long
            ' Returns Long, but the stored value is Integer and is widened on return.
            ' SetPublicExpenseServiceUnitage still accepts only Integer.
            Return publicExpenseServiceUnitage(no)
        End Function

        ''' <summary>
        ''' 算定項目(時間)の取得
        ''' </summary>
        ''' <returns>算定項目(時間)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationTime() As String
            Return recapitulationTime
        End Function

        ''' <summary>
        ''' 算定項目(日にち)の取得
        ''' </summary>
        ''' <returns>算定項目(日にち)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationDate() As String
            Return recapitulationDate
        End Function

        ''' <summary>
        ''' 算定項目(福祉用具記号)の取得
        ''' </summary>
        ''' <returns>算定項目(福祉用具記号)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationWelfareTools() As String
            Return recapitulationWelfareTools
        End Function

        ''' <summary>
        ''' 算定項目(サテライト)の取得
        ''' </summary>
        ''' <returns>算定項目(サテライト)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationSatellite() As String
            Return recapitulationSatellite
        End Function

        ''' <summary>
        ''' 算定項目(割引率)の取得
        ''' </summary>
        ''' <returns>算定項目(割引率)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationDiscountRate() As String
            Return recapitulationDiscountRate
        End Function

        ''' <summary>
        ''' 算定項目(１人室・４階以上フラグ)の取得
        ''' </summary>
        ''' <returns>算定項目(１人室・４階以上フラグ)</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulationMultiFloorRoom() As String
            Return recapitulationMultiFloorRoom
        End Function

        ''' <summary>
        ''' 算定項目(連結項目)の取得
        ''' <br>複数フロアの有り無し／サテライト／時間／日付／福祉用具／割引率の順番で</br>
        ''' <br>特定疾患,栄養スクリーニングだった時 日付－＞複数フロアの有り無し -＞サテライト-＞時間-＞福祉用具-＞割引率の順番で</br>
        ''' </summary>
        ''' <returns>算定項目(連結項目)</returns>
        ''' <remarks></remarks>
        Public Overridable Function GetRecapitulation() As String

            ' Builds the string by appending each non-empty item, with "/" written only before the
            ' second and later items. For the remarks conditions "19" and "11", the date comes
            ' first. Example with another condition and multi-floor "A", satellite set, time "T",
            ' date "D", discount "10": result "A/ST/T/D/10%". With condition "19" and the same
            ' items: "D/A/ST/T/10%".
            Dim retval As String = ""

            ' 特定疾患,栄養スクリーニングだった時は日付が一番最初にくる
            If ("19".Equals(careService.GetRemarksCondition())) _
                    OrElse ("11".Equals(careService.GetRemarksCondition())) Then
                ' 日付 の有り無し
                If (Not recapitulationDate.Equals(String.Empty)) Then
                    ' The result is still empty at this point, so the date is assigned without a
                    ' separator.
                    retval = recapitulationDate
                End If
            End If

            ' 複数フロアの有り無し
            If (Not recapitulationMultiFloorRoom.Equals(String.Empty)) Then
                If (retval.Equals(String.Empty)) Then
                    retval = recapitulationMultiFloorRoom
                Else
                    retval = retval & "/" & recapitulationMultiFloorRoom
                End If
            End If

            ' サテライト の有り無し
            If (Not recapitulationSatellite.Equals(String.Empty)) Then
                ' Only whether the satellite field is empty matters. Its content is never written,
                ' and any non-empty value appears as the literal "ST".
                If (retval.Equals(String.Empty)) Then
                    retval = "ST"
                Else
                    retval = retval & "/ST"
                End If
            End If

            ' 時間 の有り無し
            If (Not recapitulationTime.Equals(String.Empty)) Then
                If (retval.Equals(String.Empty)) Then
                    retval = recapitulationTime
                Else
                    retval = retval & "/" & recapitulationTime
                End If
            End If

            ' 特定疾患,栄養スクリーニング以外の時は後に日付を入れる
            If (Not "19".Equals(careService.GetRemarksCondition())) _
                    AndAlso (Not "11".Equals(careService.GetRemarksCondition())) Then
                ' 日付 の有り無し
                If (Not recapitulationDate.Equals(String.Empty)) Then
                    If (retval.Equals(String.Empty)) Then
                        retval = recapitulationDate
                    Else
                        retval = retval & "/" & recapitulationDate
                    End If
                End If
            End If

            ' 福祉用具 の有り無し
            If (Not recapitulationWelfareTools.Equals(String.Empty)) Then
                If (retval.Equals(String.Empty)) Then
                    retval = recapitulationWelfareTools
                Else
                    retval = retval & "/" & recapitulationWelfareTools
                End If
            End If

            ' 割引率の有り無し
            If (Not recapitulationDiscountRate.Equals(String.Empty)) Then
                If (retval.Equals(String.Empty)) Then
                    ' The discount rate is stored without a sign, and "%" is added here. For
                    ' example, "10" is output as "10%".
                    retval = recapitulationDiscountRate & "%"
                Else
                    retval = retval & "/" & recapitulationDiscountRate & "%"
                End If
            End If

            Return retval

        End Function

        ''' <summary>
        ''' 介護サービスの取得
        ''' </summary>
        ''' <returns>介護サービス</returns>
        ''' <remarks></remarks>
        Public Function GetCareService() As CareService
            Return careService
        End Function

        ''' <summary>
        ''' サービス事業所の取得
        ''' </summary>
        ''' <returns>サービス事業所</returns>
        ''' <remarks></remarks>
        Public Function GetUserAddress() As String
            Return userAddress
        End Function

        ''' <summary>
        ''' 給付率の取得
        ''' </summary>
        ''' <returns>給付率</returns>
        ''' <remarks></remarks>
        Public Function GetBenefitRate() As Integer
            Return benefitRate
        End Function

        ''' <summary>
        ''' 単価の取得
        ''' </summary>
        ''' <returns>単価</returns>
        ''' <remarks></remarks>
        Public Function GetUnitPrice() As Integer
            Return unitPrice
        End Function

        ''' <summary>
        ''' 利用者負担額の取得
        ''' </summary>
        ''' <returns>利用者負担額</returns>
        ''' <remarks></remarks>
        Public Function GetUserCost() As Integer
            Return userCost
        End Function

        ''' <summary>
        ''' 自走サービス情報の取得
        ''' </summary>
        ''' <returns>自走サービス情報</returns>
        ''' <remarks></remarks>
        Public Function GetEnterpriseService() As EnterpriseService
            Return enterpriseService
        End Function

        ''' <summary>
        ''' Getter(増業情報)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>増業の時に必要</remarks>
        Public Function GetHaveSyoguFlag() As syogukaizennMode
            Return haveSyoguFlag
        End Function
        ''' <summary>
        ''' Getter ピンクフラグ
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPinkFlag() As Boolean
            Return pinkFlag
        End Function

        ''' <summary>
        ''' サービス名称の取得
        ''' </summary>
        ''' <returns>サービス名称</returns>
        ''' <remarks></remarks>
        Public Function GetServiceName() As String
            Return serviceName
        End Function

        ''' <summary>
        ''' 明細SEQの設定
        ''' </summary>
        ''' <param name="detailSeq">明細SEQ</param>
        ''' <remarks></remarks>
        Public Sub SetDetailSeq(ByVal detailSeq As Integer)
            Me.detailSeq = detailSeq
        End Sub

        ''' <summary>
        ''' サービス種類コードの設定
        ''' </summary>
        ''' <param name="servicekindcode">サービス種類コード</param>
        ''' <remarks></remarks>
        Public Sub SetServiceKindCode(ByVal servicekindcode As String)
            Me.serviceKindCode = servicekindcode
        End Sub

        ''' <summary>
        ''' サービス項目コードの設定
        ''' </summary>
        ''' <param name="serviceitemcode">サービス項目コード</param>
        ''' <remarks></remarks>
        Public Sub SetServiceItemCode(ByVal serviceitemcode As String)
            Me.serviceItemCode = serviceitemcode
        End Sub

        ''' <summary>
        ''' 単位数の設定
        ''' </summary>
        ''' <param name="unitage">単位数</param>
        ''' <remarks></remarks>
        Public Sub SetUnitage(ByVal unitage As Integer)
            Me.unitage = unitage
        End Sub

        ''' <summary>
        ''' 回数の設定
        ''' </summary>
        ''' <param name="serviceCount">回数</param>
        ''' <remarks></remarks>
        Public Sub SetServiceCount(ByVal serviceCount As Short)
            Me.serviceCount = serviceCount
        End Sub

        ''' <summary>
        ''' 単位数[サービス提供単位数]の設定
        ''' </summary>
        ''' <param name="serviceunitage">単位数[サービス提供単位数]</param>
        ''' <remarks></remarks>
        Public Sub SetServiceUnitage(ByVal serviceunitage As Integer)
            Me.serviceUnitage = serviceunitage
        End Sub

        ''' <summary>
        ''' 回数[公費対象回数]の設定
        ''' </summary>
        ''' <param name="peCount">回数[公費対象回数]</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseCount(ByVal peCount As Short, ByVal no As Short)
            Me.publicExpenseCount(no) = peCount
        End Sub

        ''' <summary>
        ''' 単位数[公費対象単位数]の設定
        ''' </summary>
        ''' <param name="peServiceUnitage">単位数[公費対象単位数]</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseServiceUnitage(ByVal peServiceUnitage As Integer, ByVal no As Short)
            Me.publicExpenseServiceUnitage(no) = peServiceUnitage
        End Sub

        ''' <summary>
        ''' 算定項目(時間)の設定
        ''' </summary>
        ''' <param name="recapitulationtime">算定項目(時間)</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulationTime(ByVal recapitulationtime As String)
            Me.recapitulationTime = recapitulationtime
        End Sub

        ''' <summary>
        ''' 算定項目(日にち)の設定
        ''' </summary>
        ''' <param name="recapitulationDate">算定項目(日にち)</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulationDate(ByVal recapitulationDate As String)
            Me.recapitulationDate = recapitulationDate
        End Sub

        ''' <summary>
        ''' 算定項目(福祉用具記号)の設定
        ''' </summary>
        ''' <param name="recapitulationWelfareTools">算定項目(福祉用具記号)</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulationWelfareTools(ByVal recapitulationWelfareTools As String)
            Me.recapitulationWelfareTools = recapitulationWelfareTools
        End Sub

        ''' <summary>
        ''' 算定項目(サテライト)の設定
        ''' </summary>
        ''' <param name="recapitulationSatellite">算定項目(サテライト)</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulationSatellite(ByVal recapitulationSatellite As String)
            Me.recapitulationSatellite = recapitulationSatellite
        End Sub

        ''' <summary>
        ''' 算定項目(割引率)の設定
        ''' </summary>
        ''' <param name="recapitulationDiscountRate">算定項目(割引率)</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulationDiscountRate(ByVal recapitulationDiscountRate As String)
            Me.recapitulationDiscountRate = recapitulationDiscountRate
        End Sub

        ''' <summary>
        ''' 算定項目(１人室・４階以上フラグ)の設定
        ''' </summary>
        ''' <param name="recapitulationMultiFloorRoom">算定項目(１人室・４階以上フラグ)</param>
        ''' <remarks></remarks>
        Public Sub SetrecapitulationMultiFloorRoom(ByVal recapitulationMultiFloorRoom As String)
            Me.recapitulationMultiFloorRoom = recapitulationMultiFloorRoom
        End Sub

        ''' <summary>
        ''' 介護サービスの設定
        ''' </summary>
        ''' <param name="careService">介護サービス</param>
        ''' <remarks></remarks>
        Public Sub SetCareService(ByVal careService As CareService)
            ' Stores a copy, so later changes to the caller's object do not reach this detail
            ' line. Passing Nothing throws NullReferenceException when Clone is called on it.
            Me.careService = careService.Clone()
        End Sub

        ''' <summary>
        ''' サービス事業所の設定
        ''' </summary>
        ''' <param name="userAddress">サービス事業所</param>
        ''' <remarks></remarks>
        Public Sub SetUserAddress(ByVal userAddress As String)
            Me.userAddress = userAddress
        End Sub

        ''' <summary>
        ''' 給付率の設定
        ''' </summary>
        ''' <param name="benefitRate">給付率</param>
        ''' <remarks></remarks>
        Public Sub SetBenefitRate(ByVal benefitRate As Integer)
            Me.benefitRate = benefitRate
        End Sub

        ''' <summary>
        ''' 単価の設定
        ''' </summary>
        ''' <param name="unitPrice">単価</param>
        ''' <remarks></remarks>
        Public Sub SetUnitPrice(ByVal unitPrice As Integer)
            Me.unitPrice = unitPrice
        End Sub

        ''' <summary>
        ''' 利用者負担額の設定
        ''' </summary>
        ''' <param name="userCost">利用者負担額</param>
        ''' <remarks></remarks>
        Public Sub SetUserCost(ByVal userCost As Integer)
            Me.userCost = userCost
        End Sub

        ''' <summary>
        ''' 自走サービス情報の設定
        ''' </summary>
        ''' <param name="enterpriseService">自走サービス情報</param>
        ''' <remarks></remarks>
        Public Sub SetEnterpriseService(ByVal EnterpriseService As EnterpriseService)
            ' Stores a copy of the argument, as SetCareService does. Passing Nothing throws
            ' NullReferenceException.
            Me.enterpriseService = EnterpriseService.Clone()
        End Sub

        ''' <summary>
        ''' 明細情報の出力（１行）
        ''' </summary>
        ''' <returns>出力データ（１行分）</returns>
        ''' <remarks></remarks>
        Public Function GetCSVData(ByVal yyyymm As String, Optional ByVal styleNo As String = "7111") As String

            ' Column order is: kind code, item code, unit count, service count, public expense
            ' counts 1 to 3, service units, public expense units 1 to 3, optional office, then the
            ' joined calculation items. The last item is written with ToEndCSV, so it ends the
            ' row.
            Dim sb As StringBuilder = New StringBuilder

            sb.Append(CSVUtil.ToCSV(serviceKindCode))
            sb.Append(CSVUtil.ToCSV(serviceItemCode))

            ServiceKindMaster.GetInstance().GetServiceKind(serviceKindCode, yyyymm)

            ' May write an empty field instead of the number; see GetCSVUnitage.
            sb.Append(CSVUtil.ToCSV(GetCSVUnitage))
            sb.Append(CSVUtil.ToCSVZero(serviceCount))
            ' Public expense slot 1 is always written. Slots 2 and 3 depend on the form style
            ' below.
            sb.Append(CSVUtil.ToCSVZero(publicExpenseCount(1)))
            ' When BasicInfo.isSo accepts styleNo, the second and third public expense count
            ' columns are kept but left empty. The column count is therefore the same for both
            ' branches. When no style is given, styleNo is "7111".
            If BasicInfo.isSo(styleNo) Then
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(CSVUtil.ToCSVZero(publicExpenseCount(2)))
                sb.Append(CSVUtil.ToCSVZero(publicExpenseCount(3)))
            End If
            sb.Append(CSVUtil.ToCSVZero(serviceUnitage))
            sb.Append(CSVUtil.ToCSVZero(publicExpenseServiceUnitage(1)))


            ' Same style check as for the counts, applied to the public expense unit columns 2 and
            ' 3.
            If BasicInfo.isSo(styleNo) Then
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(CSVUtil.ToCSVZero(publicExpenseServiceUnitage(2)))
                sb.Append(CSVUtil.ToCSVZero(publicExpenseServiceUnitage(3)))
            End If

            'サービス事業所は、000000と''の場合は出力しない。
            If ((Not GetUserAddress.Equals("000000")) AndAlso (Not GetUserAddress.Equals(String.Empty))) Then
                sb.Append(CSVUtil.ToCSV(GetUserAddress))

            End If
            ' GetRecapitulation needs careService to be set, so GetCSVData fails the same way when
            ' it is Nothing.
            sb.Append(CSVUtil.ToEndCSV(GetRecapitulation))

            Return sb.ToString

        End Function

        ''' <summary>
        ''' 複製の作成
        ''' </summary>
        ''' <returns>複製</returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone is shallow. The clone shares the two public expense arrays and the
            ' careService and enterpriseService objects with the original. For example,
            ' SetPublicExpenseCount on the clone also changes the original's count.
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' CSV用単位数 出力用
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetCSVUnitage() As String

            ' Returns an empty string when the care service's kind code is not "AF" and its
            ' unitage type is one of "05", "06", "07", "09" or "13". In every other case it
            ' returns the unit count. For example, kind "AF" with type "05" prints the number, any
            ' other kind with type "06" prints "", and any kind with type "01" prints the number.
            If (Not careService.GetServiceKindCode().Equals("AF") AndAlso (careService.GetUnitageType = "05" OrElse careService.GetUnitageType = "06" OrElse careService.GetUnitageType = "07" OrElse careService.GetUnitageType = "13" OrElse careService.GetUnitageType = "09")) Then
                Return String.Empty
            End If

            Return unitage.ToString

        End Function

        ''' <summary>
        ''' 増改遷フラグの取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsSyoguKsn() As Boolean
            ' Passes the question straight to careService, so it needs SetCareService first. The
            ' next four Is… methods follow the same rule.
            Return careService.IsSyoguksn
        End Function
        Public Function IsTokuteiSyoguKsn() As Boolean
            Return careService.IsTokuteiSyoguksn
        End Function

        ''' <summary>
        ''' 基盤強化加算フラグの取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsBaseupSienKsn() As Boolean
            Return careService.IsBaseupSienKsn
        End Function

        ''' <summary>
        ''' Delegates to the care service's check made from its service kind code. The next method
        ''' makes the same kind of check from its facility type.
        ''' </summary>
        Public Function IsFacilityTypeSyoguksnByServiceKindCode() As Boolean
            Return careService.IsFacilityTypeSyoguksnByServiceKindCode
        End Function

        Public Function IsFacilityTypeSyoguksnByFacilityType() As Boolean
            Return careService.IsFacilityTypeSyoguksnByFacilityType
        End Function


        Public Sub SetaverageUserPrice(ByVal averageUserPrice As Double)
            Me.averageUserPrice = averageUserPrice
        End Sub

        ''' <summary>
        ''' Recomputes the average each time instead of returning the stored field.
        ''' </summary>
        Public Function GetaverageUserPriceDouble() As Double
            Return CalcAverageUserPriceDouble()
        End Function

        ''' <summary>
        ''' Divides userCost by unitage and caches the result in averageUserPrice as a side effect.
        ''' </summary>
        Private Function CalcAverageUserPriceDouble() As Double

            ' A zero unit count returns 0.0 and leaves the cached field unchanged. Without this
            ' guard, Double division would give Infinity, or NaN when userCost is also 0.
            If unitage = 0 Then
                Return 0.0
            End If

            ' VB's "/" converts both Integers to Double, so no fraction is lost. For example,
            ' userCost 1500 with unitage 1000 gives 1.5. A negative unitage gives a negative
            ' average.
            averageUserPrice = userCost / unitage

            Return averageUserPrice

        End Function

        ''' <summary>
        ''' Held as Long, unlike unitage, which is Integer. Nothing else in this class uses it.
        ''' </summary>
        Public Function GetMinusUnitage() As Long
            Return minusUnitage
        End Function

        Public Sub SetMinusUnitage(ByVal minusUnitage As Long)
            Me.minusUnitage = minusUnitage
        End Sub

        ''' <summary>
        ''' Setter 増業情報
        ''' </summary>
        ''' <param name="haveSyoguFlag"></param>
        ''' <remarks>増業の時必要</remarks>
        Public Sub SetHaveSyoguFlag(ByVal haveSyoguFlag As syogukaizennMode)
            Me.haveSyoguFlag = haveSyoguFlag
        End Sub

        ''' <summary>
        ''' Name text for the service line. GetCSVData does not write it.
        ''' </summary>
        Public Sub SetServiceName(ByVal serviceName As String)
            Me.serviceName = serviceName
        End Sub

        ''' <summary>
        ''' Stored and returned only. Nothing in this class reads it.
        ''' </summary>
        Public Sub SetPinkFlag(ByVal pinkFlag As Boolean)
            Me.pinkFlag = pinkFlag
        End Sub

    End Class
End Namespace
