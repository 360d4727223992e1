' Keeps an invoice's detail rows in a SortedList keyed by a growing integer, together with a
' TotalInfoInvoice that holds one total per service kind. Rows enter through AddDetail, which
' validates them, or through AddDetailNoCheck, and are read back as Clone copies by a 1-based
' sequence that always equals position + 1. CalcDetail clears the totals and aligns unit prices.
' It then folds every ordinary row into its kind's TotalInfo, recomputes the IsSyoguKsn rows from
' those totals and writes them back through UpdateDetail. CheckDetailList and the private Check*
' helpers throw InvoiceException with message-resource codes, and the Total-related members
' forward to the shared totalInvoice.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO
Imports Solratra.Zalvaria.Jigyosyo.Util
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource
Imports Solratra.Zalvaria.Jigyosyo.Business.ControlMaster
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MInsurance.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MOffice.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MOffice
Imports Solratra.Zalvaria.Jigyosyo.Business.Master
Imports Solratra.Zalvaria.Jigyosyo.Business.Ledger.MUser.TO
Imports Solratra.Zalvaria.Jigyosyo.UI

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' リスト用明細情報クラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DetailInfoInvoice
        Implements IDetailInfoInvoice

#Region "コンストラクタ"
        ''' <summary>
        ''' Both fields are created here and are not reassigned anywhere else in the class. Every
        ''' other member reads them without a null check, so they must exist from construction on.
        ''' </summary>
        Public Sub New()
            detailList = New SortedList
            totalInvoice = New TotalInfoInvoice
        End Sub
#End Region

