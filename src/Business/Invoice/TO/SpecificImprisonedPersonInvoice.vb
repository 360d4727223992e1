' Keeps an invoice's list of specific-resident detail lines in a SortedList, validates them, and
' sums them into one summary record. Details are added at the end under a key one above the last
' key. Each detail carries a record sequence number equal to its 1-based position, and Remove,
' Update and Get locate a detail by that number. The list stores clones and hands clones back from
' the list getter, while Get and Update work with the passed or stored object directly.
' CalcImprisonedPerson totals the list and keeps a copy of the result, which GetImprisonedPerson
' returns until RemoveAllImprisonedPerson clears both.
Imports Business.Invoice.TO
Imports Business.Master.TO
Imports Business.ControlMaster.TO
Imports Business.Util.Resource

Namespace Business.Invoice.TO

    ''' <summary>
    ''' 特定入所者介護サービス請求情報
    ''' </summary>
    Public Class SpecificImprisonedPersonInvoice
        Implements ISpecificImprisonedPersonInvoice

#Region "メンバー変数"
        '' 特定入所者介護サービス費用明細情報（フェッチ順）
        Private imprisonedList As SortedList = New SortedList

        ''' <summary>
        ''' Summary from the last CalcImprisonedPerson or SetImprisonedPerson, held as a clone. It
        ''' stays Nothing until one of them runs, and RemoveAllImprisonedPerson resets it to
        ''' Nothing.
        ''' </summary>
        Private imprisonedPerson As SpecificImprisonedPerson = Nothing
#End Region

#Region "初期化処理"
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()

        End Sub
#End Region

#Region "明細操作"
        ''' <summary>
        ''' 明細追加（デフォルトとしてチェック付き）
        ''' </summary>
        Public Sub AddImprisonedPersonDetail( _
            ByVal detail As SpecificImprisonedPersonDetail, _
            ByVal limitDays As Short) Implements ISpecificImprisonedPersonInvoice.AddImprisonedPersonDetail
            ' The days limit is checked before anything is stored. A rejected detail leaves the
            ' list and its numbering unchanged.
            Try
                '' チェックを実行
                CheckAddDetail(detail, limitDays)

                AddNoCheckImprisonedPersonDetail(detail)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub


        Public Sub AddNoCheckImprisonedPersonDetail( _
            ByVal detail As SpecificImprisonedPersonDetail) Implements ISpecificImprisonedPersonInvoice.AddNoCheckImprisonedPersonDetail
            Try

                ' The new sequence number follows the last detail's number, and the new key
                ' follows the last key. Keys are never renumbered, so after removals they can have
                ' gaps. For example, with keys 1,2,3, removing sequence 2 leaves keys 1,3 with
                ' sequences 1,2. The next add then gets sequence 3 and key 4, which keeps it
                ' sorted last.
                Dim recordSeqNo As Short = 1
                Dim fetchNo As Short = 1
                Dim count As Integer = imprisonedList.Count
                If count <> 0 Then
                    recordSeqNo = DirectCast(imprisonedList.GetByIndex(count - 1), SpecificImprisonedPersonDetail).GetRecordSeqNo + 1
                    fetchNo = CType(imprisonedList.GetKey(count - 1), Short) + 1
                End If

                '' セット
                detail.SetRecordSeqNo(recordSeqNo)

                ' The number is set on the caller's object before cloning, so the caller can read
                ' the assigned sequence number while the list keeps its own copy.
                imprisonedList.Add(fetchNo, detail.Clone)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 特定入所者介護サービス費用明細の削除
        ''' </summary>
        Public Sub RemoveImprisonedPersonDetail( _
            ByVal detail As SpecificImprisonedPersonDetail) Implements ISpecificImprisonedPersonInvoice.RemoveImprisonedPersonDetail
            Try
                ' Sequence number minus one is used as the list position. This holds only because
                ' SetRecordSeqNo renumbers every detail after each removal, so a stale number
                ' would remove a different line.
                imprisonedList.RemoveAt(detail.GetRecordSeqNo - 1)

                '' レコード連番の再設定
                SetRecordSeqNo()
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 特定入所者介護サービス費用明細の更新
        ''' </summary>
        Public Sub UpdateImprisonedPersonDetail( _
            ByVal detail As SpecificImprisonedPersonDetail, _
            ByVal limitDays As Short) Implements ISpecificImprisonedPersonInvoice.UpdateImprisonedPersonDetail
            Try
                '' チェックを実行
                CheckAddDetail(detail, limitDays)

                ' Stores the passed object itself rather than a clone, at the position given by
                ' its sequence number. Later changes the caller makes to that object therefore
                ' show up in the list.
                imprisonedList.SetByIndex(detail.GetRecordSeqNo - 1, detail)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 特定入所者介護サービス費用明細の取得
        ''' </summary>
        Public Function GetImprisonedPersonDetail( _
            ByVal recordSeqNo As Short) As SpecificImprisonedPersonDetail Implements ISpecificImprisonedPersonInvoice.GetImprisonedPersonDetail
            Try
                ' Returns the stored instance, not a copy. Numbers outside 1 to Count raise
                ' ArgumentOutOfRangeException, which passes through the BusinessException handler
                ' unchanged.
                Return DirectCast(imprisonedList.GetByIndex(recordSeqNo - 1), SpecificImprisonedPersonDetail)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' 特定入所者介護サービス費用明細リストの取得
        ''' </summary>
        Public Function GetImprisonedPersonDetailList() As IList Implements ISpecificImprisonedPersonInvoice.GetImprisonedPersonDetailList
            Try
                Dim imprisonedList As IList = New ArrayList
                For i As Integer = 0 To Me.imprisonedList.Count - 1
                    ' Each entry is cloned, so editing the returned details has no effect on the
                    ' invoice until they are passed back through UpdateImprisonedPersonDetail.
                    imprisonedList.Add(DirectCast(Me.imprisonedList.GetByIndex(i), SpecificImprisonedPersonDetail).Clone)
                Next
                GetImprisonedPersonDetailList = imprisonedList
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' 特定入所者介護サービス費用明細リストの全削除
        ''' </summary>
        Public Sub RemoveAllImprisonedPerson() Implements ISpecificImprisonedPersonInvoice.RemoveAllImprisonedPerson
            imprisonedList.Clear()
            imprisonedPerson = Nothing
        End Sub
