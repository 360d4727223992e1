' Builds, looks up and recalculates a two-level grouping of invoice totals under each service
' kind, and writes one invoice detail row as CSV. A service-kind TotalInfo holds first-group
' children keyed by service kind plus unit price; each of those holds second-group children whose
' key also carries the benefit rate. BuildTotalInfo walks this path for a detail, creating missing
' levels, and returns the second-group leaf into which the caller accumulates that detail.
' ReAggregateTotalInfo, UpdateTotalInfo and UpdateTotalInfo2 add figures from one total into
' another, and UnitsLimitAmountOver passes over-limit units between consecutive rows through a
' ByRef counter, so rows must be fed in order. Group keys must be rebuilt identically from either
' a DetailInfo or a TotalInfo, so each key function comes in two matching overloads.
Imports System.Text
Imports Business.Invoice.TO
Imports Business.Master.TO
Imports Business.Master
Imports Business.Benefit
Imports Business.Benefit.TO

Namespace Business.Invoice
    ''' <summary>
    ''' The class has no instance fields, so its instance methods depend only on their arguments and
    ''' the objects those reach; the shared methods can be called without an instance.
    ''' </summary>
    Public Class JutokuInfoProcessor
        ''' <summary>
        ''' Used in both group keys in place of the real unit price when the service is satellite,
        ''' so all satellite lines of one service kind fall into one first group whatever their
        ''' price; for kind 11 the first key becomes 119999.
        ''' </summary>
        Private Const SATELLITE_UNIT_PRICE As String = "9999"

        ''' <summary>
        ''' 集計情報(１グループ目)を作成するためのキーを返す
        ''' サービス種類コードが「要支援１から選択した訪問介護費が該当しない場合」の場合はサービス種類コードのみをキーにする
        ''' </summary>
        ''' <param name="detail"></param>
        ''' <param name="isSatelliteService"></param>
        ''' <remarks></remarks>
        Public Shared Function GetFirstGroupKeyTotalInfo(ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As String
            ' The key is the service kind code followed by the unit price as text, with no
            ' separator; kind 11 at price 1072 gives 111072.
            Dim groupKey As String = detail.GetUnitPrice.ToString
            If isSatelliteService Then
                groupKey = SATELLITE_UNIT_PRICE
            End If
            '単価追加
            If detail.GetServiceKindCode.Equals("81") Then
                ' Kind 81 ignores price and the satellite flag, so every line of that kind shares
                ' the single first group keyed 81.
                Return detail.GetServiceKindCode
            Else
                Return detail.GetServiceKindCode + groupKey
            End If

        End Function
        ''' <summary>
        ''' 集計情報(１グループ目)を作成するためのキーを返す
        ''' </summary>
        ''' <param name="total"></param>
        ''' <remarks></remarks>
        Public Shared Function GetFirstGroupKeyTotalInfo(ByVal total As TotalInfo) As String
            ' Must give the same string as the DetailInfo overload for the matching detail,
            ' because RestoreSecondGroupTotalInfo uses it to find the first group that
            ' BuildTotalInfo stored under the detail-based key.
            Dim groupKey As String = total.GetUnitPrice.ToString
            If total.GetSatellite Then
                groupKey = SATELLITE_UNIT_PRICE
            End If
            '単価追加
            If total.GetServiceKindCode.Equals("81") Then
                Return total.GetServiceKindCode
            Else
                Return total.GetServiceKindCode + groupKey
            End If
        End Function

        ''' <summary>
        ''' 集計情報(２グループ目)を作成するためのキーを返す（短期入所(療養介護・生活介護)対応）
        ''' </summary>
        ''' <param name="detail"></param>
        ''' <param name="isSatelliteService"></param>
        ''' <remarks></remarks>
        Public Shared Function GetSecondGroupKeyTotalInfo(ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As String
            ' Extends the first-group key with the benefit rate, so lines with the same kind and
            ' price but different rates get separate second-group entries; kind 11, price 1072,
            ' rate 90 gives 11107290.
            Dim groupUnitPrice As String = detail.GetUnitPrice.ToString
            If isSatelliteService Then
                groupUnitPrice = SATELLITE_UNIT_PRICE
            End If
            If detail.GetServiceKindCode.Equals("81") Then
                ' Kind 81 collapses to its code at this level as well, so its first and second
                ' keys are both 81 and it has a single leaf.
                Return detail.GetServiceKindCode
            Else
                Return detail.GetServiceKindCode + groupUnitPrice + detail.GetBenefitRate.ToString()
            End If
        End Function
        ''' <summary>
        ''' 集計情報(２グループ目)を作成するためのキーを返す（短期入所(療養介護・生活介護)対応）
        ''' </summary>
        ''' <param name="total"></param>
        ''' <remarks></remarks>
        Public Shared Function GetSecondGroupKeyTotalInfo(ByVal total As TotalInfo) As String
            ' Mirrors the DetailInfo overload field for field; if one changes without the other,
            ' restored totals land under a key that BuildTotalInfo never used.
            Dim groupUnitPrice As String = total.GetUnitPrice.ToString
            If total.GetSatellite Then
                groupUnitPrice = SATELLITE_UNIT_PRICE
            End If
            If total.GetServiceKindCode.Equals("81") Then
                Return total.GetServiceKindCode
            Else
                Return total.GetServiceKindCode + groupUnitPrice + total.GetBenefitRate.ToString()
            End If
        End Function

        ''' <summary>
        ''' 明細情報が削除された場合に備えて、再集計して計算に使用した集計情報をサービス種類情報にも還元する
        ''' </summary>
        ''' <param name="totalInfoInvoiceObj">集計情报</param>
        ''' <param name="totalInfoObj"></param>
        ''' <remarks></remarks>
        Public Shared Sub RestoreServiceKindTotalInfo(ByVal totalInfoInvoiceObj As TotalInfoInvoice, ByVal totalInfoObj As TotalInfo)
            '「同一サービス種類情報全て」
            For Each workTotalCare As TotalInfo In totalInfoInvoiceObj.GetTotalList
                '「出力対象の集計情報」と一致したサービス種類情報と置換
                If workTotalCare.GetServiceKindCode = totalInfoObj.GetServiceKindCode Then
                    '置換前にアクセス用ハッシュテーブルを最新にする
                    totalInfoInvoiceObj.GetHashTotalList()(workTotalCare.GetServiceKindCode) = totalInfoObj
                End If
            Next
        End Sub
        ''' <summary>
        ''' 明細情報が削除された場合に備えて、再集計して計算結果をサービス種類情報にも更新する
        ''' </summary>
        ''' <param name="totalInfoInvoiceObj">集計情报</param>
        ''' <param name="totalInfoObj"></param>
        ''' <remarks></remarks>
        Public Shared Sub RestoreSecondGroupTotalInfo(ByVal totalInfoInvoiceObj As TotalInfoInvoice, ByVal totalInfoObj As TotalInfo)
            '「同一サービス種類情報全て」
            For Each workTotal As TotalInfo In totalInfoInvoiceObj.GetTotalList
                '「出力対象の集計情報」と一致したサービス種類情報と置換
                If workTotal.GetServiceKindCode = totalInfoObj.GetServiceKindCode Then
                    ' Both keys come from totalInfoObj itself, so it replaces the second-group
                    ' entry at the place its own values point to; the first-group child must
                    ' already exist under each matching service-kind total, since the lookup
                    ' result is used directly.
                    workTotal.GetSubTotalInfo(GetFirstGroupKeyTotalInfo(totalInfoObj)).SetSubTotalInfo(GetSecondGroupKeyTotalInfo(totalInfoObj), totalInfoObj)
                End If
            Next
        End Sub

        ''' <summary>
        ''' 新規集計情報生成(サービス種類コード集計用に単位情報にnull指定)
        ''' </summary>
        ''' <param name="detail"></param>
        ''' <remarks></remarks>
        Public Function CreateTotalInfo(ByVal basic As BasicInfo, ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal serviceKindObj As ServiceKind, ByVal unitPrice As Integer, ByVal isSatellite As Boolean) As TotalInfo
            'サービス種類単位用
            Dim totalCareServiceKind As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)

            '単価,備考１で集計後、備考２で集計し、２段目の明細を持つ集計情報を作る
            Dim firstGroupTotalInfo As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
            ' Three separate objects with identical starting values are made, one per level, so
            ' later sums at one level do not change the others.
            Dim secondGroupTotalInfo As TotalInfo = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)

            Dim firstGroupKey As String
            Dim secondGroupKey As String

            '２段目集計情報を１段目集計情報にセットする
            secondGroupKey = GetSecondGroupKeyTotalInfo(detail, isSatellite)
            firstGroupTotalInfo.SetSubTotalInfo(secondGroupKey, secondGroupTotalInfo)

            '１段目集計情報をサービス種類情報にセットする
            firstGroupKey = GetFirstGroupKeyTotalInfo(detail, isSatellite)
            ' The first group is attached to the service-kind total only after the second group is
            ' attached to it, giving the full path kind, then first key, then second key.
            totalCareServiceKind.SetSubTotalInfo(firstGroupKey, firstGroupTotalInfo)

            ' Returns the top, service-kind level; the leaf is reached through the two keys built
            ' above.
            Return totalCareServiceKind
        End Function
        ''' <summary>
        ''' 新規集計情報生成(サービス種類コード集計用に単位情報にnull指定)
        ''' </summary>
        ''' <param name="basic"></param>
        ''' <param name="detail"></param>
        ''' <remarks></remarks>
        Private Function CreateOneTotalInfo(ByVal basic As BasicInfo, ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal serviceKindObj As ServiceKind, ByVal unitPrice As Integer, ByVal isSatellite As Boolean) As TotalInfo
            ' Builds one total holding only the values known from the detail and its master data;
            ' the counts and amounts start empty and are filled by the caller through
            ' accumulation.
            Dim totalInfo As New TotalInfo
            totalInfo.SetServiceKindCode(detail.GetServiceKindCode)
            ' The user address of the detail is stored as the insurer code of the total.
            totalInfo.SetSSHokensyaCD(detail.GetUserAddress)

            ' The benefit rate is copied so that the second-group key can be rebuilt from the
            ' total later.
            totalInfo.SetBenefitRate(detail.GetBenefitRate)
            ' Both flags start True and are only cleared below, never set back.
            totalInfo.SetTaminaru(True)
            totalInfo.SetJitunisu(True)
            ' DirectCast throws InvalidCastException if the care service is not a
            ' Business.Master.TO.Service. When the terminal care system is anything other than 2,
            ' Taminaru is cleared.
            If Not DirectCast(detail.GetCareService(), Business.Master.TO.Service).GetTerminalCareSystem().Equals("2") Then
                '別系統とぼける
                totalInfo.SetTaminaru(False)
                ' Jitunisu survives only when the kind is 13 and the calculation unit is 03; kind
                ' 13 with unit 01, or any other kind, clears it.
                If Not detail.GetServiceKindCode.Equals("13") OrElse
                    Not DirectCast(detail.GetCareService(), Business.Master.TO.Service).GetCalcUnit.Equals("03") Then
                    '食事(介護・予防) 回数指定 実日数を抹消
                    totalInfo.SetJitunisu(False)
                End If
            End If
            totalInfo.SetSatellite(isSatellite)
            ' The unit price stored comes from the argument, not from the detail, while the group
            ' keys use the detail's price, so the two can differ if the caller passes another
            ' value.
            totalInfo.SetUnitPrice(unitPrice)
            '編集パターンが単位数/日数以外の場合、上記の日数で登録
            If serviceKindObj.GetDaysPattern.Equals("2") Then
                ' Service days are taken from the basic info only for days pattern 2; for any
                ' other pattern they keep the TotalInfo default.
                totalInfo.SetServiceDays(basic.GetServiceDays)
            End If
            Return totalInfo
        End Function

        ''' <summary>
        ''' 集計情報生成
        ''' </summary>
        ''' <param name="totalInvoice"></param>
        ''' <param name="detail"></param>
        ''' <remarks></remarks>
        Public Function BuildTotalInfo(ByVal basic As BasicInfo, ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal serviceKindObj As ServiceKind, ByVal unitPrice As Integer, ByVal isSatellite As Boolean) As TotalInfo

            'サービス種類単位取得・作成処理（無い場合、新規生成）
            Dim totalInfo As TotalInfo = totalInvoice.GetTotal(detail.GetServiceKindCode)

            '単価,備考１で集計後、備考２で集計 ※備考１・２で「同単価、同サービス種類、同利用者負担割合」で集計　2010/12/08

            '単価,備考１で集計
            Dim firstGroupTotal As TotalInfo
            ' The service-kind total from GetTotal is used without a null check when a first group
            ' has to be created, so the invoice must already hold a total for the detail's service
            ' kind.
            If ExistFirstGroupTotalInfo(totalInvoice, detail, isSatellite) Then
                '１段目の集計項目を取得
                firstGroupTotal = GetFirstGroupTotalInfo(totalInvoice, detail, isSatellite)
            Else
                '１段目の明細情報を持つ集計情報を作る
                firstGroupTotal = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
                ' The new first group is stored under the detail-based key so that later details
                ' with the same kind, price and satellite flag find it.
                totalInfo.SetSubTotalInfo(GetFirstGroupKeyTotalInfo(detail, isSatellite), firstGroupTotal)
            End If
            '備考２で集計
            Dim secondGroupTotal As TotalInfo

            ' This lookup runs again through the invoice and the service-kind total rather than
            ' through firstGroupTotal directly.
            If ExistSecondGroupTotalInfo(totalInvoice, detail, isSatellite) Then
                '２段目の集計項目を取得
                secondGroupTotal = GetSecondGroupTotalInfo(totalInvoice, detail, isSatellite)
            Else
                '２段目の明細情報を持つ集計情報を作る
                secondGroupTotal = CreateOneTotalInfo(basic, totalInvoice, detail, serviceKindObj, unitPrice, isSatellite)
                ' The new leaf hangs under the first group found or created above, keyed by kind,
                ' price or satellite constant, and benefit rate.
                firstGroupTotal.SetSubTotalInfo(GetSecondGroupKeyTotalInfo(detail, isSatellite), secondGroupTotal)
            End If

            '別系統とぼける
            If Not DirectCast(detail.GetCareService(), Business.Master.TO.Service).GetTerminalCareSystem().Equals("2") Then
                '別系統とぼけるの場合
                secondGroupTotal.SetTaminaru(False)
                ' Repeats the flag rule of CreateOneTotalInfo so it also applies to an existing
                ' leaf; one detail that fails the rule clears the flag on the shared leaf for
                ' good.
                If Not detail.GetServiceKindCode.Equals("13") OrElse
                    Not DirectCast(detail.GetCareService(), Business.Master.TO.Service).GetCalcUnit().Equals("03") Then
                    '食事(介護・予防) 回数指定 実日数を抹消
                    secondGroupTotal.SetJitunisu(False)
                End If
            End If

            ' The caller adds the detail's figures into this leaf; the upper levels are only
            ' containers at this point.
            Return secondGroupTotal

        End Function

        ''' <summary>
        ''' 集計情報が存在する場合、該当集計情報を返す
        ''' </summary>
        ''' <param name="totalInvoice"></param>
        ''' <param name="detail"></param>
        ''' <param name="isSatelliteService"></param>
        ''' <remarks></remarks>
        Public Function GetFirstGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As TotalInfo
            ' Returns Nothing when the invoice has no total for the detail's service kind, instead
            ' of failing on the missing parent.
            Dim sKTotal As TotalInfo = totalInvoice.GetTotal(detail.GetServiceKindCode)

            If sKTotal Is Nothing Then Return Nothing
            ' The key is rebuilt from the detail, so the result depends on the same satellite flag
            ' that was used when the group was stored.
            Return sKTotal.GetSubTotalInfo(GetFirstGroupKeyTotalInfo(detail, isSatelliteService))
        End Function
        ''' <summary>
        ''' 同一集計情報[単価での集計]が存在するか
        ''' </summary>
        ''' <param name="totalInvoice"></param>
        ''' <param name="detail"></param>
        ''' <param name="isSatelliteService"></param>
        ''' <remarks></remarks>
        Public Function ExistFirstGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As Boolean
            ' A result of Nothing from the lookup counts as absent; each call repeats the full
            ' lookup.
            Return GetFirstGroupTotalInfo(totalInvoice, detail, isSatelliteService) IsNot Nothing
        End Function

        ''' <summary>
        ''' 集計情報が存在する場合、該当集計情報を返す
        ''' </summary>
        ''' <param name="totalInvoice"></param>
        ''' <param name="detail"></param>
        ''' <remarks></remarks>
        Public Function GetSecondGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As TotalInfo
            ' Walks both levels: the first group by the detail's first key, then its child by the
            ' second key.
            Dim firstGroupTotalInfo As TotalInfo = GetFirstGroupTotalInfo(totalInvoice, detail, isSatelliteService)

            ' A missing first group means the leaf cannot exist, so Nothing is returned before the
            ' second lookup.
            If firstGroupTotalInfo Is Nothing Then Return Nothing
            '短期入所(療養介護・生活介護)対応
            Return firstGroupTotalInfo.GetSubTotalInfo(GetSecondGroupKeyTotalInfo(detail, isSatelliteService))
        End Function
        ''' <summary>
        ''' 同一集計情報が存在するか
        ''' </summary>
        ''' <param name="totalInvoice"></param>
        ''' <param name="detail"></param>
        ''' <remarks></remarks>
        Public Function ExistSecondGroupTotalInfo(ByVal totalInvoice As ITotalInfoInvoice, ByVal detail As DetailInfo, ByVal isSatelliteService As Boolean) As Boolean
            ' Same lookup as GetSecondGroupTotalInfo, reduced to whether it found something.
            Return GetSecondGroupTotalInfo(totalInvoice, detail, isSatelliteService) IsNot Nothing
        End Function

        ''' <summary>
        ''' 集計情報配列作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllFirstGroupTotalInfoList(ByVal serviceKindTotalInfo As TotalInfo) As ArrayList
            ' Builds a new ArrayList holding the same TotalInfo objects, so changes to the list
            ' leave the tree alone while changes to the elements reach it.
            Dim returnList As New ArrayList
            For Each firstGroupTotalInfo As TotalInfo In serviceKindTotalInfo.GetSubTotalInfoList
                returnList.Add(firstGroupTotalInfo)
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' ２段目集計情報配列作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllSecondGroupTotalInfoList(ByVal serviceKindTotalInfo As TotalInfo) As ArrayList
            ' Flattens the two levels into one list of leaves, in first-group order and then in
            ' leaf order within each first group.
            Dim returnList As New ArrayList
            For Each firstGroupTotalInfo As TotalInfo In serviceKindTotalInfo.GetSubTotalInfoList
                For Each detailTotalInfo As TotalInfo In firstGroupTotalInfo.GetSubTotalInfoList
                    returnList.Add(detailTotalInfo)
                Next
            Next
            Return returnList
        End Function
        ''' <summary>
        ''' 集計情報の利用者負担額計を取得する
        ''' </summary>
        ''' <param name="total"></param>
        ''' <remarks></remarks>
        Public Function GetUserWeightedAmount(ByVal total As TotalInfo) As Decimal
            ' Returns the user's share per unit, chosen by service kind: a ratio of stored amounts
            ' for the fixed-rate community-support kinds, or a price-and-rate formula for every
            ' other kind.
            Dim returnPrice As Decimal = 0

            ' For these kinds the per-unit figure is the accumulated user amount divided by the
            ' in-limit units; 5000 over 1000 units gives 5.
            If Global.ServiceKindInfo.IsSogoTeigaku(total.GetServiceKindCode) Then
                '総合事業・総合事業定額 且つ 限度単位数がtotalに入っている場合
                If total.GetUnitsLimitAmountManagement <> 0 Then
                    '利用者負担額計単位数（単位数単価を金額単位で返すので * 1円）
                    returnPrice = total.GetUserWeightedAmount / total.GetUnitsLimitAmountManagement
                Else
                    ' A zero unit count would make the division fail, so the result falls back to
                    ' 0.
                    returnPrice = 0
                End If
            Else
                ' The unit price is held in hundredths. Example: price 1072 at benefit rate 90
                ' gives 10.72 * 10 / 100 = 1.072.
                returnPrice = total.GetUnitPrice / 100 * (100 - total.GetBenefitRate) / 100
            End If
            ' Decimal keeps the fractional result such as 1.072; the caller decides on rounding.
            Return returnPrice
        End Function

        ''' <summary>
        ''' 限度額･単位を超えている場合、計算処理
        ''' </summary>
        ''' <param name="total">処理中サービス情報</param>
        ''' <param name="serviceKindTotalData">サービス種類別集計情報</param>
        ''' <param name="planUnitage">サービス種類計単位数</param>
        ''' <param name="overUnitage">単位数の上限超過分</param>
        ''' <remarks></remarks>
        Public Sub UnitsLimitAmountOver(ByVal total As TotalInfo, ByVal serviceKindTotalData As TotalInfo, ByVal planUnitage As Long, ByRef overUnitage As Long)
            ' The limit comes from the service-kind total, while the units being reduced belong to
            ' the current row total; overUnitage carries units still to be taken from following
            ' rows.
            Dim workLimitUnitage As Long = serviceKindTotalData.GetUnitsLimitAmountManagement
            ' Summary pattern 0 uses the full total units as the counted units and leaves
            ' overUnitage and the flag untouched.
            If total.GetSummaryPattern = "0" Then
                '単位数を出力しない場合、単位数の上限超過は無視する
                total.SetCountUnitage(total.GetTotalUnitage)
                Exit Sub
            End If
            ' Excess is taken off here only while the kind-level limit is at least the planned
            ' units; otherwise the row keeps all its units and the carried excess stays unchanged.
            If workLimitUnitage >= planUnitage Then
                ' A positive overUnitage means an earlier row could not absorb the excess.
                If overUnitage > 0 Then
                    '以前の明細行で上限超過が発生している場合、上限超過分を今回の単位数から減じる
                    If total.GetUnitsLimitAmountManagement >= overUnitage Then
                        '今回行の単位数で上限超過分が吸収できる場合

                        '今回行の単位数からまず上限内単位数を引く（限度額中の分）
                        '次に上限超過単位数を引く
                        total.SetCountUnitage(total.GetUnitsLimitAmountManagement - overUnitage + total.GetUnitsLimitAmountManagementOff)

                        '限度額中だった分も上限超過に含める
                        workLimitUnitage -= overUnitage
                        ' The excess is used up, so following rows keep all their units.
                        overUnitage = 0
                    Else
                        '今回行の単位数の全単位が上限超過の場合
                        total.SetCountUnitage(total.GetUnitsLimitAmountManagementOff)
                        ' Example: excess 150, row in-limit 100, off-limit 20 gives counted 20 and
                        ' leaves 50 for the next row; if the excess were 30 instead, the branch
                        ' above gives 100 - 30 + 20 = 90 and clears it.
                        overUnitage -= total.GetUnitsLimitAmountManagement
                    End If
                    ' The flag marks rows whose counted units were cut by the carried excess.
                    total.SetOverUnitageFlag(True)
                Else
                    ' No excess is pending, so the row counts its in-limit and off-limit units in
                    ' full and the counter is reset to 0.
                    total.SetCountUnitage(total.GetUnitsLimitAmountManagement + total.GetUnitsLimitAmountManagementOff)
                    overUnitage = 0
                    total.SetOverUnitageFlag(False)
                End If
            Else
                ' The counted units are in-limit plus off-limit, as in the no-excess case, but the
                ' flag is not set and overUnitage is carried unchanged.
                total.SetCountUnitage(total.GetUnitsLimitAmountManagement + total.GetUnitsLimitAmountManagementOff)
            End If
        End Sub

        ''' <summary>
        ''' 集計情報再集計処理
        ''' </summary>
        ''' <param name="targetTotalData">明細情報標準サービス情報</param>
        ''' <param name="sourceTotalDataList">再集計するサービス情報</param>
        ''' <param name="serviceKindObj">集計するサービス種類情報</param>
        ''' <remarks></remarks>
        Public Shared Function ReAggregateTotalInfo(ByVal targetTotalData As TotalInfo, ByVal sourceTotalDataList As IList(Of TotalInfo), ByVal serviceKindObj As ServiceKind) As TotalInfo

            ' Sums and the detail list are cleared first so that calling this again on the same
            ' target does not double the figures; the unit price is not cleared.
            ClearBeforeReaggregate(targetTotalData)

            ' An empty source list leaves the target cleared apart from its unit price.
            For Each totalCare As TotalInfo In sourceTotalDataList
                '単価が大きいほうを残す
                If totalCare.GetUnitPrice > targetTotalData.GetUnitPrice Then
                    ' Because the price was not reset, the result is the largest of the target's
                    ' previous price and every source price.
                    targetTotalData.SetUnitPrice(totalCare.GetUnitPrice)
                End If
                '単位数/日数
                If serviceKindObj.GetDaysPattern.Equals("1") Then
                    ' Pattern 1 adds the days, so sources with 3 and 5 days give 8; pattern 2
                    ' keeps the last source's value, giving 5; any other pattern leaves days at 0.
                    targetTotalData.SetServiceDays(targetTotalData.GetServiceDays + totalCare.GetServiceDays)
                ElseIf serviceKindObj.GetDaysPattern.Equals("2") Then
                    targetTotalData.SetServiceDays(totalCare.GetServiceDays)
                End If

                ' Each amount below is a plain sum over the sources, and public expense slots 1 to
                ' 3 are handled one by one.
                targetTotalData.SetUnitsLimitAmountManagement(totalCare.GetUnitsLimitAmountManagement + targetTotalData.GetUnitsLimitAmountManagement)
                targetTotalData.SetUnitsLimitAmountManagementOff(totalCare.GetUnitsLimitAmountManagementOff + targetTotalData.GetUnitsLimitAmountManagementOff)
                targetTotalData.SetPublicExpenseCount(totalCare.GetPublicExpenseCount(1) + targetTotalData.GetPublicExpenseCount(1), 1)
                targetTotalData.SetPublicExpenseCount(totalCare.GetPublicExpenseCount(2) + targetTotalData.GetPublicExpenseCount(2), 2)
                targetTotalData.SetPublicExpenseCount(totalCare.GetPublicExpenseCount(3) + targetTotalData.GetPublicExpenseCount(3), 3)
                targetTotalData.SetPublicExpenseUnitPrice(totalCare.GetPublicExpenseUnitPrice(1) + targetTotalData.GetPublicExpenseUnitPrice(1), 1)
                targetTotalData.SetPublicExpenseUnitPrice(totalCare.GetPublicExpenseUnitPrice(2) + targetTotalData.GetPublicExpenseUnitPrice(2), 2)
                targetTotalData.SetPublicExpenseUnitPrice(totalCare.GetPublicExpenseUnitPrice(3) + targetTotalData.GetPublicExpenseUnitPrice(3), 3)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(totalCare.GetPublicExpenseUnitsLimitAmountManagement(1) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(1), 1)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(totalCare.GetPublicExpenseUnitsLimitAmountManagement(2) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(2), 2)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(totalCare.GetPublicExpenseUnitsLimitAmountManagement(3) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagement(3), 3)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(totalCare.GetPublicExpenseUnitsLimitAmountManagementOff(1) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(1), 1)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(totalCare.GetPublicExpenseUnitsLimitAmountManagementOff(2) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(2), 2)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(totalCare.GetPublicExpenseUnitsLimitAmountManagementOff(3) + targetTotalData.GetPublicExpenseUnitsLimitAmountManagementOff(3), 3)
                targetTotalData.SetTotalUnitage(totalCare.GetTotalUnitage + targetTotalData.GetTotalUnitage)
                targetTotalData.SetCountUnitage(totalCare.GetCountUnitage + targetTotalData.GetCountUnitage)
                '根拠情報追加
                targetTotalData.AddDetail(totalCare.GetDetail)
            Next
            ' Returns the same object it was given, now holding the sums.
            Return targetTotalData
        End Function

        ''' <summary>
        ''' 再集計した集計情報の初期化
        ''' </summary>
        ''' <param name="targetTotalData"></param>
        ''' <remarks></remarks>
        Private Shared Sub ClearBeforeReaggregate(ByVal targetTotalData As TotalInfo)
            ' Resets every field that ReAggregateTotalInfo adds into, so the later loop starts
            ' from zero; the unit price and the flags are kept.
            targetTotalData.SetServiceDays(0)
            targetTotalData.SetUnitsLimitAmountManagement(0)
            targetTotalData.SetUnitsLimitAmountManagementOff(0)
            targetTotalData.SetPublicExpenseCount(0, 1)
            targetTotalData.SetPublicExpenseCount(0, 2)
            targetTotalData.SetPublicExpenseCount(0, 3)
            targetTotalData.SetPublicExpenseUnitPrice(0, 1)
            targetTotalData.SetPublicExpenseUnitPrice(0, 2)
            targetTotalData.SetPublicExpenseUnitPrice(0, 3)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 1)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 2)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, 3)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 1)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 2)
            targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, 3)
            targetTotalData.SetTotalUnitage(0)
            targetTotalData.SetCountUnitage(0)
            '根拠情報クリア
            targetTotalData.ClearDetailList()
        End Sub

        ''' <summary>
        ''' 再集計した集計情報の初期化（計算結果に関わるものだけ）
        ''' </summary>
        ''' <param name="targetTotalData"></param>
        ''' <remarks></remarks>
        Public Shared Sub ClearBeforeReaggregateCalcResult(ByVal targetTotalData As TotalInfo)
            ' Clears only unit counts and money results, so counts, days and unit price survive
            ' for a recalculation; unlike ClearBeforeReaggregate, it loops up to
            ' DetailInfo.PublicExpenseMaxCount instead of a fixed three slots.
            targetTotalData.SetTotalUnitage(0)
            targetTotalData.SetUnitsLimitAmountManagement(0)
            targetTotalData.SetUnitsLimitAmountManagementOff(0)
            targetTotalData.SetInsuranceAmountClaimed(0)
            targetTotalData.SetInsuranceUserWeightedAmount(0)
            targetTotalData.SetInsuranceTotalMoney(0)
            ' Public expense counts are not reset in this loop; only the prices, unit counts and
            ' amounts are.
            For index As Short = 1 To DetailInfo.PublicExpenseMaxCount
                targetTotalData.SetPublicExpenseUnitPrice(0, index)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagement(0, index)
                targetTotalData.SetPublicExpenseUnitsLimitAmountManagementOff(0, index)
                targetTotalData.SetPublicExpenseAmountClaimed(0, index)
                targetTotalData.SetPublicExpenseUserWeightedAmount(0, index)
            Next index
            targetTotalData.SetTotalUnitage(0)

        End Sub

        ''' <summary>
        ''' 集計情報の比較更新
        '''  ・単価で比較し、単価が大きく上を残す もしくは
        '''  ・単位数と日数が同じであれば単位数を加算
        ''' </summary>
        ''' <param name="targetTotalInfo">新規生成集計情報</param>
        ''' <param name="sourceTotalInfo">既存サービス情報</param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTotalInfo(ByRef targetTotalInfo As TotalInfo, ByVal sourceTotalInfo As TotalInfo)

            ' Adds the in-limit and off-limit units, which UpdateTotalInfo2 leaves alone, then
            ' passes on to the shared per-detail update.
            targetTotalInfo.SetUnitsLimitAmountManagement(targetTotalInfo.GetUnitsLimitAmountManagement + sourceTotalInfo.GetUnitsLimitAmountManagement)
            targetTotalInfo.SetUnitsLimitAmountManagementOff(targetTotalInfo.GetUnitsLimitAmountManagementOff + sourceTotalInfo.GetUnitsLimitAmountManagementOff)

            '更新処理2
            UpdateTotalInfo2(targetTotalInfo, sourceTotalInfo)

        End Sub

        ''' <summary>
        ''' 集計情報更新２
        ''' 明細情報単位の更新処理
        ''' </summary>
        ''' <param name="targetTotalInfo">新規生成集計情報</param>
        ''' <param name="sourceTotalInfo">既存サービス情報</param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTotalInfo2(ByRef targetTotalInfo As TotalInfo, ByVal sourceTotalInfo As TotalInfo)

            ' Planned units and service days are overwritten with the source's values rather than
            ' added, so the last call decides them.
            targetTotalInfo.SetPlanUnits(sourceTotalInfo.GetPlanUnits)
            targetTotalInfo.SetServiceDays(sourceTotalInfo.GetServiceDays)
            ' Keeps the larger of the two unit prices, matching the rule in ReAggregateTotalInfo.
            If targetTotalInfo.GetUnitPrice < sourceTotalInfo.GetUnitPrice Then
                targetTotalInfo.SetUnitPrice(sourceTotalInfo.GetUnitPrice)
            End If
            ' Every remaining field is added: 120 units in the target plus 80 from the source
            ' leaves 200.
            targetTotalInfo.SetTotalUnitage(targetTotalInfo.GetTotalUnitage + sourceTotalInfo.GetTotalUnitage)
            targetTotalInfo.SetCountUnitage(targetTotalInfo.GetCountUnitage + sourceTotalInfo.GetCountUnitage)
            targetTotalInfo.SetInsuranceAmountClaimed(targetTotalInfo.GetInsuranceAmountClaimed + sourceTotalInfo.GetInsuranceAmountClaimed)
            targetTotalInfo.SetInsuranceUserWeightedAmount(targetTotalInfo.GetInsuranceUserWeightedAmount + sourceTotalInfo.GetInsuranceUserWeightedAmount)
            targetTotalInfo.SetInsuranceTotalMoney(targetTotalInfo.GetInsuranceTotalMoney + sourceTotalInfo.GetInsuranceTotalMoney)

            targetTotalInfo.SetUserWeightedAmount(targetTotalInfo.GetUserWeightedAmount + sourceTotalInfo.GetUserWeightedAmount)

            ' The loop bound comes from DetailInfo.PublicExpenseMaxCount, so a change to that
            ' count also changes how many public expense slots are summed here.
            For index As Short = 1 To DetailInfo.PublicExpenseMaxCount
                targetTotalInfo.SetPublicExpenseCount(targetTotalInfo.GetPublicExpenseCount(index) + sourceTotalInfo.GetPublicExpenseCount(index), index)

                targetTotalInfo.SetPublicExpenseUnitPrice(targetTotalInfo.GetPublicExpenseUnitPrice(index) + sourceTotalInfo.GetPublicExpenseUnitPrice(index), index)
                targetTotalInfo.SetPublicExpenseAmountClaimed(targetTotalInfo.GetPublicExpenseAmountClaimed(index) + sourceTotalInfo.GetPublicExpenseAmountClaimed(index), index)
                targetTotalInfo.SetPublicExpenseUserWeightedAmount(targetTotalInfo.GetPublicExpenseUserWeightedAmount(index) + sourceTotalInfo.GetPublicExpenseUserWeightedAmount(index), index)
            Next index

        End Sub

    End Class
