' Keeps an invoice's detail records in a sorted list keyed by an increasing Short key, together
' with a cached summary computed from them. Records are added with or without a days-limit check.
' They are looked up, updated and removed with their sequence number minus one used as the list
' position, and a removal renumbers the rest to keep that relation. CalcImprisonedPerson sums the
' details into a new summary and caches a copy, and CheckImprisonedPersonDetail checks combined
' food and room days against their limits. Rule failures surface as BusinessException built from
' message BSN033.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    '''  特定入所者生介護請求TO
    ''' </summary>
    Public Class SpecificImprisonedPersonInvoice
        Implements ISpecificImprisonedPersonInvoice

#Region "プロパティ"
        ''' <summary>特定入所者生介護明細レコードリスト</summary>
        Private imprisonedList As System.Collections.SortedList = New System.Collections.SortedList
        ''' <summary>特定入所者生介護集計レコードTO</summary>
        Private imprisonedPerson As SpecificImprisonedPerson = Nothing
#End Region

#Region "明細レコード操作メソッド"
#Region "追加処理"
        ''' <summary>
        ''' 追加処理を行います.
        ''' </summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        ''' <param name="limitDays">利用日数上限チェック</param>
        Public Sub AddImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short) Implements ISpecificImprisonedPersonInvoice.AddImprisonedPersonDetail
            ' The limit check runs first, so a detail whose days exceed limitDays raises
            ' BusinessException and nothing is added.
            Try
                'チェック処理
                CheckAddDetail(detail, limitDays)

                '明細レコードセット追加処理
                AddNoCheckImprisonedPersonDetail(detail)

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' チェック処理を行わない追加処理を行います。
        ''' </summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        Public Sub AddNoCheckImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail) Implements ISpecificImprisonedPersonInvoice.AddNoCheckImprisonedPersonDetail
            ' The caller's detail gets the sequence number set on it, and a copy taken after that
            ' is what is stored, so both carry the same number while later edits to the caller's
            ' object stay out of the list.
            Try
                ' The new record takes the last entry's sequence number plus one and the last key
                ' plus one, or 1 and 1 for an empty list. Keys are not renumbered on removal: if
                ' the record with key 2 is removed from keys 1, 2, 3, keys 1 and 3 get sequences 1
                ' and 2, and the next add gets sequence 3 and key 4. Each new key exceeds every
                ' existing one, so positions follow insertion order.
                Dim seqNo As Short = 1
                Dim key As Short = 1
                Dim maxCnt As Integer = imprisonedList.Count
                If maxCnt <> 0 Then
                    '連番をセットする
                    Dim dtl As SpecificImprisonedPersonDetail = CType(imprisonedList.GetByIndex(maxCnt - 1), SpecificImprisonedPersonDetail)
                    seqNo = dtl.GetRecordSeqNo + 1
                    'キー値を取得
                    key = CType(imprisonedList.GetKey(maxCnt - 1), Short) + 1
                End If
                '連番をセット
                detail.SetRecordSeqNo(seqNo)
                '明細セット追加処理
                imprisonedList.Add(key, detail.Clone)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
#End Region
#Region "削除処理"
        ''' <summary> 明細削除処理を行います. </summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        Public Sub RemoveImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail) Implements ISpecificImprisonedPersonInvoice.RemoveImprisonedPersonDetail
            Try
                ' The sequence number minus one is taken as the list position, not as the key, so
                ' sequence 2 removes the second entry; SetRecordSeqNo then renumbers the rest so
                ' this holds for the next call.
                imprisonedList.RemoveAt(detail.GetRecordSeqNo - 1)
                '連番再セット
                SetRecordSeqNo()
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
#End Region
#Region "更新処理"
        ''' <summary> 更新処理を行います. </summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        Public Sub UpdateImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short) Implements ISpecificImprisonedPersonInvoice.UpdateImprisonedPersonDetail
            ' After the same days check, the entry at position sequence number minus one is
            ' replaced by the caller's object itself, not a copy, so later changes to that object
            ' show in the list; keys are untouched.
            Try
                'チェック処理
                CheckAddDetail(detail, limitDays)

                'detail更新処理
                imprisonedList.SetByIndex(detail.GetRecordSeqNo - 1, detail)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