#End Region

#Region "合計操作"
        ''' <summary>
        ''' 特定入所者介護サービス費（合算明細）へのデータ集計処理
        ''' </summary>
        Public Function CalcImprisonedPerson() As SpecificImprisonedPerson Implements ISpecificImprisonedPersonInvoice.CalcImprisonedPerson
            ' Adds each detail's cost, insurance claim and user charge onto the matching total of
            ' the new summary. For example, details costing 1000 and 2500 give a cost total of
            ' 3500.
            Dim specific As New SpecificImprisonedPerson
            For i As Integer = 0 To imprisonedList.Count - 1
                Dim detail As SpecificImprisonedPersonDetail = _
                    CType(imprisonedList.GetByIndex(i), SpecificImprisonedPersonDetail)
                specific.SetCostAmountTotal( _
                    specific.GetCostAmountTotal + detail.GetAmountCost)
                specific.SetInsuranceAmountClaimedTotal( _
                    specific.GetInsuranceAmountClaimedTotal + _
                    detail.GetInsuranceAmountClaimed)

                specific.SetUserWeightedAmountTotal( _
                    specific.GetUserWeightedAmountTotal + detail.GetUserWeightedAmount)

                For publicExpenseNo As Short = 1 To DetailInfo.PublicExpenseMaxCount

                    ' Per slot, the claim total accumulates each detail's public expense amount.
                    specific.SetPublicExpenseAmountClaimed _
                        (specific.GetPublicExpenseAmountClaimed(publicExpenseNo) + detail.GetPublicExpenseWeightedAmount(publicExpenseNo), publicExpenseNo)

                    ' The load total is set to the running claim total rather than summed
                    ' separately, so after the last detail the two are equal for each slot.
                    specific.SetPublicExpenseLoadAmountTotal _
                        (specific.GetPublicExpenseAmountClaimed(publicExpenseNo), publicExpenseNo)

                    specific.SetPersonLoadMonthlySum _
                       (0, publicExpenseNo)
                Next
            Next
            ' The invoice keeps a clone, so changing the returned summary does not alter what
            ' GetImprisonedPerson returns.
            SetImprisonedPerson(specific)

            Return specific
        End Function

        ''' <summary>
        ''' 特定介護サービス費（施設介護サービス給付費）の食費・居住費チェック処理
        ''' </summary>
        Public Sub CheckImprisonedPersonDetail( _
            ByVal foodDays As Short, _
            ByVal roomDays As Short) Implements ISpecificImprisonedPersonInvoice.CheckImprisonedPersonDetail
            Try
                Dim food As Short = 0
                Dim room As Short = 0

                Dim args(1) As String

                ' A detail whose care service has an empty room type counts toward food days, and
                ' any other value counts toward room days.
                For i As Integer = 0 To imprisonedList.Count - 1
                    Dim detail As SpecificImprisonedPersonDetail = _
                        CType(imprisonedList.GetByIndex(i), SpecificImprisonedPersonDetail)
                    If detail.GetCareService.GetControlConfiguration. _
                        GetServiceRoomType.Equals(String.Empty) Then
                        food = food + detail.GetDays
                    Else
                        room = room + detail.GetDays
                    End If
                Next

                ' For example, with foodDays 30 and food details of 10 and 25 days, the total is
                ' 35, which exceeds 30 and raises WKB033 naming the food code and the limit 30.
                If foodDays < food Then
                    args(0) = "食費コード"
                    args(1) = foodDays.ToString
                    Throw New BusinessException( _
                        UIMessageResource.GetInstance.GetUIMessage( _
                            "WKB033", args).GetMessage, _
                        New Exception)
                End If

                ' Checked only after the food check passes, so when both totals are over their
                ' limits only the food message is raised.
                If roomDays < room Then
                    args(0) = "居住費コード"
                    args(1) = roomDays.ToString
                    Throw New BusinessException( _
                        UIMessageResource.GetInstance.GetUIMessage( _
                            "WKB033", args).GetMessage, _
                        New Exception)
                End If

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