End Namespace


Namespace Business.Benefit.TO
    ''' <summary>
    ''' 短期入所(療養介護)明細情報( 請求書 )
    ''' </summary>
    ''' <remarks></remarks>
    Public Class InvoiceSevenDetailInfoSOConsult
        Inherits DetailInfo

        '備考を追加
        Private recapitulation As String = String.Empty
        ''' <summary>
        ''' An empty constructor; the remark text starts as an empty string, not Nothing.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Overrides the base class so that code working with DetailInfo reads the remark stored in
        ''' this subclass.
        ''' </summary>
        Public Overrides Function GetRecapitulation() As String
            Return recapitulation
        End Function
        ''' <summary>
        ''' Stores the value as given, so passing Nothing makes GetRecapitulation return Nothing.
        ''' </summary>
        Public Sub SetRecapitulation(ByVal recapitulation As String)
            Me.recapitulation = recapitulation
        End Sub
        ''' <summary>
        ''' 後始末シート出力用データ作成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetCSVData(ByVal yyyymm As String, Optional ByVal styleNo As String = "7111") As String
            ' Fields are appended in a fixed column order; each CSVUtil call adds one field, and
            ' ToEndCSV closes the row.
            Dim returnBuf As New StringBuilder
            returnBuf.Append(Util.CSVUtil.ToCSV(GetServiceKindCode))
            returnBuf.Append(Util.CSVUtil.ToCSV(GetServiceItemCode))
            Dim serviceKindObj As Business.Master.TO.ServiceKind
            ' The service kind is looked up for the given year and month.
            serviceKindObj = ServiceKindMaster.GetInstance.GetServiceKind(GetServiceKindCode(), yyyymm)
            returnBuf.Append(Util.CSVUtil.ToCSV(GetCSVUnitage))
            ' ToCSVZero is used for numeric columns, while ToCSV is used for codes and text.
            returnBuf.Append(Util.CSVUtil.ToCSVZero(GetServiceCount))
            returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseCount(1)))
            ' For styles where BasicInfo.isSo is true, public expense slots 2 and 3 are written as
            ' empty fields, so the column count stays the same while the values are dropped.
            If BasicInfo.isSo(styleNo) Then
                returnBuf.Append(Util.CSVUtil.ToCSV(String.Empty))
                returnBuf.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseCount(2)))
                returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseCount(3)))
            End If
            ' The unit-count columns follow the same slot 1, 2, 3 pattern as the count columns
            ' above.
            returnBuf.Append(Util.CSVUtil.ToCSVZero(GetServiceUnitage))
            returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseServiceUnitage(1)))
            If BasicInfo.isSo(styleNo) Then
                returnBuf.Append(Util.CSVUtil.ToCSV(String.Empty))
                returnBuf.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseServiceUnitage(2)))
                returnBuf.Append(Util.CSVUtil.ToCSVZero(GetPublicExpenseServiceUnitage(3)))
            End If
            ' An address of 000000 or an empty address adds no field at all, so the remark moves
            ' one column left in those rows.
            If GetUserAddress.Equals("000000") OrElse GetUserAddress.Equals(String.Empty) Then
            Else
                returnBuf.Append(Util.CSVUtil.ToCSV(GetUserAddress))
            End If
            ' The remark is written last so that it closes the row.
            returnBuf.Append(Util.CSVUtil.ToEndCSV(GetRecapitulation))
            Return returnBuf.ToString
        End Function
    End Class
End Namespace
