' Manages the special-consultation lines of an invoice. It adds, replaces, removes and reads
' SpecificConsultation clones held in a SortedList, keeping each line's seqNo equal to its
' position plus one. Service-unit totals, overall and per public-expense slot, feed
' SetConsultationToTotalInfo. UpdatePublicExpenseConsultation fills public-expense slots from a
' BasicInfo before those totals are taken. Two private checks test a line against its
' Master.TO.Service limits and remarks rule and raise BSN045, BSN022 or BSN023.
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' 特定診療費用を管理するクラス
    ''' </summary>
    Public Class SpecificConsultationInvoice
        Implements ISpecificConsultationInvoice

        ''' <summary>
        ''' Fixed record kind, exposed only through GetRecordKindCode.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "04" '24	レコード種別
        ''' <summary>
        ''' Integer keys that only grow, each mapped to a clone this invoice owns. Index order is
        ''' therefore insertion order.
        ''' </summary>
        Private specificList As SortedList = New SortedList()

        '2012/08/28 ADD START
        Public Function GetRecordKindCode() As String Implements ISpecificConsultationInvoice.GetRecordKindCode
            Return recordKindCode
        End Function
        '2012/08/28 ADD END

        Public Function AddConsultation(ByVal specific As SpecificConsultation) As Short Implements ISpecificConsultationInvoice.AddConsultation
            Try
                Dim no As Short
                Dim key As Integer
                '[2]で保持する行番号のデフォルトを1とし、
                '00->行番号01 それ以外->行番号は[2]の値に依存すする。
                no = 1
                key = 1

                ' Continues from the last entry. Example: keys 1 and 3 hold seqNos 1 and 2, so the
                ' new line gets seqNo 3 and key 4.
                Dim listCnt As Integer = specificList.Count
                If listCnt <> 0 Then
                    Dim lastDetail As SpecificConsultation = CType(specificList.GetByIndex(listCnt - 1), SpecificConsultation)
                    no = lastDetail.GetSeqNo() + 1
                    key = CInt(specificList.GetKey(listCnt - 1)) + 1
                End If
                ' The caller's object is numbered as well, before its clone is stored.
                specific.SetSeqNo(no)

                specificList.Add(key, specific.Clone())
                Return no
            Catch e As ArgumentException
                ' SortedList.Add raises ArgumentException when the key is already present, and
                ' that is reported as BSN020.
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN020"), e)
            Catch e As BusinessException
                Throw e
            End Try
        End Function

        Public Sub RemoveConsultation(ByVal specific As SpecificConsultation) Implements ISpecificConsultationInvoice.RemoveConsultation
            Try
                ' Removes the line at position seqNo − 1. A position outside the list raises
                ' ArgumentOutOfRangeException, which passes through because only BusinessException
                ' is caught. SetSeqNo then renumbers the remaining lines.
                specificList.RemoveAt(specific.GetSeqNo() - 1)
                SetSeqNo()
            Catch e As BusinessException
                Throw e
            End Try
        End Sub

        Public Sub RemoveAll() Implements ISpecificConsultationInvoice.RemoveAll
            specificList.Clear()
        End Sub


        Public Sub UpdateConsultation(ByVal specific As SpecificConsultation) Implements ISpecificConsultationInvoice.UpdateConsultation
            Try
                ' Looks up the key at the seqNo position and replaces that entry, keeping its key.
                ' A position outside the list raises ArgumentOutOfRangeException, which becomes
                ' BSN001.
                Dim key As Integer = CInt(specificList.GetKey(specific.GetSeqNo() - 1))
                specificList.Item(key) = specific.Clone
            Catch e As ArgumentOutOfRangeException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN001"), e)
            End Try
        End Sub

        Public Function GetSpecificConsultation(ByVal seqNo As Short) As SpecificConsultation Implements ISpecificConsultationInvoice.GetSpecificConsultation
            Try
                ' A seqNo of 0, or one above Count, gives BSN029. UpdatePublicExpenseConsultation
                ' uses this method to get clones it can edit.
                Return CType(specificList.GetByIndex(seqNo - 1), SpecificConsultation).Clone()
            Catch e As ArgumentOutOfRangeException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN029"), e)
            End Try
        End Function

        Public Function GetSpecificConsultationList() As IList Implements ISpecificConsultationInvoice.GetSpecificConsultationList
            Dim retList As IList = New ArrayList()
            Dim retObj As SpecificConsultation
            For i As Integer = 0 To specificList.Count - 1
                retObj = CType(specificList.GetByIndex(i), SpecificConsultation).Clone()
                retList.Add(retObj)
            Next
            Return retList
        End Function

        Public Function GetWoundNameList() As IList Implements ISpecificConsultationInvoice.GetWoundNameList
            ' Each distinct wound name is stored once as a key, so the result lists the names in
            ' the SortedList's default sort order with duplicates dropped. The values are unused
            ' placeholders.
            Dim sort As SortedList = New SortedList()
            For i As Integer = 0 To specificList.Count - 1
                Dim detail As SpecificConsultation = CType(specificList.GetByIndex(i), SpecificConsultation)
                If Not sort.ContainsKey(detail.GetWoundName()) Then
                    sort.Add(detail.GetWoundName(), String.Empty)
                End If
            Next
            ' GetKeyList returns a read-only view of the keys.
            Return sort.GetKeyList()
        End Function

        ''' <summary>
        ''' Renumbers the stored objects in place to 1..Count by index. The keys keep their gaps.
        ''' </summary>
        Private Sub SetSeqNo()
            'SeqNoの設定
            For i As Integer = 0 To specificList.Count - 1
                Dim detail As SpecificConsultation = CType(specificList.GetByIndex(i), SpecificConsultation)
                detail.SetSeqNo(CType((i + 1), Short))
            Next
        End Sub
        '37, 401	単位数(36*35)
        Public Function GetTotalServiceUnitage() As Long Implements ISpecificConsultationInvoice.GetTotalServiceUnitage
            ' Adds up the total units of every line. With no lines the result is 0.
            Dim total As Long = 0
            For i As Integer = 0 To specificList.Count - 1
                total += (CType(specificList.GetByIndex(i), SpecificConsultation)).GetServiceUnitage()
            Next
            Return total
        End Function

        '41, 421	合計
        '[i], 403,407,411,415, 423,427,431	単位数合計(数値の単位数(38/42/46/50)×回数)
        Public Function GetTotalPublicExpenseServiceUnitage(ByVal no As Short) As Long Implements ISpecificConsultationInvoice.GetTotalPublicExpenseServiceUnitage
            ' Each line receives no as its array index, so the same 0 to 3 range applies.
            Dim total As Long = 0
            For i As Integer = 0 To specificList.Count - 1
                total += (CType(specificList.GetByIndex(i), SpecificConsultation)).GetPublicExpenseServiceUnitage(no)
            Next
            Return total
        End Function

        '特定診療を請求する場合に契約保険情報と紐付けされない公費の設定は、入力された回数の大きな公費を設定する
        Public Sub UpdatePublicExpenseConsultation(ByVal basic As BasicInfo) Implements ISpecificConsultationInvoice.UpdatePublicExpenseConsultation
            ' Nothing changes when there are no lines or the contract has no public expenses.
            If specificList.Count.Equals(0) Then
                Return
            End If
            '契約している公費人数を取得する
            Dim basicPublicExpenseList As IList = basic.GetBasicPublicExpenseList
            If basicPublicExpenseList.Count.Equals(0) Then
                Return
            End If
            Dim rate As Short
            '特定診療を請求する場合に契約保険情報と紐付けされない公費
            '利用者負担割合をセット
            For j As Short = 1 To specificList.Count
                Dim specific As SpecificConsultation = GetSpecificConsultation(j)
                rate = basic.GetInsureBenefitRate()
                '公費分のループ
                For i As Integer = 0 To basicPublicExpenseList.Count - 1
                    Dim bpe As BasicPublicExpense = CType(basicPublicExpenseList.Item(i), BasicPublicExpense)
                    '契約保険情報と紐付けされない公費の設定がnullの場合がある
                    If rate < bpe.GetBenefitRate() Then
                        specific.SetPublicExpenseCount(specific.GetServiceCount, CShort(i + 1))
                        specific.SetPublicExpenseServiceUnitage(specific.GetServiceUnitage, CShort(i + 1))
                        rate = bpe.GetBenefitRate()
                    End If
                Next
                ' Writes the edited clone back at its seqNo position.
                UpdateConsultation(specific)
            Next
        End Sub

        Friend Sub SetConsultationToTotalInfo(ByRef total As TotalInfo)
            ' The insurance unit price is the sum of all lines' units, and the claimed and user
            ' amounts are set to zero. Each public-expense slot from 1 to
            ' DetailInfo.PublicExpenseMaxCount gets its own summed units in the same way.
            total.SetInsuranceTradingVolumeUnitPrice(GetTotalServiceUnitage())
            total.SetInsuranceTradingVolumeAmountClaimed(0)
            total.SetInsuranceTradingVolumeUserWeightedAmount(0)

            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(GetTotalPublicExpenseServiceUnitage(i), i)
                total.SetPublicExpenseTradingVolumeAmountClaimed(0, i)
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(0, i)
            Next
        End Sub

        Private Sub ISpecificConsultationInvoice_SetConsultationToTotalInfo(ByRef total As TotalInfo) Implements ISpecificConsultationInvoice.SetConsultationToTotalInfo
            ' Interface callers and Friend callers in the same assembly share one body.
            SetConsultationToTotalInfo(total)
        End Sub

        ''' <summary>
        ''' 必須項目数チェック
        ''' </summary>
        Private Sub CheckIndispensable(ByVal specific As SpecificConsultation)
            Try
                ' GetMedicalCare must hold a Master.TO.Service. When that service's remarks
                ' condition is not empty, the line must have a non-empty recapitulation, or BSN045
                ' is raised.
                If Not CType(specific.GetMedicalCare(), Master.TO.Service).GetRemarksCondition().Equals("") AndAlso _
                    specific.GetRecapitulation().Equals("") Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN045"), New Exception)
                End If

            Catch e As BusinessException
                Throw e
            End Try
        End Sub

        ''' <summary>
        ''' 上限枚数チェック
        ''' </summary>
        Private Sub CheckLimitCount(ByVal specific As SpecificConsultation)
            Try
                ' The limit applies only when it is non-zero and the calculation period is "01".
                ' Example: a limit of 4 with a count of 5 raises BSN022 with "4" as its argument.
                ' With a count of 4, any public-expense count above 4 raises the same error.
                If CType(specific.GetMedicalCare(), Master.TO.Service).GetLimitCount() <> 0 AndAlso _
                    CType(specific.GetMedicalCare(), Master.TO.Service).GetCalcPriod().Equals("01") Then
                    If specific.GetServiceCount() > CType(specific.GetMedicalCare(), Master.TO.Service).GetLimitCount() Then
                        Dim messages() As String = New String() {CType(specific.GetMedicalCare(), Master.TO.Service).GetLimitCount().ToString()}
                        Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN022", messages), New Exception)
                    Else
                        For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount - 1
                            If specific.GetPublicExpenseCount(CType(i, Short)) > CType(specific.GetMedicalCare(), Master.TO.Service).GetLimitCount() Then
                                Dim messages() As String = New String() {CType(specific.GetMedicalCare(), Master.TO.Service).GetLimitCount().ToString()}
                                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN022", messages), New Exception)
                            End If
                        Next
                    End If
                End If

                ' This check runs whatever the limit: no public-expense count may exceed the
                ' line's count. Example: a count of 3 with slot 1 at 4 raises BSN023.
                For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount - 1
                    If specific.GetServiceCount() < specific.GetPublicExpenseCount(CType(i, Short)) Then
                        Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN023"), New Exception)
                    End If
                Next

            Catch e As BusinessException
                Throw e
            End Try
        End Sub
    End Class
End Namespace
