' Holds one emergency-recuperation record and an ordered set of its detail rows, and feeds their
' totals into a TotalInfo. The record and every detail are cloned on the way in and out, so an
' edit to a returned object takes effect only through SetRecuperationSyoteiEmergency or
' UpdateDetail. Details sit in a SortedList under ascending keys. AddDetail gives each one a
' seqNo, and RemoveDetail renumbers the rest, so UpdateDetail, RemoveDetail and GetDetail can all
' find a detail at position seqNo − 1.
Imports Solratra.Zalvaria.Jigyosyo.Util.CSVUtil
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    Public Class RecuperationEmergencySyoteiInvoice
        Implements IRecuperationEmergencySyoteiInvoice

        ''' <summary>
        ''' Maps a Short key to a cloned detail. Keys only grow, so walking by index follows
        ''' insertion order even after removals leave gaps in the keys.
        ''' </summary>
        Private detailList As SortedList = New SortedList()
        ''' <summary>
        ''' This is the invoice's own copy of the record. It becomes Nothing only after
        ''' RemoveRecuperationEmergencySyotei.
        ''' </summary>
        Private recuperationEmergencySyotei As RecuperationEmergencySyotei

        Sub New()
            ' Starts with an empty record so GetRecuperationEmergencySyotei and
            ' SetRecuperationToTotalInfo have something to read before any Set call.
            recuperationEmergencySyotei = New RecuperationEmergencySyotei()
        End Sub

        Public Sub SetRecuperationSyoteiEmergency(ByVal recuperationEmergencySyotei As RecuperationEmergencySyotei) Implements IRecuperationEmergencySyoteiInvoice.SetRecuperationSyoteiEmergency
            ' Stores a clone, so later changes to the caller's object do not reach this invoice.
            Me.recuperationEmergencySyotei = recuperationEmergencySyotei.Clone()
        End Sub

        Public Function GetRecuperationEmergencySyotei() As RecuperationEmergencySyotei Implements IRecuperationEmergencySyoteiInvoice.GetRecuperationEmergencySyotei
            ' Returns a clone, so the caller cannot change the stored record through it.
            Return recuperationEmergencySyotei.Clone()
        End Function


        Public Sub RemoveRecuperationEmergencySyotei() Implements IRecuperationEmergencySyoteiInvoice.RemoveRecuperationEmergencySyotei
            ' Afterwards no record is held. GetRecuperationEmergencySyotei and
            ' SetRecuperationToTotalInfo need one, and SetRecuperationSyoteiEmergency or Remove
            ' puts one back.
            recuperationEmergencySyotei = Nothing
        End Sub

        Public Function GetTotalHouseCallDays() As Integer Implements IRecuperationEmergencySyoteiInvoice.GetTotalHouseCallDays
            ' Adds up each detail's house-call days in key order. An empty list gives 0.
            Dim totalHouseCallDays As Integer = 0
            For i As Integer = 0 To detailList.Count - 1
                totalHouseCallDays += (DirectCast(detailList.GetByIndex(i), RecuperationEmergencySyoteiDetail)).GetHouseCallDays()
            Next

            Return totalHouseCallDays
        End Function

        Public Function GetTotalHospitalDays() As Integer Implements IRecuperationEmergencySyoteiInvoice.GetTotalHospitalDays
            ' Works the same way as GetTotalHouseCallDays, using hospital days.
            Dim totalHospitalDays As Integer = 0
            For i As Integer = 0 To detailList.Count - 1
                totalHospitalDays += (DirectCast(detailList.GetByIndex(i), RecuperationEmergencySyoteiDetail)).GetHospitalDays()
            Next
            Return totalHospitalDays
        End Function

        Public Sub Remove() Implements IRecuperationEmergencySyoteiInvoice.Remove
            ' Unlike RemoveRecuperationEmergencySyotei, this leaves a fresh empty record, so the
            ' invoice can be used again at once.
            detailList.Clear()
            recuperationEmergencySyotei = Nothing
            recuperationEmergencySyotei = New RecuperationEmergencySyotei()
        End Sub

        Public Function AddDetail(ByVal detail As RecuperationEmergencySyoteiDetail) As Short Implements IRecuperationEmergencySyoteiInvoice.AddDetail
            Try
                Dim no As Short
                Dim key As Short

                ' The first detail gets seqNo 1 and key 1, and later ones continue from the last
                ' entry. Example: keys 1, 2, 3 hold seqNos 1, 2, 3. RemoveDetail of seqNo 2 leaves
                ' keys 1 and 3, renumbered to seqNos 1 and 2. The next add then gets seqNo 3 and
                ' key 4.
                no = 1
                key = 1

                Dim cnt As Integer = detailList.Count
                If cnt <> 0 Then
                    Dim lastDetail As RecuperationEmergencySyoteiDetail = CType(detailList.GetByIndex(cnt - 1), RecuperationEmergencySyoteiDetail)
                    no = lastDetail.GetSeqNo() + 1
                    key = CShort(detailList.GetKey(cnt - 1)) + 1
                End If

                ' The caller's own object is numbered before the clone is stored, so the caller's
                ' detail also carries the new seqNo, which is returned too.
                detail.SetSeqNo(no)
                detailList.Add(key, detail.Clone())
                Return no
            Catch e As BusinessException
                Throw e
            End Try
        End Function

        Public Sub UpdateDetail(ByVal detail As RecuperationEmergencySyoteiDetail) Implements IRecuperationEmergencySyoteiInvoice.UpdateDetail
            Try
                ' The detail's seqNo picks the position (seqNo − 1), and the stored key stays the
                ' same. A seqNo outside 1..Count raises ArgumentOutOfRangeException, which becomes
                ' BSN001.
                detailList.SetByIndex(detail.GetSeqNo() - 1, detail.Clone())
            Catch e As ArgumentOutOfRangeException
                Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN001"), e)
            End Try

        End Sub

        Public Sub RemoveDetail(ByVal detail As RecuperationEmergencySyoteiDetail) Implements IRecuperationEmergencySyoteiInvoice.RemoveDetail
            ' The seqNo picks the position to remove. A seqNo outside 1..Count raises
            ' ArgumentOutOfRangeException, which is not wrapped here. SetPageNo then closes the
            ' gap in the numbering.
            detailList.RemoveAt(detail.GetSeqNo() - 1)
            SetPageNo()
        End Sub

        Public Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencySyoteiDetail Implements IRecuperationEmergencySyoteiInvoice.GetDetail
            ' pageNo is used as a seqNo, so it reads position pageNo − 1. The caller receives a
            ' clone.
            Return CType(DirectCast(detailList.GetByIndex(pageNo - 1), RecuperationEmergencySyoteiDetail).Clone(), RecuperationEmergencySyoteiDetail)
        End Function

        Public Function GetDetailList() As IList Implements IRecuperationEmergencySyoteiInvoice.GetDetailList
            Dim targetList As IList = New ArrayList()

            Dim detail As RecuperationEmergencySyoteiDetail
            ' Clones the details in key order, which matches seqNo order.
            For i As Integer = 0 To detailList.Count - 1
                detail = CType(DirectCast(detailList.GetByIndex(i), RecuperationEmergencySyoteiDetail).Clone(), RecuperationEmergencySyoteiDetail)
                targetList.Add(detail)
            Next

            Return targetList
        End Function

        ''' <summary>
        ''' Renumbers the stored objects in place to 1..Count in key order. Keys are left as they
        ''' are, so the keys may have gaps while the seqNos do not.
        ''' </summary>
        Private Sub SetPageNo()
            'SeqNoの設定
            For i As Integer = 0 To detailList.Count - 1
                Dim retDetail As RecuperationEmergencySyoteiDetail = CType(detailList.GetByIndex(i), RecuperationEmergencySyoteiDetail)
                retDetail.SetSeqNo(CShort(i + 1))
            Next
        End Sub
        Friend Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo)
            ' The insurance unit price comes from the record's emergency treatment total, and the
            ' claimed and user amounts are set to zero. Each public-expense slot from 1 to
            ' DetailInfo.PublicExpenseMaxCount gets the record's service units in the same way. A
            ' record must be held.
            total.SetInsuranceTradingVolumeUnitPrice(recuperationEmergencySyotei.GetTreatmentEmergencyTotal())
            total.SetInsuranceTradingVolumeAmountClaimed(0)
            total.SetInsuranceTradingVolumeUserWeightedAmount(0)

            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(recuperationEmergencySyotei.GetPublicExpenseServiceUnits(i), i)
                total.SetPublicExpenseTradingVolumeAmountClaimed(0, i)
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(0, i)
            Next
        End Sub

        Private Sub IRecuperationEmergencySyoteiInvoice_SetRecuperationToTotalInfo(ByRef total As TotalInfo) Implements IRecuperationEmergencySyoteiInvoice.SetRecuperationToTotalInfo
            ' Interface callers and Friend callers in the same assembly share one body.
            SetRecuperationToTotalInfo(total)
        End Sub
    End Class
End Namespace
