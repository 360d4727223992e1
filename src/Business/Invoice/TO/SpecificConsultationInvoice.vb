' Keeps the specific-consultation detail lines (record kind "04") of one invoice in a SortedList
' whose integer keys grow with each addition, and exposes them by sequence number. Sequence
' numbers run 1..n and match list positions, so Get, Update and Remove use seqNo - 1 as the index;
' RemoveConsultation renumbers the remaining lines to keep that match. Stored objects are clones
' of what callers pass, and callers get clones back, so a fetched line must be written back with
' UpdateConsultation for changes to take effect. The totals methods sum the stored lines, and
' SetConsultationToTotalInfo copies those sums into a TotalInfo.
Imports Business.Util.Resource
Namespace Business.Invoice.TO
    ''' <summary>
    ''' 請求単位の特定診療請求のコレクションクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SpecificConsultationInvoice
        Implements ISpecificConsultationInvoice

        '記録種別コード
        Private ReadOnly recordKindCode As String = "04"

        '特定診療の請求内容情報の項目コレクションクラス
        Private specificList As SortedList

        ''' <summary>
        ''' インスタンスの生成を行います
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Integer keys keep entries in ascending key order, and keys only ever increase on
            ' Add, so position order equals insertion order.
            specificList = New SortedList
        End Sub

        ''' <summary>
        ''' 記録種別コードを取得します
        ''' </summary>
        ''' <returns>記録種別コード</returns>
        ''' <remarks></remarks>
        Public Function GetRecordKindCode() As String Implements ISpecificConsultationInvoice.GetRecordKindCode
            Return recordKindCode
        End Function

        ''' <summary>
        ''' 特定診療の請求の情報(詳細)を追加します
        ''' </summary>
        ''' <param name="specific">特定診療の情報(詳細)オブジェクト</param>
        ''' <remarks></remarks>
        Public Function AddConsultation(ByVal specific As SpecificConsultation) As Short Implements ISpecificConsultationInvoice.AddConsultation

            Dim no As Short
            Try
                Dim seqNo As Short = 1
                Dim key As Integer = 1
                Dim count As Integer

                ' New keys and sequence numbers come from the last entry, not from Count. For
                ' example, after three lines are added (keys 1-3) and the second is removed, the
                ' list holds keys 1 and 3 with sequence numbers 1 and 2. The next Add then gets
                ' sequence 3 and key 4.
                count = Me.specificList.Count
                If Not count = 0 Then
                    seqNo = DirectCast(Me.specificList.GetByIndex(count - 1), SpecificConsultation).GetSeqNo + 1
                    key = CInt(Me.specificList.GetKey(count - 1)) + 1
                End If
                ' The sequence number is written to the caller's object before cloning, so the
                ' caller sees the assigned number as well as the stored copy.
                specific.SetSeqNo(seqNo)

                Me.specificList.Add(key, specific.Clone)

                no = seqNo
            Catch ex As ArgumentException
                ' SortedList.Add raises ArgumentException on a duplicate key; it is reported as
                ' the WKB020 message, with the original exception kept as the inner one.
                Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB020").GetMessage(), ex)
            Catch ex As BusinessException
                Throw ex
            End Try
            Return no

        End Function

        ''' <summary>
        ''' 特定診療の請求の情報(詳細)を削除します
        ''' </summary>
        ''' <param name="specific">特定診療の情報(詳細)オブジェクト</param>
        ''' <remarks></remarks>
        Public Sub RemoveConsultation(ByVal specific As SpecificConsultation) Implements ISpecificConsultationInvoice.RemoveConsultation
            Try
                ' The sequence number is used as a position, so sequence 2 removes index 1. A
                ' number outside 1..Count makes RemoveAt throw ArgumentOutOfRangeException, which
                ' is not among the caught types.
                Me.specificList.RemoveAt(specific.GetSeqNo - 1)
                ' Renumbering after the removal keeps each sequence number equal to position + 1,
                ' which every later index-based call relies on.
                SetSeqNo()
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 特定診療の請求の情報(詳細)を全て削除します
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAll() Implements ISpecificConsultationInvoice.RemoveAll
            Me.specificList.Clear()
        End Sub

        ''' <summary>
        ''' 特定診療の請求の情報(詳細)を更新します
        ''' </summary>
        ''' <param name="specific">特定診療の情報(詳細)オブジェクト</param>
        ''' <remarks></remarks>
        Public Sub UpdateConsultation(ByVal specific As SpecificConsultation) Implements ISpecificConsultationInvoice.UpdateConsultation
            Try
                ' The position is mapped to its key first, because keys no longer equal sequence
                ' numbers once any line has been removed.
                Dim key As Integer = CInt(Me.specificList.GetKey(specific.GetSeqNo - 1))
                Me.specificList.Item(key) = specific.Clone
            Catch ex As System.ArgumentOutOfRangeException
                Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("EKB001").GetMessage, ex)
            End Try
        End Sub

        ''' <summary>
        ''' 連番から特定診療の請求の情報(詳細)を取得します
        ''' </summary>
        ''' <param name="seqNo">明細連番</param>
        ''' <returns>特定診療の請求内容(詳細)オブジェクト</returns>
        ''' <remarks></remarks>
        Public Function GetSpecificConsultation(ByVal seqNo As Short) As SpecificConsultation Implements ISpecificConsultationInvoice.GetSpecificConsultation
            Try
                ' A sequence number of 0, or one above Count, gives an index outside the list and
                ' is reported as WKB029.
                Return DirectCast(Me.specificList.GetByIndex(seqNo - 1), SpecificConsultation).Clone
            Catch ex As ArgumentOutOfRangeException
                Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB029").GetMessage, ex)
            End Try
        End Function

        ''' <summary>
        ''' 管理している特定診療の請求の情報(詳細)のリストを取得します
        ''' </summary>
        ''' <returns>特定診療の請求の情報(詳細)のリスト(要素順序は連番順になっています)</returns>
        ''' <remarks></remarks>
        Public Function GetSpecificConsultationList() As IList Implements ISpecificConsultationInvoice.GetSpecificConsultationList
            Dim i As Integer
            Dim c As IList = New ArrayList
            Dim count As Integer
            Dim specific As SpecificConsultation
            count = Me.specificList.Count - 1
            ' Iterating by position returns the lines in sequence-number order, each as a clone.
            For i = 0 To count
                specific = DirectCast(Me.specificList.GetByIndex(i), SpecificConsultation).Clone
                c.Add(specific)
            Next
            Return c
        End Function

        ''' <summary>
        ''' 管理している特定診療の請求の情報(詳細)のリストを取得します
        ''' </summary>
        ''' <returns>特定診療の請求の情報(詳細)のリスト(要素順序は連番順になっています)</returns>
        ''' <remarks></remarks>
        Public Function GetWoundNameList() As IList Implements ISpecificConsultationInvoice.GetWoundNameList
            '名称別に場合わけ(名称順にデータを並べる。※仕様5.4.1-2)
            Dim woundnames As New SortedList
            Dim specific As SpecificConsultation
            ' Each distinct name is added once as a SortedList key, so names "B", "A", "B" give
            ' the list "A", "B". The values are empty strings; only the keys are returned.
            For i As Integer = 0 To Me.specificList.Count - 1
                specific = DirectCast(Me.specificList.GetByIndex(i), SpecificConsultation)
                If Not woundnames.ContainsKey(specific.GetWoundName) Then
                    woundnames.Add(specific.GetWoundName, String.Empty)
                End If
            Next
            Return woundnames.GetKeyList
        End Function

        ''' <summary>
        ''' 連番を再設定します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetSeqNo()
            Dim size As Integer = Me.specificList.Count - 1
            For i As Integer = 0 To size
                ' The stored objects themselves are renumbered, not clones, so the new numbers are
                ' what later Get calls see.
                DirectCast(Me.specificList.GetByIndex(i), SpecificConsultation).SetSeqNo(CType(i + 1, Short))
            Next
            Return
        End Sub

        ''' <summary>
        ''' 費用額（保険給付対象医療）の合計を取得します
        ''' </summary>
        ''' <returns>費用額合計</returns>
        ''' <remarks></remarks>
        Public Function GetTotalServiceUnitage() As Long Implements ISpecificConsultationInvoice.GetTotalServiceUnitage
            '費用額合計
            Dim total As Long = 0
            ' Sums the cost of every stored line; with no lines the result is 0.
            For i As Integer = 0 To Me.specificList.Count - 1
                total = total + DirectCast(Me.specificList.GetByIndex(i), SpecificConsultation).GetServiceUnitage
            Next
            Return total
        End Function

        ''' <summary>
        ''' 一部負担金等の対象となる給付額(全額保険請求対象となるものを除く)の合計
        ''' </summary>
        ''' <param name="no">公費負担医療の識別番号.保険給付の場合は0を指定</param>
        ''' <returns>一部負担金等の対象費用算定額の合計</returns>
        ''' <remarks></remarks>
        Public Function GetTotalPublicExpenseServiceUnitage(ByVal no As Short) As Long Implements ISpecificConsultationInvoice.GetTotalPublicExpenseServiceUnitage
            '公費給付額の合計
            Dim total As Long = 0
            For i As Integer = 0 To Me.specificList.Count - 1
                ' no selects the same slot in every line (0 for insurance, 1-3 for programmes). A
                ' value outside 0..3 raises IndexOutOfRangeException once any line exists, while
                ' an empty list returns 0 without indexing.
                total = total + DirectCast(Me.specificList.GetByIndex(i), SpecificConsultation).GetPublicExpenseServiceUnitage(no)
            Next

            Return total
        End Function

        ''' <summary>
        ''' 一部負担金保険給付率、公費給付率、全額保険請求対象となるかに応じ、各特定診療に一部負担金等の対象費用算定額を設定します
        ''' </summary>
        ''' <param name="basic">基本オブジェクト</param>
        ''' <remarks>
        ''' </remarks>
        Public Sub UpdatePublicExpenseConsultation(ByVal basic As BasicInfo) Implements ISpecificConsultationInvoice.UpdatePublicExpenseConsultation

            '特定診療が１つも設定されていない場合は処理をしない
            If Me.specificList.Count.Equals(0) Then
                Return
            End If

            Dim l As IList = basic.GetBasicPublicExpenseList
            '公費がない場合は処理をしない
            If l.Count.Equals(0) Then
                Return
            End If

            'それぞれの診療ごとに負担額を分けて計算
            For j As Short = 1 To Me.specificList.Count
                'それぞれの診療のオブジェクトを取得
                Dim specific As SpecificConsultation = GetSpecificConsultation(j)

                'その診療に給付率の最も大きい公費を適用する(一つの診療について負担金計算は１種類の公費でのみに計算を行う)
                '初期値は保険の負担率にする（つまり保険、公費の負担率のなかで、一番大きい負担率を使用して設定する)
                Dim currentRate As Short = basic.GetInsureBenefitRate
                ' currentRate holds the highest rate seen so far. Programme i fills slot i + 1
                ' with the line's full count and cost only when its rate is strictly higher than
                ' that. With an insurance rate of 90 and programmes at 100 and 100, slot 1 is
                ' filled and slot 2 is left as it was, because a tie does not win. Programme
                ' positions map to slots 1..3 of the four-element arrays.
                For i As Integer = 0 To l.Count - 1
                    Dim basicPublicExpense As BasicPublicExpense = DirectCast(l(i), BasicPublicExpense)
                    If currentRate < basicPublicExpense.GetBenefitRate Then
                        specific.SetPublicExpenseCount(specific.GetServiceCount, CType(i + 1, Short))
                        specific.SetPublicExpenseServiceUnitage(specific.GetServiceUnitage, CType(i + 1, Short))
                        currentRate = basicPublicExpense.GetBenefitRate
                    End If
                Next '各公費について
                ' GetSpecificConsultation returned a clone, so this write-back is what stores the
                ' new slot values; without it the changes would be lost.
                UpdateConsultation(specific)
            Next '各診療について
        End Sub

        ''' <summary>
        ''' 特定診療費の項目の費用額の合計を請求関連の氏名単位請求金額の計算結果に設定します。
        ''' </summary>
        ''' <param name="total">請求単位請求金額</param>
        ''' <remarks></remarks>
        Friend Sub SetConsultationToTotalInfo(ByRef total As TotalInfo) Implements ISpecificConsultationInvoice.SetConsultationToTotalInfo
            ' The insurance column gets the summed cost, with claimed and user-borne amounts set
            ' to 0. Each programme column 1..PublicExpenseMaxCount gets the sum of its slot, also
            ' with zero claimed and user-borne amounts.
            total.SetInsuranceTradingVolumeUnitPrice(Me.GetTotalServiceUnitage)
            total.SetInsuranceTradingVolumeAmountClaimed(0)
            total.SetInsuranceTradingVolumeUserWeightedAmount(0)
            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(Me.GetTotalPublicExpenseServiceUnitage(CType(i, Short)), CType(i, Short))
                total.SetPublicExpenseTradingVolumeAmountClaimed(0, CType(i, Short))
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(0, CType(i, Short))
            Next
            Return
        End Sub

        ''' <summary>
        ''' 引数で指定した特定診療について必須項目が入力されているか調べます
        ''' </summary>
        ''' <param name="specific">入力された特定診療費の情報</param>
        ''' <remarks></remarks>
        Private Sub CheckIndispensable(ByVal specific As SpecificConsultation)
            Try
                ' Remarks are required only when the line's MedicalCare has a non-empty remarks
                ' condition. The check expects a MedicalCare to be set on the line.
                If Not specific.GetMedicalCare.GetRemarksCondition.Equals("") _
                    AndAlso specific.GetRecapitulation.Equals("") Then
                    Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB045").GetMessage, New Exception)
                End If
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 引数で指定した特定診療の入力された情報について件数の整合性をチェックします
        ''' </summary>
        ''' <param name="specific">入力された特定診療費の情報</param>
        ''' <remarks></remarks>
        Private Sub CheckLimitCount(ByVal specific As SpecificConsultation)
            Try
                '上限がある場合は上限の整合性をチェック
                If Not specific.GetMedicalCare.GetLimitCount.Equals(0) AndAlso _
                    specific.GetMedicalCare.GetCalcPriod.Equals("01") Then
                    ' The limit applies only when it is non-zero and the calculation period is
                    ' "01". With a limit of 4 and a count of 5, WKB022 is raised with "4" as its
                    ' message argument.
                    If specific.GetServiceCount > specific.GetMedicalCare.GetLimitCount Then
                        Dim msg(0) As String
                        msg(0) = specific.GetMedicalCare.GetLimitCount.ToString
                        Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB022", msg).GetMessage, New Exception)
                    End If
                    ' The same limit is checked for slots 0 through PublicExpenseMaxCount - 1.
                    For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount - 1
                        If specific.GetPublicExpenseCount(CType(i, Short)) > specific.GetMedicalCare.GetLimitCount Then
                            Dim msg(0) As String
                            msg(0) = specific.GetMedicalCare.GetLimitCount.ToString
                            Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB022", msg).GetMessage, New Exception)
                        End If
                    Next
                End If

                '件数の整合性チェック
                For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount - 1
                    ' No slot may have more cases than the line's total count: a total of 3 with
                    ' slot 1 at 4 raises WKB023.
                    If specific.GetServiceCount < specific.GetPublicExpenseCount(CType(i, Short)) Then
                        Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB023").GetMessage, New Exception)
                    End If
                Next
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

    End Class
End Namespace
