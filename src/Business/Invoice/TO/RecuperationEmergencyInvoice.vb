' Keeps one 療養費 summary object and an ordered list of breakdown records, storing a clone on every
' write and returning a clone on every read, so callers never hold the stored objects. Records
' live in a SortedList keyed by a Short that only grows, while lookups use the list position,
' taken as the record's seqNo minus 1. AddDetail, RemoveDetail and the private SetPageNo keep each
' stored seqNo equal to its position plus 1, and UpdateDetail and GetDetail rely on that.
' SetRecuperationToTotalInfo copies the summary's totals into a TotalInfo.
Namespace Business.Invoice.TO
    ''' <summary>
    ''' 療養費明細情報
    ''' </summary>
    Public Class RecuperationEmergencyInvoice
        Implements IRecuperationEmergencyInvoice

        ''' <summary>内訳情報リスト</summary>
        Private detailList As New System.Collections.SortedList
        ''' <summary>療養費明細情報</summary>
        Private recuperationEmergency As New RecuperationEmergency

        '------------

        ''' <summary>療養費明細情報を設定します</summary>
        ''' <param name="recuperationEmergency">療養費明細情報</param>
        Public Sub SetRecuperationEmergency(ByVal recuperationEmergency As RecuperationEmergency) Implements IRecuperationEmergencyInvoice.SetRecuperationEmergency
            ''コピーを設定する
            Me.recuperationEmergency = CType(recuperationEmergency.Clone, RecuperationEmergency)
        End Sub

        ''' <summary>療養費明細情報を取得します</summary>
        ''' <returns>療養費明細情報</returns>
        Public Function GetRecuperationEmergency() As RecuperationEmergency Implements IRecuperationEmergencyInvoice.GetRecuperationEmergency
            ''コピーを返す
            Return CType(recuperationEmergency.Clone, RecuperationEmergency)
        End Function

        ''' <summary>療養費明細情報を削除します</summary>
        Public Sub RemoveRecuperationEmergency() Implements IRecuperationEmergencyInvoice.RemoveRecuperationEmergency
            ' After this the summary field is Nothing, so GetRecuperationEmergency and
            ' SetRecuperationToTotalInfo throw NullReferenceException until
            ' SetRecuperationEmergency or Remove stores a new object.
            recuperationEmergency = Nothing
        End Sub

        ''' <summary>往診日数合計を取得します</summary>
        ''' <returns>往診日数合計</returns>
        Public Function GetTotalHouseCallDays() As Integer Implements IRecuperationEmergencyInvoice.GetTotalHouseCallDays

            Dim workHouseCallDays As Integer = 0

            '内訳情報リストを取得する
            For i As Integer = 0 To detailList.Count - 1
                ' Adds the Short day counts into an Integer over all records in key order; an
                ' empty list gives 0.
                workHouseCallDays = workHouseCallDays + CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).GetHouseCallDays
            Next

            Return workHouseCallDays
        End Function
        ''' <summary>傷病院日数合計を取得します</summary>
        ''' <returns>傷病院日数合計</returns>
        Public Function GetTotalHospitalDays() As Integer Implements IRecuperationEmergencyInvoice.GetTotalHospitalDays

            Dim workHospitalDays As Integer = 0

            '内訳情報リストを取得する
            For i As Integer = 0 To detailList.Count - 1
                ' Hospital days are summed the same way; a record whose count was never set adds
                ' 0.
                workHospitalDays = workHospitalDays + CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).GetHospitalDays
            Next

            Return workHospitalDays
        End Function
        ''' <summary>内訳情報リストを削除します</summary>
        Public Sub Remove() Implements IRecuperationEmergencyInvoice.Remove
            ''内訳情報リストを削除する
            detailList.Clear()
            ''療養費明細情報を削除する
            recuperationEmergency = Nothing
            ''療養費明細情報を生成する
            recuperationEmergency = New RecuperationEmergency
        End Sub


        ''' <summary>内訳情報を追加します</summary>
        ''' <param name="detail">内訳情報</param>
        ''' <remarks>引数からコピーを作成し、それをリストに追加する。
        ''' 追加時は、連番は未設定とし、追加時に採番してやる。
        ''' 引数の通番は参照渡しなので、この処理が完了した時点で値が反映される。</remarks>
        Public Function AddDetail(ByVal detail As RecuperationEmergencyDetail) As Short Implements IRecuperationEmergencyInvoice.AddDetail

            ' Example: adding three records gives keys 1, 2, 3 and seqNos 1, 2, 3; removing the
            ' second leaves keys 1 and 3 with seqNos renumbered to 1 and 2; the next add reads seq
            ' 2 + 1 = 3 and key 3 + 1 = 4, so its seqNo equals its position plus 1 while its key
            ' does not.
            Dim no As Short             ' 採番した一覧表通番 
            Dim seq As Short = 1        ' 1から始まる通番，Detailにセットする値 
            Dim key As Short = 1        ' 1から始まるキー，リストのキー値 
            Try
                ' 次の通番/キー値を決定する 
                Dim sortIndex As Integer = detailList.Count

                ' リストが空でない場合 
                If sortIndex <> 0 Then

                    '' 通番は現在存在する最後の番号+1 
                    seq = CType(detailList.GetByIndex(sortIndex - 1), RecuperationEmergencyDetail).GetSeqNo + 1

                    '' キー値は現在存在する最後のキー+1 
                    Dim detailKey As Short = CShort(detailList.GetKey(sortIndex - 1))
                    ' The new key must be larger than the last key so that SortedList places the
                    ' record at the end; using Count + 1 instead would give 3 in the example above
                    ' and collide with a surviving key.
                    key = detailKey + 1S

                End If

                ' 通番を採番する 
                detail.SetSeqNo(seq)

                '設定を行う
                detailList.Add(key, detail.Clone)

                ' 一覧表に設定した通番を設定 
                no = seq

            Catch ex As BusinessException
                ' Only BusinessException is caught and rethrown; any other exception, such as the
                ' ArgumentException SortedList raises for a duplicate key, passes through
                ' unchanged.
                Throw ex
            End Try

            ' The caller's detail object has already had its seqNo set, while the list holds a
            ' separate clone taken after that call.
            Return no
        End Function

        ''' <summary>内訳情報を更新します</summary>
        ''' <param name="detail">内訳情報</param>
        ''' <remarks>内訳情報リストに設定されている内訳情報の通番とキーの通番は異なります。
        ''' また、内訳情報リストのキー値がオブジェクト登録されている番号と一致するとは
        ''' 限りません。</remarks>
        Public Sub UpdateDetail(ByVal detail As RecuperationEmergencyDetail) Implements IRecuperationEmergencyInvoice.UpdateDetail

            ' seqNo 1 maps to index 0; a seqNo of 0, or one past the record count, makes
            ' SetByIndex throw ArgumentOutOfRangeException, which is rethrown as a
            ' BusinessException with the EKB001 UI message. The stored record is replaced by a
            ' clone and keeps its key and position.
            Try
                ' 通番をインデックスに変換し、オブジェクトを置き換える 
                detailList.SetByIndex(detail.GetSeqNo - 1, CType(detail.Clone, RecuperationEmergencyDetail))
            Catch ex As ArgumentOutOfRangeException
                Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance.GetUIMessage("EKB001").GetMessage, ex)
            End Try
        End Sub


        ''' <summary>内訳情報を削除します</summary>
        ''' <param name="detail">内訳情報</param>
        ''' <remarks>引数の通番はリスト番号では無いことに注意。</remarks>
        Public Sub RemoveDetail(ByVal detail As RecuperationEmergencyDetail) Implements IRecuperationEmergencyInvoice.RemoveDetail

            ' オブジェクトを削除 
            detailList.RemoveAt(detail.GetSeqNo - 1)

            ' 削除後の通番を振りなおす 
            SetPageNo()
        End Sub

        ''' <summary>内訳情報を取得します</summary>
        ''' <param name="pageNo">内訳情報リストのキー・一覧表通番</param>
        ''' <returns>内訳情報</returns>
        ''' <remarks>返ってくる内訳情報通番は内部キー値とは必ずしも一致しない</remarks>
        Public Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencyDetail Implements IRecuperationEmergencyInvoice.GetDetail
            ' pageNo is a position plus 1, not a SortedList key; an out-of-range value throws
            ' ArgumentOutOfRangeException here and is not converted.
            Return CType(CType(detailList.GetByIndex(pageNo - 1), RecuperationEmergencyDetail).Clone, RecuperationEmergencyDetail)
        End Function

        ''' <summary>内訳情報リストを取得します</summary>
        ''' <returns>内訳情報リスト</returns>
        Public Function GetDetailList() As System.Collections.IList Implements IRecuperationEmergencyInvoice.GetDetailList
            ' The returned ArrayList holds clones in list order, so changing its items or the list
            ' itself does not reach this invoice.
            Dim retDetailList As System.Collections.IList = New ArrayList

            ' 内訳情報リストをコピーしてリストに追加 
            For i As Integer = 0 To detailList.Count - 1
                Dim detail As RecuperationEmergencyDetail = CType(CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).Clone, RecuperationEmergencyDetail)
                retDetailList.Add(detail)
            Next

            Return retDetailList
        End Function


        '------------

        ''' <summary>内訳情報の通番をキー値に対応させる</summary>
        Private Sub SetPageNo()

            ' Works on the stored objects themselves, not on clones, and sets each seqNo to
            ' position plus 1 after RemoveDetail; RemoveDetail's RemoveAt uses seqNo minus 1, and
            ' unlike UpdateDetail, an out-of-range value there is not converted to
            ' BusinessException.
            For i As Integer = 0 To detailList.Count - 1
                CType(detailList.GetByIndex(i), RecuperationEmergencyDetail).SetSeqNo(i + 1)
            Next
        End Sub


        ''' <summary>合計情報に施術療養費合計を設定する</summary>
        ''' <param name="total">合計情報</param>
        ''' <remarks>療養費単位数計，公費別負担単位数計を設定する。
        ''' <c>InvoiceInsurerChoice</c>により公費を判断して設定する。</remarks>
        Friend Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo) Implements IRecuperationEmergencyInvoice.SetRecuperationToTotalInfo

            ' 療養費単位数計に保険取引情報，公費1，公費2，公費3の別に設定する 
            total.SetInsuranceTradingVolumeUnitPrice(recuperationEmergency.GetTreatmentEmergencyTotal)
            ' The insurance row gets the summary's treatmentEmergencyTotal as its unit price, and
            ' its claimed and user amounts are always set to zero here.
            total.SetInsuranceTradingVolumeAmountClaimed(0)
            total.SetInsuranceTradingVolumeUserWeightedAmount(0)

            ' 公費を設定する 
            With recuperationEmergency

                ' Each i is passed as a Short index into the summary's public-expense array, which
                ' has slots 0 to 3, so a DetailInfo.PublicExpenseMaxCount above 3 would throw
                ' IndexOutOfRangeException; every slot's claimed and user amounts are set to zero.
                For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                    total.SetPublicExpenseTradingVolumeUnitPrice(.GetPublicExpenseServiceUnits(CType(i, Short)), CType(i, Short))
                    total.SetPublicExpenseTradingVolumeAmountClaimed(0, CType(i, Short))
                    total.SetPublicExpenseTradingVolumeUserWeightedAmount(0, CType(i, Short))
                Next
            End With
        End Sub

    End Class

End Namespace
