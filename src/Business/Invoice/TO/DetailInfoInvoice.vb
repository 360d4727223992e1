' Keeps one invoice's detail items in a SortedList, checks them as they are added, updated or
' checked as a whole, and adds them up into per-service-kind totals held in a TotalInfoInvoice.
' The list position doubles as the detail sequence number: the item at index i carries seq i+1,
' and SetSeqNo restores this after every removal. CalcDetail clears the totals, sets unit prices,
' and adds each ordinary item to its kind's total according to the style and summary pattern. It
' then computes the three kinds of addition items (処遇改善, 特定処遇改善 and ベースアップ等支援) from those totals
' and stores them back through UpdateDetail. Addition items are recognised by IsSyoguKsn,
' IsTokuteiSyoguKsn or IsBaseupSienKsn, and they skip every input check and every aggregation
' step. The addition calculations and IsTradingVolumeForSyoguksn read totalInvoice, so the totals
' must be built before those methods run.
Imports System.Text.RegularExpressions
Imports Business.Common
Imports Business.Master.TO
Imports Business.Ledger.MOffice
Imports Business.Ledger.MOffice.TO
Imports Business.Ledger.MUser.TO
Imports Business.Ledger.MInsurance.TO
Imports Business.ControlMaster
Imports Business.Master

''' <summary>
''' 請求の明細情報の実装クラス
''' </summary>
''' <remarks></remarks>
''' <history>
'''     2005/02/16  作成
''' </history>
''' <version>
'''    [1.3.5]
''' </version>
Namespace Business.Invoice.TO
''' <summary>
''' Most interface members work on the detail items. The members in the 総合情報 region pass straight
''' through to the private totalInvoice, so callers reach both the details and the totals through
''' this one object.
''' </summary>
Public Class DetailInfoInvoice

    Implements IDetailInfoInvoice

    ''' <summary>
    ''' Maps an Integer id to a DetailInfo. AddDetailNoCheck assigns each id as the last key plus
    ''' one, so key order matches insertion order. RemoveDetail, UpdateDetail and GetDetail turn a
    ''' detail sequence number into position seq-1, which holds only while SetSeqNo has renumbered
    ''' the list after each removal.
    ''' </summary>
    Private detailList As New SortedList
    ''' <summary>
    ''' Per-kind totals rebuilt by CalcDetail, which clears them first. IsTradingVolumeForSyoguksn
    ''' and BuildTotalInfoCommon also read them, and the 総合情報 members expose this same instance.
    ''' </summary>
    Private totalInvoice As ITotalInfoInvoice = New TotalInfoInvoice()

#Region "明細の追加"
    ''' <summary>
    ''' 請求の明細の追加
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="checkFlag">チェックするフラグ</param>
    ''' <remarks></remarks>
    Public Sub AddDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo, ByVal checkFlag As Boolean) Implements IDetailInfoInvoice.AddDetail
        ' Addition items are stored without any check. With checkFlag False, ordinary items are
        ' also stored unchecked. Every check throws InvoiceException or BusinessException, which
        ' is rethrown, so a failing item never reaches AddDetailNoCheck. CheckIndispensable is not
        ' part of the add path; UpdateDetail and CheckDetailList do run it.
        Try
            '加算明細の判断
            If detail.IsSyoguKsn() OrElse _
                detail.IsTokuteiSyoguKsn() OrElse _
                detail.IsBaseupSienKsn() Then

            Else
                ' CheckBeforeAdd compares the new item with the items already stored (duplicate
                ' kind and item code, presence of a base item). It therefore has to run before the
                ' item is placed in the list, or the duplicate check would find the new item
                ' itself.
                If checkFlag Then
                    '追加前のチェック(事業所登録)
                    CheckBeforeAdd(detail.GetCareService(), basic)

                    '単位
                    CheckUnitage(detail, basic)

                    '限度回数のチェック
                    CheckLimitCount(detail, basic)

                    '公費日数
                    CheckPublicExpenseDays(detail, basic)

                    '公費単位数
                    CheckPublicExpenseServiceUnitage(detail, basic)
                End If
            End If

            ' Both addition items and checked ordinary items end here. Whether an item counts as
            ' an addition item comes from its own flags, not from checkFlag.
            AddDetailNoCheck(detail)

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 請求の明細の追加(チェックなし)
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <remarks></remarks>
    Friend Sub AddDetailNoCheck(ByVal detail As DetailInfo)
        Try
            ' An empty list starts both the sequence number and the key at 1.
            Dim seq As Integer = 1
            Dim id As Integer = 1
            Dim maxCount As Integer = Me.detailList.Count

            If maxCount <> 0 Then
                ' The next seq and key come from the last entry, not from Count. Example: keys
                ' 1,2,3 with the middle item removed leave keys 1,3 renumbered to seq 1,2, so the
                ' next item gets seq 3 and key 4; keys keep their gaps.
                seq = CType(Me.detailList.GetByIndex(maxCount - 1), DetailInfo).GetDetailSeq() + 1
                id = CInt(Me.detailList.GetKey(maxCount - 1)) + 1
            End If

            ' The sequence number is written onto the caller's own object before the clone is
            ' stored, so the caller's detail also carries its new seq afterwards.
            detail.SetDetailSeq(seq)
            Me.detailList.Add(id, detail.Clone())
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' Explicit interface member that routes IDetailInfoInvoice.AddDetailNoCheck to the Friend
    ''' method of the same name.
    ''' </summary>
    Private Sub IDetailInfoInvoice_AddDetailNoCheck(ByVal detail As DetailInfo) Implements IDetailInfoInvoice.AddDetailNoCheck
        AddDetailNoCheck(detail)
    End Sub

    ''' <summary>
    ''' 追加前のチェック(のみ)
    ''' </summary>
    ''' <param name="careService"></param>
    ''' <param name="basic"></param>
    ''' <remarks></remarks>
    Public Sub CheckBeforeAdd(ByVal careService As CareService, ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckBeforeAdd
        ' Addition services return before any check. For other services the order is: against
        ' basic data, then duplicate, then base-item existence. The first failure in that order
        ' decides which message the user sees.
        Try
            If careService.IsSyoguksn OrElse careService.IsTokuteiSyoguksn OrElse careService.IsBaseupSienKsn Then
                Return
            End If

            'CareServiceの情報で入力のチェック(事業所登録)
            CheckWithBasicInfo(careService, basic)

            '重複のチェック
            CheckDetailRepetition(careService)

            '事業所存在のチェック
            CheckDetailExit(careService)

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Sub
#End Region

#Region "明細の削除"
    ''' <summary>
    ''' 請求の明細の削除
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <remarks></remarks>
    Public Sub RemoveDetail(ByVal detail As DetailInfo) Implements IDetailInfoInvoice.RemoveDetail
        Try
            ' Takes the item's detail sequence number as a 1-based position. A seq outside
            ' 1..Count raises ArgumentOutOfRangeException, which is turned into the WKB029
            ' BusinessException. A seq that is in range but stale removes whichever item now sits
            ' at that position.
            Me.detailList.RemoveAt(detail.GetDetailSeq() - 1)
            ' Renumbering keeps seq equal to position plus one for the items that followed the
            ' removed one. Keys are not touched, so gaps remain.
            SetSeqNo()
        Catch exp As ArgumentOutOfRangeException
            Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB029").GetMessage, New System.Exception)
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 全件明細を削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllDetail() Implements IDetailInfoInvoice.RemoveAllDetail
        ' Clears only the details; totalInvoice keeps its totals until RemoveAllTotal or the next
        ' CalcDetail. Because the list is empty, the next add starts again at key 1 and seq 1.
        Me.detailList.Clear()
    End Sub

    ''' <summary>
    ''' 明細(処遇改善加算用)を削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllDetailForSyoguksn() Implements IDetailInfoInvoice.RemoveAllDetailForSyoguksn
        ' Walks backwards so RemoveAt does not shift items not yet visited, then renumbers as
        ' RemoveDetail does.
        For i As Integer = Me.detailList.Count - 1 To 0 Step -1
            If CType(detailList.GetByIndex(i), DetailInfo).IsSyoguKsn Then
                Me.detailList.RemoveAt(i)
            End If
        Next
        SetSeqNo()
    End Sub

    ''' <summary>
    ''' 明細(特定処遇改善加算用)を削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllDetailForTktSyoguksn() Implements IDetailInfoInvoice.RemoveAllDetailForTktSyoguksn
        ' Walks backwards and renumbers for the same reason as RemoveAllDetailForSyoguksn.
        For i As Integer = Me.detailList.Count - 1 To 0 Step -1
            If CType(detailList.GetByIndex(i), DetailInfo).IsTokuteiSyoguKsn Then
                Me.detailList.RemoveAt(i)
            End If
        Next
        SetSeqNo()
    End Sub

    ''' <summary>
    ''' 明細(ベースアップ等支援加算用)を削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllDetailInfoForBaseUpksn() Implements IDetailInfoInvoice.RemoveAllDetailInfoForBaseUpksn
        ' Walks backwards and renumbers for the same reason as RemoveAllDetailForSyoguksn.
        For i As Integer = Me.detailList.Count - 1 To 0 Step -1
            If CType(detailList.GetByIndex(i), DetailInfo).IsBaseupSienKsn Then
                Me.detailList.RemoveAt(i)
            End If
        Next
        SetSeqNo()
    End Sub

#End Region

#Region "明細の更新"
    ''' <summary>
    ''' 請求の明細の更新
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <remarks></remarks>
    Public Sub UpdateDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo) Implements IDetailInfoInvoice.UpdateDetail
        ' Addition items skip all checks, which is what lets the CalcDetailInfoFor* methods store
        ' computed addition items through this method. Ordinary items get CheckIndispensable and
        ' the count and public expense checks, but not the duplicate or basic-data checks that
        ' AddDetail runs.
        Try
            '加算明細の判断
            If detail.IsSyoguKsn OrElse _
                detail.IsTokuteiSyoguKsn OrElse _
                detail.IsBaseupSienKsn Then

            Else
                '必須のチェック
                CheckIndispensable(detail, basic)

                '単位
                CheckUnitage(detail, basic)

                '限度回数のチェック
                CheckLimitCount(detail, basic)

                '公費日数
                CheckPublicExpenseDays(detail, basic)

                '公費単位数
                CheckPublicExpenseServiceUnitage(detail, basic)
            End If

            ' seq gives the position, GetKey gives the key, and the item is replaced under that
            ' key. Position, key and sequence number stay the same. A seq outside 1..Count makes
            ' GetKey throw ArgumentOutOfRangeException, which becomes WKB029.
            Dim key As Integer = CInt(Me.detailList.GetKey(detail.GetDetailSeq() - 1))
            Me.detailList.Item(key) = detail.Clone()
        Catch exp As ArgumentOutOfRangeException
            Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                     .GetUIMessage("WKB029").GetMessage, New System.Exception)
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 按分明細情報更新処理
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <remarks></remarks>
    Public Sub UpdateSpreadDetailInfo(ByVal detail As DetailInfo) Implements IDetailInfoInvoice.UpdateSpreadDetailInfo
        Try
            ' Replaces the item at the detail's sequence position with no checks for any kind of
            ' item, with the same WKB029 mapping for a sequence number out of range.
            Dim key As Integer = CInt(Me.detailList.GetKey(detail.GetDetailSeq() - 1))
            Me.detailList.Item(key) = detail.Clone()
        Catch exp As ArgumentOutOfRangeException
            Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                     .GetUIMessage("WKB029").GetMessage, New System.Exception)
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

#End Region

#Region "明細の取得"
    ''' <summary>
    ''' seqNoを条件とした明細情報取得処理
    ''' </summary>
    ''' <param name="seqNo">seqNo</param>
    ''' <returns>請求の明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetail(ByVal seqNo As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetail
        ' No range translation here: a seqNo outside 1..Count surfaces as
        ' ArgumentOutOfRangeException, not as WKB029.
        Return CType(CType(Me.detailList.GetByIndex(seqNo - 1), DetailInfo).Clone(), DetailInfo)
    End Function

    ''' <summary>
    ''' 同じ種類の事業所の明細(処遇改善加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForSyoguksn(ByVal serviceKindCode As String) As DetailInfo Implements IDetailInfoInvoice.GetDetailForSyoguksn
        ' Scans clones from GetDetailList and compares each item's service kind with only the
        ' first two characters of serviceKindCode. A longer total code therefore matches items of
        ' its two-character kind. An argument shorter than two characters makes Substring throw.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing
        Dim flag As Boolean = False

        '一致する場合
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            ' The first matching 処遇改善 item in sequence order wins; later ones of the same kind are
            ' never returned.
            If (DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals(serviceKindCode.Substring(0, 2)) AndAlso detail.IsSyoguKsn()) Then
                flag = True
                Exit For
            End If
        Next

        If flag Then
            ' Returns a further Clone of the matching item, or Nothing when no item of that kind
            ' is a 処遇改善 item.
            Return CType(detail.Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 同じ種類の事業所の明細(特定処遇改善加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForTokuteiSyoguksn(ByVal serviceKindCode As String) As DetailInfo Implements IDetailInfoInvoice.GetDetailForTokuteiSyoguksn
        ' Same search as the 処遇改善 overload, including the two-character prefix match, but it
        ' selects items whose IsTokuteiSyoguKsn is true.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing
        Dim flag As Boolean = False

        '一致する場合
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            If (DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals(serviceKindCode.Substring(0, 2)) AndAlso detail.IsTokuteiSyoguKsn()) Then
                flag = True
                Exit For
            End If
        Next

        If flag Then
            Return CType(detail.Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 同じ種類の事業所の明細(ベースアップ等支援加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForBaseUpksn(ByVal serviceKindCode As String) As DetailInfo Implements IDetailInfoInvoice.GetDetailForBaseUpksn
        ' Same search as the 処遇改善 overload, including the two-character prefix match, but it
        ' selects items whose IsBaseupSienKsn is true.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing
        Dim flag As Boolean = False

        '一致する場合
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            If (DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals(serviceKindCode.Substring(0, 2)) AndAlso detail.IsBaseupSienKsn()) Then
                flag = True
                Exit For
            End If
        Next

        If flag Then
            Return CType(detail.Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 同じ施設種類の事業所の明細(処遇改善加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <param name="no">施設種類の番号</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetailForSyoguksn
        ' Groups the items of exactly this service kind by a facility key, then returns the no-th
        ' group's 処遇改善 item. Unlike the one-argument overload, the kind comparison here is exact,
        ' not a prefix match.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing

        Dim targetService As CareService = Nothing
        Dim facilityType As String = ""
        Dim careServiceHT As New SortedList

        '同じ施設種類を持つ事業所の中、該当な明細情報を求めます。
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            targetService = detail.GetCareService()

            If DirectCast(targetService, Service).GetServiceKindCode().Equals(serviceKindCode) Then

                ' The facility key is the search configuration's facility type when the kind is
                ' judged by facility type. Otherwise it is the kind code itself, so such kinds
                ' form a single group.
                If targetService.IsFacilityTypeSyoguksnByServiceKindCode() Then

                    '施設類型に施設種類判断の場合
                    If Not targetService.IsFacilityTypeSyoguksnByFacilityType() Then
                        ' Items of a kind judged by facility type whose own service is not judged
                        ' by facility type are left out. They form no group and do not shift the
                        ' group numbers.
                        Continue For
                    End If
                    facilityType = targetService.GetSearchConfiguration().GetFacilityType()
                Else
                    facilityType = serviceKindCode
                End If

                If Not careServiceHT.ContainsKey(facilityType) Then
                    ' A Nothing placeholder registers the group even when it has no addition item,
                    ' so group numbers follow every facility type present. A group without an
                    ' addition item yields Nothing for its number.
                    careServiceHT.Add(facilityType, Nothing)
                End If

                If targetService.IsSyoguksn Then
                    ' A later 処遇改善 item of the same group overwrites an earlier one, so the last
                    ' one in sequence order is returned.
                    careServiceHT.Item(facilityType) = detail
                End If

            End If
        Next

        ' SortedList keeps the facility keys in sorted order, and no counts groups in that order
        ' from 1. Example: keys "2" and "5" give no=1 for "2" and no=2 for "5", while no=3 returns
        ' Nothing. no of 0 is not caught here and reaches GetByIndex(-1), which throws.
        If careServiceHT.Count < no Then
            Return Nothing
        End If

        If IsNothing(careServiceHT.GetByIndex(no - 1)) = False Then
            Return CType(DirectCast(careServiceHT.GetByIndex(no - 1), DetailInfo).Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 同じ施設種類の事業所の明細(特定処遇改善加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <param name="no">施設種類の番号</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForTktSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetailForTktSyoguksn
        ' Same grouping and numbering as the facility-type 処遇改善 overload; only items whose service
        ' IsTokuteiSyoguksn fill a group.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing

        Dim targetService As CareService = Nothing
        Dim facilityType As String = ""
        Dim careServiceHT As New SortedList

        '同じ施設種類を持つ事業所の中、該当な明細情報を求めます。
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            targetService = detail.GetCareService()

            If DirectCast(targetService, Service).GetServiceKindCode().Equals(serviceKindCode) Then

                If targetService.IsFacilityTypeSyoguksnByServiceKindCode() Then

                    '施設類型に施設種類判断の場合
                    If Not targetService.IsFacilityTypeSyoguksnByFacilityType() Then
                        Continue For
                    End If
                    facilityType = targetService.GetSearchConfiguration().GetFacilityType()
                Else
                    facilityType = serviceKindCode
                End If

                If Not careServiceHT.ContainsKey(facilityType) Then
                    careServiceHT.Add(facilityType, Nothing)
                End If

                ' The last 特定処遇改善 item of each facility group in sequence order is the one kept.
                If targetService.IsTokuteiSyoguksn Then
                    careServiceHT.Item(facilityType) = detail
                End If

            End If
        Next

        If careServiceHT.Count < no Then
            Return Nothing
        End If

        If IsNothing(careServiceHT.GetByIndex(no - 1)) = False Then
            Return CType(DirectCast(careServiceHT.GetByIndex(no - 1), DetailInfo).Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 同じ施設種類の事業所の明細(ベースアップ等支援加算)を取り出します。
    ''' </summary>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <param name="no">施設種類の番号</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailForSisetuBaseUpksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo Implements IDetailInfoInvoice.GetDetailForSisetuBaseUpksn
        ' Same grouping and numbering as the facility-type 処遇改善 overload; only items whose service
        ' IsBaseupSienKsn fill a group.
        Dim detailList As IList = GetDetailList()
        Dim detail As DetailInfo = Nothing

        Dim targetService As CareService = Nothing
        Dim facilityType As String = ""
        Dim careServiceHT As New SortedList

        '同じ施設種類を持つ事業所の中、該当な明細情報を求めます。
        For i As Integer = 0 To detailList.Count - 1
            detail = CType(detailList(i), DetailInfo)
            targetService = detail.GetCareService()

            If DirectCast(targetService, Service).GetServiceKindCode().Equals(serviceKindCode) Then

                If targetService.IsFacilityTypeSyoguksnByServiceKindCode() Then

                    '施設類型に施設種類判断の場合
                    If Not targetService.IsFacilityTypeSyoguksnByFacilityType() Then
                        Continue For
                    End If
                    facilityType = targetService.GetSearchConfiguration().GetFacilityType()
                Else
                    facilityType = serviceKindCode
                End If

                If Not careServiceHT.ContainsKey(facilityType) Then
                    careServiceHT.Add(facilityType, Nothing)
                End If

                ' The last ベースアップ等支援 item of each facility group in sequence order is the one
                ' kept.
                If targetService.IsBaseupSienKsn Then
                    careServiceHT.Item(facilityType) = detail
                End If

            End If
        Next

        If careServiceHT.Count < no Then
            Return Nothing
        End If

        If IsNothing(careServiceHT.GetByIndex(no - 1)) = False Then
            Return CType(DirectCast(careServiceHT.GetByIndex(no - 1), DetailInfo).Clone(), DetailInfo)
        Else
            Return Nothing
        End If
    End Function