#End Region

#Region "空室請求情報"
        ''' <summary>
        ''' 空室請求情報の取得
        ''' </summary>
        ''' <returns>空室請求情報</returns>
        Public Function GetImprisonedPerson() As SpecificImprisonedPerson Implements ISpecificImprisonedPersonInvoice.GetImprisonedPerson
            Return imprisonedPerson
        End Function

        ''' <summary>
        ''' 空室請求情報の設定
        ''' </summary>
        ''' <param name="specific">空室請求情報</param>
        Public Sub SetImprisonedPerson(ByVal specific As SpecificImprisonedPerson) Implements ISpecificImprisonedPersonInvoice.SetImprisonedPerson
            ' Stores a clone, so the caller's object and the invoice's copy stay independent.
            imprisonedPerson = DirectCast(specific.Clone, SpecificImprisonedPerson)
        End Sub
#End Region

#Region "チェック処理"
        ''' <summary>
        ''' 明細追加チェック処理
        ''' </summary>
        Private Sub CheckAddDetail( _
            ByVal detail As SpecificImprisonedPersonDetail, _
            ByVal limitDays As Short)
            ' Days equal to the limit pass, and only more days are rejected. With a limit of 31,
            ' 31 days is accepted and 32 raises WKB033. The message names the detail as its
            ' service kind code, a hyphen, and its service item code.
            Try
                '' 日数が限度値を超えていること
                If detail.GetDays > limitDays Then
                    Dim args(1) As String
                    args(0) = detail.GetServiceKindCode & "-" & _
                              detail.GetServiceItemCode
                    args(1) = limitDays.ToString
                    Throw New BusinessException( _
                        UIMessageResource.GetInstance.GetUIMessage( _
                            "WKB033", args).GetMessage, _
                        New Exception)
                End If

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' レコード連番設定処理
        ''' 
        ''' 自身が持っている特定入所者介護サービス費用明細情報をもとに
        ''' レコード連番(それぞれの１始まり)を初期化する
        ''' </summary>
        Private Sub SetRecordSeqNo()
            ' Rewrites each stored detail's number to its position plus one while leaving the keys
            ' untouched. This restores the invariant that Remove, Update and Get depend on.
            For i As Short = 0 To imprisonedList.Count - 1
                DirectCast(imprisonedList.GetByIndex(i), SpecificImprisonedPersonDetail). _
                    SetRecordSeqNo(i + 1)
            Next
        End Sub

        ''' <summary>
        ''' ソート済みキーリストの取得
        ''' </summary>
        ''' <remarks>ソート済みのキーリストを取得</remarks>
        Private Function GetKeyList() As IList
            Dim keyList As New ArrayList
            For Each key As String In imprisonedList.Keys
                keyList.Add(key)
            Next
            keyList.Sort()
            Return keyList
        End Function
#End Region

    End Class
End Namespace
