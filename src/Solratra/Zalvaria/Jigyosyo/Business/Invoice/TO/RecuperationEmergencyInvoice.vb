' Keeps one RecuperationEmergency record and an ordered list of RecuperationEmergencyDetail rows
' for a single receipt, and hands out only copies of them. Each add, update, get and list
' operation goes through Clone, so callers never hold the stored objects. SetPageNo is the one
' place that edits stored details in place. A row's position is its 1-based seqNo, and this equals
' its SortedList index plus one. RemoveDetail renumbers after each removal to keep that true. The
' day totals and SetRecuperationToTotalInfo read the stored data and copy figures into a
' TotalInfo.
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 療養費請求用領収証（応急）情報リポジトリクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RecuperationEmergencyInvoice
        Implements IRecuperationEmergencyInvoice

        ''' <summary>療養費請求用領収証（応急）明細情報リスト</summary>
        Private detailList As New SortedList
        ''' <summary>療養費請求用領収証（応急）情報</summary>
        Private recuperationEmergency As New RecuperationEmergency

        ''' <summary>
        ''' 療養費請求用領収証（応急）情報を設定する
        ''' </summary>
        ''' <param name="recuperationEmergency">療養費請求用領収証（応急）情報</param>
        ''' <remarks></remarks>
        Public Sub SetRecuperationEmergency(ByVal recuperationEmergency As RecuperationEmergency) Implements IRecuperationEmergencyInvoice.SetRecuperationEmergency
            ' Stores a clone, so later changes to the argument do not reach the stored record. The
            ' argument must not be Nothing.
            Me.recuperationEmergency = CType(recuperationEmergency.Clone(), RecuperationEmergency)
        End Sub

        ''' <summary>
        ''' 療養費請求用領収証（応急）情報を取得する
        ''' </summary>
        ''' <returns>療養費請求用領収証（応急）情報</returns>
        ''' <remarks></remarks>
        Public Function GetRecuperationEmergency() As RecuperationEmergency Implements IRecuperationEmergencyInvoice.GetRecuperationEmergency
            ' Returns a clone. After RemoveRecuperationEmergency the field is Nothing, and this
            ' call raises NullReferenceException until SetRecuperationEmergency or Remove puts a
            ' record back.
            Return CType(recuperationEmergency.Clone(), RecuperationEmergency)
        End Function

        ''' <summary>
        ''' 療養費請求用領収証（応急）情報を破棄する
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveRecuperationEmergency() Implements IRecuperationEmergencyInvoice.RemoveRecuperationEmergency
            recuperationEmergency = Nothing
        End Sub

        ''' <summary>
        ''' 往療日数の合計を取得する
        ''' </summary>
        ''' <returns>往療日数合計</returns>
        ''' <remarks></remarks>
        Public Function GetTotalHouseCallDays() As Integer Implements IRecuperationEmergencyInvoice.GetTotalHouseCallDays
            ' Adds each stored detail's Short day count into an Integer. An empty list gives 0,
            ' and details with 3 and 4 days give 7.
            Dim total As Integer = 0
            For i As Integer = 0 To detailList.Count - 1
                total += CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).GetHouseCallDays()
            Next
            Return total
        End Function

        ''' <summary>
        ''' 入院日数の合計を取得する
        ''' </summary>
        ''' <returns>入院日数合計</returns>
        ''' <remarks></remarks>
        Public Function GetTotalHospitalDays() As Integer Implements IRecuperationEmergencyInvoice.GetTotalHospitalDays
            ' Uses the same summation as GetTotalHouseCallDays, over the hospital day counts.
            Dim total As Integer = 0
            For i As Integer = 0 To detailList.Count - 1
                total += CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).GetHospitalDays()
            Next
            Return total
        End Function

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報リストを破棄する
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Remove() Implements IRecuperationEmergencyInvoice.Remove
            ' Empties the list and puts in a fresh record whose values are all 0. Unlike
            ' RemoveRecuperationEmergency, this leaves the invoice usable afterwards.
            detailList.Clear()
            recuperationEmergency = Nothing
            recuperationEmergency = New RecuperationEmergency
        End Sub

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報を追加する
        ''' </summary>
        ''' <param name="detail">療養費請求用領収証（応急）明細情報</param>
        ''' <returns>行NO</returns>
        ''' <remarks></remarks>
        Public Function AddDetail(ByVal detail As RecuperationEmergencyDetail) As Short Implements IRecuperationEmergencyInvoice.AddDetail
            ' The new row takes the last stored seqNo plus 1 and the last key plus 1, or 1 and 1
            ' when the list is empty. After removals, keys can run ahead of seqNos. For example,
            ' with keys 1, 2 and 3 and row 2 removed, keys 1 and 3 remain with seqNos 1 and 2, and
            ' the next add gets seqNo 3 under key 4. CShort raises OverflowException past 32767.
            Try
                Dim key As Short
                Dim count As Integer
                Dim seqNo As Short = 1
                key = 1
                count = detailList.Count
                If count <> 0 Then
                    Dim lastDetail As RecuperationEmergencyDetail = CType(detailList.GetByIndex(count - 1), RecuperationEmergencyDetail)
                    seqNo = CShort(lastDetail.GetSeqNo() + 1)
                    key = CShort(CShort(detailList.GetKey(count - 1)) + 1)
                End If
                ' The seqNo is written onto the caller's object before cloning, so the caller sees
                ' the assigned number and the stored clone carries the same value.
                detail.SetSeqNo(seqNo)
                ' The key is one past the largest key in the sorted list, so SortedList.Add does
                ' not meet a duplicate.
                detailList.Add(key, detail.Clone())
                Return seqNo
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報を更新する
        ''' </summary>
        ''' <param name="detail">療養費請求用領収証（応急）明細情報</param>
        ''' <remarks></remarks>
        Public Sub UpdateDetail(ByVal detail As RecuperationEmergencyDetail) Implements IRecuperationEmergencyInvoice.UpdateDetail
            Try
                ' The position used is seqNo - 1. An out-of-range seqNo raises
                ' ArgumentOutOfRangeException, which the Catch converts to a BusinessException.
                detailList.SetByIndex(detail.GetSeqNo() - 1, CType(detail.Clone(), RecuperationEmergencyDetail))
            Catch ex As ArgumentOutOfRangeException
                ' The BSN001 message text comes from the message resource, and the original
                ' exception is kept as the inner exception.
                Throw New BusinessException(Util.Resource.ErrorMessageResource.GetInstance().GetMessage("BSN001"), ex)
            End Try
        End Sub

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報を削除する
        ''' </summary>
        ''' <param name="detail">療養費請求用領収証（応急）明細情報</param>
        ''' <remarks></remarks>
        Public Sub RemoveDetail(ByVal detail As RecuperationEmergencyDetail) Implements IRecuperationEmergencyInvoice.RemoveDetail
            ' A seqNo outside 1 to Count raises ArgumentOutOfRangeException here, and unlike in
            ' UpdateDetail it is passed on unconverted. The passed detail must carry a seqNo from
            ' the current numbering, because copies taken before an earlier removal keep their old
            ' number.
            detailList.RemoveAt(detail.GetSeqNo() - 1)
            ' Renumbers the remaining stored rows 1 to Count, so seqNo - 1 again equals each row's
            ' index.
            SetPageNo()
        End Sub

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報を取得する
        ''' </summary>
        ''' <param name="pageNo">行NO</param>
        ''' <returns>療養費請求用領収証（応急）明細情報</returns>
        ''' <remarks></remarks>
        Public Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencyDetail Implements IRecuperationEmergencyInvoice.GetDetail
            ' pageNo is the 1-based position, the same value as the row's current seqNo.
            Return CType(CType(detailList.GetByIndex(pageNo - 1), RecuperationEmergencyDetail).Clone(), RecuperationEmergencyDetail)
        End Function

        ''' <summary>
        ''' 療養費請求用領収証（応急）明細情報一覧を取得する
        ''' </summary>
        ''' <returns>療養費請求用領収証（応急）明細情報一覧</returns>
        ''' <remarks></remarks>
        Public Function GetDetailList() As IList Implements IRecuperationEmergencyInvoice.GetDetailList
            ' Returns a new ArrayList of clones in key order. An invoice with no details gives an
            ' empty list.
            Dim list As IList = New ArrayList
            Dim detail As RecuperationEmergencyDetail
            For i As Integer = 0 To detailList.Count - 1
                detail = CType(CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).Clone(), RecuperationEmergencyDetail)
                list.Add(detail)
            Next
            Return list
        End Function

        ''' <summary>
        ''' 明細情報の連番を振り直す
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetPageNo()
            Dim detail As RecuperationEmergencyDetail
            For i As Integer = 0 To detailList.Count - 1
                ' Works on the stored objects rather than clones, so the new numbers stay in the
                ' list.
                detail = CType(detailList.GetByIndex(i), RecuperationEmergencyDetail)
                detail.SetSeqNo(CShort(i + 1))
            Next
        End Sub

        ''' <summary>
        ''' 療養費請求用領収証（応急）情報を合計情報に設定する
        ''' </summary>
        ''' <param name="total">合計情報</param>
        ''' <remarks></remarks>
        Friend Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo) Implements IRecuperationEmergencyInvoice.SetRecuperationToTotalInfo
            ' Copies the record's total into the insurance unit price and sets the insurance
            ' claimed and user amounts to 0. The record must not be Nothing.
            total.SetInsuranceTradingVolumeUnitPrice(recuperationEmergency.GetTreatmentEmergencyTotal())
            total.SetInsuranceTradingVolumeAmountClaimed(0)
            total.SetInsuranceTradingVolumeUserWeightedAmount(0)
            ' Public expense slots are numbered from 1. A DetailInfo.PublicExpenseMaxCount above 3
            ' would make GetPublicExpenseServiceUnits raise IndexOutOfRangeException.
            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(recuperationEmergency.GetPublicExpenseServiceUnits(CShort(i)), CShort(i))
                total.SetPublicExpenseTradingVolumeAmountClaimed(0, CShort(i))
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(0, CShort(i))
            Next
        End Sub

    End Class
End Namespace