#Region "パブリックメソッド"

        ''' <summary>
        ''' 第２表タグを追加する
        ''' </summary>
        ''' <param name="detail">第２表タグ</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <remarks></remarks>
        Public Sub AddDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo) Implements IDetailInfoInvoice.AddDetail
            ' Rows flagged IsSyoguKsn skip every check and go straight in. Other rows must pass
            ' the master-linked restrictions, then the unitage, count and public-expense checks,
            ' in this order. The first failing check throws, so a rejected row is never added.
            Try
                If detail.IsSyoguKsn = False Then
                    'サービスマスターに紐付いた項目制限チェック
                    CheckBeforeAdd(detail.GetCareService, basic)
                    '入力チェック
                    CheckUnitage(detail, basic)
                    CheckLimitCount(detail, basic)
                    CheckPublicExpenseDays(detail, basic)
                    CheckPublicExpenseServiceUnitage(detail, basic)
                End If
                ' Reached only after all checks pass, so a failed validation leaves detailList
                ' exactly as it was.
                AddDetailNoCheck(detail)
            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 第２表タグを追加する（チェックなし）
        ''' </summary>
        ''' <param name="detail">第２表タグ</param>
        ''' <remarks></remarks>
        Friend Sub AddDetailNoCheck(ByVal detail As DetailInfo) Implements IDetailInfoInvoice.AddDetailNoCheck
            Try
                'シーケンスをセット
                Dim sequence As Integer = 1
                ' The new sequence is one past the last stored row's sequence, and the key is one
                ' past the last key; an empty list gives 1 and 1. RemoveDetail renumbers sequences
                ' but not keys, so keys can have gaps. Example: keys 1,2,3; removing sequence 2
                ' leaves keys 1,3 with sequences 1,2, and the next add gets sequence 3 and key 4.
                Dim mapNo As Integer = 1
                Dim detailCount As Integer = detailList.Count
                If detailCount <> 0 Then
                    Dim lastDetailInfo As DetailInfo = CType(detailList.GetByIndex(detailCount - 1), DetailInfo)
                    sequence = lastDetailInfo.GetDetailSeq + 1
                    mapNo = CType(detailList.GetKey(detailCount - 1), Integer) + 1
                End If
                ' The sequence is written on the caller's object before cloning, so the caller
                ' also sees the number that was assigned.
                detail.SetDetailSeq(sequence)
                ' Only a Clone is stored, so later edits to the caller's instance do not reach the
                ' list; changing a stored row must go through UpdateDetail.
                detailList.Add(mapNo, detail.Clone)
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 追加前のチェック
        ''' </summary>
        ''' <param name="careService"></param>
        ''' <param name="basic"></param>
        ''' <remarks></remarks>
        Public Sub CheckBeforeAdd(ByVal careService As CareService, ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckBeforeAdd
            ' These checks compare the candidate with rows already stored, so they must run before
            ' the row is added; AddDetail calls this method first.
            Try
                '食事代が含まれている場合は重複チェックを行わない
                If careService.IsSyoguksn() = True Then
                    ' IsSyoguksn services return here with no checks at all.
                    Exit Sub
                End If

                'サービスマスターに紐付いた項目制限チェック
                CheckWithBasicInfo(careService, basic)
                ' Both checks scan the current detailList. If they ran after the add, the
                ' duplicate check would find the new row itself when one of its
                ' search-configuration flags is "2".
                CheckDetailRepetition(careService)
                CheckDetailExit(careService)
            Catch exp As InvoiceException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 第２表タグを削除する
        ''' </summary>
        ''' <param name="detail">第２表タグ</param>
        ''' <remarks></remarks>
        Public Sub RemoveDetail(ByVal detail As DetailInfo) Implements IDetailInfoInvoice.RemoveDetail
            Try
                ' Sequences equal position + 1, so the sequence maps straight to a SortedList
                ' index. A sequence outside 1..Count makes RemoveAt throw
                ' ArgumentOutOfRangeException, which is reported as BSN029.
                detailList.RemoveAt(detail.GetDetailSeq - 1)
                ' Renumbering closes the gap left by the removed row, so GetDetail, UpdateDetail
                ' and later removals can still locate rows by sequence.
                SetSeqNo()
            Catch exp As ArgumentOutOfRangeException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN029"), New Exception)
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 全サービス削除する。
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAllDetail() Implements IDetailInfoInvoice.RemoveAllDetail
            ' Clears the rows only; totalInvoice keeps its totals until RemoveAllTotal or the next
            ' CalcDetail resets them.
            detailList.Clear()
        End Sub

        ''' <summary>
        ''' 食事代の明細を全て削除する。
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAllDetailForSyoguksn() Implements IDetailInfoInvoice.RemoveAllDetailForSyoguksn
            ' Walks back from the last row and removes IsSyoguKsn rows until the first unflagged
            ' row is met. Only a trailing run of flagged rows is removed; a flagged row that sits
            ' before an ordinary row stays. The remaining rows keep sequences equal to their
            ' positions because only the tail is cut, which is why no renumbering follows.
            For i As Integer = detailList.Count - 1 To 0 Step -1
                If CType(detailList.GetByIndex(i), DetailInfo).IsSyoguKsn = False Then
                    Exit For
                End If
                detailList.RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' 第２表タグを更新する
        ''' </summary>
        ''' <param name="detail">第２表タグ</param>
        ''' <remarks></remarks>
        Public Sub UpdateDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo) Implements IDetailInfoInvoice.UpdateDetail
            Try
                ' Unlike AddDetail, an update runs CheckIndispensable and skips CheckBeforeAdd.
                ' The duplicate and base-service checks are therefore not repeated against the
                ' row's own stored copy.
                If detail.IsSyoguKsn = False Then
                    'サービスマスターに紐付いた項目制限チェック
                    '入力チェック
                    CheckIndispensable(detail)
                    CheckUnitage(detail, basic)
                    CheckLimitCount(detail, basic)
                    CheckPublicExpenseDays(detail, basic)
                    CheckPublicExpenseServiceUnitage(detail, basic)
                End If
                ' The row is located by its sequence: the key at position sequence − 1 is read,
                ' and the value under that key is replaced by a clone. A sequence of 0 or past
                ' Count makes GetKey throw ArgumentOutOfRangeException, which becomes BSN029.
                ' Callers must pass a detail that still carries the sequence of the row it came
                ' from.
                Dim mapNo As Integer = CType(detailList.GetKey(detail.GetDetailSeq - 1), Integer)
                detailList(mapNo) = detail.Clone
            Catch exp As ArgumentOutOfRangeException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN029"), New Exception)
            Catch exp As ArgumentNullException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN029"), New Exception)
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub
        ''' <summary>
        ''' 第２表タグを取得する
        ''' </summary>
        ''' <param name="seqNo">シーケンス番号</param>
        ''' <returns>第２表タグ</returns>
        ''' <remarks></remarks>
        Public Function GetDetail(ByVal seqNo As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetail
            ' seqNo is 1-based, and the returned clone keeps callers from changing the stored row.
            ' Values outside 1..Count make GetByIndex throw ArgumentOutOfRangeException.
            Return CType(CType(detailList.GetByIndex(seqNo - 1), DetailInfo).Clone, DetailInfo)
        End Function

        ''' <summary>
        ''' 食事代の第２表タグを設定する。
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>食事代第２表タグ</returns>
        ''' <remarks></remarks>
        Public Function GetDetailForSyoguksn(ByVal serviceKindCode As String) As DetailInfo Implements IDetailInfoInvoice.GetDetailForSyoguksn
            ' This local detailList shadows the field and holds the Clone copies from
            ' GetDetailList; the returned row is cloned once more.
            Dim detailList As IList = Me.GetDetailList
            Dim detailInfo As DetailInfo = Nothing
            Dim sameServiceKindFlg As Boolean = False
            For i As Integer = 0 To detailList.Count - 1
                'サービス種類が異なればcontinue。
                detailInfo = CType(detailList(i), DetailInfo)
                ' Only the first two characters of serviceKindCode are compared, so a longer value
                ' matches on its two-character prefix. An argument shorter than two characters
                ' makes Substring throw.
                If CType(detailInfo.GetCareService, Service).GetServiceKindCode.Equals(serviceKindCode.Substring(0, 2)) = False Then
                    Continue For
                End If
                If detailInfo.IsSyoguKsn = False Then
                    Continue For
                End If

                ' The first flagged row of the kind in sequence order wins, and any later flagged
                ' rows of the same kind are ignored.
                sameServiceKindFlg = True
                Exit For
            Next
            If sameServiceKindFlg = True Then
                Return CType(detailInfo.Clone, DetailInfo)
            End If
            ' Nothing means the list holds no IsSyoguKsn row for that kind;
            ' CalcDetailInfoForSyoguksn treats this as nothing to compute.
            Return Nothing
        End Function

        ''' <summary>
        ''' 食事代の第２表タグをNO指定で設定する。
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>食事代第２表タグ</returns>
        ''' <remarks></remarks>
        Public Function GetDetailForSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetailForSyoguksn
            Dim detailList As IList = Me.GetDetailList
            Dim detailInfo As DetailInfo = Nothing
            Dim careService As CareService = Nothing
            Dim facilityType As String = ""
            ' Slots are keyed by facility type, or by the kind code itself when the service has no
            ' facility-type setup. Because it is a SortedList, key order decides which slot the
            ' 1-based no selects.
            Dim sameServiceKindDetailList As New SortedList
            For i As Integer = 0 To detailList.Count - 1
                'サービス種類が異なればcontinue。
                detailInfo = CType(detailList(i), DetailInfo)
                careService = detailInfo.GetCareService
                If CType(careService, Service).GetServiceKindCode.Equals(serviceKindCode) = False Then
                    Continue For
                End If
                ' For services using facility types, rows whose
                ' IsFacilityTypeSyoguksnByFacilityType is False are skipped completely and create
                ' no slot.
                If careService.IsFacilityTypeSyoguksnByServiceKindCode() = True Then
                    '施設タイプ設定が行われるサービスの場合
                    If careService.IsFacilityTypeSyoguksnByFacilityType() = False Then
                        Continue For
                    End If
                    facilityType = careService.GetSearchConfiguration.GetFacilityType
                Else
                    facilityType = serviceKindCode
                End If
                ' Every matching row creates its key, ordinary rows included. A facility type with
                ' no IsSyoguksn row therefore still takes a position, and that position holds
                ' Nothing.
                If sameServiceKindDetailList.ContainsKey(facilityType) = False Then
                    sameServiceKindDetailList.Add(facilityType, Nothing)
                End If
                ' A later IsSyoguksn row under the same key overwrites an earlier one, so the last
                ' one in sequence order is kept.
                If careService.IsSyoguksn = True Then
                    sameServiceKindDetailList(facilityType) = detailInfo
                End If
            Next
            ' Example: slots keyed "1" and "3" exist → no=2 picks key "3"; no=3 is more than Count
            ' and returns Nothing.
            If sameServiceKindDetailList.Count < no Then
                Return Nothing
            End If
            ' A slot that exists but has no flagged row also returns Nothing, so callers cannot
            ' tell it apart from a missing slot.
            If IsNothing(sameServiceKindDetailList.GetByIndex(no - 1)) = False Then
                Return CType(CType(sameServiceKindDetailList.GetByIndex(no - 1), DetailInfo).Clone, DetailInfo)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the ordinary rows whose control configuration has a non-empty service room type.
        ''' The stored row objects are added directly, without the Clone that GetDetailList applies.
        ''' </summary>
        Public Function GetImprisonedPersonDetail() As IList Implements IDetailInfoInvoice.GetImprisonedPersonDetail
            Dim returnList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                detailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                If detailInfo.IsSyoguKsn() = True Then
                    Continue For
                End If
                If detailInfo.GetCareService.GetControlConfiguration.GetServiceRoomType.Equals("") = False Then
                    returnList.Add(detailInfo)
                End If
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' 第２表タグのリストを取得する
        ''' </summary>
        ''' <returns>第２表タグのリスト</returns>
        ''' <remarks></remarks>
        Public Function GetDetailList() As IList Implements IDetailInfoInvoice.GetDetailList
            ' Every element is a Clone, in sequence order. Changing the returned list or its rows
            ' does not affect this object.
            Dim returnList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                detailInfo = CType(CType(detailList.GetByIndex(i), DetailInfo).Clone, DetailInfo)
                returnList.Add(detailInfo)
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' 第２表タグ（食事代関連）のリストを取得する
        ''' </summary>
        ''' <returns>第２表タグのリスト</returns>
        ''' <remarks></remarks>
        Public Function GetDetailListForSyoguksn() As IList Implements IDetailInfoInvoice.GetDetailListForSyoguksn
            ' Each GetTotalServiceList entry is read as a string and grouped by its first two
            ' characters. The result has one slot per distinct prefix, in first-seen order.
            Dim serviceList As IList = Me.GetTotalServiceList
            Dim returnlist As IList = New ArrayList
            Dim serviceKindCodeList As New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To serviceList.Count - 1
                If serviceKindCodeList.Contains(serviceList(i).ToString.Substring(0, 2)) = True Then
                    Continue For
                End If
                serviceKindCodeList.Add(serviceList(i).ToString.Substring(0, 2))
                detailInfo = Me.GetDetailForSyoguksn(CType(serviceList(i), String))
                If IsNothing(detailInfo) = False Then
                    returnlist.Add(detailInfo)
                Else
                    ' Nothing is added as a placeholder, so slot positions stay aligned with the
                    ' distinct prefixes even where no flagged row exists.
                    returnlist.Add(Nothing)
                End If
            Next
            Return returnlist
        End Function

        ''' <summary>
        ''' 第２表タグ（食事代関連）のリストを取得する
        ''' </summary>
        ''' <param name="no">第２表タグの取得順番</param>
        ''' <returns>第２表タグのリスト</returns>
        ''' <remarks></remarks>
        Public Function GetDetailListForSyoguksn(ByVal no As Integer) As IList Implements IDetailInfoInvoice.GetDetailListForSyoguksn
            ' Unlike the overload without a parameter, no prefix grouping is done. There is one
            ' slot per GetTotalServiceList entry, holding the no-th facility-type row for that
            ' entry, or Nothing.
            Dim serviceList As IList = Me.GetTotalServiceList
            Dim returnlist As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To serviceList.Count - 1
                detailInfo = Me.GetDetailForSyoguksn(CType(serviceList(i), String), no)
                If IsNothing(detailInfo) = False Then
                    returnlist.Add(detailInfo)
                Else
                    returnlist.Add(Nothing)
                End If
            Next
            Return returnlist
        End Function

        ''' <summary>
        ''' 複合チェック
        ''' </summary>
        ''' <param name="basic">基本情報</param>
        ''' <remarks></remarks>
        Public Sub CheckDetailList(ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckDetailList
            Try
                ' An empty list fails at once with BSN014, and no other check runs.
                If detailList.Count = 0 Then
                    '目的：第２表タグが１件も追加されていない場合にエラーとする
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN014"), New Exception)
                Else
                    Dim creationType As String = basic.GetCreationType
                    ' For style numbers "03" and "14" with a non-empty creation type, flg stays
                    ' True only when every ordinary row has kind "31" or "34". It also stays True
                    ' when there are no ordinary rows, and in both cases BSN065 is thrown.
                    If (basic.GetStyleNo.Equals("03") Or _
                        basic.GetStyleNo.Equals("14")) AndAlso creationType.Equals(String.Empty) = False Then
                        Dim flg As Boolean = True
                        For i As Integer = 0 To detailList.Count - 1
                            Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                            If detail.IsSyoguKsn = True Then
                                Continue For
                            End If
                            If CType(detail.GetCareService, Service).GetServiceKindCode.Equals("31") = False AndAlso _
                                CType(detail.GetCareService, Service).GetServiceKindCode.Equals("34") = False Then
                                flg = False
                                Exit For
                            End If
                        Next
                        If flg = True Then
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN065"), New Exception)
                        End If
                    End If

                    ' The per-row checks are run again on every stored ordinary row against the
                    ' current basic; the first failure ends the whole check.
                    For i As Integer = 0 To detailList.Count - 1
                        Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                        If detail.IsSyoguKsn = True Then
                            Continue For
                        End If
                        'サービスマスターに紐付いた項目制限チェック
                        CheckWithBasicInfo(detail.GetCareService, basic)
                        '入力チェック
                        CheckIndispensable(detail)
                        CheckUnitage(detail, basic)
                        CheckLimitCount(detail, basic)
                        CheckPublicExpenseDays(detail, basic)
                        CheckPublicExpenseServiceUnitage(detail, basic)

                    Next
                    '１カ月分居宅費用額超過該当サービスと上限管理該当外のサービスは同時計画できない。
                    If ExistsExternalServiceDetail(basic) = True AndAlso ExistsSupplyLimitOffDetail() = True Then
                        ' BSN058 is thrown when the list holds both an external-supply-limit row
                        ' (ExistsExternalServiceDetail) and a row outside supply-limit management
                        ' (ExistsSupplyLimitOffDetail).
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN058"), New Exception)
                    End If
                    '日数チェック
                    If basic.GetStyleNo <> "03" _
                    AndAlso basic.GetStyleNo <> "14" Then
                        ' CheckDays runs for every style number except "03" and "14", and only
                        ' after all per-row checks have passed.
                        CheckDays(basic)
                    End If
                End If

            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 保健医療サービス介護給付複合指定のある生保公費の単位と給付率を修正する
        ''' </summary>
        ''' <param name="basic">基本情報クラス</param>
        ''' <remarks></remarks>
        Public Sub UpdatePublicExpenseDetailInfo(ByVal basic As BasicInfo) Implements IDetailInfoInvoice.UpdatePublicExpenseDetailInfo
            Try
                ' No rows, or no basic public expenses, leaves every row untouched.
                If detailList.Count.Equals(0) Then
                    Return
                End If

                '生保公費情報取得
                Dim basicPublicExpenseList As IList = basic.GetBasicPublicExpenseList
                If basicPublicExpenseList.Count.Equals(0) Then
                    Return
                End If

                ' Loops by 1-based sequence. GetDetail hands back a clone, which is edited and
                ' then written back under the key at position i − 1.
                For i As Integer = 1 To detailList.Count
                    Dim detailInfo As DetailInfo = GetDetail(i)
                    '自己負担率の取得
                    Dim ownExpenseRate As Short = basic.GetInsureBenefitRate()

                    ' IsSyoguKsn rows are skipped; Continue For also skips the write-back, so they
                    ' stay exactly as stored.
                    If detailInfo.IsSyoguKsn Then
                        Continue For
                    End If
                    ' Public expenses are visited in list order. Slot j+1 takes the row's service
                    ' count and unitage only when its PublicExpenseService is at detail level and
                    ' its benefit rate is above the rate reached so far; expenses without a
                    ' detail-level service are passed over. Example: insurance rate 90, expenses
                    ' at 100 then 100 → slot 1 is filled and the rate becomes 100; the second
                    ' expense has 100 ≥ 100 and stops the loop.
                    For j As Integer = 0 To basicPublicExpenseList.Count - 1

                        Dim basicPublicExpense As BasicPublicExpense = CType(basicPublicExpenseList(j), BasicPublicExpense)
                        Dim publicExpenseService As PublicExpenseService = GetPublicExpenseService(basicPublicExpense, basic, detailInfo.GetServiceKindCode())
                        If Not publicExpenseService Is Nothing Then
                            If publicExpenseService.IsDetails() = True Then
                                If ownExpenseRate >= basicPublicExpense.GetBenefitRate Then
                                    Exit For
                                End If
                                detailInfo.SetPublicExpenseCount(detailInfo.GetServiceCount, CType(j + 1, Short))
                                detailInfo.SetPublicExpenseServiceUnitage(detailInfo.GetServiceUnitage, CType(j + 1, Short))

                                ' Raising the running rate makes any later detail-level expense
                                ' with an equal or lower benefit rate end the loop for this row.
                                ownExpenseRate = basicPublicExpense.GetBenefitRate   '自己負担率の現在保持している給付率の更新
                            End If
                        End If
                    Next
                    ' Writes the edited clone back; without this step the changes would exist only
                    ' on the copy.
                    detailList(detailList.GetKey(i - 1)) = detailInfo
                Next

            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' [計算処理]第２表情報を計算する
        ''' </summary>
        ''' <param name="basic">基本情報クラス</param>
        ''' <returns>計算された第２表情報リスト</returns>
        ''' <remarks></remarks>
        Public Function CalcDetail(ByVal basic As BasicInfo) As IList Implements IDetailInfoInvoice.CalcDetail
            ' Totals are cleared and rebuilt from the rows on every call, so they never build up
            ' across calls. Unit prices are aligned before any total reads them.
            Try
                'TotalInfoの初期化
                totalInvoice.RemoveAllTotal()

                '明細の地域単価を整える
                StDetailFormate(basic)

                '種類要素合計指定がセットされているサービス種類を取得する
                Dim recapitulationSatelliteTotalList As New ArrayList
                Dim detailServiceKind As DetailInfo
                ' Collects the kinds that have at least one row with recapitulation satellite "1".
                ' The list is finished before the main loop, so even the first row of a kind knows
                ' whether its kind is summed as a satellite.
                For i As Integer = 0 To detailList.Count - 1
                    detailServiceKind = CType(detailList.GetByIndex(i), DetailInfo)
                    If detailServiceKind.GetRecapitulationSatellite.Equals("1") = True Then
                        If recapitulationSatelliteTotalList.Contains(detailServiceKind.GetServiceKindCode) = False Then
                            'サービス種類合計情報を追加する
                            recapitulationSatelliteTotalList.Add(detailServiceKind.GetServiceKindCode)
                        End If
                    End If
                Next

                'セットされた第２表情報を計算する
                For i As Integer = 0 To detailList.Count - 1
                    Dim isSatellite As Boolean = False
                    Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    ' IsSyoguKsn rows are not summed here; they are recomputed from the finished
                    ' totals after this loop.
                    If detail.IsSyoguKsn Then
                        Continue For
                    End If
                    Dim serviceKindObj As ServiceKind = ServiceKindMaster.GetInstance.GetServiceKind(detail.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo)
                    Dim totalObj As New TotalInfo

                    ' Style numbers "03", "14", "27" and "28" go through JutokuInfoProcessor. It
                    ' creates the kind's TotalInfo the first time the kind is seen and builds onto
                    ' it afterwards. The second-group TotalInfo it returns is then filled by
                    ' BuildTotalInfoCommon.
                    If (basic.GetStyleNo = "03" OrElse basic.GetStyleNo = "14" OrElse basic.GetStyleNo = "27" OrElse _
                    basic.GetStyleNo = "28") Then
                        ' 整形要素合計の処理
                        Dim unitPrice As Integer = Me.GetServiceAreaUnitPrice(basic, totalObj, detail)
                        Dim jutokuInfoProcessorObj As JutokuInfoProcessor = New JutokuInfoProcessor
                        Dim totalObjSS As TotalInfo
                        If Me.totalInvoice.GetTotal(detail.GetServiceKindCode()) Is Nothing Then
                            totalObjSS = jutokuInfoProcessorObj.CreateTotalInfo(basic, totalInvoice, detail, serviceKindObj, _
                            unitPrice, recapitulationSatelliteTotalList.Contains(detail.GetServiceKindCode()))
                            ' The external-supply upper bound is set only when the kind's summary
                            ' pattern is "2" and some row in the list falls under the external
                            ' limit.
                            If Me.ExistsExternalServiceDetail(basic) = True AndAlso serviceKindObj.GetSummaryPattern.Equals("2") = True Then
                                totalObjSS.SetExternalSupplyUpperBound(Me.GetExternalSupplyUpperBound(basic, serviceKindObj.GetServiceKindCode))
                            End If
                            Me.totalInvoice.AddTotal(totalObjSS)
                        Else
                            totalObjSS = jutokuInfoProcessorObj.BuildTotalInfo(basic, totalInvoice, detail, serviceKindObj, _
                            unitPrice, recapitulationSatelliteTotalList.Contains(detail.GetServiceKindCode()))
                        End If
                        ' グループ２の昇順での処理
                        Dim totalObjSSG2 As TotalInfo = jutokuInfoProcessorObj.GetSecondGroupTotalInfo(totalInvoice, detail, recapitulationSatelliteTotalList.Contains(detail.GetServiceKindCode()))
                        Me.BuildTotalInfoCommon(totalObjSSG2, detail, serviceKindObj, recapitulationSatelliteTotalList.Contains(detail.GetServiceKindCode()))
                    Else
                        ' Other style numbers get one TotalInfo per service kind, created by the
                        ' first row of that kind and updated by every later row.
                        If Me.totalInvoice.GetTotal(detail.GetServiceKindCode()) Is Nothing Then
                            ''新しい集計情報を作る
                            ''サービス単位数を設定する
                            totalObj = New TotalInfo
                            totalObj.SetServiceKindCode(detail.GetServiceKindCode)
                            totalObj.SetSSHokensyaCD(detail.GetUserAddress)
                            totalObj.SetBenefitRate(detail.GetBenefitRate)
                            totalObj.SetUserWeightedAmount(detail.GetUserCost)
                            ' Taminaru and Jitunisu start True and later rows can only turn them
                            ' False. Taminaru stays True only while every row of the kind has
                            ' terminal care system "2". Jitunisu also survives a row without it
                            ' when that row is kind "13" with calc unit "03".
                            totalObj.SetTaminaru(True)
                            totalObj.SetJitunisu(True)
                            If CType(detail.GetCareService, Service).GetTerminalCareSystem.Equals("2") = False Then
                                totalObj.SetTaminaru(False)
                                If detail.GetServiceKindCode.Equals("13") = False OrElse CType(detail.GetCareService, Service).GetCalcUnit.Equals("03") = False Then
                                    totalObj.SetJitunisu(False)
                                End If
                            End If

                            '該当サービスの地域単価をセット
                            totalObj.SetUnitPrice(Me.GetServiceAreaUnitPrice(basic, totalObj, detail))

                            'サービス日数をセットする
                            If serviceKindObj.GetDaysPattern.Equals("2") Then
                                ' Days pattern "2" copies the plan's service days once, when the
                                ' total is created; pattern "1" adds up row counts further below.
                                totalObj.SetServiceDays(basic.GetServiceDays)
                            End If

                            '居宅費用額の上限該当サービスの場合
                            If Me.ExistsExternalServiceDetail(basic) = True AndAlso serviceKindObj.GetSummaryPattern.Equals("2") = True Then
                                totalObj.SetExternalSupplyUpperBound(Me.GetExternalSupplyUpperBound(basic, serviceKindObj.GetServiceKindCode))
                            End If
                            totalInvoice.AddTotal(totalObj)
                        Else
                            ' The stored total is fetched and changed, and the same object is
                            ' passed to UpdateTotal after the additions.
                            totalObj = totalInvoice.GetTotal(detail.GetServiceKindCode)
                            ' The insurer code and benefit rate are overwritten by each row, so
                            ' the last row of the kind decides them.
                            totalObj.SetSSHokensyaCD(detail.GetUserAddress())
                            totalObj.SetBenefitRate(detail.GetBenefitRate())
                            If CType(detail.GetCareService, Service).GetTerminalCareSystem.Equals("2") = False Then
                                totalObj.SetTaminaru(False)
                                If detail.GetServiceKindCode.Equals("13") = False OrElse CType(detail.GetCareService, Service).GetCalcUnit.Equals("03") = False Then
                                    totalObj.SetJitunisu(False)
                                End If
                            End If

                        End If

                        'サービス日数をセットする
                        If serviceKindObj.GetDaysPattern.Equals("1") AndAlso detail.GetCareService.GetControlConfiguration.GetServiceDayType.Equals("2") = True Then
                            ' Example: days pattern "1", service day type "2", rows with counts 4
                            ' and 6 → service days grow by 10 on top of any earlier value.
                            totalObj.SetServiceDays(CType(totalObj.GetServiceDays + detail.GetServiceCount, Short))
                        End If

                        ' 集計情報レベルの加算を投入する
                        Select Case serviceKindObj.GetSummaryPattern
                            ' Summary pattern "1" splits units into inside and outside
                            ' supply-limit buckets, "2" into external-supply buckets, and any
                            ' other value adds them to the plain totals.
                            Case "1"
                                '各上限管理のセット
                                Me.AddEachAmountLimitDetailToTotal(detail, totalObj)
                            Case "2"
                                '居宅費用額上限管理のセット
                                Me.AddExternalUseDetailToTotal(detail, totalObj)
                            Case Else
                                '単位数の加算
                                Me.AddDetailToTotal(detail, totalObj)
                        End Select

                        '種類要素合計指定がされていればサービス種類別合計情報を更新する
                        If detail.GetRecapitulationSatellite.Equals("1") = True Then
                            ''サービス種類合計にする
                            totalObj.SetSatellite(True)
                        End If

                        '集計情報をUpdate
                        totalInvoice.UpdateTotal(totalObj)
                    End If

                Next

                '集計情報群に給付率ベースでの公費 パターン１適用時の適用管理単位数をセットする。
                totalInvoice.SetPublicExpenseLimitBenefitRate(basic)

                '集計情報群のサービス日数を更新する
                totalInvoice.ModifyServiceDays(basic)

                '第２表に食事代単位数(保記)の追加
                Dim returnlist As New ArrayList
                ' For each finished total, the matching IsSyoguKsn rows are recomputed. The
                ' facility-type variant asks GetDetailForSyoguksn for slots 1 to 3. A slot without
                ' a row comes back as Nothing, and CalcDetailInfoForSyoguksn returns early for it.
                For i As Integer = 0 To Me.totalInvoice.GetTotalList.Count - 1
                    ' This local detailList shadows the field only inside the loop; the methods
                    ' called here still use the field.
                    Dim detailList As New ArrayList
                    Dim totalInfo As TotalInfo = CType(Me.totalInvoice.GetTotalList.Item(i), TotalInfo)
                    ' ExistsFacilityTypeSyoguksnDetail looks at the whole list. Once any ordinary
                    ' row uses facility types, every total is handled with the three-slot lookup.
                    If Me.ExistsFacilityTypeSyoguksnDetail = True Then
                        '施設タイプ設定が行われるサービスである場合
                        detailList.Add(Me.GetDetailForSyoguksn(totalInfo.GetServiceKindCode, 1))
                        detailList.Add(Me.GetDetailForSyoguksn(totalInfo.GetServiceKindCode, 2))
                        detailList.Add(Me.GetDetailForSyoguksn(totalInfo.GetServiceKindCode, 3))
                    Else
                        '施設タイプ設定が行われるサービスでない場合
                        detailList.Add(Me.GetDetailForSyoguksn(totalInfo.GetServiceKindCode))
                    End If

                    For j As Integer = 0 To detailList.Count - 1
                        ' Each call writes its result into detailList through UpdateDetail, so
                        ' afterwards the stored IsSyoguKsn rows carry the recomputed unitages.
                        Me.CalcDetailInfoForSyoguksn(totalInfo, basic, CType(detailList.Item(j), DetailInfo))
                    Next
                Next

                ' The result is totalInvoice's list of totals, not the detail rows.
                Dim detailInfoList As IList = GetTotalList()

                '単位数計算処理後の集計情報を返却する。
                Return detailInfoList

            Catch exp As BusinessException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 第２表（食事代関連）を計算する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="syoguksn">第２表（食事代関連）</param>
        ''' <remarks></remarks>
        Public Function CalcDetailInfoForSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksn
            Try
                ' The arrays are sized PublicExpenseMaxCount + 1 so that public-expense slot
                ' numbers index them directly; index 0 is not used.
                Dim manageTotalList(DetailInfo.PublicExpenseMaxCount) As Integer
                Dim manageTotal As Integer = 0
                Dim totalUnit As Integer

                For i As Integer = 1 To manageTotalList.GetUpperBound(0)
                    manageTotalList(i) = 0
                Next

                '上限管理該当外ならば、
                If IsNothing(syoguksn) Then
                    ' A missing row, as returned by GetDetailForSyoguksn when no flagged row
                    ' exists, gives Nothing without touching detailList.
                    Return Nothing
                End If

                '上限管理該当サービス→食事代関連以外のサービス種類合計情報を取得
                Dim detailServiceKindCode As String
                ' Sums the service unitage of the ordinary rows of the total's kind, plus each
                ' public-expense slot's unitage. For facility-type services, only rows with the
                ' same facility type as the IsSyoguKsn row are counted.
                For j As Integer = 0 To detailList.Count - 1
                    Dim detailServiceKind As DetailInfo = CType(detailList.GetByIndex(j), DetailInfo)
                    detailServiceKindCode = CType(detailServiceKind.GetCareService, Service).GetServiceKindCode
                    If detailServiceKindCode = total.GetServiceKindCode Then
                        If detailServiceKind.IsSyoguKsn = False Then
                            If syoguksn.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True Then
                                '施設タイプ設定が行われるサービスの場合
                                If syoguksn.GetCareService.GetSearchConfiguration.GetFacilityType <> detailServiceKind.GetCareService.GetSearchConfiguration.GetFacilityType Then
                                    ' 検索設定で選択している施設タイプと異なれば処理しない
                                    Continue For
                                End If
                            End If

                            manageTotal += detailServiceKind.GetServiceUnitage
                            For k As Short = 1 To manageTotalList.GetUpperBound(0)
                                manageTotalList(k) += detailServiceKind.GetPublicExpenseServiceUnitage(k)
                            Next
                        End If
                    End If
                Next

                '総サービス単位数（控除単位数を含まない）を選定する
                Dim tradingVolumeFlg As Boolean = IsTradingVolumeForSyoguksn(basic, syoguksn)
                ' When IsTradingVolumeForSyoguksn holds, the total's insurance trading-volume
                ' unitage is added before scaling.
                If tradingVolumeFlg = True Then
                    totalUnit = manageTotal + total.GetInsuranceTradingVolumeUnitPrice
                Else
                    totalUnit = manageTotal
                End If

                ' Example: rows sum to 2000, master unitage 300 and ratio 50 → 2000·300/1000 =
                ' 600, then 600·50/100 = 300, stored as the row's service unitage.
                totalUnit = CalculateSyoguksn(totalUnit, CType(syoguksn.GetCareService, Service).GetUnitage, CType(syoguksn.GetCareService, Service).GetUnitageSyoguksn())
                syoguksn.SetServiceUnitage(totalUnit)

                '食事代関連サービスの該当公費レベルと同じレベルの合計単位数を選定する
                For j As Short = 1 To manageTotalList.GetUpperBound(0)
                    ' A slot is left at its current unitage when it has no basic public expense,
                    ' no matching PublicExpenseService, or a service that is not at detail level.
                    Dim basicPublicExpense As BasicPublicExpense = basic.GetBasicPublicExpense(j)
                    If IsNothing(basicPublicExpense) = True Then
                        Continue For
                    End If
                    Dim publicExpenseServiceObj As PublicExpenseService = Me.GetPublicExpenseService(basic.GetBasicPublicExpense(j), basic, total.GetServiceKindCode)
                    'サービスのレベルに公費レベルがセットされていなければ処理しない
                    If IsNothing(publicExpenseServiceObj) = True Then
                        Continue For
                    End If
                    'サービスのレベルが明細タグであれば処理する
                    If publicExpenseServiceObj.IsDetails = False Then
                        Continue For
                    End If

                    '総サービス単位数（控除単位数を含まない）を選定する
                    If tradingVolumeFlg = True Then
                        ' The trading-volume decision made above for the whole row also decides
                        ' whether the slot's trading-volume unitage is added.
                        totalUnit = manageTotalList(j) + total.GetPublicExpenseTradingVolumeUnitPrice(j)
                    Else
                        totalUnit = manageTotalList(j)
                    End If

                    totalUnit = CalculateSyoguksn(totalUnit, CType(syoguksn.GetCareService, Service).GetUnitage, CType(syoguksn.GetCareService, Service).GetUnitageSyoguksn())

                    syoguksn.SetPublicExpenseServiceUnitage(totalUnit, j)
                Next

                'すべて設定する
                Me.UpdateDetail(syoguksn, basic)
                ' The clone carries the sequence of the row it came from, so UpdateDetail replaces
                ' that stored row and the caller also gets the updated object.
                Return syoguksn

            Catch exp As BusinessException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 第２表（食事代関連）を計算する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="syoguksn">第２表（食事代関連）</param>
        ''' <remarks></remarks>
        Public Function CalcDetailInfoForSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn1
            Try
                ' Unlike CalcDetailInfoForSyoguksn, the inputs come from the total rather than
                ' from the rows: planned units inside the limit and off-limit units.
                Dim totalUnitage As Integer = 0
                Dim manageTotal As Long = 0
                Dim manageOffTotal As Long = 0
                Dim manageOffTotalList(DetailInfo.PublicExpenseMaxCount) As Long
                Dim manageTotalList(DetailInfo.PublicExpenseMaxCount) As Long

                manageTotal = 0
                manageOffTotal = 0

                For i As Integer = 1 To manageOffTotalList.GetUpperBound(0)
                    manageOffTotalList(i) = 0
                Next

                For i As Integer = 1 To manageTotalList.GetUpperBound(0)
                    manageTotalList(i) = 0
                Next

                '上限管理該当外ならば、
                If IsNothing(syoguksn) Then
                    Return Nothing
                End If

                manageTotal = total.GetPlanUnits
                manageOffTotal = total.GetUnitsLimitAmountManagementOff

                '上限管理適用サービスの生保公費の単位数を取る
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    manageOffTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagement(j)
                Next
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    manageTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagementOff(j)
                Next

                ' When planned units reach UnitsLimitAmountManagement, the row is returned as
                ' passed in, with no recalculation and no UpdateDetail, so the stored row keeps
                ' its earlier unitage.
                If manageTotal >= total.GetUnitsLimitAmountManagement Then
                    ''限度額とサービス単位数との関係によりサービス単位数（食事代）を算出しない
                    Return syoguksn
                Else
                    'サービス単位数（食事代）の計算
                    totalUnitage = manageTotal + manageOffTotal
                    ' Example: planned 800 + off-limit 200 = 1000; master unitage 500 → 500; a
                    ' ratio of 0 or less counts as 100 → 500.
                    totalUnitage = CalculateSyoguksn(totalUnitage, CType(syoguksn.GetCareService, Service).GetUnitage, CType(syoguksn.GetCareService, Service).GetUnitageSyoguksn())
                    syoguksn.SetServiceUnitage(totalUnitage)
                End If
                'すべて設定する
                Me.UpdateDetail(syoguksn, basic)
                ' Reached after the row has been written back through UpdateDetail.
                Return syoguksn

            Catch exp As BusinessException
                Throw exp
            End Try
        End Function
        ''' <summary>
        ''' 第２表（食事代関連）を計算する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="syoguksn">第２表（食事代関連）</param>
        ''' <remarks></remarks>
        Public Function CalcDetailInfoForSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn2
            Try
                Dim totalUnitage As Integer = 0
                Dim facilityType As String = ""
                Dim manageTotal As Long = 0
                Dim manageOffTotal As Long = 0
                Dim manageOffTotalList(DetailInfo.PublicExpenseMaxCount) As Long
                Dim manageTotalList(DetailInfo.PublicExpenseMaxCount) As Long

                manageTotal = 0
                manageOffTotal = 0

                For i As Integer = 1 To manageOffTotalList.GetUpperBound(0)
                    manageOffTotalList(i) = 0
                Next

                For i As Integer = 1 To manageTotalList.GetUpperBound(0)
                    manageTotalList(i) = 0
                Next

                '上限管理該当外ならば、
                If IsNothing(syoguksn) Then
                    Return Nothing
                End If

                '施設タイプ設定が行われるサービスの場合は施設タイプ単位で集計を行う
                If syoguksn.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True And _
                syoguksn.GetCareService.IsFacilityTypeSyoguksnByFacilityType = True And _
                (CType(syoguksn.GetCareService, Service).GetServiceKindCode = "23" Or _
                CType(syoguksn.GetCareService, Service).GetServiceKindCode = "26") Then
                    ' Only IsSyoguKsn rows whose service has both facility-type flags and kind
                    ' "23" or "26" use the per-facility-type off-limit units and limit. All other
                    ' rows use the whole-kind figures, as Ptn1 does.
                    manageTotal = total.GetPlanUnits
                    facilityType = syoguksn.GetCareService.GetSearchConfiguration.GetFacilityType
                    manageOffTotal = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)

                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        manageOffTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, j)
                    Next
                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        manageTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, j)
                    Next

                    ' The per-facility-type limit decides the early return here, so one facility
                    ' type can be at its limit while another is still computed.
                    If manageTotal >= total.GetUnitsLimitAmountManagementFacilityType(facilityType) Then
                        ''限度額とサービス単位数との関係によりサービス単位数（食事代）を算出しない
                        Return syoguksn
                    End If
                Else
                    ''対象外の場合は、従前通りの計算結果を返す
                    manageTotal = total.GetPlanUnits
                    manageOffTotal = total.GetUnitsLimitAmountManagementOff

                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        manageOffTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagement(j)
                    Next
                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        manageTotalList(j) = total.GetPublicExpenseUnitsLimitAmountManagementOff(j)
                    Next

                    If manageTotal >= total.GetUnitsLimitAmountManagement Then
                        ''限度額とサービス単位数との関係によりサービス単位数（食事代）を算出しない
                        Return syoguksn
                    End If
                End If
                '控除する単位数を上記で選定される総サービス単位数に加えたうえでサービス単位数（食事代）を算出する
                Dim tradingVolumeFlg As Boolean = IsTradingVolumeForSyoguksn(basic, syoguksn)
                ' Unlike Ptn1, this variant also adds the insurance trading-volume unitage when
                ' IsTradingVolumeForSyoguksn holds, which for facility-type rows is True only for
                ' the leading facility type.
                If tradingVolumeFlg = True Then
                    totalUnitage = manageTotal + manageOffTotal + total.GetInsuranceTradingVolumeUnitPrice
                Else
                    totalUnitage = manageTotal + manageOffTotal
                End If

                ' Scaled with the same per-mille and percentage factors as the other variants.
                totalUnitage = CalculateSyoguksn(totalUnitage, CType(syoguksn.GetCareService, Service).GetUnitage, CType(syoguksn.GetCareService, Service).GetUnitageSyoguksn())
                syoguksn.SetServiceUnitage(totalUnitage)
                'すべて設定する
                Me.UpdateDetail(syoguksn, basic)
                Return syoguksn

            Catch exp As BusinessException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 第２表（食事代関連）を計算する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="syoguksn">第２表（食事代関連）</param>
        ''' <remarks></remarks>
        Public Function CalcDetailInfoForSyoguksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn3
            Try
                Dim totalUnitage As Integer = 0
                Dim manageTotal As Long = 0
                Dim manageTotalList(DetailInfo.PublicExpenseMaxCount) As Long

                manageTotal = 0

                For i As Integer = 1 To manageTotalList.GetUpperBound(0)
                    manageTotalList(i) = 0
                Next

                '上限管理該当外ならば、
                If IsNothing(syoguksn) Then
                    Return Nothing
                End If

                ' The external-supply upper bound takes the place of planned units. When it
                ' reaches the in-limit units, the row returns unchanged; otherwise bound +
                ' off-limit units are scaled.
                manageTotal = total.GetExternalSupplyUpperBound

                '上限管理適用サービスの生保公費の単位数を取る
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    manageTotalList(i) = total.GetPublicExpenseUnitPrice(i)
                Next

                If manageTotal >= total.GetUnitsLimitAmountManagement Then
                    ''限度額とサービス単位数との関係によりサービス単位数（食事代）を算出しない
                    Return syoguksn
                Else
                    'サービス単位数（食事代）の計算
                    totalUnitage = manageTotal + total.GetUnitsLimitAmountManagementOff
                    totalUnitage = CalculateSyoguksn(totalUnitage, CType(syoguksn.GetCareService, Service).GetUnitage, CType(syoguksn.GetCareService, Service).GetUnitageSyoguksn())
                    syoguksn.SetServiceUnitage(totalUnitage)
                End If
                'すべて設定する
                Me.UpdateDetail(syoguksn, basic)
                Return syoguksn

            Catch exp As BusinessException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 合成単位数を返す
        ''' </summary>
        ''' <param name="careService">DB層データクラス</param>
        ''' <returns>合成単位数</returns>
        ''' <remarks></remarks>
        Public Function GetSyntheticUnit(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer Implements IDetailInfoInvoice.GetSyntheticUnit
            ' Starts from the master unitage. Any of the three search-configuration flags set to
            ' "2" returns 0 before any rate is applied.
            Dim syntheticUnit As Integer = CType(careService, Service).GetUnitage
            'サービスマスターにて特定地域加算区分が「2」の場合は単位数を０とする
            If careService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True Then
                Return 0
            End If
            'サービスマスターにて事業所区分が「2」の場合は単位数を０とする
            If careService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True Then
                Return 0
            End If
            'サービスマスターにて地域区分が「2」の場合は単位数を０とする
            If careService.GetSearchConfiguration.GetAreaivision.Equals("2") = True Then
                Return 0
            End If
            'サービスマスターに基本サービス単位数が設定されており、０以上の場合
            If CType(careService, Service).GetUnitage >= 0 Then
                '保険料の基本単位数の設定がされていれば、単位数に掛ける
                If basic.GetOffice.GetBusinessOfficeType.Equals("2") = True _
                And CType(careService, Service).GetServiceKindCode.Equals("13") = False Then
                    ' Only offices of business type "2", and only kinds other than "13", apply the
                    ' insurance base-service rate, and only when the user's insurance has an entry
                    ' for the kind.
                    Dim insuranceS As InsuranceService = basic.GetUser.GetInsurance(basic.GetServiceYmm).GetInsuranceService(CType(careService, Service).GetServiceKindCode)
                    If insuranceS IsNot Nothing Then
                        ' Example: 500 units at a base rate of 90 → 450.
                        syntheticUnit = CType(MathUtil.ToHalfAjust(syntheticUnit * insuranceS.GetBaseServiceExpenseRate / 100, 0), Integer)
                    End If
                End If

                'サービスマスターに基本サービス単位数が設定されている場合、
                '事業所基本情報の「サービス別割引率」を単位数に掛けた値を合成単位数とする
                Dim discountRate As Short = basic.GetOffice.GetOfficeService(CType(careService, Service).GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo).GetDiscountRate
                ' The discount comes after the base rate: 450 at a discount rate of 10 → 405. A
                ' negative master unitage skips both rates and is returned unchanged.
                syntheticUnit = CType(MathUtil.ToHalfAjust(syntheticUnit * (100 - discountRate) / 100, 0), Integer)

            End If
            Return syntheticUnit
        End Function

        ''' <summary>
        ''' 上限回数決定方法
        ''' </summary>
        ''' <param name="careService">サービスマスタ直結情報情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <returns>上限回数</returns>
        ''' <remarks>
        ''' サービスマスタ.単位区分</remarks>
        Public Function GetLimitCount(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer Implements IDetailInfoInvoice.GetLimitCount
            '計算方法（夜間区分）が１：利用者入力（１か月）または３：実績入力（当月）の場合
            If careService.GetControlConfiguration.GetOvernightType.Equals("1") = True _
                OrElse careService.GetControlConfiguration.GetOvernightType.Equals("3") = True Then
                '夜間入力回数（泊数）が上限回数以内に収まっていれば「泊数」を上限回数とする
                If basic.GetStayingOutOvernightDays <= CType(careService, Service).GetLimitCount Then
                    ' Overnight types "1" and "3" return the staying-out days when they fit within
                    ' the master limit; otherwise the rules below continue in order.
                    Return basic.GetStayingOutOvernightDays
                End If
            End If

            If CType(careService, Service).GetCalcPriod.Equals("16") = True Then
                ' Calc period "16" multiplies the master limit by 6, for example 4 → 24. This is
                ' checked before the plain limit.
                Return CType(careService, Service).GetLimitCount * 6
            ElseIf CType(careService, Service).GetCalcPriod.Equals("08") Or _
                CType(careService, Service).GetCalcPriod.Equals("18") Or _
                    CType(careService, Service).GetCalcPriod.Equals("20") Or _
                        CType(careService, Service).GetCalcPriod.Equals("24") Or _
                            CType(careService, Service).GetCalcPriod.Equals("29") Or _
                                CType(careService, Service).GetCalcPriod.Equals("30") Then
                ' These calc periods return 99 whatever the master limit is.
                Return 99
            End If

            'サービスマスタに上限回数（同月）が設定されており、０より大きい場合
            If CType(careService, Service).GetLimitCount > 0 Then
                ' Rule order decides the result: a positive master limit wins over the
                ' search-configuration flags below.
                Return CType(careService, Service).GetLimitCount
            End If

            'サービスマスターにて特定地域加算対象の場合は回数上限を１とする
            If careService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True Then
                Return 1
            End If
            'サービスマスターにて事業所区分と規模区分が「2」の場合は回数上限を１とする
            If careService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True _
            AndAlso careService.GetSearchConfiguration.GetScaledivision.Equals("2") = True Then
                Return 1
            End If

            'サービスマスターにて地域区分が「2」と設定されている場合は回数上限を１とする
            If careService.GetSearchConfiguration.GetAreaivision.Equals("2") = True Then
                Return 1
            End If
            '単位区分が「02」の場合は、計画日数を回数上限とする
            If CType(careService, Service).GetCalcUnit.Equals("02") Then
                ' Calc unit "02" returns the plan's calc period from basic as the limit.
                Return basic.GetCalcPriod
            End If
            ' 99 is the fallback when no earlier rule applies.
            Return 99


        End Function

        ''' <summary>
        ''' 第２表画面切替時の関連サービス種類コードを取得する。
        ''' </summary>
        ''' <param name="basicPublic">生保公費基本情報DB層データクラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>公費：サービスDB層データクラス</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseService(ByVal basicPublic As BasicPublicExpense, ByVal basic As BasicInfo, ByVal serviceKindCode As String) As PublicExpenseService Implements IDetailInfoInvoice.GetPublicExpenseService

            '生保公費マスタから情報をセット
            Dim userPublicExpenseList As IList = basic.GetUserPublicExpenseList
            ' Returns the first service of the first user public expense whose law number matches,
            ' scanning both lists in order. Nothing is returned when no law number and kind pair
            ' matches.
            For Each userPublicExpense As UserPublicExpense In userPublicExpenseList
                If userPublicExpense.GetPublicExpense.GetLawNo.Equals(basicPublic.GetLawNo) = True Then
                    Dim publicExpenseServiceList As IList = userPublicExpense.GetPublicExpense.GetPublicExpenseServices
                    For Each PublicExpenseService As PublicExpenseService In publicExpenseServiceList
                        If PublicExpenseService.GetServiceKindCode.Equals(serviceKindCode) Then
                            Return PublicExpenseService
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' 緊急時治療管理費の第２表が存在しているか判定する
        ''' </summary>
        ''' <returns>第２表が存在している場合True</returns>
        ''' <remarks></remarks>
        Public Function ExistsEmergencyDetail() As Boolean Implements IDetailInfoInvoice.ExistsEmergencyDetail
            Try
                ' An empty list is False without a loop.
                If detailList.Count = 0 Then
                    Return False
                End If

                ' True as soon as an ordinary row has emergency calc type "1" or "2"; IsSyoguKsn
                ' rows never count.
                For i As Integer = 0 To detailList.Count - 1
                    Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    If detail.IsSyoguKsn Then
                        Continue For
                    End If
                    If detail.GetCareService.GetControlConfiguration.GetEmergencyCalcType.Equals("1") = True _
                    Or detail.GetCareService.GetControlConfiguration.GetEmergencyCalcType.Equals("2") = True Then
                        Return True
                    End If
                Next
                Return False
            Catch exp As InvoiceException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 居宅費用額の上限が設定されているサービスが存在するか調べる。
        ''' </summary>
        ''' <returns>存在すればTrue</returns>
        ''' <remarks></remarks>
        Public Function ExistsExternalServiceDetail(ByVal basic As BasicInfo) As Boolean Implements IDetailInfoInvoice.ExistsExternalServiceDetail
            Try
                If detailList.Count = 0 Then
                    Return False
                End If

                For i As Integer = 0 To detailList.Count - 1
                    Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)

                    If detail.IsSyoguKsn Then
                        Continue For
                    End If

                    ' Looks up each ordinary row's ServiceKind for the plan month and style
                    ' number. True for the first row with summary pattern "2" and supply-limit
                    ' type "1".
                    Dim serviceKindObj As ServiceKind = ServiceKindMaster.GetInstance.GetServiceKind(detail.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo)
                    If serviceKindObj.GetSummaryPattern.Equals("2") = True _
                    AndAlso detail.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("1") = True Then
                        Return True
                    End If
                Next
                Return False

            Catch exp As InvoiceException
                Throw exp
            End Try
        End Function
        ''' <summary>
        ''' 上限管理対象外サービスが存在するか調べる。
        ''' </summary>
        ''' <returns>存在すればTrue</returns>
        ''' <remarks></remarks>
        Public Function ExistsSupplyLimitOffDetail() As Boolean Implements IDetailInfoInvoice.ExistsSupplyLimitOffDetail
            Try
                If detailList.Count = 0 Then
                    Return False
                End If

                For i As Integer = 0 To detailList.Count - 1
                    Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    If detail.IsSyoguKsn Then
                        Continue For
                    End If

                    ' Rows whose service code is in the external-supply code list are ignored.
                    ' True for the first remaining ordinary row with supply-limit type "0".
                    If IsExternalServiceSupplyServiceCode(detail.GetServiceCode) = True Then
                        Continue For
                    End If
                    If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("0") = True Then
                        Return True
                    End If
                Next
                Return False

            Catch exp As InvoiceException
                Throw exp
            End Try
        End Function

        ''' <summary>
        ''' 第２表（施設タイプ設定による食事代関連）が存在するか調べる。
        ''' </summary>
        ''' <returns>存在すればTrue</returns>
        ''' <remarks></remarks>
        Public Function ExistsFacilityTypeSyoguksnDetail() As Boolean Implements IDetailInfoInvoice.ExistsFacilityTypeSyoguksnDetail
            Try
                If detailList.Count = 0 Then
                    Return False
                End If

                For i As Integer = 0 To detailList.Count - 1
                    Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    If detail.IsSyoguKsn = True Then
                        Continue For
                    End If
                    ' True when any ordinary row's service uses facility types for IsSyoguksn
                    ' rows; CalcDetail uses this to choose the three-slot lookup.
                    If detail.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True Then
                        Return True
                    End If
                Next
                Return False

            Catch exp As InvoiceException
                Throw exp
            End Try
        End Function
        ''' <summary>
        ''' コピーされた第２表を加工する（画面表示時にのみ対応）
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Public Sub ModifyCopyRecapitulation(ByVal basic As BasicInfo, ByRef detail As DetailInfo) Implements IDetailInfoInvoice.ModifyCopyRecapitulation

            'コピーされた摘要１に由来する項目は、入力条件が対応する摘要１に一致しない場合、クリアする。
            If detail.GetCareService Is Nothing Then
                ' Rows without a care service are left unchanged.
                Exit Sub
            End If

            '摘要１が「01」以外であれば再集計時刻をクリア
            If CType(detail.GetCareService, Service).GetRemarksCondition.Equals("01") = False Then
                ' Every remarks condition except "01" clears the recapitulation time.
                detail.SetRecapitulationTime(String.Empty)
            End If

            ' The recapitulation date is kept only for the listed remarks conditions; the empty
            ' Case branch is what keeps it.
            Select Case CType(detail.GetCareService, Service).GetRemarksCondition
                Case "02", "03", "04", "05", _
                "07", "08", "09", "12", "13", "19"
                Case Else
                    detail.SetRecapitulationDate(String.Empty)
            End Select

            ' Welfare tools survive only for remarks condition "06".
            If CType(detail.GetCareService, Service).GetRemarksCondition.Equals("06") = False Then
                detail.SetRecapitulationWelfareTools(String.Empty)
            End If

            ' The multi-floor-room value survives only for remarks conditions "11" and "19".
            Select Case CType(detail.GetCareService, Service).GetRemarksCondition
                Case "11", "19"
                Case Else
                    detail.SetrecapitulationMultiFloorRoom(String.Empty)
            End Select

            ' A kept multi-floor-room value of "2" is also cleared for style numbers "04", "05",
            ' "06", "15", "16" and "17" once the service year-month reaches a fixed threshold. The
            ' year-months are fixed-width digit strings, so string order follows time order.
            If detail.GetRecapitulationMultiFloorRoom().Equals("2") AndAlso _
                                    (basic.GetServiceYmm() >= "200604" And _
                                    (basic.GetStyleNo() = "04" Or _
                                    basic.GetStyleNo() = "15" Or _
                                    basic.GetStyleNo() = "05" Or _
                                    basic.GetStyleNo() = "16" Or _
                                    basic.GetStyleNo() = "06" Or _
                                    basic.GetStyleNo() = "17")) Then
                detail.SetrecapitulationMultiFloorRoom(String.Empty)
            End If

        End Sub

        ''' <summary>
        ''' 緊急時治療管理を含むサービスの第２表のリストを取得する
        ''' </summary>
        ''' <returns>第２表のリスト</returns>
        ''' <remarks></remarks>
        Public Function GetEmergencyTreatmentDetail() As IList Implements IDetailInfoInvoice.GetEmergencyTreatmentDetail
            Dim returnList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                ' Each row is cloned to test it and cloned again when added, so the returned rows
                ' are independent copies. Only emergency calc type "1" is taken.
                detailInfo = CType(CType(detailList.GetByIndex(i), DetailInfo).Clone, DetailInfo)
                If detailInfo.IsSyoguKsn Then
                    Continue For
                End If
                If detailInfo.GetCareService.GetControlConfiguration.GetEmergencyCalcType.Equals("1") = True Then
                    returnList.Add(detailInfo.Clone)
                End If
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' 緊急時治療管理(所定疾患分)を含むサービスの第２表のリストを取得する
        ''' </summary>
        ''' <returns>緊急時治療管理(所定疾患分)の第２表のリスト</returns>
        ''' <remarks></remarks>
        Public Function GetEmergencyTreatmentDetailSyotei() As IList Implements IDetailInfoInvoice.GetEmergencyTreatmentDetailSyotei
            Dim returnList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                ' Same as GetEmergencyTreatmentDetail, but for emergency calc type "2".
                detailInfo = CType(CType(detailList.GetByIndex(i), DetailInfo).Clone, DetailInfo)
                If detailInfo.IsSyoguKsn Then
                    Continue For
                End If
                If detailInfo.GetCareService.GetControlConfiguration.GetEmergencyCalcType.Equals("2") = True Then
                    returnList.Add(detailInfo.Clone)
                End If
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' 明細データから集計データに単位数と合計単位数を足し込む
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <param name="total">集計情報クラス（update対象）</param>
        ''' <remarks></remarks>
        Private Sub AddDetailToTotal(ByVal detail As DetailInfo, ByRef total As TotalInfo)

            'サービス単位数を足し込む
            total.SetTotalUnitage(detail.GetServiceUnitage + total.GetTotalUnitage)
            '上限管理対象外合計単位数
            If ServiceKindInfo.IsSogoManagementOff(total.GetServiceKindCode()) Then total.SetUnitsLimitAmountManagementOff(total.GetUnitsLimitAmountManagementOff + detail.GetServiceUnitage)
            '生保公費サービス単位数を足し込む
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Each public-expense slot is summed on its own. The line above also adds to the
                ' off-limit units for kinds where ServiceKindInfo.IsSogoManagementOff holds.
                total.SetPublicExpenseUnitPrice(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitPrice(i), i)

            Next
            Dim bufUnitage As Long = 0
            ' The same unitages are also summed per facility type of the row's service, keyed by
            ' whatever GetFacilityType returns.
            Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType
            '施設タイプ別合計単位数
            bufUnitage = total.GetTotalUnitageFacilityType(facilityType)
            total.SetTotalUnitageFacilityType(detail.GetServiceUnitage + bufUnitage, facilityType)
            '　施設タイプ別生保公費サービス単位数
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                bufUnitage = total.GetPublicExpenseUnitPriceFacilityType(facilityType, i)
                total.SetPublicExpenseUnitPriceFacilityType(detail.GetPublicExpenseServiceUnitage(i) + bufUnitage, facilityType, i)

            Next
        End Sub

        ''' <summary>
        ''' サービスの種類ごとの上限管理ケースの集計処理
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <param name="total">集計情報クラス（update対象）</param>
        ''' <remarks></remarks>
        Private Sub AddEachAmountLimitDetailToTotal(ByVal detail As DetailInfo, ByRef total As TotalInfo)

            ' Skips IsSyoguKsn rows, which CalcDetail and BuildTotalInfoCommon also pass in,
            ' though CalcDetail filters them out earlier.
            If detail.IsSyoguKsn = True Then
                Exit Sub
            End If

            '上限管理適用ならば
            If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("1") = True Then

                'サービス単位数を足し込む
                total.SetUnitsLimitAmountManagement(detail.GetServiceUnitage + total.GetUnitsLimitAmountManagement)
                ' The One* setters receive only the current row's unitage, so they hold the last
                ' row's value, not a sum.
                total.SetOneUnitsLimitAmountManagement(detail.GetServiceUnitage)
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseUnitsLimitAmountManagement(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagement(i), i)
                Next

                Dim bufUnitage As Long = 0
                Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType
                '施設タイプ設定が行われるサービスの場合は施設タイプ単位で集計を行う
                If detail.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True And detail.GetCareService.IsFacilityTypeSyoguksnByFacilityType = True Then
                    '　施設タイプ別合計単位数
                    bufUnitage = detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementFacilityType(facilityType)
                    ' Facility-type buckets are filled only when both facility-type flags of the
                    ' service are True; CalcDetailInfoForSyoguksnPtn2 reads these buckets.
                    total.SetUnitsLimitAmountManagementFacilityType(bufUnitage, facilityType)
                    '　施設タイプ別生保公費サービス単位数
                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        bufUnitage = detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, i)
                        total.SetPublicExpenseUnitsLimitAmountManagementFacilityType(bufUnitage, facilityType, i)
                    Next
                End If
            Else
                'サービス単位数を足し込む
                total.SetUnitsLimitAmountManagementOff(detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementOff)
                ' Off-limit version of the branch above, with the same One* and facility-type
                ' handling.
                total.SetOneUnitsLimitAmountManagementOff(detail.GetServiceUnitage)
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseUnitsLimitAmountManagementOff(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagementOff(i), i)
                Next

                Dim bufUnitage As Long = 0
                Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType
                '施設タイプ設定が行われるサービスの場合は施設タイプ単位で集計を行う
                If detail.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True And detail.GetCareService.IsFacilityTypeSyoguksnByFacilityType = True Then
                    '　施設タイプ別上限管理対象外合計単位数
                    bufUnitage = detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)
                    total.SetUnitsLimitAmountManagementOffFacilityType(bufUnitage, facilityType)
                    '　施設タイプ別生保公費上限管理対象外サービス単位数
                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        bufUnitage = detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, i)
                        total.SetPublicExpenseUnitsLimitAmountManagementOffFacilityType(bufUnitage, facilityType, i)
                    Next
                End If

            End If

        End Sub

        ''' <summary>
        ''' 居宅費用額の上限がある場合の集計処理
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <param name="total">集計情報クラス（update対象）</param>
        ''' <remarks></remarks>
        Private Sub AddExternalUseDetailToTotal(ByVal detail As DetailInfo, ByRef total As TotalInfo)

            If detail.IsSyoguKsn = True Then
                Exit Sub
            End If

            '居宅費用額の上限の対象サービスコード以外の最初の明細を判定に使う
            Dim detailInfo1 As DetailInfo = detail
            ' The reference row is the first row in key order whose service code is outside the
            ' external-supply code list. If every row is in that list, the row being added serves
            ' as reference. The reference row, not the current one, decides between the two
            ' branches below.
            For Each currentDetail As DetailInfo In detailList.Values
                If IsExternalServiceSupplyServiceCode(currentDetail.GetServiceCode) = True Then
                    Continue For
                End If
                detailInfo1 = currentDetail
                Exit For
            Next

            If detailInfo1.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("1") = True Then
                If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("1") = True Then
                    ' Inside this branch, the current row's own supply-limit type decides between
                    ' the external-supply management sum and the off-limit sum.
                    total.SetExternalSupplyManagement(detail.GetServiceUnitage + total.GetExternalSupplyManagement)
                Else
                    ' 上限管理対応サービスでない場合は、上限管理対象外合計単位数へ追加する
                    total.SetUnitsLimitAmountManagementOff(detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementOff)
                End If
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType.Equals("1") = True Then
                        total.SetPublicExpenseUnitsLimitAmountManagement(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagement(i), i)
                    Else
                        ' 上限管理対応サービスでない場合は、上限管理対象外合計単位数へ追加する
                        total.SetPublicExpenseUnitsLimitAmountManagementOff(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitsLimitAmountManagementOff(i), i)
                    End If
                    ' This setter receives the row's own slot unitage rather than a running sum.
                    total.SetNewPublicExpenseUnitsLimitAmountManagement(detail.GetPublicExpenseServiceUnitage(i), i)
                Next
            Else
                'サービス単位数を足し込む
                total.SetTotalUnitage(detail.GetServiceUnitage + total.GetTotalUnitage)
                ' Otherwise the row adds to the plain totals, like AddDetailToTotal but without
                ' its off-limit and facility-type parts.
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseUnitPrice(detail.GetPublicExpenseServiceUnitage(i) + total.GetPublicExpenseUnitPrice(i), i)
                Next
            End If

        End Sub

        ''' <summary>
        ''' 合計(総計)情報と第２表情報とより、単位あたりの地域単価を返す。
        ''' </summary>
        ''' <param name="basic">基本情報クラス</param>
        ''' <param name="total">集計情報タグ</param>
        ''' <param name="detail">第２表タグ</param>
        ''' <returns>単位あたりの地域単価</returns>
        ''' <remarks></remarks>
        Private Function GetServiceAreaUnitPrice(ByVal basic As BasicInfo, ByRef total As TotalInfo, ByRef detail As DetailInfo) As Integer

            '事業所サービス情報一覧を取得する
            Dim officeServiceList As IList = OfficeLedger.GetInstance.GetLoginOffice.GetOfficeServices(basic.GetServiceYmm, basic.GetStyleNo)
            Dim areaPriceMst As New AreaPriceMaster
            ' Scans the login office's services for the plan month and style number. The first
            ' matching kind decides the price, and 0 is returned when nothing matches.
            For Each officeService As OfficeService In officeServiceList
                Select Case basic.GetStyleNo
                    ' For these style numbers the row's kind is matched. Other style numbers match
                    ' the total's kind, so the total's kind code must be set first, as CalcDetail
                    ' does before calling.
                    Case "03", "14", "27", "28"
                        If officeService.GetServiceKindCode.Equals(detail.GetServiceKindCode) = False Then
                            Continue For
                        End If
                        Select Case officeService.GetServiceKindCode
                            Case "A2", "A3", "A4", "A6", "A7", "A8", "A9", "AA", "AB", "AC", "AD", "AE"
                                ' These kind codes take the unit price from the area price master
                                ' for the insurer, the row's user address, the kind and the month.
                                areaPriceMst = ServiceMaster.GetInstance.GetAreaPriceMaster(basic.GetInsuranceNo, detail.GetUserAddress, officeService.GetServiceKindCode, basic.GetServiceYmm)
                                Return areaPriceMst.GetUnitPrice
                            Case "AF"
                                Dim office As Office = OfficeLedger.GetInstance.GetLoginOffice
                                Dim serviceObj As OfficeService = office.GetOfficeService(officeService.GetServiceKindCode, basic.GetServiceYmm)
                                'サービスマスタ検索を行い、利用者の保険者番号、住所、サービス種類コード
                                'および対象年月度に該当する情報を抽出する
                                areaPriceMst = ServiceMaster.GetInstance.GetAFAreaPriceMaster(basic.GetInsuranceNo, detail.GetUserAddress, officeService.GetServiceKindCode, basic.GetServiceYmm, serviceObj.GetAreaType)
                                ' When the AF lookup finds nothing, the Select ends without
                                ' returning and the scan moves on to the next office service.
                                If Not areaPriceMst Is Nothing Then
                                    ' Payroll type code "70" replaces the master price with the
                                    ' unit-price master value for the office's area type.
                                    If "70".Equals(areaPriceMst.GetPayrollTypeCode) Then
                                        Dim unit As Integer = ServiceUnitPriceMaster.GetInstance.GetAreaUnitPrice(officeService.GetServiceKindCode, serviceObj.GetAreaType, basic.GetServiceYmm)
                                        areaPriceMst.SetUnitPrice(unit)
                                    End If
                                    '１単位あたりの地域単価を返す
                                    Return areaPriceMst.GetUnitPrice
                                End If
                            Case Else
                                '単位数マスターから該当情報を抽出する
                                Return ServiceUnitPriceMaster.GetInstance.GetAreaUnitPrice(detail.GetServiceKindCode, officeService.GetAreaType, basic.GetServiceYmm)
                        End Select
                    Case Else
                        If officeService.GetServiceKindCode.Equals(total.GetServiceKindCode) Then
                            Return ServiceUnitPriceMaster.GetInstance.GetAreaUnitPrice(total.GetServiceKindCode, officeService.GetAreaType, basic.GetServiceYmm)
                        End If
                End Select
            Next

            Return 0
        End Function

        ''' <summary>
        ''' 明細の重複チェック
        ''' </summary>
        ''' <param name="careService">サービスマスタから１対１に存在する情報のクラス</param>
        ''' <remarks></remarks>
        Private Sub CheckDetailRepetition(ByVal careService As CareService)
            Try
                If careService.IsSyoguksn() = True Then
                    Return
                End If
                '特定地域加算区分、事業所区分と規模区分、地域区分のいずれかが「2」の場合
                If (careService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True) OrElse _
                (careService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True AndAlso careService.GetSearchConfiguration.GetScaledivision.Equals("2") = True) _
                    OrElse careService.GetSearchConfiguration.GetAreaivision.Equals("2") Then
                    '同一のサービス種類コードかつサービス項目コードのタグがあればエラー

                    Dim detail As DetailInfo
                    ' Only when one of the three search-configuration conditions holds is a second
                    ' ordinary row with the same kind and item code rejected. The error is BSN040,
                    ' with both codes as message parameters.
                    For i As Integer = 0 To detailList.Count - 1
                        detail = CType(detailList.GetByIndex(i), DetailInfo)
                        If detail.IsSyoguKsn = True Then
                            Continue For
                        End If
                        If CType(careService, Service).GetServiceKindCode.Equals(detail.GetServiceKindCode) = True AndAlso _
                        CType(careService, Service).GetServiceItemCode.Equals(detail.GetServiceItemCode) = True Then
                            'エラーメッセージを作成
                            Dim errorParameter() As String
                            ReDim errorParameter(1)
                            errorParameter(0) = CType(careService, Service).GetServiceKindCode
                            errorParameter(1) = CType(careService, Service).GetServiceItemCode
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN040", errorParameter), New Exception)
                        End If
                    Next

                End If
            Catch exp As InvoiceException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 「個別機能訓練加算Ⅰ」「個別機能訓練加算Ⅱ」の基本サービスが既にある場合、追加は出来ない。
        ''' </summary>
        ''' <param name="careService"></param>
        ''' <remarks></remarks>
        Private Sub CheckDetailExit(ByVal careService As CareService)
            Try
                If careService.IsSyoguksn() = True Then
                    Return
                End If
                Dim targetDetail As String() 'エラー表示項目
                Dim detail As DetailInfo
                Dim searchSerItemCode As String
                ' Only kinds "17" and "67" are checked, and only when one of the three
                ' search-configuration flags is "2".
                If CType(careService, Service).GetServiceKindCode.Equals("17") = True OrElse CType(careService, Service).GetServiceKindCode.Equals("67") = True Then
                    '特定地域加算区分、事業所区分、地域区分のいずれかが「2」の場合
                    If (careService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True) OrElse _
                        (careService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True OrElse careService.GetSearchConfiguration.GetAreaivision.Equals("2")) Then
                        For i As Integer = 0 To detailList.Count - 1
                            detail = CType(detailList.GetByIndex(i), DetailInfo)
                            If detail.IsSyoguKsn = True Then
                                Continue For
                            End If
                            ' The base row's item code is "10" followed by characters 3–4 of the
                            ' new item code, for example "2345" → "1045". An item code shorter
                            ' than four characters makes Substring throw.
                            searchSerItemCode = "10" + CType(careService, Service).GetServiceItemCode.Substring(2, 2)
                            If CType(careService, Service).GetServiceKindCode.Equals(detail.GetServiceKindCode) = True AndAlso _
                            detail.GetServiceItemCode.Equals(searchSerItemCode) = True Then
                                ' Finding one base row is enough to pass.
                                Return 'チェックOK
                            End If
                        Next
                        '基本サービスが見つからなければエラー
                        targetDetail = New String(1) {}
                        targetDetail(0) = CType(careService, Service).GetServiceKindCode
                        targetDetail(1) = "10" + CType(careService, Service).GetServiceItemCode.Substring(2, 2)
                        ' Reached only when no ordinary row has the base item code; the expected
                        ' kind and item code are the message parameters.
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN064", targetDetail), New Exception)
                    End If
                End If
            Catch exp As InvoiceException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 基本情報に依存したチェック
        ''' </summary>
        ''' <param name="careService">基本情報によるチェック</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckWithBasicInfo(ByVal careService As CareService, ByVal basic As BasicInfo)
            Try
                If careService.IsSyoguksn() = True Then
                    Return
                End If
                ' Every check in this block applies only to remarks condition "05".
                If CType(careService, Service).GetRemarksCondition = "05" Then
                    '退所（所）日チェック
                    'サービス種類コードが「13」で退所理由が「4」でなければエラー

                    If CType(careService, Service).GetServiceKindCode.Equals("13") = True AndAlso _
                    CType(careService, Service).GetRemarksCondition.Equals("05") = True AndAlso basic.GetDiscontinuaranceReason.Equals("4") = False Then
                        'エラーメッセージを表示しチェック処理を外れる
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN031"), New Exception)
                    End If

                    '実地日チェック
                    'サービス種類コードが「13」「76」「77」の場合、
                    '退所理由が「4」であることをチェックする。
                    If CType(careService, Service).GetServiceKindCode.Equals("13") OrElse _
                    CType(careService, Service).GetServiceKindCode.Equals("76") OrElse _
                    CType(careService, Service).GetServiceKindCode.Equals("77") Then
                        ' InvalidDataException is not caught by this method's handler, so it
                        ' reaches the caller as thrown.
                        If basic.GetDiscontinuaranceReason.Equals("4") = False Then
                            Throw New InvalidDataException("N161")
                        End If
                    End If

                    ' 入所(院)日チェック
                    ' サービス種類コードが「32」「33」の場合、
                    ' 入所日が設定されていなければエラーとする。
                    If CType(careService, Service).GetServiceKindCode.Equals("32") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("33") Then
                        ' The empty check runs before the Substring check below, so an empty date
                        ' throws N162 and never reaches Substring.
                        If basic.GetLeavingHospitalYmd.Equals(String.Empty) = True Then
                            Throw New InvalidDataException("N162")
                        End If
                    End If


                    '上記の場合、入所年月(YYYYMM)が対象年月より後であればエラーを表示する。
                    If CType(careService, Service).GetServiceKindCode.Equals("32") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("33") Then
                        ' Compares the first six characters of the date with the plan's year-month
                        ' as strings; a later year-month fails.
                        If (basic.GetLeavingHospitalYmd.Substring(0, 6).CompareTo(basic.GetServiceYmm) > 0) Then
                            Throw New InvalidDataException("N162")
                        End If
                    End If

                    ' 入退院日チェック
                    ' ・サービス種類コードが「51」「54」「52」の場合、
                    ' 入所日が設定されていなければエラーとする。
                    If CType(careService, Service).GetServiceKindCode.Equals("51") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("54") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("52") Then
                        If basic.GetLeavingHospitalYmd.Equals(String.Empty) = True Then
                            Throw New InvalidDataException("N163")
                        End If
                    End If

                    '上記の場合、入所年月(YYYYMM)が対象年月より後であればエラーを表示する。
                    If CType(careService, Service).GetServiceKindCode.Equals("51") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("54") OrElse _
                         CType(careService, Service).GetServiceKindCode.Equals("52") Then
                        ' Same year-month rule as above, for kinds "51", "54" and "52"; the empty
                        ' check before it keeps Substring from seeing an empty date.
                        If (basic.GetLeavingHospitalYmd.Substring(0, 6).CompareTo(basic.GetServiceYmm) > 0) Then
                            Throw New InvalidDataException("N163")
                        End If
                    End If

                End If

                '備品等貸与を含むサービスの場合、開始日が対象年月でなければエラー
                If ServiceKindMaster.GetInstance.GetServiceKind(CType(careService, Service).GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo).IsLendWelfareEquipment = True Then
                    ' For kinds whose ServiceKind lends welfare equipment, each of the three flags
                    ' set to "2" requires a start date inside the plan month. The flags are tested
                    ' in order, so the special-area flag reports BSN013 first. OrElse keeps an
                    ' empty start date away from Substring.
                    If careService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True _
                        AndAlso (basic.GetStartYmd.Equals(String.Empty) = True _
                    OrElse basic.GetStartYmd.Substring(0, 6).Equals(basic.GetServiceYmm) = False) Then
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN013"), New Exception)
                    End If
                    '事業所区分が「2」の場合
                    If careService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True _
                        AndAlso (basic.GetStartYmd.Equals(String.Empty) = True _
                    OrElse basic.GetStartYmd.Substring(0, 6).Equals(basic.GetServiceYmm) = False) Then
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN062"), New Exception)
                    End If
                    '地域区分が「2」の場合
                    If careService.GetSearchConfiguration.GetAreaivision.Equals("2") = True _
                        AndAlso (basic.GetStartYmd.Equals(String.Empty) = True _
                    OrElse basic.GetStartYmd.Substring(0, 6).Equals(basic.GetServiceYmm) = False) Then
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN063"), New Exception)
                    End If
                End If

            Catch exp As InvoiceException
                Throw exp
            End Try

        End Sub

        ''' <summary>
        ''' ページ間入力項目チェック
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckIndispensable(ByVal detail As DetailInfo)
            Try
                If detail.IsSyoguKsn = True Then
                    Return
                End If
                'エラー表示サービス種類コードを記録する
                Dim targetDetail As String() 'エラー表示項目
                ReDim targetDetail(1)

                ' The kind and item code become the message parameters for both required-field
                ' errors.
                targetDetail(0) = detail.GetServiceKindCode
                targetDetail(1) = detail.GetServiceItemCode

                '必須入力項目のチェック
                If CType(detail.GetCareService, Service).GetRemarksCondition.Equals("06") = True AndAlso _
                detail.GetRecapitulationWelfareTools.Equals(String.Empty) = True Then
                    '入力項目が不足している旨、該当サービスをメッセージ表示する
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN043", targetDetail), New Exception)
                End If
                ' Remarks condition "11" requires a multi-floor-room value, just as "06" requires
                ' welfare tools above.
                If CType(detail.GetCareService, Service).GetRemarksCondition.Equals("11") = True AndAlso _
                detail.GetRecapitulationMultiFloorRoom.Equals(String.Empty) = True Then
                    '入力項目が不足している旨、該当サービスをメッセージ表示する
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN059", targetDetail), New Exception)
                End If

            Catch exp As InvoiceException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 単位数のチェック
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckUnitage(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
            Try
                If detail.IsSyoguKsn Then
                    Return
                End If

                '第２表情報の単位数が０未満で、サービスマスタの単位数が０以上の場合
                If CType(detail.GetCareService, Service).GetUnitage >= 0 AndAlso detail.GetUnitage < 0 Then
                    'サービス単位数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN035"), New Exception)
                End If

                'サービスマスター．摘要１が「01」に設定されている場合は、以下のチェックは行わない
                If CType(detail.GetCareService, Service).GetRemarksCondition.Equals("01") = True Then
                    ' The early returns below skip the synthetic-unit comparison but leave the
                    ' negative-unitage check above in force.
                    Return
                End If

                '特定地域加算区分が「2」の場合はチェックしない
                If detail.GetCareService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = True Then
                    Return
                End If
                If detail.GetCareService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True AndAlso detail.GetCareService.GetSearchConfiguration.GetScaledivision.Equals("2") = True Then
                    Return
                End If
                If detail.GetCareService.GetSearchConfiguration.GetAreaivision.Equals("2") = True Then
                    Return
                End If

                'サービス単位数の取扱方法区分が「04」の場合
                '単位数のチェックは行わない。
                If CType(detail.GetCareService, Service).GetUnitageType.Equals("04") Then
                    Return
                End If

                ' Example: synthetic unit 405 and an entered unitage of 410 → BSN034; 405 or less
                ' passes.
                If GetSyntheticUnit(detail.GetCareService, basic) < detail.GetUnitage() Then
                    '単位数が不正な可能性がある旨のメッセージを表示し、チェック処理を外れる
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN034"), New Exception)
                End If

            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 回数のチェック
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckLimitCount(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
            Try
                '食事代関連の場合は、何もしない
                If detail.IsSyoguKsn Then
                    Return
                End If

                ' Kinds that are not municipality benefits compare the service count and the
                ' counts of public-expense slots 1–3 with GetLimitCount. Municipality-benefit
                ' kinds compare the unitages with the same value and report BSN049.
                If basic.GetOffice.GetOfficeService(detail.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo).GetServiceKind.IsMunicipalityBenefit = False Then
                    Dim limitCount As Integer = GetLimitCount(detail.GetCareService, basic)
                    ' Example: limit 8, service count 8 and slot 2 count 9 → BSN030.
                    If detail.GetServiceCount > limitCount _
                    Or detail.GetPublicExpenseCount(1) > limitCount _
                    Or detail.GetPublicExpenseCount(2) > limitCount _
                    Or detail.GetPublicExpenseCount(3) > limitCount Then
                        'サービス回数をチェックしてください旨のメッセージを表示し、チェック処理を外れる。
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN030"), New Exception)

                    End If
                Else
                    Dim unitPriceLimit As Integer = GetLimitCount(detail.GetCareService, basic)
                    If detail.GetServiceUnitage > unitPriceLimit _
                    Or detail.GetPublicExpenseServiceUnitage(1) > unitPriceLimit _
                    Or detail.GetPublicExpenseServiceUnitage(2) > unitPriceLimit _
                    Or detail.GetPublicExpenseServiceUnitage(3) > unitPriceLimit Then
                        'サービス単位数をチェックしてください旨のメッセージを表示し、チェック処理を外れる。
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN049"), New Exception)

                    End If

                End If

            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try

        End Sub


        ''' <summary>
        ''' 日数チェック
        ''' </summary>
        ''' <param name="basic">基本情報DB層データクラス</param>
        ''' <remarks></remarks>
        Private Sub CheckDays(ByVal basic As BasicInfo)
            Dim dayCount As Integer = 0
            Dim defalutcount As Integer = 0
            Dim detailInfo As DetailInfo
            Try
                ' Rows with overnight type "1" or "3" add their count to defalutcount. Other rows
                ' with service day type "2" and a service condition other than "05" add to
                ' dayCount.
                For i As Integer = 0 To detailList.Count - 1
                    detailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    '食事代関連は処理対象外
                    If detailInfo.IsSyoguKsn Then
                        Continue For
                    End If

                    If detailInfo.GetCareService.GetControlConfiguration.GetOvernightType.Equals("1") = True OrElse _
                        detailInfo.GetCareService.GetControlConfiguration.GetOvernightType.Equals("3") = True Then
                        '夜間区分が1,3の場合は外泊数としてカウントする
                        defalutcount = defalutcount + detailInfo.GetServiceCount
                    Else
                        If detailInfo.GetCareService.GetControlConfiguration.GetServiceDayType.Equals("2") = True Then
                            'サービス提供条件が「05」のものはカウントしない
                            If Not detailInfo.GetCareService.GetControlConfiguration.GetServiceCondition.Equals("05") Then

                                ' Example: calc period 10 and counted rows of 6 and 5 → dayCount
                                ' 11 > 10 → BSN015.
                                dayCount = dayCount + detailInfo.GetServiceCount
                            End If
                        End If
                    End If
                Next
                ''計画日数を超えた場合の処理
                If basic.GetCalcPriod < dayCount Then
                    'サービス回数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                    Dim dayErr(1) As Object
                    ' The message parameters are the first stored row's kind and the plan's calc
                    ' period.
                    dayErr.SetValue(CType(detailList.GetByIndex(0), DetailInfo).GetServiceKindCode, 0)
                    dayErr.SetValue(basic.GetCalcPriod, 1)
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN015", dayErr), New Exception)

                End If

                ''外泊数を超えた場合の処理
                If basic.GetStayingOutOvernightDays < defalutcount Then
                    'サービス回数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                    Dim dayErr(1) As String
                    ' Staying-out message: the first stored row's kind and the allowed staying-out
                    ' days.
                    dayErr(0) = CType(detailList.GetByIndex(0), DetailInfo).GetServiceKindCode
                    dayErr(1) = basic.GetStayingOutOvernightDays.ToString
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN016", dayErr), New Exception)
                End If


            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try

        End Sub

        ''' <summary>
        ''' 生保公費のサービス回数のチェック
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckPublicExpenseDays(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
            Try
                If detail.IsSyoguKsn Then
                    Return
                End If
                '生保公費の回数が基本サービスの回数を超えている場合、エラーを起こす
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    ' No slot's count may exceed the service count; the slot number i becomes the
                    ' message parameter.
                    If detail.GetServiceCount < detail.GetPublicExpenseCount(i) Then
                        Dim errorParam(0) As String
                        errorParam(0) = i.ToString
                        Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN036", errorParam), New Exception)
                    End If
                Next

                '生保かつ、特定地域加算区分、事業所区分と規模区分、地域区分のいずれも「2」でない場合のみチェックする
                If basic.GetUser.IsLifeInsurance = True AndAlso _
                detail.GetCareService.GetSearchConfiguration.GetSpecialAreaAdder.Equals("2") = False Then
                    ' The law-number check runs only for life-insurance users whose service has
                    ' none of the three flags; everyone else returns here.
                    If detail.GetCareService.GetSearchConfiguration.GetOfficedivision.Equals("2") = True AndAlso _
                    detail.GetCareService.GetSearchConfiguration.GetScaledivision.Equals("2") = True Then
                        Return
                    ElseIf detail.GetCareService.GetSearchConfiguration.GetAreaivision.Equals("2") = True Then
                        Return
                    End If
                Else
                    Return
                End If

                '公費(法№12)の回数と基本サービスの回数が一致するか
                Dim roudouUpdays As Short = 0
                ' Counts of every slot whose law number is "12" are summed and must equal the
                ' service count exactly. Example: count 10, slot 1 at 6 and slot 2 at 4, both law
                ' "12" → passes.
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If basic.GetLawNo(i).Equals("12") Then
                        roudouUpdays += detail.GetPublicExpenseCount(i)
                    End If
                Next
                If detail.GetServiceCount <> roudouUpdays Then
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN037"), New Exception)
                End If

            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' 生保公費のサービス単位数のチェック
        ''' </summary>
        ''' <param name="detail">第２表明細クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckPublicExpenseServiceUnitage(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
            Try

                If detail.IsSyoguKsn Then
                    Return
                End If

                '生保公費の単位数が基本サービスの単位数を超える場合もエラーとする
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    ' A negative master unitage flips the comparison: each slot must be no lower
                    ' than the service unitage, so service −100 allows −50 but not −150. Otherwise
                    ' a slot may not exceed the service unitage.
                    If CType(detail.GetCareService, Service).GetUnitage < 0 Then
                        If detail.GetServiceUnitage > detail.GetPublicExpenseServiceUnitage(i) Then
                            'サービス単位数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN038"), New Exception)
                        End If
                    Else
                        If detail.GetServiceUnitage < detail.GetPublicExpenseServiceUnitage(i) Then
                            'サービス単位数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN038"), New Exception)

                        End If
                    End If
                Next

                '生保の場合
                '生保公費の複合指定なしの場合のみ
                If basic.GetUser.IsLifeInsurance = False OrElse basic.IsLifeInsuranceMore = True Then
                    ' The law-12 sum rule applies only to life-insurance users without
                    ' IsLifeInsuranceMore.
                    Return
                End If

                '公費(法№12)単位数の合計が基本サービス単位数と一致するか
                Dim roudouUnitage As Long = 0
                ' Example: service unitage 500 with law-12 slots at 300 and 200 → 500, passes; any
                ' other sum gives BSN048.
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If basic.GetLawNo(i).Equals("12") Then
                        roudouUnitage += detail.GetPublicExpenseServiceUnitage(i)
                    End If
                Next
                If detail.GetServiceUnitage <> roudouUnitage Then
                    'サービス単位数をチェックしてください旨のメッセージを表示し、チェック処理を外れる
                    Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN048"), New Exception)
                End If
            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' サービスの単位数が０以上１００００００未満であることをチェック
        ''' </summary>
        ''' <param name="basic">基本情報クラス</param>
        ''' <remarks></remarks>
        Private Sub CheckTotalServiceUnitage(ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckTotalServiceUnitage
            Try
                '基本、生保公費１〜３のハッシュテーブル
                Dim totalHash() As Hashtable
                '生保公費４のハッシュテーブル
                Dim totalHashPubHoken4 As Hashtable
                'エラー出力用のハッシュテーブル
                Dim totalHashBuf As Hashtable

                ' Bucket 0 holds the per-kind service unitage and the later buckets hold
                ' public-expense slot unitages, each keyed by service kind code.
                ReDim totalHash(3)
                totalHashPubHoken4 = New Hashtable
                totalHashBuf = New Hashtable

                For i As Integer = 0 To totalHash.Length - 1
                    totalHash(i) = New Hashtable
                Next

                '基本、生保公費１〜３の集計を行う
                For i As Integer = 0 To detailList.Count - 1
                    Dim detailInfo As DetailInfo
                    Dim totalUnit As Long
                    Dim publicTotalUnit As Long

                    detailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                    If detailInfo.IsSyoguKsn Then
                        Continue For
                    End If
                    '「サービス種類コード」のキーが存在しない場合、登録
                    If totalHash(0).ContainsKey(detailInfo.GetServiceKindCode) = False Then
                        ' The first row of a kind seeds every bucket for that kind.
                        totalHash(0).Add(detailInfo.GetServiceKindCode, detailInfo.GetServiceUnitage)
                        For k As Short = 1 To DetailInfo.PublicExpenseMaxCount
                            totalHash(k).Add(detailInfo.GetServiceKindCode, detailInfo.GetPublicExpenseServiceUnitage(k))
                        Next
                    Else
                        '「サービス種類コード」のキーが存在する場合、加算
                        '単位数
                        totalUnit = CType(totalHash(0).Item(detailInfo.GetServiceKindCode), Long)
                        ' An existing kind's value is replaced by removing the key and adding the
                        ' new sum.
                        totalHash(0).Remove(detailInfo.GetServiceKindCode)
                        totalHash(0).Add(detailInfo.GetServiceKindCode, (totalUnit + detailInfo.GetServiceUnitage))
                        '生保公費単位数
                        For k As Short = 0 To DetailInfo.PublicExpenseMaxCount
                            publicTotalUnit = CType(totalHash(k).Item(detailInfo.GetServiceKindCode), Long)
                            totalHash(k).Remove(detailInfo.GetServiceKindCode)
                            totalHash(k).Add(detailInfo.GetServiceKindCode, (publicTotalUnit + detailInfo.GetPublicExpenseServiceUnitage(k)))
                        Next
                    End If
                Next

                '単位数の総数１００万未満をチェック
                Dim errorList As New ArrayList
                For Each keyItem As String In totalHash(0).Keys
                    errorList.Add(keyItem.ToString)
                Next
                ' Kinds are checked in sorted order, so the reported kind is the first failing one
                ' by code.
                errorList.Sort()

                For i As Integer = 0 To errorList.Count - 1
                    Dim errorCodeParam(0) As Object
                    Dim unitage As Long
                    errorCodeParam(0) = errorList.Item(i)
                    unitage = 0
                    For k As Integer = 0 To DetailInfo.PublicExpenseMaxCount
                        ' Any bucket below 0 gives BSN017 and any bucket above 999999 gives
                        ' BSN018. After all buckets, a combined sum below 1 also gives BSN017, for
                        ' example when every bucket of a kind is 0.
                        If CType(totalHash(k).Item(errorList.Item(i)), Long) < 0 Then
                            'サービスの単位数はゼロ以上であるべきことを利用者に伝える
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN017", errorCodeParam), New Exception)
                        End If
                        If CType(totalHash(k).Item(errorList.Item(i)), Long) > 999999 Then
                            'サービスの単位数は上限を超えた値であることを利用者に伝える
                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN018", errorCodeParam), New Exception)
                        End If
                        unitage = unitage + CType(totalHash(k).Item(errorList.Item(i)), Long)
                    Next

                    If unitage < 1 Then
                        'サービスの単位数はゼロ以上であるべきことを利用者に伝える
                        Throw New InvoiceException(ErrorMessageResource.GetInstance().GetMessage("BSN017", errorCodeParam), New Exception)
                    End If
                Next


            Catch exp As InvoiceException
                Throw exp
            Catch exp As BusinessException
                Throw exp
            End Try
        End Sub

        ''' <summary>
        ''' シーケンス番号修正。
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetSeqNo()
            ' Assigns 1..Count in key order, which restores sequence = position + 1 by editing the
            ' stored objects in place.
            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(detailList.GetByIndex(i), DetailInfo)
                detail.SetDetailSeq(i + 1)
            Next
        End Sub

        ''' <summary>
        ''' 居宅費用額の上限を取得する
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <returns>居宅費用額の上限</returns>
        ''' <remarks></remarks>
        Private Function GetExternalSupplyUpperBound(ByVal basic As BasicInfo, ByVal serviceKindCode As String) As Integer
            '基本情報の要介護状態区分で取得する
            Dim externalSupplyUppoerBound As Integer = ExternalServiceKindPayLimitMaster.GetInstance().GetExternalServiceUnitage(serviceKindCode, basic.GetCareStateCode, basic.GetServiceYmm)
            ' A result of 0 or less for the plan's care state falls back to the care state at the
            ' start of the plan month.
            If externalSupplyUppoerBound > 0 Then
                Return externalSupplyUppoerBound
            Else
                '月初時点の要介護状態区分で取得する
                Return ExternalServiceKindPayLimitMaster.GetInstance().GetExternalServiceUnitage(serviceKindCode, basic.GetUser.GetUserCareStateByStartOfMonth(basic.GetServiceYmm).GetCareStateCode, basic.GetServiceYmm)
            End If
        End Function

        ''' <summary>
        ''' 食事代単位数を計算する
        ''' </summary>
        ''' <param name="params">合計単位数、単位数（1000分率）、按分率（100分率）</param>
        ''' <remarks></remarks>
        Private Function CalculateSyoguksn(ByVal ParamArray params As Integer()) As Integer
            Try
                ' params(0) is the summed unitage, params(1) a per-mille factor and params(2) a
                ' percentage. A factor of 0 or less counts as 1000 and a percentage of 0 or less
                ' counts as 100, so missing master values leave the sum unscaled.
                Dim intTotalResult As Integer
                '単位数
                If params(1) <= 0 Then params(1) = 1000
                Dim doubleAmenityTousyu As Double = MathUtil.ToHalfAjust(params(0) * params(1) / 1000, 0)
                '種類要素を含める按分率
                If params(2) <= 0 Then params(2) = 100
                ' Each step is rounded to 0 decimals by MathUtil.ToHalfAjust before the next one,
                ' so rounding happens twice.
                Dim doubleResult As Double = MathUtil.ToHalfAjust(doubleAmenityTousyu * params(2) / 100, 0)
                'doubleから整数値への変換
                intTotalResult = doubleResult
                Return intTotalResult

            Catch exp As BusinessException
                Throw exp
            End Try

        End Function

        ''' <summary>
        ''' 第２表（食事代関連）のサービス単位数の計算を行う場合、控除する単位数を合計(総計)情報の総サービス単位数に含めて計算するかどうかを判定
        ''' </summary>
        ''' <param name="syoguksn">第２表明細クラス</param>
        ''' <returns>true/false</returns>
        ''' <remarks></remarks>
        Private Function IsTradingVolumeForSyoguksn(ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As Boolean


            ' Services without both facility-type flags reach the final Return True, so they
            ' always include the trading volume.
            If syoguksn.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode = True And syoguksn.GetCareService.IsFacilityTypeSyoguksnByFacilityType = True Then

                Dim total As TotalInfo = totalInvoice.GetTotal(CType(syoguksn.GetCareService, Service).GetServiceKindCode)
                Dim detailList As IList = Me.GetDetailList

                Dim castTotal As Long = 0
                Dim facilityType As String = ""
                Dim facilityTypeList As New ArrayList
                Dim castTotalList As New SortedList

                ' Facility types are collected from every row, flagged or not, in first-seen
                ' order.
                For i As Integer = 0 To detailList.Count - 1
                    facilityType = CType(detailList.Item(i), DetailInfo).GetCareService.GetSearchConfiguration.GetFacilityType
                    If facilityTypeList.Contains(facilityType) = False Then
                        facilityTypeList.Add(facilityType)
                    End If
                Next

                ' サービス情報に登録されている施設種類単位に比較処理
                For i As Integer = 0 To facilityTypeList.Count - 1

                    facilityType = CType(facilityTypeList(i), String)

                    Dim totalUnitage As Long = total.GetTotalUnitageFacilityType(facilityType)
                    Dim unitsLimitAmountManagement As Long = total.GetUnitsLimitAmountManagementFacilityType(facilityType)
                    Dim unitsLimitAmountManagementOff As Long = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)

                    '総サービス単位数を計算する。
                    castTotal = totalInvoice.CalcTotalUnitage(total, basic, totalUnitage, unitsLimitAmountManagement, unitsLimitAmountManagementOff)

                    ' Each facility type's overall total comes from totalInvoice.CalcTotalUnitage,
                    ' fed with that type's total, in-limit and off-limit units.
                    If castTotalList.ContainsKey(facilityType) = False Then
                        castTotalList.Add(facilityType, castTotal)
                    End If

                Next

                facilityType = syoguksn.GetCareService.GetSearchConfiguration.GetFacilityType
                ' The row's own facility type is taken out of the list and compared with the rest.
                castTotal = CType(castTotalList(facilityType), Long)
                castTotalList.Remove(facilityType)

                '第２表タグの施設種類より施設種類別総サービス単位数が大きいものが１つでもあれば総サービス単位数のセットは行わない

                ' サービス情報に登録されている施設種類単位に比較処理
                For i As Integer = 0 To castTotalList.Count - 1
                    ' Only the facility type with the largest total, ties going to the lowest key,
                    ' gets True. Example: types "1" and "2" both at 500 → a row of type "2" gets
                    ' False and a row of type "1" gets True.
                    If CType(castTotalList.GetByIndex(i), Integer) > castTotal _
                    OrElse (CType(castTotalList.GetByIndex(i), Integer) = castTotal And CType(castTotalList.GetKey(i), String) < facilityType) Then
                        '一つでもtrueの場合は第２表タグの施設種類の食事代の計算は行わない。
                        Return False
                    End If
                Next

            End If


            Return True

        End Function

        ''' <summary>
        ''' 集計情報クラスを追加する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <remarks></remarks>
        Public Sub AddTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.AddTotal
            ' This and the Total-related members below forward to totalInvoice and do not touch
            ' detailList.
            totalInvoice.AddTotal(total)
        End Sub

        ''' <summary>
        ''' 集計情報クラスを削除する
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <remarks></remarks>
        Public Sub RemoveTotal(ByVal serviceKindCode As String) Implements IDetailInfoInvoice.RemoveTotal
            totalInvoice.RemoveTotal(serviceKindCode)
        End Sub

        ''' <summary>
        ''' 集計情報クラスの全削除する
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAllTotal() Implements IDetailInfoInvoice.RemoveAllTotal
            totalInvoice.RemoveAllTotal()
        End Sub

        ''' <summary>
        ''' 集計情報クラスを修正する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <remarks></remarks>
        Public Sub UpdateTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.UpdateTotal
            totalInvoice.UpdateTotal(total)
        End Sub

        ''' <summary>
        ''' 集計情報クラスを取得する
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>集計情報クラス</returns>
        ''' <remarks></remarks>
        Public Function GetTotal(ByVal serviceKindCode As String) As TotalInfo Implements IDetailInfoInvoice.GetTotal
            Return totalInvoice.GetTotal(serviceKindCode)
        End Function

        ''' <summary>
        ''' 上限対象のSO集計情報を取得する
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>集計情報クラス</returns>
        ''' <remarks></remarks>
        Public Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo Implements IDetailInfoInvoice.GetSOTotal
            Return totalInvoice.GetSOTotal(serviceKindCode)
        End Function

        ''' <summary>
        ''' SO種類単位数情報を取得する
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>集計情報クラス</returns>
        ''' <remarks></remarks>
        Public Function GetNewSOTotal(ByVal serviceKindCode As String, ByVal syoguKsn As DetailInfo) As TotalInfo Implements IDetailInfoInvoice.GetNewSOTotal
            Return totalInvoice.GetNewSOTotal(serviceKindCode, syoguKsn)
        End Function

        ''' <summary>
        ''' 上限対象のSO集計情報を更新する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <remarks></remarks>
        Public Sub UpdateSOTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.UpdateSOTotal
            totalInvoice.UpdateSOTotal(total)
        End Sub

        ''' <summary>
        ''' SO種類単位数情報の更新
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="totalList">集計情報リスト</param>
        ''' <remarks></remarks>
        Public Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As IList) Implements IDetailInfoInvoice.UpdateNewSOTotal
            totalInvoice.UpdateNewSOTotal(total, totalList)
        End Sub

        ''' <summary>
        ''' 集計情報クラスのリストを取得する
        ''' </summary>
        ''' <returns>集計情報クラスのリスト</returns>
        ''' <remarks></remarks>
        Public Function GetTotalList() As IList Implements IDetailInfoInvoice.GetTotalList
            Return totalInvoice.GetTotalList
        End Function

        ''' <summary>
        ''' 集計情報クラスを計算する
        ''' </summary>
        ''' <param name="total">集計情報クラス</param>
        ''' <param name="basic">基本情報クラス</param>
        ''' <returns>計算された集計情報クラス</returns>
        ''' <remarks></remarks>
        Public Function CalcTotal(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, _
        ByVal recuperationEmergency As IRecuperationEmergencyInvoice, ByVal consulation As ISpecificConsultationInvoice, ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, ByVal syoguksn As DetailInfo) As TotalInfo Implements IDetailInfoInvoice.CalcTotal
            ' Every argument is passed straight through to totalInvoice.CalcTotal.
            Return totalInvoice.CalcTotal(total, basic, calcMode, recuperationEmergency, consulation, recuperationEmergencySyotei, syoguksn)
        End Function

        ''' <summary>
        ''' 集計情報クラスのサービスのみ取得する
        ''' </summary>
        ''' <returns>集計情報クラスのサービスのリスト</returns>
        ''' <remarks></remarks>
        Public Function GetTotalServiceList() As IList Implements IDetailInfoInvoice.GetTotalServiceList

            Return totalInvoice.GetTotalServiceList
        End Function

        ''' <summary>
        ''' 集計情報クラス件数取得
        ''' </summary>
        ''' <remarks></remarks>
        Public Function CountTotalInfo() As Integer Implements IDetailInfoInvoice.CountTotalInfo
            Return totalInvoice.CountTotalInfo
        End Function

        Public Function GetTotalInfoInvoice() As ITotalInfoInvoice Implements IDetailInfoInvoice.GetTotalInfoInvoice
            ' Returns the shared instance itself, so changes made through it change this object's
            ' totals.
            Return totalInvoice
        End Function

        ''' <summary>
        ''' 減額情報を返す
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetReductionInfoInvoice() As IReductionInfoInvoice Implements IDetailInfoInvoice.GetReductionInfoInvoice
            Return totalInvoice.GetReductionInfoInvoice
        End Function

#End Region

#Region "パブリックメソッド（居宅介護支援事業所向け）"

        '帳票用メソッド

        ''' <summary>
        ''' 帳表に表示する第２表の明細情報を返す
        ''' </summary>
        ''' <returns>第２表の明細情報</returns>
        ''' <remarks></remarks>
        Public Function GetPrintDetailInfoList() As IList Implements IDetailInfoInvoice.GetPrintDetailInfoList
            Dim resultDetailList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                detailInfo = CType(CType(detailList.GetByIndex(i), DetailInfo).Clone, DetailInfo)
                ' Only rows whose user address is "000000" are listed; GetResidenceList returns
                ' all the other rows.
                If detailInfo.GetUserAddress.Equals("000000") = True Then
                    resultDetailList.Add(detailInfo)
                End If
            Next
            Return resultDetailList
        End Function

        ''' <summary>
        ''' 住所地が設定されているサービスの第２表の明細のリストを返す
        ''' </summary>
        ''' <returns>明細情報リスト</returns>
        ''' <remarks></remarks>
        Public Function GetResidenceList() As IList Implements IDetailInfoInvoice.GetResidenceList
            Dim rusultDetailList As IList = New ArrayList
            Dim detailInfo As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                detailInfo = CType(CType(detailList.GetByIndex(i), DetailInfo).Clone, DetailInfo)
                ' Rows with user address "000000" are left out; everything else is cloned into the
                ' result.
                If detailInfo.GetUserAddress.Equals("000000") = True Then
                    Continue For
                Else
                    rusultDetailList.Add(detailInfo)
                End If
            Next
            Return rusultDetailList
        End Function

        ''' <summary>
        ''' 住所地が設定されているサービスの第２表を返す
        ''' </summary>
        ''' <param name="seqNo">シーケンス</param>
        ''' <returns>第２表の明細情報</returns>
        ''' <remarks></remarks>
        Public Function GetResidenceDetail(ByVal seqNo As Integer) As DetailInfo Implements IDetailInfoInvoice.GetResidenceDetail
            ' Indexes the full detailList by position, not the filtered residence list, so seqNo
            ' is the row's ordinary sequence.
            Return CType(CType(detailList.GetByIndex(seqNo - 1), DetailInfo).Clone, DetailInfo)
        End Function

#End Region

#Region "プライベートメソッド"

        ''' <summary>
        ''' 集計情報と明細情報より第２表の地域単価の整合を整える
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StDetailFormate(ByVal basic As BasicInfo)
            ' Only style numbers "03", "14" and "27" are aligned.
            If basic.GetStyleNo.Equals("03") = False _
            AndAlso basic.GetStyleNo.Equals("14") = False _
            AndAlso basic.GetStyleNo.Equals("27") = False Then
                Return
            End If
            Dim satelliteServiceKindCodeList As New ArrayList
            Dim totalInfo As New TotalInfo
            For IndexRewriteUnitPrice As Integer = 0 To detailList.Count - 1
                Dim PutupDetail As DetailInfo = CType(detailList.GetByIndex(IndexRewriteUnitPrice), DetailInfo)
                ' A fresh TotalInfo is enough, because for these style numbers
                ' GetServiceAreaUnitPrice reads only the row's kind.
                PutupDetail.SetUnitPrice(Me.GetServiceAreaUnitPrice(basic, totalInfo, PutupDetail))
            Next

            Dim detail As DetailInfo
            For i As Integer = 0 To detailList.Count - 1
                detail = CType(detailList.GetByIndex(i), DetailInfo)
                ' Kinds are gathered once each, from rows whose recapitulation satellite is "1".
                If "1".Equals(detail.GetRecapitulationSatellite) Then
                    If satelliteServiceKindCodeList.Contains(detail.GetServiceKindCode) Then
                        Continue For
                    Else
                        satelliteServiceKindCodeList.Add(detail.GetServiceKindCode)
                    End If
                End If
            Next
            ' Without satellite kinds, every row keeps the price it was just given.
            If satelliteServiceKindCodeList.Count = 0 Then
                Return
            End If
            Dim maxUnitPrice As Integer
            Dim itemCode As String
            Dim serviceKindCode As String
            For Each serviceKindCode In satelliteServiceKindCodeList
                maxUnitPrice = 0
                itemCode = String.Empty
                ' For each satellite kind, the price of the row with the smallest item code is
                ' chosen, with ties on that item code going to the highest price. Example: items
                ' "1111" at 1000, "1111" at 1100 and "2222" at 1200 → 1100.
                For rewriteTotalListIndex As Integer = 0 To detailList.Count - 1
                    Dim admin As DetailInfo = CType(detailList.GetByIndex(rewriteTotalListIndex), DetailInfo)
                    If admin.GetServiceKindCode.Equals(serviceKindCode) Then
                        If String.IsNullOrEmpty(itemCode) Then
                            maxUnitPrice = admin.GetUnitPrice
                            itemCode = admin.GetServiceItemCode
                        Else
                            If admin.GetServiceItemCode < itemCode Then
                                itemCode = admin.GetServiceItemCode
                                maxUnitPrice = admin.GetUnitPrice
                            ElseIf admin.GetServiceItemCode.Equals(itemCode) AndAlso maxUnitPrice < admin.GetUnitPrice Then
                                maxUnitPrice = admin.GetUnitPrice
                            End If
                        End If
                    End If
                Next

                ' Every row of that kind, flagged or not, then gets the chosen price, editing the
                ' stored objects in place.
                For rewriteDentailListIndex As Integer = 0 To detailList.Count - 1
                    Dim managemaent As DetailInfo = CType(detailList.GetByIndex(rewriteDentailListIndex), DetailInfo)
                    If managemaent.GetServiceKindCode.Equals(serviceKindCode) Then
                        'ユニットプライス書き換え
                        managemaent.SetUnitPrice(maxUnitPrice)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' 集計情報と明細情報から集計情報をビルド
        ''' </summary>
        ''' <remarks></remarks>
        Private Function BuildTotalInfoCommon(ByVal totalData As TotalInfo, ByVal detail As DetailInfo, ByVal serviceKindObj As ServiceKind, ByVal isSatellite As Boolean) As TotalInfo

            ' Same day rule as the non-Jutoku path in CalcDetail: pattern "1" with service day
            ' type "2" adds the row's count.
            If serviceKindObj.GetDaysPattern.Equals("1") AndAlso detail.GetCareService.GetControlConfiguration.GetServiceDayType.Equals("2") = True Then
                totalData.SetServiceDays(CType(totalData.GetServiceDays + detail.GetServiceCount, Short))
            End If

            ' 集計情報レベルの加算を投入する
            Select Case serviceKindObj.GetSummaryPattern
                Case "1"
                    '各上限管理のセット
                    Me.AddEachAmountLimitDetailToTotal(detail, totalData)
                Case "2"
                    '居宅費用額上限管理のセット
                    Me.AddExternalUseDetailToTotal(detail, totalData)
                Case Else

                    '単位数の加算
                    Me.AddDetailToTotal(detail, totalData)
            End Select

            '種類要素合計指定がされていればサービス種類別合計情報を更新する
            If isSatellite = True Then
                ''サービス種類合計にする
                totalData.SetSatellite(True)
            End If

            'ユーザー負担分加算する
            totalData.SetSSHokensyaCD(detail.GetUserAddress())
            totalData.SetBenefitRate(detail.GetBenefitRate())
            ' User cost accumulates here, while the insurer code and benefit rate take the last
            ' row's values.
            totalData.SetUserWeightedAmount(totalData.GetUserWeightedAmount + detail.GetUserCost)

            '回数の加算
            totalData.SetPublicExpenseCount(CType(totalData.GetPublicExpenseCount(1) + detail.GetPublicExpenseCount(1), Short), 1)
            ' Only public-expense counts for slots 1 to 3 are added up here.
            totalData.SetPublicExpenseCount(CType(totalData.GetPublicExpenseCount(2) + detail.GetPublicExpenseCount(2), Short), 2)
            totalData.SetPublicExpenseCount(CType(totalData.GetPublicExpenseCount(3) + detail.GetPublicExpenseCount(3), Short), 3)

            '回数の加算
            totalData.SetServiceCount(CType(totalData.GetServiceCount + detail.GetServiceCount, Short))
            totalData.AddDetail(detail)
            ' When the kind already has a total in the hash list, the first-group subtotal for
            ' this row is re-aggregated first, then the kind total. This order lets the kind total
            ' see the updated group.
            If totalInvoice.GetHashTotalList.ContainsKey(detail.GetServiceKindCode) Then
                Dim totalInfoObj As TotalInfo = CType(totalInvoice.GetHashTotalList(detail.GetServiceKindCode), TotalInfo)
                ' 集計情報の下に第２表グループ２レベル内容集約
                JutokuInfoProcessor.ReAggregateTotalInfo(totalInfoObj.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(detail, isSatellite)), _
                                                        totalInfoObj.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(detail, isSatellite)).GetSubTotalInfoList, serviceKindObj)
                ' 集計情報内容の加算を行う
                JutokuInfoProcessor.ReAggregateTotalInfo(totalInfoObj, totalInfoObj.GetSubTotalInfoList, serviceKindObj)
                totalInvoice.UpdateTotal(totalInfoObj)
            End If
            Return totalData
        End Function

        ''' <summary>
        ''' 居宅費用額の上限の対象サービスコードか
        ''' </summary>
        ''' <param name="serviceCode">サービスコード</param>
        ''' <returns>居宅費用額の上限の対象サービスコードの場合はTrue</returns>
        ''' <remarks></remarks>
        Private Function IsExternalServiceSupplyServiceCode(ByVal serviceCode As String) As Boolean
            ' Exact match against a fixed set of eight six-character service codes.
            Select Case serviceCode
                Case "336100", "336101", "336102", "336103", "356100", "356101", "356102", "356103"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

#End Region

#Region "メンバー変数"
        ''' <summary>
        ''' Keys are Integer map numbers that only grow, as set in AddDetailNoCheck. Values are
        ''' DetailInfo objects in key order whose sequences equal position + 1.
        ''' </summary>
        Private detailList As SortedList
        ''' <summary>
        ''' Holds the per-kind totals that CalcDetail rebuilds and the wrapper methods expose.
        ''' </summary>
        Private totalInvoice As ITotalInfoInvoice

#End Region

    End Class

End Namespace
