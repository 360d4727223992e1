' Groups invoice details into a three-level tree of TotalInfo objects and does the arithmetic on
' those totals. The levels are: service kind, then service kind plus unit price, then that plus
' benefit rate. Shared key builders produce the string keys for the two lower levels, both from a
' detail and from a stored total, so lookups made while building and while restoring agree.
' BuildTotalInfo finds or creates the lower levels under an existing service-kind total and
' returns the leaf. Carry-over, re-aggregation and merge routines then sum, cap or clear the
' numeric fields of these totals.
Imports Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice

    ''' <summary>
    ''' 合計情報処理クラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class JutokuInfoProcessor

#Region " 定数"

        ''' <summary>
        ''' Replaces the real unit price in every group key when the service is a satellite one. All
        ''' satellite lines of one service kind therefore share one group, whatever their actual
        ''' price.
        ''' </summary>
        Private Const SATELLITE_UNIT_PRICE As String = "9999"

#End Region

        ''' <summary>
        ''' キー情報取得（明細情報用）
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetFirstGroupKeyTotalInfo(ByVal detail As DetailInfo, _
                                                         ByVal isSatelliteService As Boolean) As String
            ' Example: kind code "13" with unit price 1000 gives key "131000". With
            ' isSatelliteService true it gives "139999".
            Dim unitPriceKey As String = detail.GetUnitPrice().ToString
            If isSatelliteService Then
                unitPriceKey = SATELLITE_UNIT_PRICE
            End If
            Return detail.GetServiceKindCode() & unitPriceKey
        End Function

        ''' <summary>
        ''' キー情報取得（合計情報用）
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetFirstGroupKeyTotalInfo(ByVal total As TotalInfo) As String
            ' Takes the satellite flag from the stored total instead of a parameter, so a key
            ' rebuilt from a total matches the key originally made from its detail.
            Dim unitPriceKey As String = total.GetUnitPrice.ToString
            If total.GetSatellite Then
                unitPriceKey = SATELLITE_UNIT_PRICE
            End If
            Return total.GetServiceKindCode() & unitPriceKey
        End Function

        ''' <summary>
        ''' キー情報取得（明細情報用）
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetSecondGroupKeyTotalInfo(ByVal detail As DetailInfo, _
                                                          ByVal isSatelliteService As Boolean) As String
            ' Extends the first-group key with the benefit rate. Example: kind "13", price 1000,
            ' rate 90 gives "13100090", or "13999990" for a satellite service.
            Dim key As String = String.Empty
            Dim unitPriceKey As String = detail.GetUnitPrice().ToString

            If isSatelliteService Then
                unitPriceKey = SATELLITE_UNIT_PRICE
            End If
            key = detail.GetServiceKindCode() & unitPriceKey & detail.GetBenefitRate().ToString

            Return key
        End Function


        ''' <summary>
        ''' キー情報取得（合計情報用）
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function GetSecondGroupKeyTotalInfo(ByVal total As TotalInfo) As String
            ' The total-based twin of the detail overload. It must build the string the same way,
            ' or RestoreSecondGroupTotalInfo would file totals under keys that BuildTotalInfo
            ' never looks up.
            Dim key As String = String.Empty
            Dim unitPriceKey As String = total.GetUnitPrice.ToString
            If total.GetSatellite Then
                unitPriceKey = SATELLITE_UNIT_PRICE
            End If
            key = total.GetServiceKindCode & unitPriceKey & total.GetBenefitRate.ToString
            Return key
        End Function

        ''' <summary>
        ''' サービス種類単位の合計情報を復元します。
        ''' </summary>
        ''' <param name="totalInfoInvoiceObj">請求書側の合計情報ハッシュとキーを持つ。</param>
        ''' <param name="totalInfoObj">Resultオブジェクト側のサービス種類をキーとする合計情報</param>
        ''' <remarks></remarks>
        Public Shared Sub RestoreServiceKindTotalInfo(ByVal totalInfoInvoiceObj As TotalInfoInvoice, _
                                                       ByVal totalInfoObj As TotalInfo)
            Dim work As TotalInfo

            ' Walks the invoice's total list and, for each entry whose service kind matches,
            ' stores totalInfoObj in the hash list under that kind code. Entries of other kinds
            ' are left untouched.
            For Each work In totalInfoInvoiceObj.GetTotalList()
                'サービス種類単位の合計情報以外は読み飛ばす。
                If work.GetServiceKindCode() <> totalInfoObj.GetServiceKindCode() Then
                    Continue For
                End If

                totalInfoInvoiceObj.GetHashTotalList.Item(work.GetServiceKindCode()) = totalInfoObj
            Next

        End Sub

        ''' <summary>
        ''' サービス種類単位の合計情報を復元（合計情報の二層目）します。
        ''' </summary>
        ''' <param name="totalInfoInvoiceObj">請求書側の合計情報ハッシュとキーを持つ。</param>
        ''' <param name="totalInfoObj">Resultオブジェクト側のサービス種類をキーとする合計情報</param>
        ''' <remarks></remarks>
        Public Shared Sub RestoreSecondGroupTotalInfo(ByVal totalInfoInvoiceObj As TotalInfoInvoice, _
                                                       ByVal totalInfoObj As TotalInfo)
            Dim work As TotalInfo
            Dim workServiceKind As TotalInfo
            For Each workServiceKind In totalInfoInvoiceObj.GetTotalList()
                If workServiceKind.GetServiceKindCode() <> totalInfoObj.GetServiceKindCode() Then
                    Continue For
                End If

                ' Expects the first-group subtotal for totalInfoObj's kind and price key to
                ' already exist under the matching service-kind entry. totalInfoObj is then hung
                ' beneath it under its second-group key.
                work = workServiceKind.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(totalInfoObj))
                work.SetSubTotalInfo(GetSecondGroupKeyTotalInfo(totalInfoObj), totalInfoObj)
            Next

        End Sub


        ''' <summary>
        ''' 合計情報オブジェクト作成
        ''' </summary>
        ''' <remarks></remarks>
        Public Function CreateTotalInfo(ByVal basic As BasicInfo, _
                                 ByVal totalInvoice As ITotalInfoInvoice, _
                                 ByVal detail As DetailInfo, _
                                 ByVal serviceKindObj As Master.TO.ServiceKind, _
                                 ByVal unitPrice As Integer, _
                                 ByVal isSatellite As Boolean) As TotalInfo

            '単価が違う物に関しては、単価毎に集約を行う
            Dim upperTotalData As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
            ' Three separate objects are created with identical starting fields, so each level can
            ' later accumulate its own sums without sharing state.
            Dim middleTotalData As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
            Dim lowerTotalData As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)

            ' Links the lowest level under the middle one by the second-group key, then the middle
            ' under the top by the first-group key. The returned top object carries the whole
            ' chain.
            middleTotalData.SetSubTotalInfo(GetSecondGroupKeyTotalInfo(detail, isSatellite), lowerTotalData)
            upperTotalData.SetSubTotalInfo(GetFirstGroupKeyTotalInfo(detail, isSatellite), middleTotalData)

            Return upperTotalData
        End Function

        ''' <summary>
        ''' 合計情報オブジェクト作成
        ''' </summary>
        ''' <remarks></remarks>
        Private Function CreateOneTotalInfo(ByVal basic As BasicInfo, _
                                                ByVal totalInvoice As ITotalInfoInvoice, _
                                                ByVal detail As DetailInfo, _
                                                ByVal serviceKindObj As Master.TO.ServiceKind, _
                                                ByVal unitPrice As Integer, _
                                                ByVal isSatellite As Boolean) As TotalInfo

            Dim totalData As New TotalInfo
            '必須項目設定 start
            totalData.SetServiceKindCode(detail.GetServiceKindCode())
            totalData.SetSSHokensyaCD(detail.GetUserAddress()) ' 夜間対応型訪問介護　介護予防のためコンポーネントからの取得からプロパティからの取得に変更
            totalData.SetBenefitRate(detail.GetBenefitRate())
            totalData.SetUserWeightedAmount(detail.GetUserCost())
            ' Both flags start true. If the care service's terminal care system is anything but
            ' "2", Taminaru is cleared. Jitunisu is also cleared, except for kind "13" with calc
            ' unit "03", where it stays true.
            totalData.SetTaminaru(True) 'K04変更
            totalData.SetJitunisu(True) 'K04変更
            If Not detail.GetCareService().GetTerminalCareSystem().Equals("2") Then
                totalData.SetTaminaru(False)    '端末が無い場合
                ' The empty Then branch is intentional: it keeps Jitunisu true for that one kind
                ' and calc-unit pair only.
                If detail.GetServiceKindCode().Equals("13") AndAlso detail.GetCareService().GetCalcUnit().Equals("03") Then
                Else
                    'K04変更　訪問看護を追加
                    totalData.SetJitunisu(False)                              '実日数集約しない
                End If
            End If
            totalData.SetSatellite(isSatellite)
            totalData.SetUnitPrice(unitPrice)
            '日数加算 start
            If serviceKindObj.GetDaysPattern().Equals("2") Then         ' 日数加算の場合
                totalData.SetServiceDays(basic.GetServiceDays())
            End If
            '日数加算 end

            Return totalData
        End Function

        ''' <summary>
        ''' 合計情報オブジェクトを生成する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function BuildTotalInfo(ByVal basic As BasicInfo, _
                                 ByVal totalInvoice As ITotalInfoInvoice, _
                                 ByVal detail As DetailInfo, _
                                 ByVal serviceKindObj As Master.TO.ServiceKind, _
                                 ByVal unitPrice As Integer, _
                                 ByVal isSatellite As Boolean) As TotalInfo

            '単価が違う物に関しては、単価毎に集約を行う
            Dim totalInfoServiceKind As TotalInfo = totalInvoice.GetTotal(detail.GetServiceKindCode)
            '一段目が存在した場合は、ハッシュから取得
            Dim totalInfo1 As TotalInfo = Nothing
            ' The service-kind total obtained above must already exist. Only the two lower levels
            ' are created here on demand, and a newly created first-level node is attached under
            ' its first-group key.
            If ExistFirstGroupTotalInfo(totalInvoice, detail, isSatellite) Then
                totalInfo1 = GetFirstGroupTotalInfo(totalInvoice, detail, isSatellite)
            Else
                totalInfo1 = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
                totalInfoServiceKind.SetSubTotalInfo(GetFirstGroupKeyTotalInfo(detail, isSatellite), totalInfo1)
            End If
            Dim totalInfo2 As TotalInfo = Nothing

            ' A second-level lookup goes through the first level again, so it sees a node that was
            ' just attached in the branch above.
            If ExistSecondGroupTotalInfo(totalInvoice, detail, isSatellite) Then
                totalInfo2 = GetSecondGroupTotalInfo(totalInvoice, detail, isSatellite)
            Else
                totalInfo2 = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
                totalInfo1.SetSubTotalInfo(GetSecondGroupKeyTotalInfo(detail, isSatellite), totalInfo2)
            End If

            ' Re-applies the flag rules to the leaf even when it already existed. Flags are only
            ' ever turned off here, so one detail without terminal "2" leaves the shared leaf
            ' false for all later details.
            If Not detail.GetCareService.GetTerminalCareSystem.Equals("2") Then
                totalInfo2.SetTaminaru(False)    '端末が無い場合
                If detail.GetServiceKindCode.Equals("13") AndAlso detail.GetCareService.GetCalcUnit.Equals("03") Then
                Else
                    'K04変更　訪問看護を追加
                    totalInfo2.SetJitunisu(False)                              '実日数集約しない
                End If
            End If

            ' Returns the leaf, the benefit-rate level, where the caller accumulates this detail's
            ' values.
            Return totalInfo2

        End Function

        ''' <summary>
        ''' 第一階層の合計情報オブジェクトを取得する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetFirstGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, _
                                                 ByVal detail As DetailInfo, _
                                                 ByVal isSatelliteService As Boolean) As TotalInfo

            '単価が違う物に関しては、単価毎に集約を行う
            Dim totalInfoServiceKind As TotalInfo = totalInvoice.GetTotal(detail.GetServiceKindCode())
            ' A missing service-kind total yields Nothing instead of an exception. The Exist
            ' helpers rely on this to report False.
            If totalInfoServiceKind Is Nothing Then
                Return Nothing
            End If

            ' The result is whatever the subtotal lookup yields for the first-group key. The Exist
            ' helpers treat Nothing as absent.
            Return totalInfoServiceKind.GetSubTotalInfo(GetFirstGroupKeyTotalInfo(detail, isSatelliteService))

        End Function

        ''' <summary>
        ''' 第一階層の合計情報があるか判定
        ''' </summary>
        ''' <remarks></remarks>
        Public Function ExistFirstGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, _
                                                   ByVal detail As DetailInfo, _
                                                   ByVal isSatelliteService As Boolean) As Boolean

            '単価が違う物に関しては、単価毎に集約を行う
            Dim totalInfo1 As TotalInfo = GetFirstGroupTotalInfo(totalInvoice, detail, isSatelliteService)
            If totalInfo1 Is Nothing Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' 第二階層の合計情報オブジェクトを取得する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetSecondGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, _
                                                  ByVal detail As DetailInfo, _
                                                  ByVal isSatelliteService As Boolean) As TotalInfo

            '単価が違う物に関しては、単価毎に集約を行う
            Dim totalInfo1 As TotalInfo = GetFirstGroupTotalInfo(totalInvoice, detail, isSatelliteService)
            If totalInfo1 Is Nothing Then
                Return Nothing
            End If

            Return totalInfo1.GetSubTotalInfo(GetSecondGroupKeyTotalInfo(detail, isSatelliteService))

        End Function

        ''' <summary>
        ''' 第二階層の合計情報があるか判定
        ''' </summary>
        ''' <remarks></remarks>
        Public Function ExistSecondGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, _
                                                  ByVal detail As DetailInfo, _
                                                   ByVal isSatelliteService As Boolean) As Boolean

            Dim totalInfo2 As TotalInfo = GetSecondGroupTotalInfo(totalInvoice, detail, isSatelliteService)
            If totalInfo2 Is Nothing Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' 第一階層の合計情報リストを全て取得する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetAllFirstGroupTotalInfoList(ByVal serviceKindTotalInfo As TotalInfo) As ArrayList
            ' Copies the subtotals into a new ArrayList, so the caller can sort them without
            ' reordering the tree itself.
            Dim totalList As New ArrayList
            'ソートを行うためリストを作成
            Dim work As TotalInfo
            For Each work In serviceKindTotalInfo.GetSubTotalInfoList()
                totalList.Add(work)
            Next

            Return totalList

        End Function

        ''' <summary>
        ''' 第二階層の合計情報リストを全て取得する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetAllSecondGroupTotalInfoList(ByVal serviceKindTotalInfo As TotalInfo) As ArrayList
            Dim totalList As New ArrayList
            'ソートを行うためリストを作成
            Dim work1 As TotalInfo
            Dim work2 As TotalInfo
            ' Flattens the tree: second-level nodes are listed first-group by first-group, in the
            ' order the subtotal lists return them.
            For Each work1 In serviceKindTotalInfo.GetSubTotalInfoList()
                For Each work2 In work1.GetSubTotalInfoList()
                    totalList.Add(work2)
                Next
            Next

            Return totalList

        End Function

        ''' <summary>
        ''' 加重平均額を取得します
        ''' </summary>
        ''' <param name="total">合計情報</param>
        ''' <returns>サービス種類 ⇒ （ユーザー負担額　÷　上限管理単位数）</returns>
        ''' <remarks></remarks>
        Public Function GetUserWeightedAmount(ByVal total As TotalInfo) As Decimal

            Dim userWeightedAmount As Decimal = 0

            '上限管理の処理
            If ServiceKindInfo.IsSogoTeigaku(total.GetServiceKindCode()) Then

                ' For this service-kind branch the result is the stored weighted amount divided by
                ' the limit-management units. Example: 5000 over 1000 units gives 5. Zero units
                ' gives 0 instead of dividing by zero.
                If total.GetUnitsLimitAmountManagement() <> 0 Then

                    userWeightedAmount = (total.GetUserWeightedAmount() / total.GetUnitsLimitAmountManagement())

                Else

                    userWeightedAmount = 0

                End If

            Else

                ' Otherwise the user's share per unit comes from price and benefit rate. Example:
                ' price 1072, rate 90 gives 1072/100 = 10.72, times 10 = 107.2, divided by 100 =
                ' 1.072.
                userWeightedAmount = total.GetUnitPrice / 100 * (100 - total.GetBenefitRate) / 100

            End If

            Return userWeightedAmount

        End Function

        ''' <summary>
        ''' 上限管理単位数の持ち越し計算します
        ''' </summary>
        ''' <param name="total">合計情報オブジェクト</param>
        ''' <param name="serviceKindTotalData">サービス種類の合計情報オブジェクト</param>
        ''' <param name="planUnitage">計画単位数</param>
        ''' <param name="overUnitage">上限超単位数</param>
        ''' <remarks></remarks>
        Public Sub UnitsLimitAmountOver(ByVal total As TotalInfo, _
                                        ByVal serviceKindTotalData As TotalInfo, _
                                        ByVal planUnitage As Long, _
                                        ByRef overUnitage As Long)

            ' Only the service-kind total's limit units are compared against the plan. overUnitage
            ' is ByRef, so the excess left after this total carries into the next call. The call
            ' order therefore decides which totals absorb the excess.
            Dim unitsLimitAmountManagement As Long = serviceKindTotalData.GetUnitsLimitAmountManagement

            ' Pattern "0" bypasses all limit handling: the count unitage is simply the total
            ' unitage.
            If total.GetSummaryPattern = "0" Then   '集約パターンが都度請求の場合

                total.SetCountUnitage(total.GetTotalUnitage)

            Else   '集約パターンが月単位の場合

                ' Only when the service kind's limit units reach the plan units is the carried
                ' excess subtracted. Otherwise the full limit plus off units are counted and
                ' overUnitage passes through unchanged.
                If unitsLimitAmountManagement >= planUnitage Then   '上限管理事業所未満の場合

                    If overUnitage > 0 Then   '上限を超えている場合

                        ' If this total can absorb the whole excess, it is consumed. Example:
                        ' limit 1000, off 50, excess 300 gives count 750 and excess 0.
                        If total.GetUnitsLimitAmountManagement >= overUnitage Then

                            total.SetCountUnitage(total.GetUnitsLimitAmountManagement - overUnitage + total.GetUnitsLimitAmountManagementOff)
                            unitsLimitAmountManagement = unitsLimitAmountManagement - overUnitage
                            overUnitage = 0

                        Else

                            ' If this total cannot absorb the whole excess, only the off units are
                            ' counted and the remainder carries on. Example: limit 1000, off 50,
                            ' excess 1200 gives count 50 and leaves 200 for the next total.
                            total.SetCountUnitage(total.GetUnitsLimitAmountManagementOff)
                            overUnitage = overUnitage - total.GetUnitsLimitAmountManagement

                        End If

                        total.SetOverUnitageFlag(True)

                    Else

                        ' With no positive excess, the full limit plus off units are counted.
                        ' overUnitage is reset to 0, which also clears a negative value passed in.
                        total.SetCountUnitage(total.GetUnitsLimitAmountManagement + total.GetUnitsLimitAmountManagementOff)
                        overUnitage = 0

                        total.SetOverUnitageFlag(False)

                    End If

                Else

                    ' Sets the count unitage without touching the over flag, which keeps whatever
                    ' value it already had.
                    total.SetCountUnitage(total.GetUnitsLimitAmountManagement + total.GetUnitsLimitAmountManagementOff)

                End If

            End If

        End Sub

        ''' <summary>
        ''' 合計情報を再集約します
        ''' </summary>
        ''' <param name="targetTotalData">集約先合計情報オブジェクト</param>
        ''' <param name="sourceTotalDataList">集約元合計情報オブジェクトのコレクション</param>
        ''' <returns>再集約された合計情報</returns>
        ''' <remarks></remarks>
        Public Shared Function ReAggregateTotalInfo(ByVal targetTotalData As TotalInfo, _
                                                    ByVal sourceTotalDataList As IList(Of TotalInfo), _
                                                    ByVal serviceKindObj As Master.TO.ServiceKind) As TotalInfo

            ' The target is zeroed first, so the loop recomputes its sums from the sources.
            ' Without this, every call would add the sources on top of earlier results.
            ClearBeforeReaggregate(targetTotalData)

            ' An empty source list returns the target cleared, with its unit price left unchanged.
            For Each sourceTotalData As TotalInfo In sourceTotalDataList

                '単価
                If sourceTotalData.GetUnitPrice() > targetTotalData.GetUnitPrice() Then
                    targetTotalData.SetUnitPrice(sourceTotalData.GetUnitPrice())
                End If
                '日数加算 start
                If serviceKindObj.GetDaysPattern.Equals("1") Then         ' 人数割りの場合
                    targetTotalData.SetServiceDays(targetTotalData.GetServiceDays + sourceTotalData.GetServiceDays)
                ElseIf serviceKindObj.GetDaysPattern.Equals("2") Then     ' 日数加算の場合
                    targetTotalData.SetServiceDays(sourceTotalData.GetServiceDays)
                End If
                '日数加算 end
                '上限管理単位数を加算
                targetTotalData.SetUnitsLimitAmountManagement(sourceTotalData.GetUnitsLimitAmountManagement + targetTotalData.GetUnitsLimitAmountManagement)
                ' Limit-management units, public expense counts, prices and limits are summed slot
                ' by slot for slots 1 to 3. Public unit prices are summed here rather than maxed.
                targetTotalData.SetUnitsLimitAmountManagementOff(sourceTotalData.GetUnitsLimitAmountManagementOff + targetTotalData.GetUnitsLimitAmountManagementOff)

                '公費負担者１
                targetTotalData.SetPublicExpenseCount((sourceTotalData.GetPublicExpenseCount(1) + targetTotalData.GetPublicExpenseCount(1)), 1)
                '公費負担者２
                targetTotalData.SetPublicExpenseCount((sourceTotalData.GetPublicExpenseCount(2) + targetTotalData.GetPublicExpenseCount(2)), 2)
                '公費負担者３
                targetTotalData.SetPublicExpenseCount((sourceTotalData.GetPublicExpenseCount(3) + targetTotalData.GetPublicExpenseCount(3)), 3)
                '公費単価
                targetTotalData.SetPublicExpenseUnitPrice((sourceTotalData.GetPublicExpenseUnitPrice(1) + targetTotalData.GetPublicExpenseUnitPrice(1)), 1)
                targetTotalData.SetPublicExpenseUnitPrice((sourceTotalData.GetPublicExpenseUnitPrice(2) + targetTotalData.GetPublicExpenseUnitPrice(2)), 2)
                targetTotalData.SetPublicExpenseUnitPrice((sourceTotalData.GetPublicExpenseUnitPrice(3) + targetTotalData.GetPublicExpenseUnitPrice(3)), 3)
                '公費上限管理単位数
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagement(1) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(1)), 1)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagement(2) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(2)), 2)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagement(3) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(3)), 3)
                '公費上限管理単位数(上限オフ時)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(1) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(1)), 1)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(2) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(2)), 2)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff((sourceTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(3) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(3)), 3)
                '合計単位数
                targetTotalData.SetTotalUnitage(sourceTotalData.GetTotalUnitage + targetTotalData.GetTotalUnitage())
                'カウント単位数
                targetTotalData.SetCountUnitage(sourceTotalData.GetCountUnitage + targetTotalData.GetCountUnitage())
                'ラインコンポーネント対応 start
                targetTotalData.AddDetail(sourceTotalData.GetDetail)
                'ラインコンポーネント対応 end
            Next

            ' Returns the same object that was passed in, now holding the re-aggregated values.
            Return targetTotalData

        End Function

        ''' <summary>
        ''' 事前計算処理をする前にクリアする
        ''' </summary>
        ''' <param name="targetTotalData">集約先合計情報オブジェクト</param>
        ''' <remarks></remarks>
        Private Shared Sub ClearBeforeReaggregate(ByVal targetTotalData As TotalInfo)

            ' Resets exactly the fields that ReAggregateTotalInfo sums, and its detail list. Unit
            ' price and the flags are left as they were.
            targetTotalData.SetServiceDays(0)

            targetTotalData.SetUnitsLimitAmountManagement(0)

            targetTotalData.SetUnitsLimitAmountManagementOff(0)

            '公費回数
            targetTotalData.SetPublicExpenseCount(0, 1)
            targetTotalData.SetPublicExpenseCount(0, 2)
            targetTotalData.SetPublicExpenseCount(0, 3)
            '公費単価
            targetTotalData.SetPublicExpenseUnitPrice(0, 1)
            targetTotalData.SetPublicExpenseUnitPrice(0, 2)
            targetTotalData.SetPublicExpenseUnitPrice(0, 3)
            '公費上限管理単位数
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 1)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 2)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 3)
            '公費上限管理単位数(上限オフ時)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 1)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 2)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 3)
            '合計単位数
            targetTotalData.SetTotalUnitage(0)
            'カウント単位数
            targetTotalData.SetCountUnitage(0)

            'ラインコンポーネント対応 start
            targetTotalData.ClearDetailList()
            'ラインコンポーネント対応 end

        End Sub

        ''' <summary>
        ''' 計算結果をクリア
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub ClearBeforeReaggregateCalcResult(ByVal targetTotalData As TotalInfo)

            ' Clears calculated amounts as well as units, for every public expense slot up to
            ' DetailInfo.PublicExpenseMaxCount. Counts, service days, unit price and count unitage
            ' are not reset here.
            Dim intCount As Short
            '合計単位数
            targetTotalData.SetTotalUnitage(0)
            '上限管理単位数
            targetTotalData.SetUnitsLimitAmountManagement(0)
            targetTotalData.SetUnitsLimitAmountManagementOff(0)
            targetTotalData.SetInsuranceAmountClaimed(0)
            targetTotalData.SetInsuranceUserWeightedAmount(0)
            targetTotalData.SetInsuranceTotalMoney(0)

            '公費単位数
            For intCount = 1 To DetailInfo.PublicExpenseMaxCount
                '公費単価・公費上限管理単位数
                targetTotalData.SetPublicExpenseUnitPrice(0, intCount)
                ' Limit units, claimed amounts and user weighted amounts are cleared per slot
                ' together with the unit price, so a later UpdateTotalInfo adds onto zero.
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, intCount)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, intCount)
                targetTotalData.SetPublicExpenseAmountClaimed(0, intCount)
                targetTotalData.SetPublicExpenseUserWeightedAmount(0, intCount)
            Next

            '合計単位数
            targetTotalData.SetTotalUnitage(0)

        End Sub

        ''' <summary>
        ''' 合計情報を更新する
        ''' </summary>
        ''' <param name="targetTotalInfo">加算先合計情報オブジェクト</param>
        ''' <param name="sourceTotalInfo">加算元合計情報オブジェクト</param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTotalInfo(ByRef targetTotalInfo As TotalInfo, _
                                           ByVal sourceTotalInfo As TotalInfo)

            ' 上限管理事業所カット時単位数
            targetTotalInfo.SetUnitsLimitAmountManagement(targetTotalInfo.GetUnitsLimitAmountManagement + sourceTotalInfo.GetUnitsLimitAmountManagement)
            ' Adds the limit-management units, which UpdateTotalInfo2 does not touch, before
            ' delegating the remaining fields.
            targetTotalInfo.SetUnitsLimitAmountManagementOff(targetTotalInfo.GetUnitsLimitAmountManagementOff + sourceTotalInfo.GetUnitsLimitAmountManagementOff)
            UpdateTotalInfo2(targetTotalInfo:=targetTotalInfo, _
                             sourceTotalInfo:=sourceTotalInfo)

        End Sub

        ''' <summary>
        ''' 合計情報を更新する
        ''' </summary>
        ''' <param name="targetTotalInfo">加算先合計情報オブジェクト</param>
        ''' <param name="sourceTotalInfo">加算元合計情報オブジェクト</param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTotalInfo2(ByRef targetTotalInfo As TotalInfo, _
                                           ByVal sourceTotalInfo As TotalInfo)

            '合計情報を追加
            targetTotalInfo.SetPlanUnits(sourceTotalInfo.GetPlanUnits)
            ' Plan units and service days are overwritten by the source rather than summed, so
            ' after several merges they hold the last source's values.
            targetTotalInfo.SetServiceDays(sourceTotalInfo.GetServiceDays)
            ' Unit price keeps the larger of the two values, the same rule ReAggregateTotalInfo
            ' uses.
            If targetTotalInfo.GetUnitPrice < sourceTotalInfo.GetUnitPrice Then
                targetTotalInfo.SetUnitPrice(sourceTotalInfo.GetUnitPrice)
            End If
            targetTotalInfo.SetTotalUnitage(targetTotalInfo.GetTotalUnitage + sourceTotalInfo.GetTotalUnitage)
            targetTotalInfo.SetCountUnitage(targetTotalInfo.GetCountUnitage + sourceTotalInfo.GetCountUnitage)
            targetTotalInfo.SetInsuranceAmountClaimed(targetTotalInfo.GetInsuranceAmountClaimed + sourceTotalInfo.GetInsuranceAmountClaimed)
            targetTotalInfo.SetInsuranceUserWeightedAmount(targetTotalInfo.GetInsuranceUserWeightedAmount + sourceTotalInfo.GetInsuranceUserWeightedAmount)
            targetTotalInfo.SetInsuranceTotalMoney(targetTotalInfo.GetInsuranceTotalMoney + sourceTotalInfo.GetInsuranceTotalMoney)

            ' 加重平均額
            targetTotalInfo.SetUserWeightedAmount(targetTotalInfo.GetUserWeightedAmount + sourceTotalInfo.GetUserWeightedAmount)

            ' Public counts, unit prices, claimed amounts and user weighted amounts are summed for
            ' each slot from 1 to PublicExpenseMaxCount. Per-slot limit units are not merged here.
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                targetTotalInfo.SetPublicExpenseCount(targetTotalInfo.GetPublicExpenseCount(i) + sourceTotalInfo.GetPublicExpenseCount(i), i)
                targetTotalInfo.SetPublicExpenseUnitPrice(targetTotalInfo.GetPublicExpenseUnitPrice(i) + sourceTotalInfo.GetPublicExpenseUnitPrice(i), i)
                targetTotalInfo.SetPublicExpenseAmountClaimed(targetTotalInfo.GetPublicExpenseAmountClaimed(i) + sourceTotalInfo.GetPublicExpenseAmountClaimed(i), i)
                targetTotalInfo.SetPublicExpenseUserWeightedAmount(targetTotalInfo.GetPublicExpenseUserWeightedAmount(i) + sourceTotalInfo.GetPublicExpenseUserWeightedAmount(i), i)
            Next

        End Sub

    End Class

End Namespace