#End Region

    ''' <summary>
    ''' 居室区分が設定された明細を返します(中間ファイル作成時に使用)
    ''' </summary>
    ''' <returns>明細リスト</returns>
    ''' <remarks></remarks>
    Public Function GetImprisonedPersonDetail() As IList Implements IDetailInfoInvoice.GetImprisonedPersonDetail
        ' Unlike GetDetailList, this adds the stored DetailInfo objects themselves rather than
        ' clones. It keeps ordinary items whose control configuration has a non-empty room type,
        ' in sequence order.
        Dim list As IList = New ArrayList
        Dim count As Integer = Me.detailList.Count - 1
        For i As Integer = 0 To count
            Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
            If Not detail.IsSyoguKsn _
                AndAlso Not detail.IsTokuteiSyoguKsn _
                AndAlso Not detail.IsBaseupSienKsn _
                AndAlso Not detail.GetCareService.GetControlConfiguration.GetServiceRoomType().Equals("") Then
                list.Add(detail)
            End If
        Next
        Return list
    End Function

#Region "明細リスト"

    ''' <summary>
    ''' 明細のリストを返します
    ''' </summary>
    ''' <returns>IList</returns>
    ''' <remarks></remarks>
    Public Function GetDetailList() As IList Implements IDetailInfoInvoice.GetDetailList
        ' Each entry is the result of Clone on the stored item, in sequence order. The lookup and
        ' list methods above and below work on this list.
        Dim detailList As IList = New ArrayList
        For i As Integer = 0 To Me.detailList.Count - 1
            Dim detail As DetailInfo = CType(CType(Me.detailList.GetByIndex(i), DetailInfo).Clone(), DetailInfo)
            detailList.Add(detail)
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの明細(処遇改善加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForSyoguksn() As IList Implements IDetailInfoInvoice.GetDetailListForSyoguksn
        ' Yields one entry for each distinct two-character prefix among the total service kinds,
        ' in total-list order. Each entry is the first matching 処遇改善 item or Nothing. Positions
        ' therefore line up with the distinct prefixes, not with the totals: two totals whose
        ' codes start with the same two characters give a single entry.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList
        Dim totalServiceShortList As New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            ' Each total code must have at least two characters, or Substring throws.
            If Not totalServiceShortList.Contains(totalServiceList(i).ToString().Substring(0, 2)) Then

                totalServiceShortList.Add(totalServiceList(i).ToString().Substring(0, 2))
                Dim detail As DetailInfo = GetDetailForSyoguksn(CType(totalServiceList(i), String))

                If Not IsNothing(detail) Then
                    detailList.Add(detail)
                Else
                    detailList.Add(Nothing)
                End If
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの明細(特定処遇改善加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForTokuteiSyoguksn() As IList Implements IDetailInfoInvoice.GetDetailListForTokuteiSyoguksn
        ' Same prefix de-duplication as GetDetailListForSyoguksn, filled with 特定処遇改善 items or
        ' Nothing.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList
        Dim totalServiceShortList As New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            If Not totalServiceShortList.Contains(totalServiceList(i).ToString().Substring(0, 2)) Then

                totalServiceShortList.Add(totalServiceList(i).ToString().Substring(0, 2))
                Dim detail As DetailInfo = GetDetailForTokuteiSyoguksn(CType(totalServiceList(i), String))

                If Not IsNothing(detail) Then
                    detailList.Add(detail)
                Else
                    detailList.Add(Nothing)
                End If
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの明細(ベースアップ等支援加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForBaseUpksn() As IList Implements IDetailInfoInvoice.GetDetailListForBaseUpksn
        ' Same prefix de-duplication as GetDetailListForSyoguksn, filled with ベースアップ等支援 items or
        ' Nothing.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList
        Dim totalServiceShortList As New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            If Not totalServiceShortList.Contains(totalServiceList(i).ToString().Substring(0, 2)) Then

                totalServiceShortList.Add(totalServiceList(i).ToString().Substring(0, 2))
                Dim detail As DetailInfo = GetDetailForBaseUpksn(CType(totalServiceList(i), String))

                If Not IsNothing(detail) Then
                    detailList.Add(detail)
                Else
                    detailList.Add(Nothing)
                End If
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの施設種類別明細(処遇改善加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForSyoguksn(ByVal no As Integer) As IList Implements IDetailInfoInvoice.GetDetailListForSyoguksn
        ' One entry per total, with no prefix de-duplication, so the list is as long as the total
        ' list. Each entry is that kind's no-th facility group item or Nothing.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            Dim detail As DetailInfo = GetDetailForSyoguksn(CType(totalServiceList(i), String), no)

            If Not IsNothing(detail) Then
                detailList.Add(detail)
            Else
                detailList.Add(Nothing)
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの施設種類別明細(特定処遇改善加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForTktSyoguksn(ByVal no As Integer) As IList Implements IDetailInfoInvoice.GetDetailListForTktSyoguksn
        ' One entry per total for group no, using the 特定処遇改善 facility lookup; Nothing fills the
        ' slots with no item.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            Dim detail As DetailInfo = GetDetailForTktSyoguksn(CType(totalServiceList(i), String), no)

            If Not IsNothing(detail) Then
                detailList.Add(detail)
            Else
                detailList.Add(Nothing)
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' サービス種類ごとの施設種類別明細(ベースアップ等支援加算)を取り出します。
    ''' </summary>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function GetDetailListForSisetuBaseUpksn(ByVal no As Integer) As IList Implements IDetailInfoInvoice.GetDetailListForSisetuBaseUpksn
        ' One entry per total for group no, using the ベースアップ等支援 facility lookup; Nothing fills the
        ' slots with no item.
        Dim totalServiceList As IList = GetTotalServiceList()
        Dim detailList As IList = New ArrayList

        For i As Integer = 0 To totalServiceList.Count - 1
            Dim detail As DetailInfo = GetDetailForSisetuBaseUpksn(CType(totalServiceList(i), String), no)

            If Not IsNothing(detail) Then
                detailList.Add(detail)
            Else
                detailList.Add(Nothing)
            End If
        Next
        Return detailList
    End Function

#End Region

#Region "チェック処理(基本関数)"

    ''' <summary>
    ''' 明細のリストに対して、チェックを実施します
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Public Sub CheckDetailList(ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckDetailList

        Try
            '明細がない場合
            If Me.detailList.Count = 0 Then
                ' An empty list fails with WKB014 before any other check runs.
                Throw New InvoiceException( _
                Util.Resource.UIMessageResource.GetInstance() _
                .GetUIMessage("WKB014").GetMessage(), New System.Exception)
            End If

            ' Each ordinary item runs the basic-data, required-field, unitage, limit count, public
            ' expense day and public expense unitage checks, in that order. The first item that
            ' fails stops the whole check. Addition items are skipped.
            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                '加算明細の判断
                If detail.IsSyoguKsn OrElse _
                    detail.IsTokuteiSyoguKsn OrElse _
                    detail.IsBaseupSienKsn Then
                Else
                    '事業所のチェック
                    CheckWithBasicInfo(detail.GetCareService(), basic)

                    '必須のチェック
                    CheckIndispensable(detail, basic)

                    '単位
                    CheckUnitage(detail, basic)

                    '限度回数のチェック
                    CheckLimitCount(detail, basic)

                    '公費日数
                    CheckPublicExpenseDays(detail, basic)

                    '公費単位数
                    CheckPublicExpenseServiceUnitage(detail, basic)
                End If
            Next

            '公費のチェック(合計)
            CheckPublicExpense(basic)

            '外部サービス利用種類のチェック
            If ExistsExternalServiceDetail(basic) _
                AndAlso ExistsSupplyLimitOffDetail(basic.GetServiceYmm()) Then
                ' WKB058 is raised when the list holds both an external-use item under supply
                ' limit management and an item outside limit management.
                Throw New InvoiceException( _
                                Util.Resource.UIMessageResource.GetInstance() _
                                .GetUIMessage("WKB058").GetMessage(), New System.Exception)
            End If

            '日数のチェック(様式03、14の時チェックしない)
            If basic.GetStyleNo() <> "03" Then
                ' The nested Ifs leave CheckDays out for styles 03 and 14 and run it for every
                ' other style.
                If basic.GetStyleNo() <> "14" Then
                    CheckDays(basic)
                End If
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

#End Region


#Region "明細情報の公費情報の更新処理(UpdatePublicExpenseDetailInfo)"
    ''' <summary>
    ''' 明細情報の公費情報の更新処理
    ''' </summary>
    ''' <param name="basic">基本情報クラス</param>
    ''' <param name="publicExpenseHT">公費レコード</param>
    ''' <param name="Creation">作成画面か否かのフラグ</param>
    ''' <remarks></remarks>
    Public Sub UpdatePublicExpenseDetailInfo(ByVal basic As BasicInfo, ByVal publicExpenseHT As Hashtable, ByVal Creation As Boolean) Implements IDetailInfoInvoice.UpdatePublicExpenseDetailInfo

        Try
            ' On the creation screen, when basic's second-time flag is off, the slots are filled
            ' from each item's own count and units. Otherwise the existing slot values are moved
            ' to new slot numbers through publicExpenseHT.
            If Not basic.GetSecondTimeFlag() AndAlso Creation Then
                Dim n As Integer
                '明細レコードデータを取得する
                n = detailList.Count

                '明細レコードが0件の場合は処理を中断
                If n.Equals(0) Then
                    ' Nothing to fill when there are no items.
                    Exit Sub
                End If

                '公費レコードデータを取得する
                Dim basicPublicExpenseList As IList = basic.GetBasicPublicExpenseList
                n = basicPublicExpenseList.Count

                '公費レコードが0件の場合は処理を中断
                If n.Equals(0) Then
                    ' Nothing to fill when basic has no public expense records.
                    Exit Sub
                End If

                Dim m As Integer = detailList.Count
                For i As Integer = 1 To m
                    Dim detail As DetailInfo = GetDetail(i)
                    ' Each item starts again from the insurance benefit rate, so one item's
                    ' applied public expenses do not affect the next item.
                    Dim benefitRate As Short = basic.GetInsureBenefitRate()

                    '加算明細の判断
                    If detail.IsSyoguKsn OrElse _
                        detail.IsTokuteiSyoguKsn OrElse _
                        detail.IsBaseupSienKsn Then
                    Else
                        Dim s As Integer = basicPublicExpenseList.Count - 1

                        For j As Integer = 0 To s
                            ' 公費レコードの取得
                            Dim basicExpense As BasicPublicExpense _
                                    = CType(basicPublicExpenseList(j), BasicPublicExpense)

                            ' Looks up the public expense service for this item's kind. Only an
                            ' expense that has such a service with IsDetails true can take the
                            ' item's count and units.
                            Dim expenseService As PublicExpenseService _
                                        = GetPublicExpenseService(basicExpense, basic, detail.GetServiceKindCode)

                            If Not expenseService Is Nothing AndAlso expenseService.IsDetails Then

                                '給付率が公費の給付率以上の場合は公費を適用しない
                                If benefitRate >= basicExpense.GetBenefitRate Then
                                    ' Exit For stops the public expense loop for this item only.
                                    ' Example: insurance rate 90 and two qualifying expenses at
                                    ' 100 each. The first applies and raises the rate to 100; the
                                    ' second meets 100 >= 100 and stops the loop, so only slot 1
                                    ' is filled.
                                    Exit For
                                End If

                                ' The slot number is the expense's 1-based position in basic's
                                ' public expense list. The slot takes the whole service count, and
                                ' the next line copies the whole service unitage the same way.
                                detail.SetPublicExpenseCount(detail.GetServiceCount, CShort(j + 1))

                                '公費単位数を設定する
                                detail.SetPublicExpenseServiceUnitage(detail.GetServiceUnitage, CShort(j + 1))

                                ' Raising the running rate means a later expense applies only if
                                ' its benefit rate is above every rate applied before it.
                                benefitRate = basicExpense.GetBenefitRate

                            End If

                        Next

                    End If
                Next

            Else
                Dim x As Integer

                '明細レコードデータを取得する
                x = detailList.Count
                '明細レコードが0件の場合は処理を中断
                If x.Equals(0) Then
                    Exit Sub
                End If

                '明細レコードデータを取得する
                x = detailList.Count

                For i As Integer = 1 To x
                    Dim detail As DetailInfo = GetDetail(i)
                    ' tempDetail holds a snapshot of slots 1 to 3 before they are cleared, so
                    ' values can be moved between slots without overwriting one another.
                    Dim tempDetail As New DetailInfo
                    tempDetail.SetPublicExpenseCount(detail.GetPublicExpenseCount(1), 1)
                    tempDetail.SetPublicExpenseCount(detail.GetPublicExpenseCount(2), 2)
                    tempDetail.SetPublicExpenseCount(detail.GetPublicExpenseCount(3), 3)

                    tempDetail.SetPublicExpenseServiceUnitage(CInt(detail.GetPublicExpenseServiceUnitage(1)), 1)
                    tempDetail.SetPublicExpenseServiceUnitage(CInt(detail.GetPublicExpenseServiceUnitage(2)), 2)
                    tempDetail.SetPublicExpenseServiceUnitage(CInt(detail.GetPublicExpenseServiceUnitage(3)), 3)

                    ' Clearing all slots first means any slot that no publicExpenseHT entry maps
                    ' to ends up 0.
                    detail.SetPublicExpenseCount(0, 1)
                    detail.SetPublicExpenseCount(0, 2)
                    detail.SetPublicExpenseCount(0, 3)

                    detail.SetPublicExpenseServiceUnitage(0, 1)
                    detail.SetPublicExpenseServiceUnitage(0, 2)
                    detail.SetPublicExpenseServiceUnitage(0, 3)

                    ' Each entry's key is a previous slot number as text (converted with CShort)
                    ' and its value is the BasicPublicExpense that sat there. Nothing values are
                    ' skipped.
                    Dim publicExpenseEnumerator As IDictionaryEnumerator = publicExpenseHT.GetEnumerator
                    While publicExpenseEnumerator.MoveNext

                        'Enumeratorの現在のアイテムをDictionaryEntryとして取得する
                        Dim publicExpenseDe As DictionaryEntry = CType(publicExpenseEnumerator.Current, DictionaryEntry)

                        '取得したDictionaryEntryから値を取得する
                        Dim publicExpense As BasicPublicExpense = CType(publicExpenseDe.Value, BasicPublicExpense)

                        If Not publicExpense Is Nothing Then

                            For p As Short = 1 To DetailInfo.PublicExpenseMaxCount

                                If Not basic.GetBasicPublicExpense(p) Is Nothing Then
                                    ' The new slot p is the basic public expense with the same law
                                    ' number and defrayer number. Example: an entry keyed "1"
                                    ' whose expense now sits at basic slot 2 moves old slot 1's
                                    ' count and units into slot 2. If two entries match the same
                                    ' p, the later one in enumeration order wins.
                                    If publicExpense.GetLawNo = basic.GetBasicPublicExpense(p).GetLawNo AndAlso _
                                        publicExpense.GetDefrayerNo = basic.GetBasicPublicExpense(p).GetDefrayerNo() Then
                                        detail.SetPublicExpenseCount(tempDetail.GetPublicExpenseCount(CShort(publicExpenseDe.Key.ToString())), p)
                                        detail.SetPublicExpenseServiceUnitage(CInt(tempDetail.GetPublicExpenseServiceUnitage(CShort(publicExpenseDe.Key.ToString()))), p)
                                    End If
                                End If
                            Next
                        End If
                    End While
                Next

            End If

        Catch exp As BusinessException
            Throw exp
        End Try

    End Sub

#End Region

#Region "総合請求の計算処理"
    ''' <summary>
    ''' 計算処理
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <returns>IList(TotalInfoのList)</returns>
    ''' <remarks></remarks>
    Public Function CalcDetail(ByVal basic As BasicInfo) As IList Implements IDetailInfoInvoice.CalcDetail
        ' Runs in this order: clear totals, set unit prices, collect satellite kinds, add each
        ' ordinary item to its kind's total, set the benefit rate and service days on the totals,
        ' then compute the addition items for every total. The result is the total list; the
        ' computed addition items go back into detailList through UpdateDetail.
        Try

            '総合の内容を再構成する。
            totalInvoice.RemoveAllTotal()

            '単価の整形
            StDetailFormate(basic)

            'サテライト事業所
            Dim satelliteList As New ArrayList
            ' A kind is marked satellite when any of its items has RecapitulationSatellite "1".
            ' Every item of that kind is then aggregated with isSatellite True, not only the
            ' satellite item.
            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                '集計元区分がサテライトでサービス種類リストの中に含まれていない場合
                If detail.GetRecapitulationSatellite().Equals("1") AndAlso _
                   Not satelliteList.Contains(detail.GetServiceKindCode) Then

                    satelliteList.Add(detail.GetServiceKindCode)
                End If
            Next

            '毎レコードごとに以下の処理を行う
            For i As Integer = 0 To Me.detailList.Count - 1

                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                '加算明細は集約しない
                If detail.IsSyoguKsn OrElse _
                    detail.IsTokuteiSyoguKsn OrElse _
                    detail.IsBaseupSienKsn Then
                Else
                    'サービス種類ごとにマスタを取得する
                    Dim serviceKindObj As ServiceKind = ServiceKindMaster.GetInstance() _
                            .GetServiceKind(detail.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo)

                    '総合レコードインスタンスの取得
                    Dim total As TotalInfo
                    ' tempTotal only satisfies GetServiceAreaUnitPrice's parameter. For these
                    ' nested styles that function matches on the detail's kind and does not read
                    ' the total's kind.
                    Dim tempTotal As New TotalInfo
                    Select Case basic.GetStyleNo()
                        ' Nested styles are aggregated through JutokuInfoProcessor into a top
                        ' total per kind with subtotal levels below it. The item's own values go
                        ' into the lowest level through BuildTotalInfoCommon.
                        Case "03", "14", "27", "28"

                            '事業所割合求め
                            Dim serviceAreaUnitPrice As Integer = GetServiceAreaUnitPrice(basic, tempTotal, detail)

                            '集計objの作成
                            Dim processor As New JutokuInfoProcessor()

                            '集約キーに一致する集約済みの総合レコード情報が存在しない場合
                            '新たな集約済み総合レコード情報を生成する
                            If totalInvoice.GetTotal(detail.GetServiceKindCode()) Is Nothing Then
                                ' The first item of a kind creates its top total. When an
                                ' external-use item exists and the kind's summary pattern is 2,
                                ' the external supply upper bound is set only at this point.
                                total = processor.CreateTotalInfo(basic, totalInvoice, detail, serviceKindObj, serviceAreaUnitPrice _
                                , satelliteList.Contains(detail.GetServiceKindCode))
                                If ExistsExternalServiceDetail(basic) Then
                                    If serviceKindObj.GetSummaryPattern.Equals("2") Then
                                        total.SetExternalSupplyUpperBound(GetExternalSupplyUpperBound(basic, serviceKindObj.GetServiceKindCode()))
                                    End If
                                End If

                                totalInvoice.AddTotal(total)

                            Else
                                ' Later items of the same kind update the existing top total
                                ' through BuildTotalInfo instead of creating a new one.
                                total = processor.BuildTotalInfo(basic, totalInvoice, detail, serviceKindObj, serviceAreaUnitPrice _
                                    , satelliteList.Contains(detail.GetServiceKindCode))
                            End If

                            '最下層のサブトータル情報を取得する
                            Dim secondTotalInfo As TotalInfo = processor.GetSecondGroupTotalInfo(totalInvoice _
                                        , detail, satelliteList.Contains(detail.GetServiceKindCode))

                            '最下層の情報に対して明細の情報を集約する
                            BuildTotalInfoCommon(secondTotalInfo, detail, serviceKindObj, satelliteList.Contains(detail.GetServiceKindCode), basic)
                        ' Every other style keeps one flat TotalInfo per service kind.
                        Case Else
                            '集約キーに一致する集約済みの総合レコード情報が存在しない場合
                            '新たな集約済み総合レコード情報を生成する
                            If totalInvoice.GetTotal(detail.GetServiceKindCode()) Is Nothing Then
                                ' The first item of a kind creates the total and sets its insurer
                                ' code, benefit rate, flags, unit price and, where needed, service
                                ' days and external upper bound.
                                total = New TotalInfo()
                                total.SetServiceKindCode(detail.GetServiceKindCode())
                                total.SetSSHokensyaCD(detail.GetUserAddress())
                                total.SetBenefitRate(detail.GetBenefitRate())

                                '端末利用の有無をもとに端末連動, 実日数のセットを行う。
                                total.SetTaminaru(True)
                                total.SetJitunisu(True)

                                ' The Taminaru and Jitunisu flags start True and are only ever set
                                ' to False, so their final value is an AND over all items of the
                                ' kind. Taminaru stays True only when every item's terminal care
                                ' system is "2". Jitunisu stays True when each item either has
                                ' terminal care system "2" or is kind 13 with calc unit 03.
                                If Not DirectCast(detail.GetCareService(), Service).GetTerminalCareSystem() _
                                    .Equals("2") Then

                                    total.SetTaminaru(False)

                                    If Not detail.GetServiceKindCode.Equals("13") OrElse Not _
                                        DirectCast(detail.GetCareService(), Service).GetCalcUnit().Equals("03") Then
                                        total.SetJitunisu(False)
                                    End If
                                End If

                                '事業所割合求め
                                Dim serviceAreaUnitPrice As Integer = GetServiceAreaUnitPrice(basic, total, detail)
                                ' The unit price comes from the first item of the kind only; later
                                ' items do not change it.
                                total.SetUnitPrice(serviceAreaUnitPrice)

                                '"2"の場合、サービス提供日数に請求情報のサービス提供日数の値を設定する
                                If serviceKindObj.GetDaysPattern().Equals("2") Then
                                    ' Days pattern 2 takes the day count from basic. Pattern 1
                                    ' adds up item counts further down instead.
                                    total.SetServiceDays(basic.GetServiceDays())
                                End If
                                If ExistsExternalServiceDetail(basic) Then
                                    If serviceKindObj.GetSummaryPattern.Equals("2") Then
                                        total.SetExternalSupplyUpperBound(GetExternalSupplyUpperBound(basic, serviceKindObj.GetServiceKindCode()))
                                    End If
                                End If

                                totalInvoice.AddTotal(total)
                            Else
                                '事業所情報を設定する
                                total = totalInvoice.GetTotal(detail.GetServiceKindCode())

                                ' Later items overwrite the insurer code and benefit rate, so the
                                ' last item of the kind decides both.
                                total.SetSSHokensyaCD(detail.GetUserAddress())
                                total.SetBenefitRate(detail.GetBenefitRate())

                                If Not DirectCast(detail.GetCareService(), Service).GetTerminalCareSystem() _
                                    .Equals("2") Then

                                    total.SetTaminaru(False)

                                    If Not detail.GetServiceKindCode.Equals("13") OrElse Not _
                                        DirectCast(detail.GetCareService(), Service).GetCalcUnit().Equals("03") Then
                                        total.SetJitunisu(False)
                                    End If
                                End If
                            End If

                            'サービス提供日数を集約する
                            If serviceKindObj.GetDaysPattern().Equals("1") AndAlso _
                               detail.GetCareService.GetControlConfiguration.GetServiceDayType().Equals("2") Then
                                ' Only items whose service day type is 2 add their count. The Short
                                ' sum raises OverflowException if it passes 32767.
                                total.SetServiceDays(total.GetServiceDays() + detail.GetServiceCount)
                            End If

                            '-----計算-----
                            'サマリパターンごとの集約
                            Select Case serviceKindObj.GetSummaryPattern()
                                ' Summary pattern 1 splits units into managed and
                                ' outside-management totals, pattern 2 handles external use, and
                                ' any other pattern adds to the plain totals.
                                Case "1"
                                    AddEachAmountLimitDetailToTotal(detail, total)
                                Case "2"
                                    AddExternalUseDetailToTotal(detail, total, basic.GetServiceYmm)
                                Case Else
                                    AddDetailToTotal(detail, total)
                            End Select

                            ' One satellite item is enough to mark the whole kind's total as
                            ' satellite.
                            If detail.GetRecapitulationSatellite.Equals("1") Then
                                total.SetSatellite(True)
                            End If

                            totalInvoice.UpdateTotal(total)
                    End Select
                End If
            Next

            '総合情報に給付率を設定する
            totalInvoice.SetPublicExpenseLimitBenefitRate(basic)
            'サービス提供日数の集約処理
            totalInvoice.ModifyServiceDays(basic)

            '加算明細の計算
            For i As Integer = 0 To totalInvoice.GetTotalList.Count - 1
                ' The lists are new for each total, so each total computes only its own addition
                ' items.
                Dim syoguksnList As New ArrayList
                Dim tktSyoguksnList As New ArrayList
                Dim baseUpsyoguksnList As New ArrayList

                Dim targetTotal As TotalInfo = CType(totalInvoice.GetTotalList(i), TotalInfo)

                ' If any ordinary item in the whole list is judged by facility type, every total
                ' uses the three facility-group lookups (exact kind match). Otherwise every total
                ' uses the single prefix lookup.
                If ExistsFacilityTypeSyoguksnDetail() Then    '施設種類判断

                    ' Groups 1 to 3 are always requested. A missing group yields Nothing, and each
                    ' CalcDetailInfoFor* method returns Nothing at once for a Nothing item, so
                    ' absent groups cost nothing.
                    syoguksnList.Add(GetDetailForSyoguksn(targetTotal.GetServiceKindCode(), 1))
                    syoguksnList.Add(GetDetailForSyoguksn(targetTotal.GetServiceKindCode(), 2))
                    syoguksnList.Add(GetDetailForSyoguksn(targetTotal.GetServiceKindCode(), 3))

                    tktSyoguksnList.Add(GetDetailForTktSyoguksn(targetTotal.GetServiceKindCode(), 1))
                    tktSyoguksnList.Add(GetDetailForTktSyoguksn(targetTotal.GetServiceKindCode(), 2))
                    tktSyoguksnList.Add(GetDetailForTktSyoguksn(targetTotal.GetServiceKindCode(), 3))

                    baseUpsyoguksnList.Add(GetDetailForSisetuBaseUpksn(targetTotal.GetServiceKindCode(), 1))
                    baseUpsyoguksnList.Add(GetDetailForSisetuBaseUpksn(targetTotal.GetServiceKindCode(), 2))
                    baseUpsyoguksnList.Add(GetDetailForSisetuBaseUpksn(targetTotal.GetServiceKindCode(), 3))
                Else
                    ' Single lookup by the total's kind, matched on the first two characters of
                    ' its code.
                    syoguksnList.Add(GetDetailForSyoguksn(targetTotal.GetServiceKindCode()))

                    tktSyoguksnList.Add(GetDetailForTokuteiSyoguksn(targetTotal.GetServiceKindCode()))

                    baseUpsyoguksnList.Add(GetDetailForBaseUpksn(targetTotal.GetServiceKindCode()))
                End If

                ' 処遇改善 items are computed first, then 特定処遇改善, then ベースアップ等支援. Each stores its
                ' result through UpdateDetail, and none of them reads another's result.
                For j As Integer = 0 To syoguksnList.Count - 1
                    CalcDetailInfoForSyoguksn(targetTotal, basic, CType(syoguksnList(j), DetailInfo))
                Next

                For j As Integer = 0 To tktSyoguksnList.Count - 1
                    CalcDetailInfoForTktSyoguksn(targetTotal, basic, CType(tktSyoguksnList(j), DetailInfo))
                Next

                For j As Integer = 0 To baseUpsyoguksnList.Count - 1
                    CalcDetailInfoForBaseUpksn(targetTotal, basic, CType(baseUpsyoguksnList(j), DetailInfo))
                Next
            Next

            ' Returns totalInvoice's list. The addition items computed above were written into
            ' detailList, not into these totals.
            Return GetTotalList()
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(処遇改善加算)に対する計算処理
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="syoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksn

        Dim ret As Integer
        ' Sized PublicExpenseMaxCount+1 so that public expense slot j uses index j; index 0 is not
        ' read here.
        Dim publicExpenseUnitage(DetailInfo.PublicExpenseMaxCount) As Integer
        Dim serviceUnitage As Integer = 0
        Dim detail As DetailInfo
        Try

            '公費単位数初期化
            For i As Integer = 1 To publicExpenseUnitage.GetUpperBound(0)
                publicExpenseUnitage(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(syoguksn) Then
                ' An absent addition item returns Nothing and stores nothing.
                Return Nothing
            End If

            '同じサービス種類を持つ明細の単位数合計を計算します。
            For i As Integer = 0 To Me.detailList.Count - 1
                detail = CType(Me.detailList.GetByIndex(i), DetailInfo)

                ' Sums only ordinary items whose kind equals the total's kind exactly; addition
                ' items never add to the base.
                If DirectCast(detail.GetCareService(), Service).GetServiceKindCode() = total.GetServiceKindCode _
                    AndAlso Not detail.IsSyoguKsn _
                    AndAlso Not detail.IsTokuteiSyoguKsn _
                    AndAlso Not detail.IsBaseupSienKsn Then
                    ' When the addition item's service is judged by facility type, only items with
                    ' the same facility type count. Otherwise every item of the kind counts.
                    If Not syoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode() OrElse syoguksn.GetCareService().GetSearchConfiguration().GetFacilityType() = detail.GetCareService().GetSearchConfiguration().GetFacilityType() Then

                        serviceUnitage += detail.GetServiceUnitage
                        For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                            '公費情報計算
                            publicExpenseUnitage(j) += CInt(detail.GetPublicExpenseServiceUnitage(j))
                        Next
                    End If
                End If
            Next

            Dim additionCalFlag As Boolean
            '取引量チェック
            additionCalFlag = IsTradingVolumeForSyoguksn(basic, syoguksn)

            ' The total's insurance trading volume units are added only when
            ' IsTradingVolumeForSyoguksn allows it, which limits them to one facility type for
            ' facility-judged kinds.
            If additionCalFlag Then
                ret = CInt(serviceUnitage + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = serviceUnitage
            End If

            ' The service's unitage acts as the rate in thousandths and UnitageSyoguksn as a
            ' percentage. Example: base 20000 with rate 137 gives 2740; a percentage of 0 counts
            ' as 100 and leaves 2740.
            ret = CalculateSyoguksn(ret, DirectCast(syoguksn.GetCareService(), Service).GetUnitage(), DirectCast(syoguksn.GetCareService(), Service).GetUnitageSyoguksn())

            syoguksn.SetServiceUnitage(ret)

            '公費ごとの単位数を計算します。
            For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                ' Only slots with a public expense record whose service for this kind has
                ' IsDetails get a recomputed value; the other slots keep whatever the item already
                ' held.
                If Not IsNothing(basic.GetBasicPublicExpense(j)) Then
                    Dim expenseService As PublicExpenseService = GetPublicExpenseService(basic.GetBasicPublicExpense(j), basic, total.GetServiceKindCode)

                    If Not IsNothing(expenseService) AndAlso expenseService.IsDetails Then

                        If additionCalFlag Then
                            ' The same trading volume rule applies to each public expense slot,
                            ' using that slot's own trading volume units from the total.
                            ret = CInt(publicExpenseUnitage(j) + total.GetPublicExpenseTradingVolumeUnitPrice(j))
                        Else
                            ret = publicExpenseUnitage(j)
                        End If

                        ret = CalculateSyoguksn(ret, DirectCast(syoguksn.GetCareService(), Service).GetUnitage(), DirectCast(syoguksn.GetCareService(), Service).GetUnitageSyoguksn())

                        syoguksn.SetPublicExpenseServiceUnitage(ret, j)

                    End If
                End If
            Next

            '-----登録-----
            UpdateDetail(syoguksn, basic)

            ' The item has already been written back through UpdateDetail, which finds its stored
            ' position by the item's detail sequence number.
            Return syoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(特定処遇改善加算)に対する計算処理
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="tktSyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForTktSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForTktSyoguksn
        ' Same flow as CalcDetailInfoForSyoguksn, but the final multiplication uses only the rate
        ' in thousandths (CalculateTktSyoguksn), with no percentage step.
        Dim ret As Integer
        Dim publicExpenseUnitage(DetailInfo.PublicExpenseMaxCount) As Integer
        Dim serviceUnitage As Integer = 0
        Dim detail As DetailInfo
        Try

            '公費単位数初期化
            For i As Integer = 1 To publicExpenseUnitage.GetUpperBound(0)
                publicExpenseUnitage(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(tktSyoguksn) Then
                Return Nothing
            End If

            '同じサービス種類を持つ明細の単位数合計を計算します。
            For i As Integer = 0 To Me.detailList.Count - 1
                detail = CType(Me.detailList.GetByIndex(i), DetailInfo)

                ' Exact kind match with the total and ordinary items only, as in the 処遇改善
                ' calculation.
                If DirectCast(detail.GetCareService(), Service).GetServiceKindCode() = total.GetServiceKindCode _
                    AndAlso Not detail.IsSyoguKsn _
                    AndAlso Not detail.IsTokuteiSyoguKsn _
                    AndAlso Not detail.IsBaseupSienKsn Then
                    If Not tktSyoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode() OrElse tktSyoguksn.GetCareService().GetSearchConfiguration().GetFacilityType() = detail.GetCareService().GetSearchConfiguration().GetFacilityType() Then

                        serviceUnitage += detail.GetServiceUnitage
                        For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                            '公費情報計算
                            publicExpenseUnitage(j) += CInt(detail.GetPublicExpenseServiceUnitage(j))
                        Next
                    End If
                End If
            Next

            Dim additionCalFlag As Boolean
            '取引量チェック
            additionCalFlag = IsTradingVolumeForSyoguksn(basic, tktSyoguksn)

            If additionCalFlag Then
                ret = CInt(serviceUnitage + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = serviceUnitage
            End If

            ' Example: base 10000 with a rate of 63 gives 630. A rate of 0 or less counts as 1000,
            ' which returns the base unchanged.
            ret = CalculateTktSyoguksn(ret, DirectCast(tktSyoguksn.GetCareService(), Service).GetUnitage())

            tktSyoguksn.SetServiceUnitage(ret)

            '公費ごとの単位数を計算します。
            For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                If Not IsNothing(basic.GetBasicPublicExpense(j)) Then
                    Dim expenseService As PublicExpenseService = GetPublicExpenseService(basic.GetBasicPublicExpense(j), basic, total.GetServiceKindCode)

                    ' Slots without an IsDetails public expense service for this kind keep their
                    ' previous values.
                    If Not IsNothing(expenseService) AndAlso expenseService.IsDetails Then

                        If additionCalFlag Then
                            ret = CInt(publicExpenseUnitage(j) + total.GetPublicExpenseTradingVolumeUnitPrice(j))
                        Else
                            ret = publicExpenseUnitage(j)
                        End If

                        ret = CalculateTktSyoguksn(ret, DirectCast(tktSyoguksn.GetCareService(), Service).GetUnitage())

                        tktSyoguksn.SetPublicExpenseServiceUnitage(ret, j)

                    End If
                End If
            Next

            '-----登録-----
            UpdateDetail(tktSyoguksn, basic)

            Return tktSyoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(処遇改善加算)に対する計算処理(パターン1)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="syoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn1
        ' Pattern 1 ignores the individual items and works from the kind's total: planned units
        ' plus units outside limit management, multiplied by the 処遇改善 rate.
        Dim ret As Integer
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try

            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費情報初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next

            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象と指定されたサービスの明細が存在しない場合、nullを返す
            If IsNothing(syoguksn) Then
                Return Nothing
            End If

            monthPlanUnit = total.GetPlanUnits()
            monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff

            '公費情報の単位数限度額管理対象1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
            Next

            '公費情報の単位数限度額管理対象外1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
            Next

            ' Returns the item unchanged, and without calling UpdateDetail, when planned units
            ' reach the limit-managed units. Example: planned 15000 against 16000 managed, with
            ' 500 outside management, gives a base of 15500.
            If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                Return syoguksn
            End If

            '単位数の計算
            ret = CInt(monthPlanUnit + monthPlanUnitsOff)

            'いずれかの割合を乗じた結果を返す
            ret = CalculateSyoguksn(ret, DirectCast(syoguksn.GetCareService(), Service).GetUnitage(), DirectCast(syoguksn.GetCareService(), Service).GetUnitageSyoguksn())

            ' Only the service unitage is recomputed in this pattern; public expense slots are
            ' left as they were.
            syoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(syoguksn, basic)

            Return syoguksn

        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(特定処遇改善加算)に対する計算処理(パターン1)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="tktSyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForTktSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForTktSyoguksnPtn1

        ' Same as CalcDetailInfoForSyoguksnPtn1 but multiplied through CalculateTktSyoguksn, with
        ' no percentage step.
        Dim ret As Integer
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try

            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費情報初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next

            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象と指定されたサービスの明細が存在しない場合、nullを返す
            If IsNothing(tktSyoguksn) Then
                Return Nothing
            End If

            monthPlanUnit = total.GetPlanUnits()
            monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff

            '公費情報の単位数限度額管理対象1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
            Next

            '公費情報の単位数限度額管理対象外1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
            Next

            ' Returns the item unchanged and unstored when planned units reach the limit-managed
            ' units.
            If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                Return tktSyoguksn
            End If

            '単位数の計算
            ret = CInt(monthPlanUnit + monthPlanUnitsOff)

            'いずれかの割合を乗じた結果を返す
            ret = CalculateTktSyoguksn(ret, DirectCast(tktSyoguksn.GetCareService(), Service).GetUnitage())

            tktSyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(tktSyoguksn, basic)

            Return tktSyoguksn

        Catch exp As BusinessException
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' 明細(特定処遇改善加算)に対する計算処理(パターン2)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="tktSyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForTktSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForTktSyoguksnPtn2

        ' Pattern 2 adds the trading volume when allowed. For kinds 23 and 26 judged by facility
        ' type it reads the outside-management units and the limit for the item's own facility
        ' type instead of the kind-wide values.
        Dim ret As Integer
        Dim facilityType As String = ""
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try

            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費情報初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next

            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象と指定されたサービスの明細が存在しない場合、nullを返す
            If IsNothing(tktSyoguksn) Then
                Return Nothing
            End If

            '施設種類判断の場合(サービス種類23、26)
            If tktSyoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode AndAlso tktSyoguksn.GetCareService().IsFacilityTypeSyoguksnByFacilityType Then
                ' Both facility flags must hold and the kind must be 23 or 26; any other item
                ' falls through to the kind-wide values.
                If DirectCast(tktSyoguksn.GetCareService, Service).GetServiceKindCode = "23" OrElse DirectCast(tktSyoguksn.GetCareService, Service).GetServiceKindCode = "26" Then

                    monthPlanUnit = total.GetPlanUnits()
                    facilityType = tktSyoguksn.GetCareService().GetSearchConfiguration().GetFacilityType()

                    ' Outside-management units are taken for this facility type only, while
                    ' planned units stay kind-wide.
                    monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)

                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, i)
                    Next

                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, i)
                    Next

                    ' The facility-type limit decides whether the item is left unchanged and
                    ' unstored.
                    If monthPlanUnit >= total.GetUnitsLimitAmountManagementFacilityType(facilityType) Then
                        Return tktSyoguksn
                    End If

                    ' Jumps past the kind-wide block so the facility values read above are not
                    ' overwritten.
                    GoTo JumpCase
                End If

            End If

            monthPlanUnit = total.GetPlanUnits()
            monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff

            '公費情報の単位数限度額管理対象1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
            Next

            '公費情報の単位数限度額管理対象外1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
            Next

            If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                Return tktSyoguksn
            End If

' Both paths meet here with monthPlanUnit and monthPlanUnitsOff set.
JumpCase:

            '単位数の計算(取引量単位数として有効な場合は加算)
            If Me.IsTradingVolumeForSyoguksn(basic, tktSyoguksn) Then
                ' The Long sum goes through CInt, which raises OverflowException if it is outside
                ' Integer range.
                ret = CInt(monthPlanUnit + monthPlanUnitsOff + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = CInt(monthPlanUnit + monthPlanUnitsOff)
            End If

            'いずれかの割合を乗じた結果を返す
            ret = CalculateTktSyoguksn(ret, DirectCast(tktSyoguksn.GetCareService(), Service).GetUnitage())

            tktSyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(tktSyoguksn, basic)

            Return tktSyoguksn

        Catch exp As BusinessException
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' 明細(特定処遇改善加算)に対する計算処理(パターン3)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="tktSyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForTktSyoguksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForTktSyoguksnPtn3

        ' Pattern 3 uses the kind's external supply upper bound as the base instead of planned
        ' units.
        Dim ret As Integer
        Dim externalSupplyUpperBoundValue As Long
        Dim publicExpense(DetailInfo.PublicExpenseMaxCount) As Long

        Try
            externalSupplyUpperBoundValue = 0

            '公費単位数初期化
            For i As Integer = 1 To publicExpense.GetUpperBound(0)
                publicExpense(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(tktSyoguksn) Then
                Return Nothing
            End If

            '外部利用上限値
            externalSupplyUpperBoundValue = total.GetExternalSupplyUpperBound()
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpense(i) = total.GetPublicExpenseUnitPrice(i)
            Next

            ' Returns the item unchanged and unstored when the external upper bound reaches the
            ' limit-managed units.
            If externalSupplyUpperBoundValue >= total.GetUnitsLimitAmountManagement() Then
                Return tktSyoguksn
            End If

            '総単位数　＝　外部利用上限値　＋　単位数限度額管理対象外
            ret = CInt(externalSupplyUpperBoundValue + total.GetUnitsLimitAmountManagementOff)
            ' Example: upper bound 12000 plus 800 outside management gives 12800, which is then
            ' multiplied by the rate in thousandths.
            ret = CalculateTktSyoguksn(ret, DirectCast(tktSyoguksn.GetCareService(), Service).GetUnitage())
            tktSyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(tktSyoguksn, basic)

            Return tktSyoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' 明細(ベースアップ等支援加算)に対する計算処理
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="baseUpsyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForBaseUpksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForBaseUpksn
        ' Same flow as CalcDetailInfoForSyoguksn: sum the same-kind ordinary items, optionally add
        ' the trading volume, then multiply by the rate in thousandths through CalculateBaseUpksn.
        Dim ret As Integer
        Dim publicExpenseUnitage(DetailInfo.PublicExpenseMaxCount) As Integer
        Dim serviceUnitage As Integer = 0
        Dim detail As DetailInfo
        Try

            '公費単位数初期化
            For i As Integer = 1 To publicExpenseUnitage.GetUpperBound(0)
                publicExpenseUnitage(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(baseUpsyoguksn) Then
                Return Nothing
            End If

            '同じサービス種類を持つ明細の単位数合計を計算します。
            For i As Integer = 0 To Me.detailList.Count - 1
                detail = CType(Me.detailList.GetByIndex(i), DetailInfo)

                If DirectCast(detail.GetCareService(), Service).GetServiceKindCode() = total.GetServiceKindCode _
                    AndAlso Not detail.IsSyoguKsn _
                    AndAlso Not detail.IsTokuteiSyoguKsn _
                    AndAlso Not detail.IsBaseupSienKsn Then
                    ' Applies the same facility-type filter as the 処遇改善 calculation.
                    If Not baseUpsyoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode() OrElse baseUpsyoguksn.GetCareService().GetSearchConfiguration().GetFacilityType() = detail.GetCareService().GetSearchConfiguration().GetFacilityType() Then

                        serviceUnitage += detail.GetServiceUnitage
                        For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                            '公費情報計算
                            publicExpenseUnitage(j) += CInt(detail.GetPublicExpenseServiceUnitage(j))
                        Next
                    End If
                End If
            Next

            '取引量チェック
            Dim additionCalFlag As Boolean = IsTradingVolumeForSyoguksn(basic, baseUpsyoguksn)

            If additionCalFlag Then
                ret = CInt(serviceUnitage + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = serviceUnitage
            End If

            ' Example: base 10000 with a rate of 24 gives 240.
            ret = CalculateBaseUpksn(ret, DirectCast(baseUpsyoguksn.GetCareService(), Service).GetUnitage())

            baseUpsyoguksn.SetServiceUnitage(ret)

            '公費ごとの単位数を計算します。
            For j As Short = 1 To publicExpenseUnitage.GetUpperBound(0)
                If Not IsNothing(basic.GetBasicPublicExpense(j)) Then
                    Dim expenseService As PublicExpenseService = GetPublicExpenseService(basic.GetBasicPublicExpense(j), basic, total.GetServiceKindCode)

                    ' Only slots with an IsDetails public expense service for this kind are
                    ' recomputed.
                    If Not IsNothing(expenseService) AndAlso expenseService.IsDetails Then

                        If additionCalFlag Then
                            ret = CInt(publicExpenseUnitage(j) + total.GetPublicExpenseTradingVolumeUnitPrice(j))
                        Else
                            ret = publicExpenseUnitage(j)
                        End If

                        ret = CalculateBaseUpksn(ret, DirectCast(baseUpsyoguksn.GetCareService(), Service).GetUnitage())

                        baseUpsyoguksn.SetPublicExpenseServiceUnitage(ret, j)

                    End If
                End If
            Next

            '-----登録-----
            UpdateDetail(baseUpsyoguksn, basic)

            Return baseUpsyoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(ベースアップ等支援加算)に対する計算処理(パターン1)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="baseUpsyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForBaseUpksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForBaseUpksnPtn1
        ' Same as the other pattern 1 methods, multiplied through CalculateBaseUpksn.
        Dim ret As Integer
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try
            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費情報初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next
            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象と指定されたサービスの明細が存在しない場合、nullを返す
            If IsNothing(baseUpsyoguksn) Then
                Return Nothing
            End If

            monthPlanUnit = total.GetPlanUnits()
            monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff

            '公費情報の単位数限度額管理対象1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
            Next

            '公費情報の単位数限度額管理対象外1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
            Next
            ' Returns the item unchanged and unstored when planned units reach the limit-managed
            ' units.
            If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                Return baseUpsyoguksn
            End If

            '単位数の計算
            ret = CInt(monthPlanUnit + monthPlanUnitsOff)

            'いずれかの割合を乗じた結果を返す
            ret = CalculateBaseUpksn(ret, DirectCast(baseUpsyoguksn.GetCareService(), Service).GetUnitage())

            baseUpsyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(baseUpsyoguksn, basic)

            Return baseUpsyoguksn

        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(ベースアップ等支援加算)に対する計算処理(パターン2)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="baseUpsyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForBaseUpksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForBaseUpksnPtn2

        ' Same facility-type branch for kinds 23 and 26 and the same GoTo structure as
        ' CalcDetailInfoForTktSyoguksnPtn2, with the ベースアップ等支援 rate.
        Dim ret As Integer
        Dim facilityType As String = ""
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try

            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費単位数初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next

            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象と指定されたサービスの明細が存在しない場合、nullを返す
            If IsNothing(baseUpsyoguksn) Then
                Return Nothing
            End If

            '施設種類判断の場合(サービス種類23、26)
            If baseUpsyoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode AndAlso baseUpsyoguksn.GetCareService().IsFacilityTypeSyoguksnByFacilityType Then

                If DirectCast(baseUpsyoguksn.GetCareService, Service).GetServiceKindCode = "23" OrElse DirectCast(baseUpsyoguksn.GetCareService, Service).GetServiceKindCode = "26" Then

                    monthPlanUnit = total.GetPlanUnits()
                    facilityType = baseUpsyoguksn.GetCareService().GetSearchConfiguration().GetFacilityType
                    monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)

                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, i)
                    Next
                    For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, i)
                    Next

                    If monthPlanUnit >= total.GetUnitsLimitAmountManagementFacilityType(facilityType) Then
                        Return baseUpsyoguksn
                    End If
                    ' Skips the kind-wide values so the facility-type values read above are kept.
                    GoTo JumpCase
                End If
            End If

            monthPlanUnit = total.GetPlanUnits()
            monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff
            '公費情報の単位数限度額管理対象1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
            Next

            '公費情報の単位数限度額管理対象外1-3
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
            Next

            If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                Return baseUpsyoguksn
            End If

' Both paths meet here with the units they selected.
JumpCase:

            '単位数の計算(取引量単位数として有効な場合は加算)
            If Me.IsTradingVolumeForSyoguksn(basic, baseUpsyoguksn) Then
                ret = CInt(monthPlanUnit + monthPlanUnitsOff + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = CInt(monthPlanUnit + monthPlanUnitsOff)
            End If

            'いずれかの割合を乗じた結果を返す
            ret = CalculateBaseUpksn(ret, DirectCast(baseUpsyoguksn.GetCareService(), Service).GetUnitage())
            baseUpsyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(baseUpsyoguksn, basic)

            Return baseUpsyoguksn

        Catch exp As BusinessException
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' 明細(ベースアップ等支援加算)に対する計算処理(パターン3)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="baseUpsyoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForBaseUpksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForBaseUpksnPtn3

        ' Same external-upper-bound base as CalcDetailInfoForTktSyoguksnPtn3, with the ベースアップ等支援
        ' rate.
        Dim ret As Integer
        Dim externalSupplyUpperBoundValue As Long
        Dim publicExpense(DetailInfo.PublicExpenseMaxCount) As Long

        Try
            externalSupplyUpperBoundValue = 0

            '公費単位数初期化
            For i As Integer = 1 To publicExpense.GetUpperBound(0)
                publicExpense(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(baseUpsyoguksn) Then
                Return Nothing
            End If

            '外部利用上限値
            externalSupplyUpperBoundValue = total.GetExternalSupplyUpperBound()
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpense(i) = total.GetPublicExpenseUnitPrice(i)
            Next

            ' Returns the item unchanged and unstored when the upper bound reaches the
            ' limit-managed units.
            If externalSupplyUpperBoundValue >= total.GetUnitsLimitAmountManagement() Then
                Return baseUpsyoguksn
            End If

            '総単位数　＝　外部利用上限値　＋　単位数限度額管理対象外
            ret = CInt(externalSupplyUpperBoundValue + total.GetUnitsLimitAmountManagementOff)
            ret = CalculateBaseUpksn(ret, DirectCast(baseUpsyoguksn.GetCareService(), Service).GetUnitage())
            baseUpsyoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(baseUpsyoguksn, basic)

            Return baseUpsyoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 明細(処遇改善加算)に対する計算処理(パターン2)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="syoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn2
        ' Pattern 2 for 処遇改善. It selects between facility-type and kind-wide values with If/Else
        ' rather than GoTo, and ends with the percentage step as well.
        Dim ret As Integer
        Dim facilityType As String = ""
        Dim monthPlanUnit As Long
        Dim monthPlanUnitsOff As Long
        Dim publicExpenseLAM(DetailInfo.PublicExpenseMaxCount) As Long
        Dim publicExpenseLAMO(DetailInfo.PublicExpenseMaxCount) As Long

        Try

            monthPlanUnit = 0
            monthPlanUnitsOff = 0

            '公費単位数初期化
            For i As Integer = 1 To publicExpenseLAM.GetUpperBound(0)
                publicExpenseLAM(i) = 0
            Next
            For i As Integer = 1 To publicExpenseLAMO.GetUpperBound(0)
                publicExpenseLAMO(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(syoguksn) Then
                Return Nothing
            End If

            ' Uses non-short-circuit And and Or, so every flag and kind call runs. The branch is
            ' taken only when both facility flags hold and the kind is 23 or 26.
            If syoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode And syoguksn.GetCareService().IsFacilityTypeSyoguksnByFacilityType _
                And (DirectCast(syoguksn.GetCareService, Service).GetServiceKindCode = "23" Or DirectCast(syoguksn.GetCareService, Service).GetServiceKindCode = "26") Then

                monthPlanUnit = total.GetPlanUnits()
                facilityType = syoguksn.GetCareService().GetSearchConfiguration().GetFacilityType
                monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)

                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, i)
                Next
                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, i)
                Next

                ' Returns the item unchanged and unstored when planned units reach the
                ' facility-type limit.
                If monthPlanUnit >= total.GetUnitsLimitAmountManagementFacilityType(facilityType) Then
                    Return syoguksn
                End If

            Else
                monthPlanUnit = total.GetPlanUnits()
                monthPlanUnitsOff = total.GetUnitsLimitAmountManagementOff

                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    publicExpenseLAM(i) = total.GetPublicExpenseUnitsLimitAmountManagement(i)
                Next

                For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    publicExpenseLAMO(i) = total.GetPublicExpenseUnitsLimitAmountManagementOff(i)
                Next

                ' Returns the item unchanged and unstored when planned units reach the kind-wide
                ' limit.
                If monthPlanUnit >= total.GetUnitsLimitAmountManagement() Then
                    Return syoguksn
                End If
            End If

            '単位数の計算(取引量単位数として有効な場合は加算)
            If Me.IsTradingVolumeForSyoguksn(basic, syoguksn) Then
                ret = CInt(monthPlanUnit + monthPlanUnitsOff + total.GetInsuranceTradingVolumeUnitPrice())
            Else
                ret = CInt(monthPlanUnit + monthPlanUnitsOff)
            End If

            'いずれかの割合を乗じた結果を返す
            ret = CalculateSyoguksn(ret, DirectCast(syoguksn.GetCareService(), Service).GetUnitage() _
                , DirectCast(syoguksn.GetCareService(), Service).GetUnitageSyoguksn())

            syoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(syoguksn, basic)

            Return syoguksn

        Catch exp As BusinessException
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' 明細(処遇改善加算)に対する計算処理(パターン3)
    ''' </summary>
    ''' <param name="total">総合の情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <param name="syoguksn">対象と指定されたサービスの明細</param>
    ''' <returns>明細情報</returns>
    ''' <remarks></remarks>
    Public Function CalcDetailInfoForSyoguksnPtn3(ByVal total As TotalInfo, _
        ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo Implements IDetailInfoInvoice.CalcDetailInfoForSyoguksnPtn3

        ' Pattern 3 for 処遇改善: external upper bound plus outside-management units, multiplied by
        ' both the rate and the percentage.
        Dim ret As Integer
        Dim externalSupplyUpperBoundValue As Long
        Dim publicExpense(DetailInfo.PublicExpenseMaxCount) As Long

        Try
            externalSupplyUpperBoundValue = 0

            '公費単位数初期化
            For i As Integer = 1 To publicExpense.GetUpperBound(0)
                publicExpense(i) = 0
            Next

            '対象のサービスの明細が存在しない場合、nullを返す
            If IsNothing(syoguksn) Then
                Return Nothing
            End If

            '外部利用上限値
            externalSupplyUpperBoundValue = total.GetExternalSupplyUpperBound()
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                publicExpense(i) = total.GetPublicExpenseUnitPrice(i)
            Next

            ' Returns the item unchanged and unstored when the external upper bound reaches the
            ' limit-managed units.
            If externalSupplyUpperBoundValue >= total.GetUnitsLimitAmountManagement() Then
                Return syoguksn
            End If

            '総単位数　＝　外部利用上限値　＋　単位数限度額管理対象外
            ret = CInt(externalSupplyUpperBoundValue + total.GetUnitsLimitAmountManagementOff())
            ret = CalculateSyoguksn(ret, DirectCast(syoguksn.GetCareService(), Service).GetUnitage() _
                , DirectCast(syoguksn.GetCareService(), Service).GetUnitageSyoguksn())
            syoguksn.SetServiceUnitage(ret)

            '-----登録-----
            UpdateDetail(syoguksn, basic)
            Return syoguksn
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

#End Region

#Region "補足処理"

    ''' <summary>
    ''' 合成単位数を返します。
    ''' </summary>
    ''' <param name="careService">サービスマスタ</param>
    ''' <param name="basic">Basic情報オブジェクト</param>
    ''' <returns>合成単位数</returns>
    ''' <remarks></remarks>
    Public Function GetSyntheticUnit(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer Implements IDetailInfoInvoice.GetSyntheticUnit
        ' Returns the largest units an ordinary item may carry, which CheckUnitage compares with
        ' the entered units.
        Const SERVICEKIND_HOUSE As String = "17"
        Const SERVICEKIND_HOUSE_T As String = "67"

        ' Starts from the master unitage. The adjustments below apply only when it is 0 or more; a
        ' negative master unitage is returned unchanged.
        Dim ret As Integer = DirectCast(careService, Service).GetUnitage()

        '以下の加算を算定する場合は、合成単位数は0とします。
        If careService.GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") Then
            ' Each of these adder flags on the search configuration sets the synthetic unit to 0,
            ' and the first one met ends the method.
            Return 0
        ElseIf careService.GetSearchConfiguration().GetOfficedivision().Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration().GetAreaivision().Equals("2") Then
            Return 0
        ElseIf Not careService.GetSearchConfiguration().GetSybsgsn().Equals("0") Then
            Return 0
        ElseIf Not careService.GetSearchConfiguration().GetSmbldgsn().Equals("0") Then
            Return 0
        ElseIf careService.GetSearchConfiguration().GetKansenTiaou.Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetTokuteiV.Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetIkouMitei.Equals("1") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetSeikatuRiha.Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetKaigoKansenTokurei.Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetKaigoKsyouService.Equals("2") Then
            Return 0
        ElseIf careService.GetSearchConfiguration.GetKaigoSatelliteTaisei.Equals("2") Then
            Return 0
        End If

        '業務継続計画未策定（認知症対応型共同生活介護）
        If careService.GetSearchConfiguration.GetKaigoGyomuKeikakuMisakutei.Equals("2") Then
            ' The plan flag checked here forces 0 only for kinds 17 and 67; other kinds carry on
            ' to the rate adjustments.
            If DirectCast(careService, Service).GetServiceKindCode().Equals(SERVICEKIND_HOUSE) _
            OrElse DirectCast(careService, Service).GetServiceKindCode().Equals(SERVICEKIND_HOUSE_T) Then
                Return 0
            End If
        End If

        '単位数がゼロ以上の場合のみ
        If DirectCast(careService, Service).GetUnitage() >= 0 Then
            '基準サービス費率による計算
            If basic.GetOffice().GetBusinessOfficeType.Equals("2") And Not DirectCast(careService, Service).GetServiceKindCode().Equals("13") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A1") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A2") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A3") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A4") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A5") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A6") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A7") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A8") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("A9") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("AA") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("AB") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("AC") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("AD") AndAlso _
                Not DirectCast(careService, Service).GetServiceKindCode().Equals("AE") Then
                ' The base service expense rate comes from the user's insurance for the service
                ' month and this kind. Kind 13 and the listed A kinds never reach this lookup, and
                ' when the user has no insurance service for the kind the rate step is skipped.
                Dim userInsuranceService As InsuranceService = basic.GetUser.GetInsurance(basic.GetServiceYmm()).GetInsuranceService(DirectCast(careService, Service).GetServiceKindCode)
                If Not userInsuranceService Is Nothing Then
                    ' Example: 500 units at a rate of 70 gives 350.
                    ret = CInt(Util.MathUtil.ToHalfAjust(ret * userInsuranceService.GetBaseServiceExpenseRate() / 100, 0))
                End If
            End If

            '割引率
            Dim discount As Short = basic.GetOffice.GetOfficeService(DirectCast(careService, Service).GetServiceKindCode, _
            basic.GetServiceYmm, basic.GetStyleNo()).GetDiscountRate
            ' The discount is a percentage taken off the result. Example: 350 with a discount of
            ' 10 gives 315; a discount of 0 leaves it unchanged.
            ret = CInt(Util.MathUtil.ToHalfAjust(ret * (100 - discount) / 100, 0))
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 限度回数を返します。
    ''' </summary>
    ''' <param name="careService">サービスマスタ</param>
    ''' <param name="basic">基本情報</param>
    ''' <returns>回数</returns>
    ''' <remarks></remarks>
    Public Function GetLimitCount(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer Implements IDetailInfoInvoice.GetLimitCount
        '泊・入所日数区分が"1"または"3"の場合
        If careService.GetControlConfiguration.GetOvernightType.Equals("1") OrElse _
            careService.GetControlConfiguration.GetOvernightType.Equals("3") Then

            '泊数以下の場合
            If basic.GetStayingOutOvernightDays() <= DirectCast(careService, Service).GetLimitCount() Then
                ' Overnight types 1 and 3 are capped by the staying-out days. Example: 5 days
                ' against a limit of 3 gives 3, while 2 days against 3 gives 2.
                Return basic.GetStayingOutOvernightDays()
            ElseIf DirectCast(careService, Service).GetLimitCount = 0 Then
                ' A master limit of 0 means no cap, so the staying-out days are returned as they
                ' are.
                Return basic.GetStayingOutOvernightDays()
            End If

            '泊数を超える場合
            Return DirectCast(careService, Service).GetLimitCount()

            '計算区分「半期」	→	６倍を返す
        ElseIf DirectCast(careService, Service).GetCalcPriod.Equals("16") Then
            ' Calc period 16 multiplies the master limit by six.
            Return DirectCast(careService, Service).GetLimitCount * 6

        ElseIf DirectCast(careService, Service).GetCalcPriod.Equals("06") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("08") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("18") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("20") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("24") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("29") Or _
            DirectCast(careService, Service).GetCalcPriod.Equals("30") Then
            ' These calc periods get a fixed limit of 99.
            Return 99

        Else

            Dim serviceKey As String = DirectCast(careService, Service).GetServiceKindCode() & "-" & DirectCast(careService, Service).GetServiceItemCode()
            Select Case serviceKey
                ' These kind and item code pairs get a fixed limit of 15.
                Case "51-6357", "52-6357", "53-2717", "53-3717", "53-4717", "54-6357", "55-6357"
                    Return 15
                Case Else
                    '限度回数が0でないならばそのまま返す
                    If DirectCast(careService, Service).GetLimitCount() > 0 Then
                        ' A positive master limit is used as it is, before any of the adder checks
                        ' below.
                        Return DirectCast(careService, Service).GetLimitCount()

                    ElseIf careService.GetSearchConfiguration.GetSpecialAreaAdder().Equals("2") Then
                        ' With a limit of 0, each of these adder flags makes the limit 1.
                        Return 1

                    ElseIf careService.GetSearchConfiguration().GetOfficedivision().Equals("2") AndAlso _
                        careService.GetSearchConfiguration().GetScaledivision().Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration().GetAreaivision().Equals("2") Then
                        Return 1

                    ElseIf Not careService.GetSearchConfiguration.GetSybsgsn.Equals("0") Then
                        Return 1

                    ElseIf Not careService.GetSearchConfiguration.GetSmbldgsn.Equals("0") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetKansenTiaou.Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetTokuteiV.Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetKaigoKansenTokurei.Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetIkouMitei.Equals("1") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetSeikatuRiha.Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetKaigoKsyouService.Equals("2") Then
                        Return 1

                    ElseIf careService.GetSearchConfiguration.GetKaigoSatelliteTaisei.Equals("2") Then
                        Return 1

                    ElseIf DirectCast(careService, Service).GetCalcUnit.Equals("02") Then
                        ' Calc unit 02 uses basic's calculation period as the limit.
                        Return basic.GetCalcPriod()
                    End If

                    ' Fallback when no rule above applies.
                    Return 99

            End Select
        End If
    End Function


    ''' <summary>
    ''' 公費情報からそのサービス種類に該当する公費サービス情報を取得します。
    ''' </summary>
    ''' <param name="basicPublic">基本レコード公費情報</param>
    ''' <param name="basic">基本レコード基本情報</param>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <returns>公費サービス情報</returns>
    ''' <remarks></remarks>
    Public Function GetPublicExpenseService(ByVal basicPublic As BasicPublicExpense _
            , ByVal basic As BasicInfo, ByVal serviceKindCode As String) As PublicExpenseService Implements IDetailInfoInvoice.GetPublicExpenseService

        ' Returns the first service of the given kind among the user's public expenses that share
        ' basicPublic's law number, in list order. If the first law match has no service of that
        ' kind, later user public expenses with the same law number are still searched. Returns
        ' Nothing when none is found.
        Dim publicExpenses As IList = basic.GetUserPublicExpenseList
        For Each publicExpense As UserPublicExpense In publicExpenses
            If publicExpense.GetPublicExpense().GetLawNo().Equals(basicPublic.GetLawNo()) Then
                Dim services As IList = publicExpense.GetPublicExpense().GetPublicExpenseServices()
                For Each expenseService As PublicExpenseService In services
                    If expenseService.GetServiceKindCode().Equals(serviceKindCode) Then
                        Return expenseService
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 緊急時の明細が存在するかを返します。
    ''' </summary>
    ''' <returns>True:緊急時ありの場合、False:緊急時なしの場合</returns>
    ''' <remarks></remarks>
    Public Function ExistsEmergencyDetail() As Boolean Implements IDetailInfoInvoice.ExistsEmergencyDetail
        Try

            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1

                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                If detail.IsSyoguKsn OrElse _
                    detail.IsTokuteiSyoguKsn OrElse _
                    detail.IsBaseupSienKsn Then
                Else
                    ' Emergency calc types 1 and 2 both count here, whereas
                    ' GetEmergencyTreatmentDetail and its Syotei variant each pick one of them.
                    If detail.GetCareService().GetControlConfiguration() _
                    .GetEmergencyCalcType.Equals("1") _
                     Or detail.GetCareService().GetControlConfiguration() _
                    .GetEmergencyCalcType.Equals("2") Then
                        Return True
                    End If
                End If
            Next
            Return False
        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 外部利用の事業所が存在するかを返します。
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <returns>True:外部利用の事業所ありの場合、False:外部利用の事業所なしの場合</returns>
    ''' <remarks></remarks>
    Public Function ExistsExternalServiceDetail(ByVal basic As BasicInfo) As Boolean _
            Implements IDetailInfoInvoice.ExistsExternalServiceDetail
        ' True when an ordinary item whose service code is not in the
        ' IsExternalServiceSupplyServiceCode list belongs to a kind with summary pattern 2 and has
        ' supply limit type 1.
        Try
            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                If detail.IsSyoguKsn OrElse _
                        detail.IsTokuteiSyoguKsn OrElse _
                        detail.IsBaseupSienKsn Then
                ElseIf Not IsExternalServiceSupplyServiceCode(detail.GetServiceCode, basic.GetServiceYmm) _
                        AndAlso ServiceKindMaster.GetInstance().GetServiceKind(detail.GetServiceKindCode, _
                                basic.GetServiceYmm, basic.GetStyleNo()).GetSummaryPattern() _
                                .Equals("2") _
                        AndAlso detail.GetCareService().GetControlConfiguration() _
                                .GetSupplyLimitType().Equals("1") Then
                    Return True
                End If
            Next
            Return False

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 限度額管理対象外の事業所が存在するかを返します。
    ''' </summary>
    ''' <param name="yyyymm">サービス年月</param>
    ''' <returns>True:限度額管理対象外の事業所ありの場合、False:なしの場合</returns>
    ''' <remarks></remarks>
    Public Function ExistsSupplyLimitOffDetail(ByVal yyyymm As String) As Boolean _
            Implements IDetailInfoInvoice.ExistsSupplyLimitOffDetail
        ' True when an ordinary item whose service code is not in the external supply code list
        ' has supply limit type 0.
        Try
            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                If detail.IsSyoguKsn OrElse _
                        detail.IsTokuteiSyoguKsn OrElse _
                        detail.IsBaseupSienKsn Then
                ElseIf Not IsExternalServiceSupplyServiceCode(detail.GetServiceCode, yyyymm) _
                        AndAlso detail.GetCareService().GetControlConfiguration() _
                            .GetSupplyLimitType().Equals("0") Then

                    Return True
                End If
            Next
            Return False
        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 施設種類判断のサービスを含む明細が存在するか
    ''' </summary>
    ''' <returns>True:存在する False:存在しない</returns>
    ''' <remarks></remarks>
    Public Function ExistsFacilityTypeSyoguksnDetail() As Boolean Implements IDetailInfoInvoice.ExistsFacilityTypeSyoguksnDetail
        ' True when any ordinary item's service is judged by facility type through its kind code.
        ' CalcDetail uses this to choose between the facility-group and prefix lookups for every
        ' total.
        Try
            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                If detail.IsSyoguKsn OrElse _
                        detail.IsTokuteiSyoguKsn OrElse _
                        detail.IsBaseupSienKsn Then
                ElseIf detail.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode Then
                    Return True
                End If
            Next
            Return False
        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 施設種類判断のサービスを含む明細(特定処遇改善加算以外)が存在するか
    ''' </summary>
    ''' <returns>True:存在する False:存在しない</returns>
    ''' <remarks></remarks>
    Public Function ExistsFacilityTypeTktSyoguksnDetail() As Boolean Implements IDetailInfoInvoice.ExistsFacilityTypeTktSyoguksnDetail
        Try
            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                ' Leaves out only 特定処遇改善 items, so 処遇改善 and ベースアップ等支援 items judged by facility
                ' type also count.
                If detail.IsTokuteiSyoguKsn Then
                ElseIf detail.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode Then
                    Return True
                End If
            Next
            Return False
        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 施設種類判断のサービスを含む明細(ベースアップ等支援加算以外)が存在するか
    ''' </summary>
    ''' <returns>True:存在する False:存在しない</returns>
    ''' <remarks></remarks>
    Public Function ExistsFacilityTypeBaseUpksnDetail() As Boolean Implements IDetailInfoInvoice.ExistsFacilityTypeBaseUpksnDetail
        Try
            If detailList.Count = 0 Then
                Return False
            End If

            For i As Integer = 0 To detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)

                ' Leaves out only ベースアップ等支援 items, so the other addition items judged by facility
                ' type also count.
                If detail.IsBaseupSienKsn Then
                ElseIf detail.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode Then
                    Return True
                End If
            Next
            Return False
        Catch exp As InvoiceException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 摘要条件に該当しない集計元項目をクリアします。
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <param name="detail">明細情報</param>
    Public Sub ModifyCopyRecapitulation(ByVal basic As BasicInfo, _
                                        ByRef detail As DetailInfo) Implements IDetailInfoInvoice.ModifyCopyRecapitulation
        ' Works on the passed item in place. An item without a care service is left untouched.
        If Not detail.GetCareService() Is Nothing Then
            'サービス提供時間
            If Not DirectCast(detail.GetCareService(), Service).GetRemarksCondition.Equals("01") Then
                ' The service time is kept only for remarks condition 01.
                detail.SetRecapitulationTime(String.Empty)
            End If

            ' The date is kept only for the listed remarks conditions and is cleared for all
            ' others, 01 and 06 included.
            Select Case DirectCast(detail.GetCareService(), Service).GetRemarksCondition
                Case "02", "03", "04", "05", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", _
                     "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "99"
                    '処理なし
                Case Else
                    detail.SetRecapitulationDate(String.Empty)
            End Select

            '福祉用具
            If Not DirectCast(detail.GetCareService(), Service).GetRemarksCondition.Equals("06") Then
                ' The welfare tools code is kept only for remarks condition 06.
                detail.SetRecapitulationWelfareTools(String.Empty)
            End If

            '割引率
            If (DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals("33") AndAlso _
                    (detail.GetCareService.GetControlConfiguration().GetExternalServiceKindCode().Equals("17") _
                     OrElse detail.GetCareService.GetControlConfiguration().GetExternalServiceKindCode().Equals("67"))) _
                    OrElse (DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals("35") AndAlso _
                    (detail.GetCareService.GetControlConfiguration().GetExternalServiceKindCode().Equals("17") _
                     OrElse detail.GetCareService.GetControlConfiguration().GetExternalServiceKindCode().Equals("67"))) Then

                ' The discount rate is cleared for kinds 33 and 35 when their external service
                ' kind is 17 or 67.
                detail.SetRecapitulationDiscountRate(String.Empty)
            End If

            ' The multi-floor room value is kept only for remarks conditions 11 and 19.
            Select Case DirectCast(detail.GetCareService(), Service).GetRemarksCondition
                Case "11", "19"
                    '処理なし
                Case Else
                    detail.SetrecapitulationMultiFloorRoom(String.Empty)
            End Select

            '2006/04以降
            If detail.GetRecapitulationMultiFloorRoom().Equals("2") _
                AndAlso (basic.GetServiceYmm() >= "200604" _
                And (basic.GetStyleNo = "04" Or basic.GetStyleNo = "15" Or basic.GetStyleNo = "05" Or basic.GetStyleNo = "16" Or basic.GetStyleNo = "29" Or basic.GetStyleNo = "30" Or basic.GetStyleNo = "06" Or basic.GetStyleNo = "17")) Then
                ' A kept value of "2" is also cleared for the listed styles from the threshold
                ' service month on. The six-digit month strings compare correctly as text.
                detail.SetrecapitulationMultiFloorRoom(String.Empty)
            End If

        End If
    End Sub

    ''' <summary>
    ''' 緊急時の明細を取得します。
    ''' </summary>
    ''' <returns>ArrayList</returns>
    ''' <remarks></remarks>
    Public Function GetEmergencyTreatmentDetail() As IList Implements IDetailInfoInvoice.GetEmergencyTreatmentDetail

        ' Returns ordinary items with emergency calc type 1 as clones, in sequence order.
        Dim detailList As IList = New ArrayList
        For i As Integer = 0 To Me.detailList.Count - 1

            Dim detail As DetailInfo = CType(CType(Me.detailList.GetByIndex(i), DetailInfo).Clone(), DetailInfo)
            If detail.IsSyoguKsn OrElse _
                  detail.IsTokuteiSyoguKsn OrElse _
                  detail.IsBaseupSienKsn Then
            Else
                If detail.GetCareService().GetControlConfiguration().GetEmergencyCalcType _
                    .Equals("1") Then

                    detailList.Add(detail.Clone())
                End If
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' 所定疾患の明細を取得します。
    ''' </summary>
    ''' <returns>ArrayList</returns>
    ''' <remarks></remarks>
    Public Function GetEmergencyTreatmentDetailSyotei() As IList Implements IDetailInfoInvoice.GetEmergencyTreatmentDetailSyotei

        ' Returns ordinary items with emergency calc type 2 as clones, in sequence order.
        Dim detailList As IList = New ArrayList
        For i As Integer = 0 To Me.detailList.Count - 1

            Dim detail As DetailInfo = CType(CType(Me.detailList.GetByIndex(i), DetailInfo).Clone(), DetailInfo)
            If detail.IsSyoguKsn OrElse _
                   detail.IsTokuteiSyoguKsn OrElse _
                   detail.IsBaseupSienKsn Then
            Else
                If detail.GetCareService().GetControlConfiguration().GetEmergencyCalcType _
                    .Equals("2") Then

                    detailList.Add(detail.Clone())
                End If
            End If
        Next
        Return detailList
    End Function

#End Region

#Region "総合請求の計算機能"

    ''' <summary>
    ''' 総合の明細集計処理
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <param name="total">総合</param>
    ''' <version>1.3.2</version>
    ''' <history>
    '''    [1.3.3]    2005/03/09    栄養改善サービス加算を総単位数に加算
    '''    [1.3.3]    2005/03/15    一単位数が０円の地域でも単位数を集計する
    '''    [1.3.4]    2005/03/22    サマリパターンによる単位数集計処理
    '''    [1.3.5]    2005/03/27    各種限度額管理対応に伴う修正
    '''    [1.3.5]    2005/04/15    新規サービス選択対応
    ''' </history>
    Private Sub AddDetailToTotal(ByVal detail As DetailInfo, ByRef total As TotalInfo)

        '総合情報の総単位数に明細情報の単位数を合算します。
        total.SetTotalUnitage(detail.GetServiceUnitage + total.GetTotalUnitage)

        '限度額管理対象外の場合
        If Global.ServiceKindInfo.IsSogoManagementOff(total.GetServiceKindCode()) Then
            ' Units of a kind that IsSogoManagementOff reports as outside management are counted
            ' twice: in the total units above and in the outside-management units.
            total.SetUnitsLimitAmountManagementOff(total.GetUnitsLimitAmountManagementOff + _
                detail.GetServiceUnitage)
        End If

        '公費情報分だけ繰り返す
        For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
            ' Each public expense slot's units are added to the same slot of the total.
            total.SetPublicExpenseUnitPrice(detail.GetPublicExpenseServiceUnitage(j) + _
                total.GetPublicExpenseUnitPrice(j), j)
        Next

        '施設種類別総単位数・公費単位数
        Dim total_wk1 As Long = 0
        ' The facility-type breakdown is fed for every item, whatever facility type its search
        ' configuration holds.
        Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType

        total_wk1 = total.GetTotalUnitageFacilityType(facilityType)
        total.SetTotalUnitageFacilityType(detail.GetServiceUnitage + total_wk1, facilityType)

        For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
            total_wk1 = total.GetPublicExpenseUnitPriceFacilityType(facilityType, j)
            total.SetPublicExpenseUnitPriceFacilityType(detail.GetPublicExpenseServiceUnitage(j) + total_wk1, facilityType, j)
        Next

    End Sub

    ''' <summary>
    ''' 限度額管理対象・対象外ごとの明細集計処理
    ''' </summary>
    ''' <param name="detail">明細</param>
    ''' <param name="total">総合</param>
    ''' <version>1.3.2</version>
    ''' <history>
    '''    [1.3.5]    2005/03/27
    '''    [1.3.5]    2005/04/15    新規サービス選択対応
    ''' </history>
    Private Sub AddEachAmountLimitDetailToTotal(ByVal detail As DetailInfo, ByRef total As TotalInfo)

        ' Summary pattern 1 sends an ordinary item's units either to the limit-managed totals or
        ' to the outside-management totals, depending on its supply limit type.
        If Not detail.IsSyoguKsn _
            AndAlso Not detail.IsTokuteiSyoguKsn _
            AndAlso Not detail.IsBaseupSienKsn Then
            '限度額管理対象の場合
            If detail.GetCareService().GetControlConfiguration() _
                    .GetSupplyLimitType().Equals("1") Then

                '総合情報の単位数限度額管理対象に明細情報の単位数を加算します。
                total.SetUnitsLimitAmountManagement(detail.GetServiceUnitage + _
                    total.GetUnitsLimitAmountManagement)

                ' Holds only the current item's units; the next call overwrites it.
                total.SetOneUnitsLimitAmountManagement(detail.GetServiceUnitage)

                '公費情報の単位数限度額管理対象に明細情報の公費単位数を加算します。
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseUnitsLimitAmountManagement(detail.GetPublicExpenseServiceUnitage(j) _
                        + total.GetPublicExpenseUnitsLimitAmountManagement(j), j)
                Next

                '施設種類別総単位数・公費単位数
                Dim total_wk1 As Long = 0
                Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType

                '施設種類の場合は、各施設種類の単位数に加算する
                If detail.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode And detail.GetCareService.IsFacilityTypeSyoguksnByFacilityType Then
                    ' Items judged by facility type also feed the per-facility limit-managed
                    ' totals that the pattern 2 calculations and IsTradingVolumeForSyoguksn read.
                    total_wk1 = detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementFacilityType(facilityType)
                    total.SetUnitsLimitAmountManagementFacilityType(total_wk1, facilityType)
                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        total_wk1 = detail.GetPublicExpenseServiceUnitage(j) + total.GetPublicExpenseUnitsLimitAmountManagementFacilityType(facilityType, j)
                        total.SetPublicExpenseUnitsLimitAmountManagementFacilityType(total_wk1, facilityType, j)
                    Next
                End If
            Else
                '限度額管理対象外の場合
                '総合情報の単位数限度額管理対象外に明細情報の単位数を加算します。
                total.SetUnitsLimitAmountManagementOff(detail.GetServiceUnitage + _
                    total.GetUnitsLimitAmountManagementOff)

                ' Holds only the current item's outside-management units; the next call overwrites
                ' it.
                total.SetOneUnitsLimitAmountManagementOff(detail.GetServiceUnitage)

                '公費情報の単位数限度額管理対象外に明細情報の公費単位数を加算します。
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseUnitsLimitAmountManagementOff(detail.GetPublicExpenseServiceUnitage(j) _
                        + total.GetPublicExpenseUnitsLimitAmountManagementOff(j), j)
                Next

                '施設種類別総単位数・公費単位数
                Dim total_wk1 As Long = 0
                Dim facilityType As String = detail.GetCareService.GetSearchConfiguration.GetFacilityType

                '施設種類の場合は、各施設種類の単位数に加算する
                If detail.GetCareService.IsFacilityTypeSyoguksnByServiceKindCode And detail.GetCareService.IsFacilityTypeSyoguksnByFacilityType Then
                    ' Items judged by facility type also feed the per-facility outside-management
                    ' totals.
                    total_wk1 = detail.GetServiceUnitage + total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)
                    total.SetUnitsLimitAmountManagementOffFacilityType(total_wk1, facilityType)
                    For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                        total_wk1 = detail.GetPublicExpenseServiceUnitage(j) + total.GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(facilityType, j)
                        total.SetPublicExpenseUnitsLimitAmountManagementOffFacilityType(total_wk1, facilityType, j)
                    Next
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' 外部利用事業所を集約するメソッド
    ''' </summary>
    ''' <param name="detail">対象の事業所を含む明細情報</param>
    ''' <param name="total">総合情報</param>
    ''' <param name="yyyymm">サービス年月</param>
    ''' <remarks>[1.3.5]</remarks>
    ''' <version>1.3.5</version>
    ''' <history>
    '''    [1.3.5]    2005/03/27
    '''    [1.3.5]    2005/04/15    新規サービス選択対応
    ''' </history>
    Private Sub AddExternalUseDetailToTotal(ByVal detail As DetailInfo _
            , ByRef total As TotalInfo, ByVal yyyymm As String)
        If Not detail.IsSyoguKsn AndAlso Not detail.IsTokuteiSyoguKsn AndAlso Not detail.IsBaseupSienKsn Then
            '外部利用事業所以外の明細を求める
            Dim detailWk1 As DetailInfo = detail

            ' Looks through all stored items in key order for the first one whose service code is
            ' not an external supply code, and uses the current item if there is none. That item's
            ' supply limit type, not the current item's, chooses the branch below.
            For Each detailWk2 As DetailInfo In detailList.Values
                If Not IsExternalServiceSupplyServiceCode(detailWk2.GetServiceCode, yyyymm) Then
                    detailWk1 = detailWk2
                    Exit For
                End If
            Next

            If detailWk1.GetCareService().GetControlConfiguration() _
                    .GetSupplyLimitType().Equals("1") Then
                ' Within the managed branch, the current item's own supply limit type decides
                ' whether its units go to the external supply management total or to the
                ' outside-management total.
                If detail.GetCareService().GetControlConfiguration() _
                        .GetSupplyLimitType().Equals("1") Then

                    '総合情報の外部利用限度額管理単位数に明細情報の単位数を加算します。
                    total.SetExternalSupplyManagement(detail.GetServiceUnitage + _
                            total.GetExternalSupplyManagement)
                Else

                    '総合情報の単位数限度額管理対象外に明細情報の単位数を加算します。
                    total.SetUnitsLimitAmountManagementOff(detail.GetServiceUnitage + _
                        total.GetUnitsLimitAmountManagementOff())
                End If


                '公費情報分だけ繰り返す
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount

                    If detail.GetCareService().GetControlConfiguration() _
                            .GetSupplyLimitType().Equals("1") Then

                        ' Each slot follows the current item's supply limit type, and every slot
                        ' value is also passed to SetNewPublicExpenseUnitsLimitAmountManagement.
                        total.SetPublicExpenseUnitsLimitAmountManagement(detail. _
                                    GetPublicExpenseServiceUnitage(j) + _
                                    total.GetPublicExpenseUnitsLimitAmountManagement(j), j)

                    Else
                        total.SetPublicExpenseUnitsLimitAmountManagementOff(detail.GetPublicExpenseServiceUnitage(j) + _
                               total.GetPublicExpenseUnitsLimitAmountManagementOff(j), j)
                    End If
                    '新規事業所設定時の公費単位数を加算します。
                    total.SetNewPublicExpenseUnitsLimitAmountManagement(detail.GetPublicExpenseServiceUnitage(j), j)

                Next
            Else

                '総合情報の総単位数に明細情報の単位数を加算します
                total.SetTotalUnitage(detail.GetServiceUnitage + total.GetTotalUnitage())

                '総合情報の公費情報の単位数に明細情報の公費単位数を加算します。
                For j As Short = 1 To DetailInfo.PublicExpenseMaxCount

                    ' When the chosen item is not under supply limit management, the units go to
                    ' the plain totals, as in AddDetailToTotal.
                    total.SetPublicExpenseUnitPrice(detail.GetPublicExpenseServiceUnitage(j) + _
                        total.GetPublicExpenseUnitPrice(j), j)

                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' 地域単価を求めます
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <param name="total">総合情報</param>
    ''' <param name="detail">明細情報</param>
    ''' <returns>単価</returns>
    ''' <remarks></remarks>
    Private Function GetServiceAreaUnitPrice(ByVal basic As BasicInfo, ByRef total As TotalInfo, ByRef detail As DetailInfo) As Integer

        ' Walks the login office's services for the month and style and returns the first price
        ' found. It returns 0 when no office service matches.
        Dim serviceGroup As IList = OfficeLedger.GetInstance().GetLoginOffice().GetOfficeServices(basic.GetServiceYmm, basic.GetStyleNo)
        Dim areaMaster As AreaPriceMaster

        For Each officeService As OfficeService In serviceGroup

            Select Case basic.GetStyleNo()
                Case "03", "14", "27", "28"

                    ' For nested styles, only the office service with the detail's kind is used.
                    If Not officeService.GetServiceKindCode.Equals(detail.GetServiceKindCode()) Then
                        Continue For
                    End If

                    Select Case officeService.GetServiceKindCode
                        Case "A2", "A3", "A4", "A6", "A7", "A8", "A9", "AA", "AB", "AC", "AD", "AE"

                            ' For these kinds the price comes from the area price master for the
                            ' insurer number and the user address.
                            areaMaster = ServiceMaster.GetInstance().GetAreaPriceMaster(basic.GetInsuranceNo, _
                                        detail.GetUserAddress, officeService.GetServiceKindCode, basic.GetServiceYmm)

                            Return areaMaster.GetUnitPrice()

                        Case "AF"

                            Dim loginOfficeService As OfficeService = OfficeLedger.GetInstance().GetLoginOffice.GetOfficeService(officeService.GetServiceKindCode(), basic.GetServiceYmm)

                            ' Kind AF uses a separate master lookup that also takes the login
                            ' office's area type.
                            areaMaster = ServiceMaster.GetInstance() _
                                .GetAFAreaPriceMaster(basic.GetInsuranceNo, detail.GetUserAddress, _
                                                      officeService.GetServiceKindCode(), basic.GetServiceYmm, loginOfficeService.GetAreaType)

                            ' For payroll type code 70 the unit price is replaced by the service
                            ' unit price master's value for the office area type.
                            If areaMaster IsNot Nothing AndAlso "70".Equals(areaMaster.GetPayrollTypeCode()) Then
                                Dim unitPriceAF As Integer = ControlMaster.ServiceUnitPriceMaster.GetInstance().GetAreaUnitPrice(officeService.GetServiceKindCode(), loginOfficeService.GetAreaType(), basic.GetServiceYmm())
                                areaMaster.SetUnitPrice(unitPriceAF)
                            End If

                            ' If the AF lookup finds nothing, the loop goes on to the next office
                            ' service, which the kind filter then skips.
                            If areaMaster IsNot Nothing Then Return areaMaster.GetUnitPrice()

                        Case Else
                            ' Any other kind uses the service unit price master by kind and office
                            ' area type.
                            Return ControlMaster.ServiceUnitPriceMaster.GetInstance() _
                                .GetAreaUnitPrice(detail.GetServiceKindCode(), _
                                                  officeService.GetAreaType(), _
                                                  basic.GetServiceYmm)
                    End Select

                Case Else

                    ' Other styles match the total's kind rather than the detail's. A total with
                    ' no kind set matches nothing and gets 0.
                    If officeService.GetServiceKindCode.Equals(total.GetServiceKindCode()) Then
                        Return ControlMaster.ServiceUnitPriceMaster.GetInstance().GetAreaUnitPrice(total.GetServiceKindCode(), officeService.GetAreaType(), _
                                    basic.GetServiceYmm())
                    End If
            End Select
        Next
        Return 0

    End Function

#End Region

#Region "チェック処理"

    ''' <summary>
    ''' 重複のチェック
    ''' </summary>
    ''' <param name="checkService">サービスマスタ</param>
    ''' <remarks></remarks>
    Private Sub CheckDetailRepetition(ByVal checkService As CareService)
        ' Only adder-type services are checked for duplicates. A plain service returns early and
        ' may be entered more than once.
        Try
            If checkService.IsSyoguksn OrElse checkService.IsTokuteiSyoguksn OrElse checkService.IsBaseupSienKsn Then
                Return
            End If

            '加算サービス以外は重複チェックを行わない
            If Not checkService.GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") Then
                ' Office division and scale division both "2" count as an adder; either one alone
                ' does not.
                If Not checkService.GetSearchConfiguration().GetOfficedivision().Equals("2") OrElse Not checkService.GetSearchConfiguration().GetScaledivision().Equals("2") Then
                    If Not checkService.GetSearchConfiguration().GetAreaivision().Equals("2") _
                        AndAlso checkService.GetSearchConfiguration().GetSybsgsn().Equals("0") _
                        AndAlso checkService.GetSearchConfiguration().GetSmbldgsn().Equals("0") _
                        AndAlso Not checkService.GetSearchConfiguration().GetKansenTiaou().Equals("2") _
                        AndAlso Not checkService.GetSearchConfiguration().GetIkouMitei().Equals("1") _
                        AndAlso Not checkService.GetSearchConfiguration().GetTokuteiV().Equals("2") _
                        AndAlso Not checkService.GetSearchConfiguration().GetSeikatuRiha().Equals("2") _
                        AndAlso Not checkService.GetSearchConfiguration().GetKaigoKansenTokurei().Equals("2") _
                        AndAlso Not checkService.GetSearchConfiguration().GetKaigoKsyouService().Equals("2") _
                        AndAlso Not checkService.GetSearchConfiguration().GetKaigoSatelliteTaisei().Equals("2") Then
                        ' The plan flag counts as an adder only for kinds 17 and 67.
                        If Not checkService.GetSearchConfiguration().GetKaigoGyomuKeikakuMisakutei().Equals("2") _
                            OrElse (Not DirectCast(checkService, Service).GetServiceKindCode().Equals("17") _
                                    AndAlso Not DirectCast(checkService, Service).GetServiceKindCode().Equals("67")) Then
                            Return
                        End If
                    End If
                End If
            End If

            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                If Not detail.IsSyoguKsn _
                    AndAlso Not detail.IsTokuteiSyoguKsn _
                    AndAlso Not detail.IsBaseupSienKsn _
                    AndAlso DirectCast(checkService, Service).GetServiceKindCode().Equals(detail.GetServiceKindCode()) _
                    AndAlso DirectCast(checkService, Service).GetServiceItemCode().Equals(detail.GetServiceItemCode()) Then
                    ' An existing ordinary item with the same kind and item code raises WKB040,
                    ' with both codes in the message.
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB040", New String() {DirectCast(checkService, Service).GetServiceKindCode(), _
                                                              DirectCast(checkService, Service).GetServiceItemCode()}).GetMessage(), _
                        New System.Exception)
                End If
            Next

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 加算に対応する基本サービスの存在チェック
    ''' </summary>
    ''' <param name="checkService">サービスマスタ</param>
    ''' <remarks></remarks>
    Private Sub CheckDetailExit(ByVal checkService As CareService)
        ' For kinds 17 and 67 with the special area, office division or area division adder,
        ' requires a base item of the same kind.
        Try
            If checkService.IsSyoguksn OrElse checkService.IsTokuteiSyoguksn OrElse checkService.IsBaseupSienKsn Then
                Return
            End If

            If DirectCast(checkService, Service).GetServiceKindCode().Equals("17") OrElse _
                DirectCast(checkService, Service).GetServiceKindCode().Equals("67") Then
                If checkService.GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") OrElse _
                    checkService.GetSearchConfiguration().GetOfficedivision().Equals("2") OrElse _
                    checkService.GetSearchConfiguration().GetAreaivision().Equals("2") Then

                    For i As Integer = 0 To Me.detailList.Count - 1
                        Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                        If Not detail.IsSyoguKsn _
                            AndAlso Not detail.IsTokuteiSyoguKsn _
                            AndAlso Not detail.IsBaseupSienKsn Then
                            ' The base item code is "10" followed by the third and fourth
                            ' characters of the adder's item code. Example: "5612" requires
                            ' "1012". An item code shorter than four characters makes Substring
                            ' throw.
                            Dim baseItemCode As String = "10" & DirectCast(checkService, Service).GetServiceItemCode().Substring(2, 2)
                            If DirectCast(checkService, Service).GetServiceKindCode().Equals(detail.GetServiceKindCode()) _
                                AndAlso detail.GetServiceItemCode().Equals(baseItemCode) Then
                                Return
                            End If
                        End If
                    Next

                    ' WKB064 names the kind and the base item code that was missing.
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB064", New String() {DirectCast(checkService, Service).GetServiceKindCode(), _
                                                              "10" & DirectCast(checkService, Service).GetServiceItemCode().Substring(2, 2)}).GetMessage(), _
                        New System.Exception)
                End If
            End If

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 基本情報によるサービスのチェック
    ''' </summary>
    ''' <param name="checkService">サービスマスタ</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckWithBasicInfo(ByVal checkService As CareService, ByVal basic As BasicInfo)
        ' Addition services are not checked. Remarks conditions 05 and 24 need a discontinuance
        ' reason or a leaving-hospital date, depending on the kind. Welfare equipment lending with
        ' certain adders needs a start date in the service month.
        Try
            If checkService.IsSyoguksn OrElse checkService.IsTokuteiSyoguksn OrElse checkService.IsBaseupSienKsn Then
                Return
            End If

            If DirectCast(checkService, Service).GetRemarksCondition() = "05" OrElse _
                DirectCast(checkService, Service).GetRemarksCondition() = "24" Then

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("13") _
                    AndAlso DirectCast(checkService, Service).GetRemarksCondition().Equals("05") _
                    AndAlso Not basic.GetDiscontinuaranceReason().Equals("4") Then
                    ' Kind 13 with condition 05 hits WKB031 first, so WKN161 is never reached for
                    ' that case.
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB031").GetMessage(), New System.Exception)
                End If

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("13") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("76") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("77") Then
                    If Not basic.GetDiscontinuaranceReason().Equals("4") Then
                        ' UI.InvalidDataException is not an InvoiceException, so it passes through
                        ' this method's Catch unchanged.
                        Throw New UI.InvalidDataException("WKN161")
                    End If
                End If

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("32") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("33") Then
                    ' For kinds 32 and 33 an empty leaving-hospital date fails here, before the
                    ' Substring below could run on it.
                    If basic.GetLeavingHospitalYmd().Equals(String.Empty) Then
                        Throw New UI.InvalidDataException("WKN162")
                    End If
                End If

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("32") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("33") Then
                    ' Compares the date's year and month with the service month as text. A
                    ' leaving-hospital month after the service month raises WKN162.
                    If basic.GetLeavingHospitalYmd().Substring(0, 6).CompareTo(basic.GetServiceYmm()) > 0 Then
                        Throw New UI.InvalidDataException("WKN162")
                    End If
                End If

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("51") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("54") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("52") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("55") Then
                    ' For kinds 51, 52, 54 and 55 an empty leaving-hospital date fails here,
                    ' before the Substring below.
                    If basic.GetLeavingHospitalYmd().Equals(String.Empty) Then
                        Throw New UI.InvalidDataException("WKN163")
                    End If
                End If

                If DirectCast(checkService, Service).GetServiceKindCode().Equals("51") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("54") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("52") OrElse _
                    DirectCast(checkService, Service).GetServiceKindCode().Equals("55") Then
                    ' A leaving-hospital month after the service month raises WKN163.
                    If basic.GetLeavingHospitalYmd().Substring(0, 6).CompareTo(basic.GetServiceYmm()) > 0 Then
                        Throw New UI.InvalidDataException("WKN163")
                    End If
                End If
            End If

            '福祉用具貸与の場合、開始年月日をチェックする
            If ServiceKindMaster.GetInstance().GetServiceKind(DirectCast(checkService, Service).GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo()).IsLendWelfareEquipment() _
                AndAlso checkService.GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") Then
                ' An empty start date fails first, which keeps Substring from running on it.
                ' Otherwise the start date's year and month must equal the service month.
                If basic.GetStartYmd().Equals(String.Empty) OrElse Not basic.GetStartYmd().Substring(0, 6).Equals(basic.GetServiceYmm()) Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB013").GetMessage(), New System.Exception)
                End If
            End If

            If ServiceKindMaster.GetInstance().GetServiceKind(DirectCast(checkService, Service).GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo()).IsLendWelfareEquipment() _
                AndAlso checkService.GetSearchConfiguration().GetOfficedivision().Equals("2") Then
                ' Same start-month rule, raising WKB062 for the office division adder.
                If basic.GetStartYmd().Equals(String.Empty) OrElse Not basic.GetStartYmd().Substring(0, 6).Equals(basic.GetServiceYmm()) Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB062").GetMessage(), New System.Exception)
                End If
            End If

            If ServiceKindMaster.GetInstance().GetServiceKind(DirectCast(checkService, Service).GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo()).IsLendWelfareEquipment() _
                AndAlso checkService.GetSearchConfiguration().GetAreaivision().Equals("2") Then
                ' Same start-month rule, raising WKB063 for the area division adder.
                If basic.GetStartYmd().Equals(String.Empty) OrElse Not basic.GetStartYmd().Substring(0, 6).Equals(basic.GetServiceYmm()) Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB063").GetMessage(), New System.Exception)
                End If
            End If

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 必須のチェック
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckIndispensable(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Try
            If detail.IsSyoguKsn OrElse detail.IsTokuteiSyoguKsn OrElse detail.IsBaseupSienKsn Then
                Return
            End If

            ' Kind and item code are passed into each message below.
            Dim messageArgs() As String = {detail.GetServiceKindCode(), detail.GetServiceItemCode()}

            '福祉用具の商品コード
            If DirectCast(detail.GetCareService(), Service).GetRemarksCondition().Equals("06") Then
                ' From the threshold month on, the welfare tools code must fit the pattern and
                ' must not be the all-nines placeholder. In the earlier window only the pattern is
                ' checked, and before that nothing is.
                If basic.GetServiceYmm().CompareTo("201806") >= 0 Then
                    Dim welfareTools As String = detail.GetRecapitulationWelfareTools()
                    ' Five uppercase letters or digits, a hyphen, then six. Example:
                    ' "AB123-45CD67" passes, while lowercase letters or missing digits fail.
                    If Not Regex.IsMatch(welfareTools, "^[A-Z0-9]{5}-[A-Z0-9]{6}$") OrElse welfareTools.Equals("99999-999999") Then
                        Throw New InvoiceException( _
                            Util.Resource.UIMessageResource.GetInstance() _
                            .GetUIMessage("WKB073", messageArgs).GetMessage(), "警告", New System.Exception)
                    End If
                ElseIf basic.GetServiceYmm().CompareTo("201806") < 0 _
                    AndAlso basic.GetServiceYmm().CompareTo("201710") >= 0 _
                    AndAlso Not Regex.IsMatch(detail.GetRecapitulationWelfareTools(), "^[A-Z0-9]{5}-[A-Z0-9]{6}$") Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB043", messageArgs).GetMessage(), "警告", New System.Exception)
                End If
            End If

            '多床室
            If DirectCast(detail.GetCareService(), Service).GetRemarksCondition().Equals("11") _
                AndAlso detail.GetRecapitulationMultiFloorRoom().Equals(String.Empty) Then
                ' Remarks condition 11 needs a multi-floor room value.
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB059", messageArgs).GetMessage(), New System.Exception)
            End If

            If basic.GetServiceYmm().CompareTo("201804") >= 0 _
                AndAlso DirectCast(detail.GetCareService(), Service).GetServiceKindCode().Equals("53") _
                AndAlso DirectCast(detail.GetCareService(), Service).GetRemarksCondition().Equals("11") _
                AndAlso detail.GetRecapitulationDate().Equals(String.Empty) Then
                ' Kind 53 with condition 11 needs a date from the threshold month on.
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WK0045", messageArgs).GetMessage(), New System.Exception)
            End If

            If DirectCast(detail.GetCareService(), Service).GetRemarksCondition().Equals("19") _
                AndAlso detail.GetRecapitulationDate().Equals(String.Empty) Then
                ' Remarks condition 19 always needs a date.
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WK0045", messageArgs).GetMessage(), New System.Exception)
            End If

        Catch exp As InvoiceException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 単位数のチェック
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckUnitage(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        ' Rejects a negative entered unitage where the master unitage is not negative, and an
        ' entered unitage above GetSyntheticUnit unless one of the exemptions below applies.
        Try
            If detail.IsSyoguKsn OrElse detail.IsTokuteiSyoguKsn OrElse detail.IsBaseupSienKsn Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetSybsgsn() = "0" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetSmbldgsn() = "0" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetIkouMitei() <> "1" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetSeikatuRiha() <> "2" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetKaigoKsyouService() <> "2" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetKaigoSatelliteTaisei() <> "2" _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetKaigoGyomuKeikakuMisakutei() <> "2" Then
                If Not detail.GetServiceKindCode().Equals("17") OrElse Not detail.GetServiceKindCode().Equals("67") Then
                    ' WKB035 when the master allows only 0 or more units but the item holds a
                    ' negative value.
                    If DirectCast(detail.GetCareService(), Service).GetUnitage() >= 0 AndAlso detail.GetUnitage() < 0 Then
                        Throw New InvoiceException( _
                            Util.Resource.UIMessageResource.GetInstance() _
                            .GetUIMessage("WKB035").GetMessage(), New System.Exception)
                    End If
                End If
            End If

            ' Conditions 01, the listed adders and unitage type 04 are exempt from the
            ' synthetic-unit ceiling.
            If DirectCast(detail.GetCareService(), Service).GetRemarksCondition().Equals("01") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetOfficedivision().Equals("2") _
                AndAlso detail.GetCareService().GetSearchConfiguration().GetScaledivision().Equals("2") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetAreaivision().Equals("2") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetKansenTiaou().Equals("2") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetTokuteiV().Equals("2") Then
                Return
            End If

            If detail.GetCareService().GetSearchConfiguration().GetKaigoKansenTokurei().Equals("2") Then
                Return
            End If

            If DirectCast(detail.GetCareService(), Service).GetUnitageType().Equals("04") Then
                Return
            End If

            '合成単位数を超える場合
            If GetSyntheticUnit(detail.GetCareService(), basic) < detail.GetUnitage() Then
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB034").GetMessage(), New System.Exception)
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 限度回数のチェック
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckLimitCount(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Try
            If detail.IsSyoguKsn OrElse detail.IsTokuteiSyoguKsn OrElse detail.IsBaseupSienKsn Then
                Return
            End If

            ' Ordinary kinds compare counts with the limit, while municipality-benefit kinds
            ' compare units with the same GetLimitCount value.
            If Not basic.GetOffice().GetOfficeService(detail.GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo()).GetServiceKind().IsMunicipalityBenefit() Then
                Dim limitCount As Integer = GetLimitCount(detail.GetCareService(), basic)
                ' Non-short-circuit Or evaluates every slot. The service count or any slot count
                ' above the limit raises WKB030.
                If detail.GetServiceCount() > limitCount _
                    Or detail.GetPublicExpenseCount(1) > limitCount _
                    Or detail.GetPublicExpenseCount(2) > limitCount _
                    Or detail.GetPublicExpenseCount(3) > limitCount Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB030").GetMessage(), New System.Exception)
                End If
            Else
                Dim limitUnitage As Integer = GetLimitCount(detail.GetCareService(), basic)
                ' For municipality benefits the units, or any slot's units, above the limit raise
                ' WKB049.
                If detail.GetServiceUnitage() > limitUnitage _
                    Or detail.GetPublicExpenseServiceUnitage(1) > limitUnitage _
                    Or detail.GetPublicExpenseServiceUnitage(2) > limitUnitage _
                    Or detail.GetPublicExpenseServiceUnitage(3) > limitUnitage Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB049").GetMessage(), New System.Exception)
                End If
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 日数のチェック
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckDays(ByVal basic As BasicInfo)
        ' Sums service counts into two buckets over the ordinary items: overnight types 1 and 3,
        ' and day type 2 items except service condition 05. Each bucket has its own ceiling.
        Dim serviceDays As Integer = 0
        Dim overnightDays As Integer = 0
        Try
            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                If Not detail.IsSyoguKsn AndAlso Not detail.IsTokuteiSyoguKsn AndAlso Not detail.IsBaseupSienKsn Then
                    If detail.GetCareService().GetControlConfiguration().GetOvernightType().Equals("1") OrElse _
                        detail.GetCareService().GetControlConfiguration().GetOvernightType().Equals("3") Then
                        overnightDays += detail.GetServiceCount()
                    ElseIf detail.GetCareService().GetControlConfiguration().GetServiceDayType().Equals("2") _
                        AndAlso Not detail.GetCareService().GetControlConfiguration().GetServiceCondition().Equals("05") Then
                        serviceDays += detail.GetServiceCount()
                    End If
                End If
            Next

            '計算期間を超える場合
            If basic.GetCalcPriod() < serviceDays Then
                ' Example: a calculation period of 30 against counts of 20 and 12 gives 32 and
                ' raises WKB015. The message names the first item's kind whatever item caused the
                ' excess.
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB015", New String() {CType(Me.detailList.GetByIndex(0), DetailInfo).GetServiceKindCode(), _
                                                          basic.GetCalcPriod().ToString()}).GetMessage(), _
                    New System.Exception)
            End If

            '外泊日数を超える場合
            If basic.GetStayingOutOvernightDays() < overnightDays Then
                ' The overnight sum must not exceed basic's staying-out days.
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB016", New String() {CType(Me.detailList.GetByIndex(0), DetailInfo).GetServiceKindCode(), _
                                                          basic.GetStayingOutOvernightDays().ToString()}).GetMessage(), _
                    New System.Exception)
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 公費日数のチェック
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckPublicExpenseDays(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Try
            If detail.IsSyoguKsn OrElse detail.IsTokuteiSyoguKsn OrElse detail.IsBaseupSienKsn Then
                Return
            End If

            Dim publicDays As Short

            'サービス回数を超える公費日数
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Each slot's public expense count must not exceed the item's service count;
                ' WKB036 names the slot number.
                If detail.GetServiceCount() < detail.GetPublicExpenseCount(i) Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB036", New String() {i.ToString()}).GetMessage(), New System.Exception)
                End If
            Next

            ' The equality check below is skipped when the user's IsLifeInsurance is false or any
            ' listed adder flag is set.
            If Not basic.GetUser().IsLifeInsurance() _
                OrElse detail.GetCareService().GetSearchConfiguration().GetSpecialAreaAdder().Equals("2") _
                OrElse (detail.GetCareService().GetSearchConfiguration().GetOfficedivision().Equals("2") _
                        AndAlso detail.GetCareService().GetSearchConfiguration().GetScaledivision().Equals("2")) _
                OrElse detail.GetCareService().GetSearchConfiguration().GetAreaivision().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetSybsgsn().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetSmbldgsn().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetKansenTiaou().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetTokuteiV().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetKaigoKansenTokurei().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetIkouMitei().Equals("1") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetSeikatuRiha().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetKaigoKsyouService().Equals("2") _
                OrElse detail.GetCareService().GetSearchConfiguration().GetKaigoSatelliteTaisei().Equals("2") _
                OrElse (detail.GetCareService().GetSearchConfiguration().GetKaigoGyomuKeikakuMisakutei().Equals("2") _
                        AndAlso (detail.GetServiceKindCode().Equals("17") OrElse detail.GetServiceKindCode().Equals("67"))) Then
                Return
            End If

            '生活保護の公費日数の合計
            publicDays = 0
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Adds up slots whose law number is 12 or 54. Example: service count 10 with those
                ' slots at 6 and 4 passes, while 6 and 3 raises WKN050.
                If basic.GetLawNo(i).Equals("12") OrElse basic.GetLawNo(i).Equals("54") Then
                    publicDays = publicDays + detail.GetPublicExpenseCount(i)
                End If
            Next

            If detail.GetServiceCount() <> publicDays Then
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKN050").GetMessage(), New System.Exception)
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 公費単位数のチェック
    ''' </summary>
    ''' <param name="detail">明細情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckPublicExpenseServiceUnitage(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Try
            If detail.IsSyoguKsn OrElse detail.IsTokuteiSyoguKsn OrElse detail.IsBaseupSienKsn Then
                Return
            End If

            Dim publicUnitage As Long

            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' For ordinary services a slot's units must stay within the item's units. When the
                ' master unitage is negative the direction is reversed, so the slot must not be
                ' smaller.
                If detail.GetCareService().GetSearchConfiguration().GetSybsgsn().Equals("0") _
                    AndAlso detail.GetCareService().GetSearchConfiguration().GetSmbldgsn().Equals("0") _
                    AndAlso Not detail.GetCareService().GetSearchConfiguration().GetSeikatuRiha().Equals("2") _
                    AndAlso Not detail.GetCareService().GetSearchConfiguration().GetIkouMitei().Equals("1") _
                    AndAlso Not detail.GetCareService().GetSearchConfiguration().GetKaigoKsyouService().Equals("2") _
                    AndAlso Not detail.GetCareService().GetSearchConfiguration().GetKaigoSatelliteTaisei().Equals("2") Then
                    If Not detail.GetCareService().GetSearchConfiguration().GetKaigoGyomuKeikakuMisakutei().Equals("2") _
                        OrElse (Not detail.GetServiceKindCode().Equals("17") AndAlso Not detail.GetServiceKindCode().Equals("67")) Then
                        If DirectCast(detail.GetCareService(), Service).GetUnitage() < 0 Then
                            If detail.GetServiceUnitage() > detail.GetPublicExpenseServiceUnitage(i) Then
                                Throw New InvoiceException( _
                                    Util.Resource.UIMessageResource.GetInstance() _
                                    .GetUIMessage("WKB038").GetMessage(), New System.Exception)
                            End If
                        ElseIf detail.GetServiceUnitage() < detail.GetPublicExpenseServiceUnitage(i) Then
                            Throw New InvoiceException( _
                                Util.Resource.UIMessageResource.GetInstance() _
                                .GetUIMessage("WKB038").GetMessage(), New System.Exception)
                        End If
                    End If
                End If
            Next

            ' The law number sum check runs only when IsLifeInsurance is true and
            ' IsLifeInsuranceMore is false.
            If Not basic.GetUser().IsLifeInsurance() OrElse basic.IsLifeInsuranceMore() Then
                Return
            End If

            '生活保護の公費単位数の合計
            publicUnitage = 0
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                If basic.GetLawNo(i).Equals("12") OrElse basic.GetLawNo(i).Equals("54") Then
                    publicUnitage += detail.GetPublicExpenseServiceUnitage(i)
                End If
            Next

            ' The item's units must equal the sum of its law 12 and 54 slots, or WKN051 is raised.
            If detail.GetServiceUnitage() <> publicUnitage Then
                Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKN051").GetMessage(), New System.Exception)
            End If

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' サービス種類ごとの総単位数のチェック
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckTotalServiceUnitage(ByVal basic As BasicInfo) Implements IDetailInfoInvoice.CheckTotalServiceUnitage
        ' Per kind, the item units and each slot's units must be 0 or more and at most 999999, and
        ' their combined sum must be at least 1.
        Try
            '0:単位数、1～3:公費単位数
            Dim unitageHT(DetailInfo.PublicExpenseMaxCount) As Hashtable

            For i As Integer = 0 To unitageHT.Length - 1
                unitageHT(i) = New Hashtable
            Next

            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                If Not detail.IsSyoguKsn AndAlso Not detail.IsTokuteiSyoguKsn AndAlso Not detail.IsBaseupSienKsn Then
                    ' The first item of a kind sets the starting value in each table.
                    If Not unitageHT(0).ContainsKey(detail.GetServiceKindCode()) Then
                        unitageHT(0).Add(detail.GetServiceKindCode(), detail.GetServiceUnitage())
                        For j As Short = 1 To DetailInfo.PublicExpenseMaxCount
                            unitageHT(j).Add(detail.GetServiceKindCode(), detail.GetPublicExpenseServiceUnitage(j))
                        Next
                    Else
                        ' The Hashtable value is replaced by removing and re-adding the key.
                        Dim unitage As Long = CLng(unitageHT(0).Item(detail.GetServiceKindCode()))
                        unitageHT(0).Remove(detail.GetServiceKindCode())
                        unitageHT(0).Add(detail.GetServiceKindCode(), unitage + detail.GetServiceUnitage())
                        For j As Short = 0 To DetailInfo.PublicExpenseMaxCount
                            Dim publicUnitage As Long = CLng(unitageHT(j).Item(detail.GetServiceKindCode()))
                            unitageHT(j).Remove(detail.GetServiceKindCode())
                            unitageHT(j).Add(detail.GetServiceKindCode(), publicUnitage + detail.GetPublicExpenseServiceUnitage(j))
                        Next
                    End If
                End If
            Next

            'サービス種類の並び替え
            Dim serviceKindList As New ArrayList
            For Each serviceKindCode As String In unitageHT(0).Keys
                serviceKindList.Add(serviceKindCode)
            Next
            ' Sorting makes errors report the lowest kind code first.
            serviceKindList.Sort()

            For i As Integer = 0 To serviceKindList.Count - 1
                Dim messageArgs() As String = {serviceKindList(i).ToString()}
                Dim totalUnitage As Long = 0
                For j As Integer = 0 To DetailInfo.PublicExpenseMaxCount
                    ' A negative units or slot value raises WKB017 for that kind.
                    If CLng(unitageHT(j).Item(serviceKindList(i))) < 0 Then
                        Throw New InvoiceException( _
                            Util.Resource.UIMessageResource.GetInstance() _
                            .GetUIMessage("WKB017", messageArgs).GetMessage(), New System.Exception)
                    End If
                    ' A value above 999999 raises WKB018.
                    If CLng(unitageHT(j).Item(serviceKindList(i))) > 999999 Then
                        Throw New InvoiceException( _
                            Util.Resource.UIMessageResource.GetInstance() _
                            .GetUIMessage("WKB018", messageArgs).GetMessage(), New System.Exception)
                    End If
                    totalUnitage += CLng(unitageHT(j).Item(serviceKindList(i)))
                Next
                ' A kind whose units and slots add up to less than 1 also raises WKB017.
                If totalUnitage < 1 Then
                    Throw New InvoiceException( _
                        Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB017", messageArgs).GetMessage(), New System.Exception)
                End If
            Next

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' 明細の連番を振り直します。
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSeqNo()
        ' Restores the rule that the item at index i carries seq i+1. The removal methods call
        ' this after deleting.
        For i As Integer = 0 To Me.detailList.Count - 1
            CType(Me.detailList.GetByIndex(i), DetailInfo).SetDetailSeq(i + 1)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' 外部利用の上限値取得処理
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <param name="serviceKindCode">サービス種類コード</param>
    ''' <returns>上限値</returns>
    ''' <remarks></remarks>
    Private Function GetExternalSupplyUpperBound(ByVal basic As BasicInfo, ByVal serviceKindCode As String) As Integer

        ' Looks up the external limit by basic's care state first.
        Dim result As Integer = ExternalServiceKindPayLimitMaster.GetInstance() _
            .GetExternalServiceUnitage(serviceKindCode, basic.GetCareStateCode(), basic.GetServiceYmm)

        If result > 0 Then
            Return result
        Else
            ' When that yields 0 or less, it retries with the user's care state at the start of
            ' the service month. It returns 0 when there is no such state.
            Dim careState As Business.Ledger.MUser.TO.UserCareState = _
            basic.GetUser().GetUserCareStateByStartOfMonth(basic.GetServiceYmm)

            If careState Is Nothing Then
                Return 0
            Else
                Return ExternalServiceKindPayLimitMaster.GetInstance() _
                    .GetExternalServiceUnitage(serviceKindCode, careState.GetCareStateCode(), basic.GetServiceYmm())
            End If
        End If
    End Function

#Region "加算単位数の計算"

    ''' <summary>
    ''' 処遇改善加算の単位数を計算します。
    ''' </summary>
    ''' <param name="params">0:単位数、1:加算率(千分率)、2:割合(百分率)</param>
    ''' <returns>単位数</returns>
    ''' <remarks></remarks>
    Private Function CalculateSyoguksn(ByVal ParamArray params() As Integer) As Integer
        ' Expects three values: units, rate in thousandths, percentage. A rate or percentage of 0
        ' or less counts as 1000 or 100, which makes that step a no-op. Rounding happens after
        ' each step. Example: 10000 at 137 gives 1370, and at 90 percent 1233.
        Try
            If params(1) <= 0 Then
                params(1) = 1000
            End If

            Dim unitage As Double = Util.MathUtil.ToHalfAjust(params(0) * params(1) / 1000, 0)

            If params(2) <= 0 Then
                params(2) = 100
            End If

            Return CInt(Util.MathUtil.ToHalfAjust(unitage * params(2) / 100, 0))
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 特定処遇改善加算の単位数を計算します。
    ''' </summary>
    ''' <param name="params">0:単位数、1:加算率(千分率)</param>
    ''' <returns>単位数</returns>
    ''' <remarks></remarks>
    Private Function CalculateTktSyoguksn(ByVal ParamArray params() As Integer) As Integer
        ' Expects units and a rate in thousandths; a rate of 0 or less counts as 1000. Example:
        ' 10000 at 63 gives 630.
        Try
            If params(1) <= 0 Then
                params(1) = 1000
            End If

            Return CInt(Util.MathUtil.ToHalfAjust(params(0) * params(1) / 1000, 0))
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' ベースアップ等支援加算の単位数を計算します。
    ''' </summary>
    ''' <param name="params">0:単位数、1:加算率(千分率)</param>
    ''' <returns>単位数</returns>
    ''' <remarks></remarks>
    Private Function CalculateBaseUpksn(ByVal ParamArray params() As Integer) As Integer
        ' Same formula as CalculateTktSyoguksn. Example: 10000 at 24 gives 240.
        Try
            If params(1) <= 0 Then
                params(1) = 1000
            End If

            Return CInt(Util.MathUtil.ToHalfAjust(params(0) * params(1) / 1000, 0))
        Catch exp As BusinessException
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' 取引量単位数を加算するかを判断します。
    ''' 施設種類判断の場合、総単位数が最大の施設種類のみ加算します。
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <param name="syoguksn">加算明細</param>
    ''' <returns>True:加算する False:加算しない</returns>
    ''' <remarks></remarks>
    Private Function IsTradingVolumeForSyoguksn(ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As Boolean
        ' Both facility flags must hold for the restriction below; any other addition item always
        ' gets the trading volume. The total for the item's kind must already exist in
        ' totalInvoice.
        If syoguksn.GetCareService().IsFacilityTypeSyoguksnByServiceKindCode() And syoguksn.GetCareService().IsFacilityTypeSyoguksnByFacilityType() Then
            Dim total As TotalInfo = totalInvoice.GetTotal(DirectCast(syoguksn.GetCareService(), Service).GetServiceKindCode())
            Dim detailList As IList = GetDetailList()
            Dim totalUnitage As Long = 0
            Dim facilityType As String = ""
            Dim facilityTypeList As New ArrayList
            Dim facilityUnitageList As New SortedList

            '施設種類の一覧
            For i As Integer = 0 To detailList.Count - 1
                facilityType = CType(detailList(i), DetailInfo).GetCareService().GetSearchConfiguration().GetFacilityType()
                If Not facilityTypeList.Contains(facilityType) Then
                    facilityTypeList.Add(facilityType)
                End If
            Next

            '施設種類ごとの総単位数
            For i As Integer = 0 To facilityTypeList.Count - 1
                facilityType = CStr(facilityTypeList(i))
                Dim unitage As Long = total.GetTotalUnitageFacilityType(facilityType)
                Dim limitUnitage As Long = total.GetUnitsLimitAmountManagementFacilityType(facilityType)
                Dim limitOffUnitage As Long = total.GetUnitsLimitAmountManagementOffFacilityType(facilityType)
                ' Each facility type's total comes from totalInvoice.CalcTotalUnitage, using that
                ' type's units, managed units and outside-management units.
                totalUnitage = totalInvoice.CalcTotalUnitage(total, basic, unitage, limitUnitage, limitOffUnitage)
                If Not facilityUnitageList.ContainsKey(facilityType) Then
                    facilityUnitageList.Add(facilityType, totalUnitage)
                End If
            Next

            facilityType = syoguksn.GetCareService().GetSearchConfiguration().GetFacilityType()
            ' The addition item's own facility type is taken out and compared with all the others.
            totalUnitage = CLng(facilityUnitageList.Item(facilityType))
            facilityUnitageList.Remove(facilityType)

            '他の施設種類の総単位数の方が大きい場合は加算しない
            For i As Integer = 0 To facilityUnitageList.Count - 1
                ' Any other facility type with a larger total denies the trading volume.
                If CInt(facilityUnitageList.GetByIndex(i)) > totalUnitage Then
                    Return False
                End If
                ' A tie goes to the smaller facility key. Example: "1" and "2" both at 5000 give
                ' the trading volume to "1" only.
                If CInt(facilityUnitageList.GetByIndex(i)) = totalUnitage And CStr(facilityUnitageList.GetKey(i)) < facilityType Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

#End Region

#Region "総合情報"

    Public Sub AddTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.AddTotal
        totalInvoice.AddTotal(total)
    End Sub

    Public Sub RemoveTotal(ByVal serviceKindCode As String) Implements IDetailInfoInvoice.RemoveTotal
        totalInvoice.RemoveTotal(serviceKindCode)
    End Sub

    ''' <summary>
    ''' Clears the totals only; the detail items stay.
    ''' </summary>
    Public Sub RemoveAllTotal() Implements IDetailInfoInvoice.RemoveAllTotal
        totalInvoice.RemoveAllTotal()
    End Sub

    Public Sub UpdateTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.UpdateTotal
        totalInvoice.UpdateTotal(total)
    End Sub

    Public Function GetTotal(ByVal serviceKindCode As String) As TotalInfo Implements IDetailInfoInvoice.GetTotal
        Return totalInvoice.GetTotal(serviceKindCode)
    End Function

    Public Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo Implements IDetailInfoInvoice.GetSOTotal
        Return totalInvoice.GetSOTotal(serviceKindCode)
    End Function

    Public Function GetNewSOTotal(ByVal serviceKindCode As String, ByVal syoguKsn As DetailInfo) As TotalInfo Implements IDetailInfoInvoice.GetNewSOTotal
        Return totalInvoice.GetNewSOTotal(serviceKindCode, syoguKsn)
    End Function

    Public Sub UpdateSOTotal(ByVal total As TotalInfo) Implements IDetailInfoInvoice.UpdateSOTotal
        totalInvoice.UpdateSOTotal(total)
    End Sub

    Public Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As IList) Implements IDetailInfoInvoice.UpdateNewSOTotal
        totalInvoice.UpdateNewSOTotal(total, totalList)
    End Sub

    ''' <summary>
    ''' Returns the list held by totalInvoice; CalcDetail returns the same.
    ''' </summary>
    Public Function GetTotalList() As IList Implements IDetailInfoInvoice.GetTotalList
        Return totalInvoice.GetTotalList()
    End Function

    '''<summary>
    ''' 総合項目の計算
    ''' </summary>
    ''' <param name="total">総合情報</param>
    ''' <param name="basic">基本情報</param>
    ''' <returns>総合情報</returns>
    Public Function CalcTotal(ByVal total As TotalInfo, ByVal basic As BasicInfo, _
                                  ByVal calcMode As Short, _
                                  ByVal recuperationEmergency As IRecuperationEmergencyInvoice, _
                                  ByVal consulation As ISpecificConsultationInvoice, _
                                  ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, _
                                  ByVal syoguksn As DetailInfo, ByVal tktSyoguksn As DetailInfo, ByVal baseUpksn As DetailInfo) As TotalInfo Implements IDetailInfoInvoice.CalcTotal

        ' Passes all arguments through to totalInvoice.CalcTotal unchanged.
        Return totalInvoice.CalcTotal(total, basic, calcMode, recuperationEmergency, consulation, _
                                      recuperationEmergencySyotei, syoguksn, tktSyoguksn, baseUpksn)

    End Function

    ''' <summary>
    ''' 総合情報のサービス種類リスト
    ''' </summary>
    ''' <returns>IList</returns>
    ''' <remarks></remarks>
    Public Function GetTotalServiceList() As IList Implements IDetailInfoInvoice.GetTotalServiceList
        Return totalInvoice.GetTotalServiceList()
    End Function

    Public Function CountTotalInfo() As Integer Implements IDetailInfoInvoice.CountTotalInfo
        Return totalInvoice.CountTotalInfo()
    End Function

    ''' <summary>
    ''' 取得
    ''' </summary>
    ''' <returns>総合情報</returns>
    ''' <remarks></remarks>
    Public Function GetTotalInfoInvoice() As ITotalInfoInvoice Implements IDetailInfoInvoice.GetTotalInfoInvoice
        ' Returns the same instance this object aggregates into, not a copy.
        Return totalInvoice
    End Function

    ''' <summary>
    ''' 取得
    ''' </summary>
    ''' <returns>減算処理</returns>
    ''' <remarks></remarks>
    Public Function GetReductionInfoInvoice() As IReductionInfoInvoice Implements IDetailInfoInvoice.GetReductionInfoInvoice
        Return totalInvoice.GetReductionInfoInvoice()
    End Function

#End Region

#Region "居宅請求データ作成処理"

    ''' <summary>
    ''' 印字用明細情報取得
    ''' </summary>
    ''' <returns>明細リスト</returns>
    ''' <remarks></remarks>
    Public Function GetPrintDetailInfoList() As IList Implements IDetailInfoInvoice.GetPrintDetailInfoList

        Dim list As IList = New ArrayList
        Dim count As Integer = Me.detailList.Count - 1
        ' Items whose user address is 000000 or empty (no office, as in GetRecordKindCode) go to
        ' the print list, and GetResidenceList returns exactly the other items.
        For i As Integer = 0 To count
            Dim detail As DetailInfo = CType(CType(Me.detailList.GetByIndex(i), DetailInfo).Clone(), DetailInfo)
            ' 保険者番号＝“000000”の明細
            If detail.GetUserAddress().Equals("000000") OrElse detail.GetUserAddress().Equals(String.Empty) Then
                list.Add(detail)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' 居宅情報取得
    ''' </summary>
    ''' <returns>明細リスト</returns>
    ''' <remarks></remarks>
    Public Function GetResidenceList() As IList Implements IDetailInfoInvoice.GetResidenceList

        Dim detailList As IList = New ArrayList

        ' The complement of GetPrintDetailInfoList: every item whose user address is neither
        ' 000000 nor empty, as Clone results.
        For i As Integer = 0 To Me.detailList.Count - 1
            Dim detail As DetailInfo = CType(CType(Me.detailList.GetByIndex(i), DetailInfo).Clone(), DetailInfo)
            '保険者番号が〔000000〕ではないレコードを取得する
            If Not (detail.GetUserAddress.Equals("000000") OrElse detail.GetUserAddress.Equals(String.Empty)) Then
                detailList.Add(detail)
            End If
        Next
        Return detailList
    End Function

    ''' <summary>
    ''' 居宅による明細情報取得
    ''' </summary>
    ''' <param name="seqNo">シーケンス№</param>
    ''' <returns>明細情報オブジェクト</returns>
    ''' <remarks></remarks>
    Public Function GetResidenceDetail(ByVal seqNo As Integer) As DetailInfo Implements IDetailInfoInvoice.GetResidenceDetail
        ' seqNo indexes the whole detail list, not the filtered result of GetResidenceList.
        Return CType(CType(Me.detailList.GetByIndex(seqNo - 1), DetailInfo).Clone(), DetailInfo)
    End Function

#End Region

#Region "内部処理"

    ''' <summary>
    ''' 明細の単価を設定し、サテライト事業所のサービス種類ごとに単価を揃えます。
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub StDetailFormate(ByVal basic As BasicInfo)
        ' The nested styles 03, 14, 27 and 28 only. Each item first gets its area unit price. Then
        ' every item of a kind that has a satellite item is given one common unitPrice for that
        ' kind: the highest price among the items of the kind's lowest item code.
        If basic.GetStyleNo().Equals("03") OrElse _
            basic.GetStyleNo().Equals("14") OrElse _
            basic.GetStyleNo().Equals("27") OrElse basic.GetStyleNo().Equals("28") Then

            Dim idSat As New ArrayList
            ' Throwaway argument; the nested-style price lookup does not read its kind.
            Dim totalList_wk1 As New TotalInfo

            '事業所割合求め
            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detailInfoWK As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                ' The area price is written onto the stored items themselves.
                detailInfoWK.SetUnitPrice(GetServiceAreaUnitPrice(basic, totalList_wk1, detailInfoWK))
            Next

            'サテライト事業所のサービス種類
            For i As Integer = 0 To Me.detailList.Count - 1
                Dim detailInfoWK As DetailInfo = CType(Me.detailList.GetByIndex(i), DetailInfo)
                If "1".Equals(detailInfoWK.GetRecapitulationSatellite) _
                        AndAlso Not idSat.Contains(detailInfoWK.GetServiceKindCode()) Then
                    idSat.Add(detailInfoWK.GetServiceKindCode())
                End If
            Next

            If Not idSat.Count = 0 Then

                For Each sskc As String In idSat
                    Dim unitPrice As Integer = 0
                    Dim sicVal As String = String.Empty
                    For j As Integer = 0 To Me.detailList.Count - 1
                        Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(j), DetailInfo)
                        If detail.GetServiceKindCode().Equals(sskc) Then
                            ' The first item of the kind sets the starting item code and price.
                            If String.IsNullOrEmpty(sicVal) Then
                                unitPrice = detail.GetUnitPrice()
                                sicVal = detail.GetServiceItemCode()
                            ElseIf detail.GetServiceItemCode() < sicVal Then
                                sicVal = detail.GetServiceItemCode()
                                unitPrice = detail.GetUnitPrice()
                            Else
                                ' An equal item code keeps the higher price. Example: codes 2111
                                ' at 10, 1111 at 11 and 1111 at 12 end with price 12.
                                If detail.GetServiceItemCode().Equals(sicVal) AndAlso _
                                    unitPrice < detail.GetUnitPrice() Then
                                    unitPrice = detail.GetUnitPrice()
                                End If
                            End If
                        End If
                    Next
                    For j As Integer = 0 To Me.detailList.Count - 1
                        Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(j), DetailInfo)
                        If detail.GetServiceKindCode().Equals(sskc) Then
                            ' Every item of the kind gets the chosen price.
                            detail.SetUnitPrice(unitPrice)
                        End If
                    Next
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' 個別項目の作成
    ''' </summary>
    ''' <param name="totalData">集約データ</param>
    ''' <param name="detail">明細情報</param>
    ''' <param name="serviceKindObj">サービス種類マスタオブジェクト</param>
    ''' <param name="isSatellite">サテライトか</param>
    ''' <param name="basic">基本情報</param>
    ''' <returns>集約データ</returns>
    ''' <remarks></remarks>
    Private Function BuildTotalInfoCommon(ByVal totalData As TotalInfo, ByVal detail As DetailInfo, _
                                   ByVal serviceKindObj As ServiceKind, ByVal isSatellite As Boolean, _
                                   ByVal basic As BasicInfo) As TotalInfo

        'サービス提供日数の集約
        If "27".Equals(basic.GetStyleNo()) Then
            ' Style 27 counts service days only for items with calc unit 02.
            If "02".Equals(DirectCast(detail.GetCareService(), Service).GetCalcUnit()) Then
                totalData.SetServiceDays(totalData.GetServiceDays() + detail.GetServiceCount())
            End If
        ElseIf serviceKindObj.GetDaysPattern().Equals("1") _
                AndAlso detail.GetCareService.GetControlConfiguration.GetServiceDayType.Equals("2") Then
            ' Other styles count days pattern 1 items with day type 2.
            totalData.SetServiceDays(totalData.GetServiceDays() + detail.GetServiceCount)
        End If

        'サマリパターンごとの集約
        Select Case serviceKindObj.GetSummaryPattern()
            Case "1"
                AddEachAmountLimitDetailToTotal(detail, totalData)
            Case "2"
                AddExternalUseDetailToTotal(detail, totalData, basic.GetServiceYmm())
            Case Else
                AddDetailToTotal(detail, totalData)
        End Select

        '-----サテライト事業所-----
        If isSatellite Then
            totalData.SetSatellite(True)
        End If

        ' The last item aggregated decides the insurer code and benefit rate.
        totalData.SetSSHokensyaCD(detail.GetUserAddress())
        totalData.SetBenefitRate(detail.GetBenefitRate())

        '利用者負担額の集約
        totalData.SetUserWeightedAmount(totalData.GetUserWeightedAmount() + CDec(detail.GetUserCost()))

        '公費日数の集約
        totalData.SetPublicExpenseCount(totalData.GetPublicExpenseCount(1) _
            + detail.GetPublicExpenseCount(1), 1)
        ' Slots 2 and 3 are summed the same way as slot 1.
        totalData.SetPublicExpenseCount(totalData.GetPublicExpenseCount(2) _
            + detail.GetPublicExpenseCount(2), 2)
        totalData.SetPublicExpenseCount(totalData.GetPublicExpenseCount(3) _
            + detail.GetPublicExpenseCount(3), 3)

        'サービス回数の集約
        totalData.SetServiceCount(totalData.GetServiceCount() + detail.GetServiceCount())

        ' Adds the item to the lowest-level subtotal's detail list.
        totalData.AddDetail(detail)

        '上位の集約データを再集計する
        If totalInvoice.GetHashTotalList().ContainsKey(detail.GetServiceKindCode) Then
            Dim total As TotalInfo = CType(totalInvoice.GetHashTotalList()(detail.GetServiceKindCode), TotalInfo)
            ' Re-aggregates the first group level from its subtotals, then the top total, so both
            ' levels reflect the new item.
            JutokuInfoProcessor.ReAggregateTotalInfo(total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(detail, isSatellite)), _
                                                     total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(detail, isSatellite)).GetSubTotalInfoList, serviceKindObj)
            JutokuInfoProcessor.ReAggregateTotalInfo(total, total.GetSubTotalInfoList, serviceKindObj)
            ' Stores the re-aggregated top total.
            totalInvoice.UpdateTotal(total)
        End If

        Return totalData
    End Function

    ''' <summary>
    ''' EPA対象のサービスコードであるか否か判断する。
    ''' </summary>
    ''' <param name="serviceCode">サービスコード(６桁）</param>
    ''' <param name="yyyymm">サービス提供年月（西暦６桁）</param>
    ''' <returns>True：EPA対象サービス　False：EPA対象サービス以外</returns>
    ''' <remarks></remarks>
    Private Function IsExternalServiceSupplyServiceCode(ByVal serviceCode As String _
            , ByVal yyyymm As String) As Boolean

        ' Compares the six-digit month as text. From the threshold month on, a longer list of
        ' codes counts as external supply.
        If yyyymm >= "202404" Then
            If "336099".Equals(serviceCode) OrElse "336100".Equals(serviceCode) OrElse _
                "336101".Equals(serviceCode) OrElse "336102".Equals(serviceCode) OrElse _
                "336103".Equals(serviceCode) OrElse "356099".Equals(serviceCode) OrElse _
                "356100".Equals(serviceCode) OrElse "356101".Equals(serviceCode) OrElse _
                "356102".Equals(serviceCode) OrElse "356103".Equals(serviceCode) OrElse _
                "336143".Equals(serviceCode) OrElse "336166".Equals(serviceCode) OrElse _
                "336167".Equals(serviceCode) OrElse "339010".Equals(serviceCode) OrElse _
                "356125".Equals(serviceCode) OrElse "356166".Equals(serviceCode) OrElse _
                "356167".Equals(serviceCode) OrElse "359010".Equals(serviceCode) OrElse _
                "336123".Equals(serviceCode) OrElse "356123".Equals(serviceCode) Then
                Return True
            End If
        Else
            If "336099".Equals(serviceCode) OrElse "336100".Equals(serviceCode) OrElse _
                "336101".Equals(serviceCode) OrElse "336102".Equals(serviceCode) OrElse _
                "336103".Equals(serviceCode) OrElse "356099".Equals(serviceCode) OrElse _
                "356100".Equals(serviceCode) OrElse "356101".Equals(serviceCode) OrElse _
                "356102".Equals(serviceCode) OrElse "356103".Equals(serviceCode) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 公費のチェック
    ''' </summary>
    ''' <param name="basic">基本情報</param>
    ''' <remarks></remarks>
    Private Sub CheckPublicExpense(ByVal basic As BasicInfo)

        ' Only the listed styles are checked.
        Try
            '対象の様式以外はチェックしない
            If Not ("03".Equals(basic.GetStyleNo()) _
                OrElse "14".Equals(basic.GetStyleNo()) _
                OrElse "27".Equals(basic.GetStyleNo()) _
                OrElse "18".Equals(basic.GetStyleNo()) _
                OrElse "19".Equals(basic.GetStyleNo()) _
                OrElse "20".Equals(basic.GetStyleNo()) _
                OrElse "21".Equals(basic.GetStyleNo()) _
                OrElse "22".Equals(basic.GetStyleNo()) _
                OrElse "23".Equals(basic.GetStyleNo()) _
                OrElse "25".Equals(basic.GetStyleNo())) Then
                Return
            End If

            '公費日数が0のチェック
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '公費の法別番号がない場合
                If basic.GetLawNo(i).Equals(String.Empty) Then
                    ' Stops at the first slot without a law number, so later slots are never
                    ' checked.
                    Return
                End If
                Dim publicExpenseCountSum As Integer = 0
                For j As Integer = 0 To Me.detailList.Count - 1
                    Dim detail As DetailInfo = CType(Me.detailList.GetByIndex(j), DetailInfo)
                    ' Only positive counts are summed; negative counts are ignored.
                    If detail.GetPublicExpenseCount(i) > 0 Then
                        publicExpenseCountSum += detail.GetPublicExpenseCount(i)
                    End If
                Next
                If publicExpenseCountSum <= 0 Then
                    ' A slot that has a law number but no positive count on any item raises WKB072
                    ' with the slot number.
                    Throw New InvoiceException( _
                    Util.Resource.UIMessageResource.GetInstance() _
                    .GetUIMessage("WKB072", New String() {i.ToString()}).GetMessage(), New System.Exception)
                End If
            Next

        Catch exp As InvoiceException
            Throw exp
        Catch exp As BusinessException
            Throw exp
        Catch exp As Exception
            Throw exp
        End Try
    End Sub


#End Region


End Class
End Namespace