#End Region
#Region "取得処理"
        ''' <summary> 取得処理を行います. </summary>
        ''' <param name='recordSeqNo'>明細連番</param>
        Public Function GetImprisonedPersonDetail(ByVal recordSeqNo As Short) As SpecificImprisonedPersonDetail Implements ISpecificImprisonedPersonInvoice.GetImprisonedPersonDetail
            Try
                ' Looks up by position and hands back the stored object, so changes to it change
                ' the list; a number outside 1 to Count throws ArgumentOutOfRangeException.
                Return CType(imprisonedList.GetByIndex(recordSeqNo - 1), SpecificImprisonedPersonDetail)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function
#End Region
#Region "取得処理"
        ''' <summary> リスト取得処理を行います. </summary>
        Public Function GetImprisonedPersonDetailList() As System.Collections.IList Implements ISpecificImprisonedPersonInvoice.GetImprisonedPersonDetailList
            Try
                Dim retList As System.Collections.IList = New System.Collections.ArrayList
                For count As Integer = 0 To imprisonedList.Count - 1
                    ' Each entry is copied, so the returned list can be changed without touching
                    ' the stored records.
                    retList.Add(CType(imprisonedList.GetByIndex(count), SpecificImprisonedPersonDetail).Clone)
                Next

                Return retList
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function
#End Region
#Region "削除処理"
        ''' <summary> 全削除処理を行います. </summary>
        Public Sub RemoveAllImprisonedPerson() Implements ISpecificImprisonedPersonInvoice.RemoveAllImprisonedPerson
            ' GetImprisonedPerson returns Nothing after this until a summary is set again.
            imprisonedList.Clear()
            '集計レコードもクリアする
            imprisonedPerson = Nothing
        End Sub
#End Region
#End Region

#Region "集計レコード操作メソッド"
#Region "集計レコード計算処理"
        ''' <summary>
        ''' 集計レコード計算処理を行います. 
        ''' </summary>
        Public Function CalcImprisonedPerson() As SpecificImprisonedPerson Implements ISpecificImprisonedPersonInvoice.CalcImprisonedPerson

            ' Starts from a fresh summary, so totals are rebuilt from the current details; with no
            ' details every total stays zero. For each slot, the publicly borne total accumulates
            ' the weighted amount, the billed total is set to that running sum, and the insurer
            ' total is set to zero. For example, slot 1 amounts of 300 and 200 leave both slot 1
            ' totals at 500.
            Dim person As SpecificImprisonedPerson = New SpecificImprisonedPerson
            Dim detail As SpecificImprisonedPersonDetail = Nothing

            '全明細レコードに対して行う
            For cnt As Integer = 0 To imprisonedList.Count - 1
                'レコードから合計に必要な項目取得
                detail = CType(Me.imprisonedList.GetByIndex(cnt), SpecificImprisonedPersonDetail)
                '集計レコードの合計個別項目を計算
                '費用額決定額
                person.SetCostAmountTotal(person.GetCostAmountTotal + detail.GetAmountCost)
                '同自己負担額
                person.SetInsuranceAmountClaimedTotal(person.GetInsuranceAmountClaimedTotal + detail.GetInsuranceAmountClaimed)
                '同利用者加重額
                person.SetUserWeightedAmountTotal(person.GetUserWeightedAmountTotal + detail.GetUserWeightedAmount)
                '公費1-4加重対象額
                For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    '公費1-4公費負担額
                    person.SetPublicExpenseAmountClaimed(person.GetPublicExpenseAmountClaimed(count) + detail.GetPublicExpenseWeightedAmount(count), count)
                    '公費1-4請求額
                    person.SetPublicExpenseLoadAmountTotal(person.GetPublicExpenseAmountClaimed(count), count)
                    '保険者負担額
                    person.SetPersonLoadMonthlySum(0, count)
                Next
            Next
            '集計レコードを格納
            SetImprisonedPerson(person)

            ' The cached summary is a copy, so changes to the returned object do not alter what
            ' GetImprisonedPerson returns.
            Return person

        End Function
#End Region
#End Region

#Region "明細新規作成前チェック処理"
        ''' <summary> 明細新規作成前のチェック処理を行います. </summary>
        ''' <param name="foodDays">給付種類・給付項目マスタ特定入所者生介護食費上限日数</param>
        ''' <param name="roomDays">給付種類・給付項目マスタ特定入所者生介護居住費上限日数</param>
        Public Sub CheckImprisonedPersonDetail(ByVal foodDays As Short, ByVal roomDays As Short) Implements ISpecificImprisonedPersonInvoice.CheckImprisonedPersonDetail
            Try
                Dim foodCd As Short = 0
                Dim roomCd As Short = 0
                Dim params As String() = New String(1) {}

                Dim detail As SpecificImprisonedPersonDetail
                ' A detail's days count as food when its care service's room type is an empty
                ' string, and as room otherwise, so each detail needs a care service with a
                ' control configuration.
                For i As Integer = 0 To imprisonedList.Count - 1
                    detail = CType(imprisonedList.GetByIndex(i), SpecificImprisonedPersonDetail)

                    '食費の場合
                    If detail.GetCareService.GetControlConfiguration.GetServiceRoomType.Equals(String.Empty) Then
                        foodCd += detail.GetDays
                    Else
                        '居住の場合
                        roomCd += detail.GetDays
                    End If
                Next

                '食費のレコードの利用日数 > パラメータ.食費上限日数 の場合エラー
                If foodDays < foodCd Then
                    ' Food is checked before room, so when both totals exceed their limits only
                    ' the food error is raised. For example, a food limit of 30 with food lines of
                    ' 20 and 15 days gives 35 and fails, while a total equal to the limit passes.
                    params(0) = "食費コード"
                    params(1) = foodDays.ToString
                    Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN033", params), New Exception)
                End If
                '居住のレコードの利用日数 > パラメータ.居住費上限日数 の場合エラー
                If roomDays < roomCd Then
                    params(0) = "居住費コード"
                    params(1) = roomDays.ToString
                    Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN033", params), New Exception)
                End If
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
#End Region

#Region "内部メソッド"
#Region "追加前チェック処理"
        ''' <summary> 明細登録前チェック処理を行います.</summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        ''' <param name="limitDays">利用日数上限</param>
        Private Sub CheckAddDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short)
            ' Only a day count above limitDays fails, and a count equal to it passes. The message
            ' gets the service kind and item codes joined by a hyphen, and the limit, as its two
            ' parameters.
            Try
                '日数 > 給付種類・給付項目マスタの利用日数上限 の場合エラー
                If detail.GetDays > limitDays Then
                    Dim params As String() = New String(1) {}
                    params(0) = detail.GetServiceKindCode & "-" & detail.GetServiceItemCode
                    params(1) = limitDays.ToString
                    Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN033", params), New Exception)
                End If

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
#End Region
#Region "連番再セット処理"
        ''' <summary> 連番再セット処理を行う </summary>
        Private Sub SetRecordSeqNo()
            'レコードリストを全件検索して、連番を付与し直す
            Dim detail As SpecificImprisonedPersonDetail
            ' Renumbers the objects held in the list from 1 in key order; an object the caller
            ' holds apart from the list keeps its old number.
            For count As Short = 0 To CType(imprisonedList.Count - 1, Short)
                detail = CType(imprisonedList.GetByIndex(count), SpecificImprisonedPersonDetail)
                detail.SetRecordSeqNo(count + 1)
            Next
        End Sub
#End Region
#Region "リストキー値選択処理"
        ''' <summary>
        ''' リストのキー値リストを取得します.
        ''' </summary>
        Private Function GetKeyList() As System.Collections.IList
            Dim retList As New ArrayList
            Dim key As String
            ' Each Short key is turned into text, so the sort that follows is by string order,
            ' which puts 10 before 2.
            For Each key In imprisonedList.Keys
                retList.Add(key.ToString)
            Next
            'キー値の昇順で並べ替える
            retList.Sort()

            Return retList
        End Function
#End Region

#End Region

#Region "集計レコードセッタゲッター"
        ''' <summary> 集計レコードを返す </summary>
        Public Function GetImprisonedPerson() As SpecificImprisonedPerson Implements ISpecificImprisonedPersonInvoice.GetImprisonedPerson
            ' Returns the cached object itself; this is Nothing before any summary is set and
            ' after RemoveAllImprisonedPerson.
            Return Me.imprisonedPerson
        End Function

        ''' <summary> 集計レコードをセットする </summary>
        Public Sub SetImprisonedPerson(ByVal specific As SpecificImprisonedPerson) Implements ISpecificImprisonedPersonInvoice.SetImprisonedPerson
            ' Stores a copy, so specific must not be Nothing, and later edits to the caller's
            ' object leave the cache unchanged.
            Me.imprisonedPerson = CType(specific.Clone, SpecificImprisonedPerson)
        End Sub
#End Region

    End Class
End Namespace
