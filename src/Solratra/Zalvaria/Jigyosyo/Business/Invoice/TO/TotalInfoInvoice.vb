' Keeps an invoice's per-service totals in a string-keyed Hashtable and runs the billing
' arithmetic that fills them: units become a total amount, which is split into an insurance share,
' up to three public-expense shares and a user share, and the results are written back. AddTotal,
' AddSOTotal and the update methods fill the table, while CalcTotal and CalcTotalFixed read
' entries, compute, and store results through UpdateTotal, AddTotal or UpdateCountTotal. CalcTotal
' picks one of two paths by style number: it either prices a total as one block, or it ranks
' second-group sub-totals, spreads the unit gap over them in that order and re-aggregates upward
' through JutokuInfoProcessor. CreateReduction then builds reduction records from the stored
' totals into a reductionList that keeps growing across calls.
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' Several members hand out the stored objects themselves rather than copies: GetHashTotalList
    ''' returns the table, GetTotalList returns its values, and GetNewSOTotal returns one of them.
    ''' Changes made through those results therefore change this object's state.
    ''' </summary>
    Public Class TotalInfoInvoice
        Implements ITotalInfoInvoice

        '総合計情報List
        Private totalList As New Hashtable
        '減免情報Object
        Private reductionList As IReductionInfoInvoice = New ReductionInfoInvoice

        ''' <summary>
        ''' 総合計情報を追加します。
        ''' </summary>
        ''' 
        ''' <param name="total">総合計情報</param>
        ''' 
        ''' <exception cref="BusinessException">
        ''' 総合計情報の追加に失敗した場合にスローされます。
        ''' </exception> 
        ''' 
        ''' <remarks></remarks>
        Public Sub AddTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.AddTotal
            ' The method stores what total.Clone returns, not the argument reference, under the
            ' service kind code.
            Try
                ' Hashtable.Add throws ArgumentException when the key is already present, and
                ' ArgumentNullException, a subclass, for a Nothing key. Both reach the
                ' ArgumentException handler below.
                totalList.Add(total.GetServiceKindCode, total.Clone)
            Catch ex As BusinessException
                ' A BusinessException raised while building the key or the clone passes through
                ' unchanged.
                Throw ex
            Catch ex As ArgumentException
                ' A duplicate key becomes BusinessException BSN027, with the original exception
                ' kept as the inner exception. The entry already stored under that key is left as
                ' it was.
                Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN027"), ex)
            End Try
        End Sub
        ''' <summary>
        ''' SO用に合計を追加するメソッド
        ''' </summary>
        ''' <param name="total"></param>
        ''' <remarks></remarks>
        Public Sub AddSOTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.AddSOTotal
            Try
                ' This uses the second-group key instead of the bare service kind code, so several
                ' entries of one service kind can sit side by side. UpdateSOTotal and GetSOTotal
                ' later find related entries by comparing the first two characters of each key.
                totalList.Add(JutokuInfoProcessor.GetSecondGroupKeyTotalInfo(total), total.Clone)
            Catch ex As BusinessException
                Throw ex
            Catch ex As ArgumentException
                ' Duplicate keys are converted to BSN027 exactly as in AddTotal.
                Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN027"), ex)
            End Try
        End Sub
        ''' <summary>
        ''' SO用に合計を更新するメソッド
        ''' </summary>
        ''' <param name="total"></param>
        ''' <remarks></remarks>
        Public Sub UpdateSOTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateSOTotal
            ' Merges an incoming total into the entry already stored under its key, then spreads
            ' the combined sums over every entry whose key starts with the service kind code. The
            ' target entry must already exist, normally through AddSOTotal; otherwise firstTotal
            ' is Nothing and the member calls on it fail.
            Try

                'SO用合計オブジェクト作成
                Dim keyTotal As New TotalInfo
                Dim secondTotal As New TotalInfo
                Dim totalArray As New ArrayList
                Dim totalkey As String
                Dim firstTotal As TotalInfo
                ' The five listed codes key their entry as code plus unit-price text and merge
                ' counts. All other codes use the second-group key and merge the public-expense
                ' units, limits and off amounts instead.
                Select Case total.GetServiceKindCode()
                    Case "A4", "A8", "AA", "AC", "AE"
                        ' The keys are copied into an ArrayList first, so the index-based loops
                        ' below walk a fixed list.
                        For Each key As String In totalList.Keys
                            totalArray.Add(key.ToString)
                        Next
                        ' For example, code "A4" with a unit price whose ToString gives "1000"
                        ' produces the key "A41000". This must match the key the entry was added
                        ' under exactly.
                        totalkey = total.GetServiceKindCode & total.GetUnitPrice.ToString
                        firstTotal = DirectCast(totalList.Item(totalkey), TotalInfo)

                        ' The managed limit amount is added only when the incoming total has no
                        ' off amount. A non-zero off amount is instead added to every matching
                        ' entry in the second loop below.
                        If total.GetUnitsLimitAmountManagementOff = 0 Then
                            firstTotal.SetUnitsLimitAmountManagement(total.GetUnitsLimitAmountManagement + firstTotal.GetUnitsLimitAmountManagement)
                        End If

                        ' These sums change the stored entry in place, because firstTotal is the
                        ' object held in the table.
                        firstTotal.SetTotalUnitage(total.GetTotalUnitage + firstTotal.GetTotalUnitage)
                        firstTotal.SetSatellite(total.GetSatellite)
                        ' CShort narrows each count sum. A sum above 32767 raises
                        ' OverflowException, which the BusinessException handler does not catch.
                        firstTotal.SetServiceCount(CShort(total.GetServiceCount + firstTotal.GetServiceCount))
                        firstTotal.SetPublicExpenseCount(CShort(total.GetPublicExpenseCount(1) + firstTotal.GetPublicExpenseCount(1)), 1)
                        firstTotal.SetPublicExpenseCount(CShort(total.GetPublicExpenseCount(2) + firstTotal.GetPublicExpenseCount(2)), 2)
                        firstTotal.SetPublicExpenseCount(CShort(total.GetPublicExpenseCount(3) + firstTotal.GetPublicExpenseCount(3)), 3)

                        Dim unitsLimitTotal As Long = 0
                        Dim unitsTotal As Long = 0
                        Dim unitsLimit As Long = total.GetUnitsLimitAmountManagementOff

                        ' Sums limit and unitage over every entry whose key begins with the
                        ' service kind code, after firstTotal has already been merged. For
                        ' example, two matching entries with limits 300 and 200 and unitages 400
                        ' and 250 give 500 and 650.
                        For s As Integer = 0 To totalArray.Count - 1
                            If totalArray.Item(s).ToString.Substring(0, 2).Equals(total.GetServiceKindCode) Then
                                'unitsLimitは年間設定のため単純に足すとおかしくなる。（換算人員の合計も算出し逆算する）
                                unitsLimitTotal = unitsLimitTotal + DirectCast(totalList.Item(totalArray.Item(s).ToString), TotalInfo).GetUnitsLimitAmountManagement
                                unitsTotal = unitsTotal + DirectCast(totalList.Item(totalArray.Item(s).ToString), TotalInfo).GetTotalUnitage
                            End If

                        Next
                        ' Writes the group sums back to every matching entry, so afterwards all of
                        ' them hold the same limit and unitage. Each entry also gets the incoming
                        ' off amount added to its own off value.
                        For i As Integer = 0 To totalArray.Count - 1
                            If totalArray.Item(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode) Then
                                DirectCast(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetUnitsLimitAmountManagement(unitsLimitTotal)
                                DirectCast(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetUnitsLimitAmountManagementOff(unitsLimit + DirectCast(totalList.Item(totalArray.Item(i).ToString), TotalInfo).GetUnitsLimitAmountManagementOff)
                                DirectCast(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetTotalUnitage(unitsTotal)
                            End If
                        Next

                    ' Other codes find their target through the same second-group key that
                    ' AddSOTotal used when storing it.
                    Case Else

                        For Each key As String In totalList.Keys
                            totalArray.Add(key.ToString)
                        Next

                        totalkey = String.Empty
                        totalkey = JutokuInfoProcessor.GetSecondGroupKeyTotalInfo(total)
                        firstTotal = DirectCast(totalList.Item(totalkey), TotalInfo)

                        ' Exactly one of the two limit fields is merged: the managed amount when
                        ' the incoming off amount is zero, otherwise the off amount.
                        If total.GetUnitsLimitAmountManagementOff = 0 Then
                            firstTotal.SetUnitsLimitAmountManagement(total.GetUnitsLimitAmountManagement + firstTotal.GetUnitsLimitAmountManagement)
                        Else
                            firstTotal.SetUnitsLimitAmountManagementOff(total.GetUnitsLimitAmountManagementOff + firstTotal.GetUnitsLimitAmountManagementOff)
                        End If

                        '公費単位数
                        firstTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(1) + firstTotal.GetPublicExpenseUnitPrice(1), 1)
                        firstTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(2) + firstTotal.GetPublicExpenseUnitPrice(2), 2)
                        firstTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(3) + firstTotal.GetPublicExpenseUnitPrice(3), 3)

                        ' The public-expense managed limits and off amounts for numbers 1 to 3 are
                        ' merged field by field. The listed-code branch merges the public-expense
                        ' counts instead.
                        firstTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(1) + firstTotal.GetPublicExpenseUnitsLimitAmountManagement(1), 1)
                        firstTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(2) + firstTotal.GetPublicExpenseUnitsLimitAmountManagement(2), 2)
                        firstTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(3) + firstTotal.GetPublicExpenseUnitsLimitAmountManagement(3), 3)

                        firstTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(1) + firstTotal.GetPublicExpenseUnitsLimitAmountManagementOff(1), 1)
                        firstTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(2) + firstTotal.GetPublicExpenseUnitsLimitAmountManagementOff(2), 2)
                        firstTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(3) + firstTotal.GetPublicExpenseUnitsLimitAmountManagementOff(3), 3)

                        ' Total unitage is added, while the satellite flag simply takes the
                        ' incoming value, so each merge overwrites it.
                        firstTotal.SetTotalUnitage(total.GetTotalUnitage + firstTotal.GetTotalUnitage)
                        firstTotal.SetSatellite(total.GetSatellite)

                        Dim unitsLimitTotal As Long = 0
                        Dim unitsTotal As Long = 0
                        Dim unitsLimit As Long = total.GetUnitsLimitAmountManagementOff

                        ' Group sums are gathered only when the incoming off amount is zero,
                        ' matching the choice made for firstTotal above.
                        For i As Integer = 0 To totalArray.Count - 1
                            If totalArray.Item(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode) Then
                                If total.GetUnitsLimitAmountManagementOff = 0 Then 'unitslimitは年間設定のため単純に足すとおかしくなる。（換算人員の合計も算出し逆算する）
                                    unitsLimitTotal = unitsLimitTotal + CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).GetUnitsLimitAmountManagement
                                    unitsTotal = unitsTotal + CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).GetTotalUnitage
                                End If

                            End If
                        Next
                        ' Every matching entry receives the group unitage. The limit field written
                        ' depends on the same off-amount test: either the summed managed amount,
                        ' or the entry's own off value plus the incoming one.
                        For i As Integer = 0 To totalArray.Count - 1
                            If totalArray.Item(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode) Then
                                CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetTotalUnitage(unitsTotal)
                                If total.GetUnitsLimitAmountManagementOff = 0 Then
                                    CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetUnitsLimitAmountManagement(unitsLimitTotal)
                                Else
                                    CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).SetUnitsLimitAmountManagementOff(unitsLimit + CType(totalList.Item(totalArray.Item(i).ToString), TotalInfo).GetUnitsLimitAmountManagementOff)
                                End If
                            End If
                        Next

                End Select

            Catch ex As BusinessException
                ' Only BusinessException is caught here. Other exceptions propagate unchanged,
                ' such as a NullReferenceException for a missing entry or an
                ' ArgumentOutOfRangeException for a key shorter than two characters.
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' 総合計情報を取得します。
        ''' </summary>
        ''' <param name="totalInfoGroupKey">サービス種類コード</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSOTotal(ByVal totalInfoGroupKey As String) As TotalInfo Implements ITotalInfoInvoice.GetSOTotal
            ' Returns Nothing when the table is empty or the key is absent. Otherwise it rolls the
            ' insurance claimed and user-weighted amounts of every entry sharing the key's first
            ' two characters into the stored entry for the key, then returns that entry's Clone.
            If totalList.Count <> 0 Then
                Dim newSOTotal As New TotalInfo
                Dim hoge As New TotalInfo
                If totalList.Item(totalInfoGroupKey) Is Nothing Then
                    Return Nothing
                End If
                ' Running sums build up in newSOTotal and are copied onto the stored entry after
                ' every matching key. The table entry itself is therefore changed, not only the
                ' returned value.
                For Each key As String In totalList.Keys
                    ' totalInfoGroupKey must have at least two characters, and so must every key
                    ' in the table, or Substring throws.
                    If key.Substring(0, 2) = totalInfoGroupKey.Substring(0, 2) Then
                        newSOTotal.SetInsuranceAmountClaimed(DirectCast(totalList.Item(key), TotalInfo).GetInsuranceAmountClaimed + newSOTotal.GetInsuranceAmountClaimed)
                        newSOTotal.SetInsuranceUserWeightedAmount(DirectCast(totalList.Item(key), TotalInfo).GetInsuranceUserWeightedAmount + newSOTotal.GetInsuranceUserWeightedAmount)
                        hoge = CType(totalList.Item(totalInfoGroupKey), TotalInfo)
                        hoge.SetInsuranceAmountClaimed(newSOTotal.GetInsuranceAmountClaimed)
                        hoge.SetInsuranceUserWeightedAmount(newSOTotal.GetInsuranceUserWeightedAmount)
                    End If
                Next
                ' The Clone is taken after the roll-up, so it carries the summed amounts.
                Return DirectCast(DirectCast(totalList.Item(totalInfoGroupKey), TotalInfo).Clone, TotalInfo)
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' メソッド
        ''' </summary>
        ''' <param name="serviceKindCode"></param>
        ''' <param name="syoguKsnDetailInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetNewSOTotal(ByVal serviceKindCode As String, ByVal syoguKsnDetailInfo As DetailInfo) As TotalInfo Implements ITotalInfoInvoice.GetNewSOTotal

            ' Re-aggregates the stored totals of one service kind from their detail sub-totals. It
            ' returns the last matching stored object itself, not a clone, or Nothing when the
            ' table is empty or no entry has that service kind code.
            Dim retVal As TotalInfo = Nothing

            If totalList.Count = 0 Then
                Return retVal
            End If

            ' questUnitage holds the syoguKsnDetailInfo units and stays 0 when no detail is
            ' passed.
            Dim questUnitage As Long = 0
            If syoguKsnDetailInfo IsNot Nothing Then
                questUnitage = syoguKsnDetailInfo.GetServiceUnitage
            End If

            ' GetTotalList yields the stored objects in sorted key order. The changes below
            ' therefore land in the table, and retVal ends up as the last match in that order.
            For Each total As TotalInfo In GetTotalList()
                If total.GetServiceKindCode <> serviceKindCode Then Continue For
                retVal = total
                ' The top total is cleared here, and each priced second group is rolled back into
                ' it at the end of its pass.
                JutokuInfoProcessor.ClearBeforeReaggregateCalcResult(total)

                For Each secondGroupTotal As TotalInfo In total.GetSubTotalInfoList
                    JutokuInfoProcessor.ClearBeforeReaggregateCalcResult(secondGroupTotal)

                    ' Each second-group total is rebuilt from its detail totals before it is
                    ' priced.
                    For Each detailTotal As TotalInfo In secondGroupTotal.GetSubTotalInfoList
                        JutokuInfoProcessor.UpdateTotalInfo(secondGroupTotal, detailTotal)

                    Next

                    ' The extra units count toward a second group when it is a satellite, or when
                    ' its unit price equals the detail's unit price; otherwise only its own units
                    ' are priced. For example, 1200 own units plus 60 at unit price 1000 give
                    ' Floor(1260 × 1000 / 100) = 12600, against 12000 without them.
                    If secondGroupTotal.GetSatellite AndAlso syoguKsnDetailInfo IsNot Nothing Then
                        secondGroupTotal.SetInsuranceTotalMoney((Math.Floor((secondGroupTotal.GetTotalUnitage() + questUnitage) * secondGroupTotal.GetUnitPrice() / 100)))
                    ElseIf Not secondGroupTotal.GetSatellite AndAlso syoguKsnDetailInfo IsNot Nothing AndAlso secondGroupTotal.GetUnitPrice = syoguKsnDetailInfo.GetUnitPrice Then
                        'サテライトでない かつ 加算の単位単価が 2群の単位単価と等しい場合
                        secondGroupTotal.SetInsuranceTotalMoney((Math.Floor((secondGroupTotal.GetTotalUnitage() + questUnitage) * secondGroupTotal.GetUnitPrice() / 100)))

                    Else
                        secondGroupTotal.SetInsuranceTotalMoney((Math.Floor(secondGroupTotal.GetTotalUnitage() * secondGroupTotal.GetUnitPrice() / 100)))
                    End If

                    ' The user share is total money minus insurance claimed minus the three
                    ' public-expense claimed amounts. For example, 12600 − 11340 − 0 = 1260.
                    Dim publicExpenseAmountClaimed As Long = secondGroupTotal.GetPublicExpenseAmountClaimed(1) + secondGroupTotal.GetPublicExpenseAmountClaimed(2) + secondGroupTotal.GetPublicExpenseAmountClaimed(3)
                    secondGroupTotal.SetInsuranceUserWeightedAmount(secondGroupTotal.GetInsuranceTotalMoney() - secondGroupTotal.GetInsuranceAmountClaimed() - publicExpenseAmountClaimed)

                    ' The priced second group is pushed back into the top total, which was cleared
                    ' above.
                    JutokuInfoProcessor.UpdateTotalInfo(total, secondGroupTotal)


                Next


            Next

            Return retVal

        End Function
        ''' <summary>
        ''' SO用に総合計を更新します。
        ''' </summary>
        ''' <param name="total">総合計情報</param>
        ''' 
        ''' <remarks></remarks>
        Public Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As System.Collections.IList) Implements ITotalInfoInvoice.UpdateNewSOTotal
            ' Rebuilds the table from a list of totals handled one call per element. The element
            ' at index 0 clears the table first, so the caller must pass the same list each time
            ' and start with its first element. The parameter totalList shadows the field, so
            ' Me.totalList is the table.
            Try
                'SO用合計オブジェクト作成
                Dim keyTotal As New TotalInfo
                Dim secondTotal As New TotalInfo
                Dim subTotal As New Hashtable
                Dim firstCounter As Integer = 1
                ' IndexOf compares with Equals. If total is not in the list, the result is −1 and
                ' the table is not cleared. For a duplicate element, only its first position
                ' counts.
                Dim currentIndex As Integer = totalList.IndexOf(total)
                ' Both branches do the same work except for the managed limit written onto
                ' keyTotal. The listed codes use the one-unit getter of the sums, and the other
                ' codes use the plain getter.
                Select Case total.GetServiceKindCode()
                    Case "A4", "A8", "AA", "AC", "AE"
                        ' With the change flag off, sums of unitage, one-unit limit, insurance
                        ' claimed and user-weighted amount are gathered from entries already in
                        ' the table whose keys share the code's first two characters.
                        If Not total.GetChangeFlag Then
                            ' keyTotal is the caller's object, so the setters below also change
                            ' the argument.
                            keyTotal = total
                            For Each currentkey As String In Me.totalList.Keys
                                If currentkey.Substring(0, 2) = total.GetServiceKindCode.Substring(0, 2) Then

                                    secondTotal.SetTotalUnitage(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetTotalUnitage + secondTotal.GetTotalUnitage)
                                    secondTotal.SetUnitsLimitAmountManagement(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetOneUnitsLimitAmountManagement + secondTotal.GetOneUnitsLimitAmountManagement)
                                    secondTotal.SetInsuranceAmountClaimed(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetInsuranceAmountClaimed + secondTotal.GetInsuranceAmountClaimed)
                                    secondTotal.SetInsuranceUserWeightedAmount(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetInsuranceUserWeightedAmount + secondTotal.GetInsuranceUserWeightedAmount)
                                End If
                            Next
                            ' The sums are gathered before this clear, so for index 0 they are
                            ' discarded and the argument is added as it stands.
                            If currentIndex = 0 Then
                                Me.totalList.Clear()

                            End If

                            ' If the key survived because this is not the first element, the
                            ' gathered sums replace the argument's fields and its Clone replaces
                            ' the stored entry. Otherwise the Clone is simply added.
                            If Me.totalList.Contains(keyTotal.GetServiceKindCode) Then
                                'secondTotalに追加
                                keyTotal.SetTotalUnitage(secondTotal.GetTotalUnitage)
                                keyTotal.SetUnitsLimitAmountManagement(secondTotal.GetOneUnitsLimitAmountManagement)
                                keyTotal.SetInsuranceAmountClaimed(secondTotal.GetInsuranceAmountClaimed)
                                keyTotal.SetInsuranceUserWeightedAmount(secondTotal.GetInsuranceUserWeightedAmount)
                                subTotal.Add(keyTotal.GetServiceKindCode(), keyTotal.Clone)

                                Me.totalList.Item(keyTotal.GetServiceKindCode()) = keyTotal.Clone
                            Else
                                Me.totalList.Add(keyTotal.GetServiceKindCode(), keyTotal.Clone)
                            End If

                        Else
                            ' With the change flag on, no sums are taken. The table is cleared for
                            ' the first element, and the first total seen for each code is kept;
                            ' later totals with the same code are ignored.
                            If currentIndex = 0 Then
                                Me.totalList.Clear()
                            End If

                            If Not Me.totalList.Contains(total.GetServiceKindCode) Then
                                Me.totalList.Add(total.GetServiceKindCode, total.Clone)
                            End If

                        End If
                    ' All other service kind codes follow the same flow as the branch above.
                    Case Else
                        If Not total.GetChangeFlag Then
                            keyTotal = total
                            For Each currentkey As String In Me.totalList.Keys
                                If currentkey.Substring(0, 2) = total.GetServiceKindCode.Substring(0, 2) Then

                                    secondTotal.SetTotalUnitage(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetTotalUnitage + secondTotal.GetTotalUnitage)
                                    secondTotal.SetUnitsLimitAmountManagement(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetOneUnitsLimitAmountManagement + secondTotal.GetOneUnitsLimitAmountManagement)
                                    secondTotal.SetInsuranceAmountClaimed(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetInsuranceAmountClaimed + secondTotal.GetInsuranceAmountClaimed)
                                    secondTotal.SetInsuranceUserWeightedAmount(DirectCast(Me.totalList.Item(currentkey), TotalInfo).GetInsuranceUserWeightedAmount + secondTotal.GetInsuranceUserWeightedAmount)
                                End If


                            Next
                            If currentIndex = 0 Then
                                Me.totalList.Clear()

                            End If

                            If Me.totalList.Contains(keyTotal.GetServiceKindCode()) Then
                                'secondTotalに追加
                                keyTotal.SetTotalUnitage(secondTotal.GetTotalUnitage)
                                ' This branch writes the plain managed limit sum, unlike the
                                ' listed-code branch, which writes the one-unit sum.
                                keyTotal.SetUnitsLimitAmountManagement(secondTotal.GetUnitsLimitAmountManagement)
                                keyTotal.SetInsuranceAmountClaimed(secondTotal.GetInsuranceAmountClaimed)
                                keyTotal.SetInsuranceUserWeightedAmount(secondTotal.GetInsuranceUserWeightedAmount)
                                subTotal.Add(keyTotal.GetServiceKindCode(), keyTotal.Clone)

                                Me.totalList.Item(keyTotal.GetServiceKindCode()) = keyTotal.Clone
                            Else
                                Me.totalList.Add(keyTotal.GetServiceKindCode(), keyTotal.Clone)
                            End If
                        Else
                            If currentIndex = 0 Then
                                Me.totalList.Clear()

                            End If

                            If Not Me.totalList.Contains(total.GetServiceKindCode) Then
                                Me.totalList.Add(total.GetServiceKindCode, total.Clone)
                            End If

                        End If
                End Select
            Catch ex As BusinessException
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Returns the live table, so callers that change it change this object's state.
        ''' </summary>
        Public Function GetHashTotalList() As Hashtable Implements ITotalInfoInvoice.GetHashTotalList
            Return totalList
        End Function
        ''' <summary>
        ''' 総合計情報を削除します。
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <exception cref="BusinessException">
        ''' 総合計情報の削除に失敗した場合にスローされます。
        ''' </exception> 
        ''' <remarks></remarks>
        Public Sub RemoveTotal(ByVal serviceKindCode As String) Implements ITotalInfoInvoice.RemoveTotal
            ' A missing key raises BusinessException BSN028 here, where Hashtable.Remove alone
            ' would silently do nothing.
            Try
                If totalList.ContainsKey(serviceKindCode) = False Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN028"), New System.Exception)
                End If
                totalList.Remove(serviceKindCode)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' 総合計情報を全件削除します。
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAllTotal() Implements ITotalInfoInvoice.RemoveAllTotal
            ' Only the totals are cleared; reductionList keeps its entries.
            totalList.Clear()
        End Sub

        ''' <summary>
        ''' 総合計情報を更新します。
        ''' </summary>
        ''' <param name="total">総合計情報</param>
        ''' 
        ''' <exception cref="BusinessException">
        ''' 総合計情報の更新に失敗した場合にスローされます。
        ''' </exception> 
        ''' 
        ''' <remarks></remarks>
        Public Sub UpdateTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateTotal
            ' This only replaces existing entries; a new code must go through AddTotal. The stored
            ' value is total.Clone, keyed by the service kind code.
            Try
                If totalList.ContainsKey(total.GetServiceKindCode) = False Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN028"), New System.Exception)
                End If

                totalList.Item(total.GetServiceKindCode) = total.Clone
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub
        Public Sub UpdateCountTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateCountTotal
            Try
                ' Passes this instance and the total to
                ' JutokuInfoProcessor.RestoreSecondGroupTotalInfo. CalcTotal calls this once per
                ' second-group total, after pricing it.
                JutokuInfoProcessor.RestoreSecondGroupTotalInfo(Me, total)
            Catch ex As BusinessException
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' 総合計情報を取得します。
        ''' </summary>
        ''' <param name="serviceKindCode">サービス種類コード</param>
        ''' <returns>合計情報</returns>
        ''' 
        ''' <exception cref="BusinessException">
        ''' 総合計情報の取得に失敗した場合にスローされます。
        ''' </exception> 
        ''' 
        ''' <remarks></remarks>
        ''' 
        Public Function GetTotal(ByVal serviceKindCode As String) As TotalInfo Implements ITotalInfoInvoice.GetTotal
            ' Hashtable's indexer returns Nothing for an absent key, so an unknown code yields
            ' Nothing. A Nothing key makes the indexer throw ArgumentNullException.
            If totalList.Item(serviceKindCode) Is Nothing Then
                Return Nothing
            Else
                ' Returns the stored value's Clone rather than the stored reference. Changes to
                ' the result must be written back through UpdateTotal.
                Return DirectCast(DirectCast(totalList.Item(serviceKindCode), TotalInfo).Clone, TotalInfo)
            End If
        End Function
        ''' <summary>
        ''' 総合計情報List取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetTotalList() As System.Collections.IList Implements ITotalInfoInvoice.GetTotalList
            'totalListをarraylistにコピーしてソート
            Dim totalArray As System.Collections.IList = GetTotalServiceList()

            ' The values are added in the sorted key order of GetTotalServiceList, and they are
            ' the stored objects themselves.
            Dim totalListArray As IList = New ArrayList

            For s As Integer = 0 To totalArray.Count - 1
                totalListArray.Add(totalList(CStr(totalArray(s))))
            Next

            Return totalListArray

        End Function

        ''' <summary>
        ''' For each stored total and each public expense number with a positive unit price, managed
        ''' limit or off amount, stores the benefit rate left over. That is the number's benefit
        ''' rate minus the insurance rate and minus the limit rates already stored for lower
        ''' numbers.
        ''' </summary>
        Public Sub SetPublicExpenseLimitBenefitRate(ByVal basic As BasicInfo) Implements ITotalInfoInvoice.SetPublicExpenseLimitBenefitRate

            For Each key As String In totalList.Keys
                Dim totalObj As TotalInfo = DirectCast(totalList(key), TotalInfo)

                For peNo As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If totalObj.GetPublicExpenseUnitPrice(peNo) <= 0 AndAlso
                        totalObj.GetPublicExpenseUnitsLimitAmountManagement(peNo) <= 0 AndAlso
                        totalObj.GetPublicExpenseUnitsLimitAmountManagementOff(peNo) <= 0 Then
                        Continue For
                    End If

                    ' For example, an insurance rate of 90 and public rates of 100 and 100 give
                    ' 100 − 90 = 10 for number 1, then 100 − 90 − 10 = 0 for number 2.
                    Dim limitBelefitRate As Short = basic.GetBenefitRate(peNo) - basic.GetInsureBenefitRate

                    ' Reads the limit rates stored on this total for lower numbers. This includes
                    ' numbers skipped in this pass, which keep whatever value they held before.
                    For prePeNo As Short = peNo - 1 To 1 Step -1
                        limitBelefitRate -= totalObj.GetPublicExpenseLimitBenefitRate(prePeNo)
                    Next

                    totalObj.SetPublicExpenseLimitBenefitRate(limitBelefitRate, peNo)
                Next peNo
            Next key

        End Sub

        Public Sub ModifyServiceDays(ByVal basic As BasicInfo) Implements ITotalInfoInvoice.ModifyServiceDays

            For Each key As String In totalList.Keys
                Dim totalObj As TotalInfo = DirectCast(totalList(key), TotalInfo)

                ' Only style numbers "03" and "14" are capped: service days above GetFromStartEnd
                ' are lowered to it. For other styles every total keeps its days.
                If basic.GetStyleNo.Equals("03") OrElse basic.GetStyleNo.Equals("14") Then
                    If totalObj.GetServiceDays > basic.GetFromStartEnd Then
                        totalObj.SetServiceDays(basic.GetFromStartEnd)
                    End If
                End If
            Next key
        End Sub

        ''' <summary>
        ''' サービス名のリストを取得します。
        ''' </summary>
        ''' <returns>サービス名のリスト</returns>
        ''' <remarks></remarks>
        Public Function GetTotalServiceList() As System.Collections.IList Implements ITotalInfoInvoice.GetTotalServiceList
            ' ArrayList.Sort uses the default comparer, which compares strings
            ' culture-sensitively. Every index-based lookup through GetTotalList follows this
            ' order.
            Dim totalArray As New ArrayList
            For Each totalKey As String In totalList.Keys
                totalArray.Add(totalKey.ToString)
            Next
            totalArray.Sort()
            Return totalArray
        End Function

        ''' <summary>
        ''' 計上された合計件数を取得します。
        ''' </summary>
        ''' <returns>計上された合計件数</returns>
        ''' <remarks></remarks>
        Public Function CountTotalInfo() As Integer Implements ITotalInfoInvoice.CountTotalInfo
            Return totalList.Count
        End Function

        ''' <summary>
        ''' Totalインスタンスの計算を行います。
        ''' </summary>
        ''' <param name="total">Totalインスタンス</param>
        ''' <param name="basic">基本情報インスタンス</param>
        ''' <param name="calcMode">計算モード[ Normal:0, Emg:1, Cnsl:2, EmgSyotei:3 ]</param>
        ''' <param name="recuperationEmergency"></param>
        ''' <param name="consultation"></param>
        ''' <param name="recuperationEmergencySyotei"></param>
        ''' <param name="syoguksn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalcTotal(ByVal total As Business.Invoice.TO.TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, ByVal recuperationEmergency As IRecuperationEmergencyInvoice, ByVal consultation As ISpecificConsultationInvoice, ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, ByVal syoguksn As Business.Invoice.TO.DetailInfo) As Business.Invoice.TO.TotalInfo Implements ITotalInfoInvoice.CalcTotal
            Dim totalUnitage As Long = 0
            Dim insuranceTotalMoney As Long = 0
            Dim insuranceAmountClaimed As Long = 0
            Dim insuranceUserWeightedAmount As Long = 0
            Dim peUnitPrice(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peAmountClaimed(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peAllAmountClaimed(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peTotalMoney(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peUserWeightedAmount(DetailInfo.PublicExpenseMaxCount) As Long
            Dim jtkInfoProcessor As New JutokuInfoProcessor

            ' Works on a clone of the argument whose status starts as CalcNormal. Only the
            ' one-block path below writes results into it and stores it.
            Dim retTotalInfo As TotalInfo = total.Clone
            retTotalInfo.SetCalcStatus(TotalInfo.CalcNormal)

            Dim syoguKasan As Long = 0

            Try
                ' Styles "03", "14", "27" and "28" take the second-group path in the Else branch.
                ' All other styles price the total as one block.
                If basic.GetStyleNo() <> "03" AndAlso basic.GetStyleNo() <> "14" AndAlso basic.GetStyleNo() <> "27" AndAlso basic.GetStyleNo() <> "28" Then

                    ' A zero unit price is taken from the stored entry for the same code. That
                    ' entry must exist, or GetTotal returns Nothing and the call fails.
                    If total.GetUnitPrice() = 0 Then
                        retTotalInfo.SetUnitPrice(GetTotal(retTotalInfo.GetServiceKindCode()).GetUnitPrice)
                    End If

                    ' Normal mode prices the units computed here. Every other mode reuses the
                    ' stored trading-volume units at a fixed factor of 1000 / 100.
                    If calcMode = InvoiceConstants.InvoiceProcessMode.Normal Then

                        syoguKasan = 0
                        If Not IsNothing(syoguksn) Then
                            syoguKasan = syoguksn.GetServiceUnitage()
                        End If

                        ' CalcTotalUnitage applies the service kind's summary pattern to plan
                        ' units, total unitage and the two limit fields. The syoguksn units are
                        ' then added on top.
                        totalUnitage = CalcTotalUnitage(total, basic, total.GetPlanUnits, total.GetTotalUnitage(), total.GetUnitsLimitAmountManagement(), total.GetUnitsLimitAmountManagementOff())

                        totalUnitage = totalUnitage + syoguKasan

                        ' For example, 1260 units at unit price 1000 give Floor(1260 × 1000 / 100)
                        ' = 12600.
                        insuranceTotalMoney = Math.Floor(totalUnitage * retTotalInfo.GetUnitPrice() / 100)

                        ' Each public expense number gets the same pattern-based units from its
                        ' own fields, plus the syoguksn units for that number, and is priced at
                        ' the total's unit price.
                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            syoguKasan = 0
                            If Not IsNothing(syoguksn) Then
                                syoguKasan = syoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            peUnitPrice(peNo) = CalcTotalUnitage(total, basic, total.GetPlanUnits, total.GetPublicExpenseUnitPrice(peNo), total.GetPublicExpenseUnitsLimitAmountManagement(peNo), total.GetPublicExpenseUnitsLimitAmountManagementOff(peNo))
                            peUnitPrice(peNo) += syoguKasan
                            peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * retTotalInfo.GetUnitPrice() / 100)
                        Next
                    Else
                        totalUnitage = total.GetInsuranceTradingVolumeUnitPrice
                        ' For example, 500 trading-volume units give Floor(500 × 1000 / 100) =
                        ' 5000.
                        insuranceTotalMoney = Math.Floor(totalUnitage * 1000 / 100)

                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            peUnitPrice(peNo) = total.GetPublicExpenseTradingVolumeUnitPrice(peNo)
                            peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * 1000 / 100)
                        Next
                    End If

                    ' The combination check runs on the unit source that matches the mode. It
                    ' throws InvoiceException when public units exceed the total allowed by the
                    ' benefit rates, which ends the calculation before anything is stored.
                    Select Case calcMode
                        Case InvoiceConstants.InvoiceProcessMode.Normal
                            CheckPublicExpenseCombination(basic, totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3), calcMode)
                        Case InvoiceConstants.InvoiceProcessMode.EmergencyTab
                            CheckPublicExpenseCombination(basic, recuperationEmergency.GetRecuperationEmergency.GetTreatmentEmergencyTotal, recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(1), recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(2), recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(3), calcMode)
                        Case InvoiceConstants.InvoiceProcessMode.ConsultationTab
                            CheckPublicExpenseCombination(basic, consultation.GetTotalServiceUnitage, consultation.GetTotalPublicExpenseServiceUnitage(1), consultation.GetTotalPublicExpenseServiceUnitage(2), consultation.GetTotalPublicExpenseServiceUnitage(3), calcMode)
                        Case InvoiceConstants.InvoiceProcessMode.EmergencySyoteiTab
                            CheckPublicExpenseCombination(basic, recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetTreatmentEmergencyTotal, recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(1), recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(2), recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(3), calcMode)
                    End Select

                    ' Both patterns are built from the units computed here, even in non-normal
                    ' modes where the check above used other sources.
                    Dim publicPattern As String = CheckPublicExpensePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))
                    Dim insurancePattern As String = CheckInsurancePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))
                    '生命保険は負担金額は０
                    If basic.GetUser.IsLifeInsurance Then
                        insuranceAmountClaimed = 0
                    Else
                        ' For example, 12600 total money at an insurance benefit rate of 90 gives
                        ' 11340 claimed.
                        insuranceAmountClaimed = Math.Floor(insuranceTotalMoney * basic.GetInsureBenefitRate / 100)
                    End If
                    '公費１
                    If publicPattern.StartsWith("0") Then '101
                        ' No units for public expense 1 means nothing is claimed for it. The pe
                        ' arrays are used at indexes 1 to PublicExpenseMaxCount.
                        ' peUserWeightedAmount is never written in this method, so each claimed
                        ' amount equals its full amount unless it is capped below.
                        peAmountClaimed(1) = 0
                        peAllAmountClaimed(1) = 0
                    ElseIf publicPattern.Equals("900") And basic.GetBenefitRate(1) = 100 Then '102
                        ' Pattern "900" means only public expense 1 is present and its units equal
                        ' the total. At rate 100 it takes everything insurance leaves, for example
                        ' 12600 − 11340 = 1260.
                        peAllAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
                    Else
                        ' Otherwise its share is the rate gap applied to its own money, for
                        ' example Floor(5000 × (100 − 90) / 100) = 500. The rate difference is
                        ' narrowed to Short first.
                        peAllAmountClaimed(1) = Math.Floor(peTotalMoney(1) * CType(basic.GetBenefitRate(1) - basic.GetInsureBenefitRate, Short) / 100)
                    End If

                    If Not publicPattern.StartsWith("0") And peAllAmountClaimed(1) <> 0 Then
                        peAmountClaimed(1) = peAllAmountClaimed(1) - peUserWeightedAmount(1)
                    End If

                    ' Except for codes "31" and "81", public expense 1 is capped so that insurance
                    ' plus it never exceeds the total money. A cap that drops below zero is reset
                    ' to 0 below, with status CalcNotAccurate.
                    If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) And Not total.GetServiceKindCode.Equals("31") And Not total.GetServiceKindCode.Equals("81") Then
                        peAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
                    End If

                    If peAmountClaimed(1) < 0 Then
                        peAmountClaimed(1) = 0
                        retTotalInfo.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If
                    '公費２
                    If publicPattern.Substring(1, 1).Equals("0") Then '102
                        ' The branches for public expense 2 are tried in order, and the first
                        ' match decides its amount.
                        peAmountClaimed(2) = 0
                        peAllAmountClaimed(2) = 0
                    ElseIf basic.GetBenefitRate(1) = 100 And _
                          (insurancePattern.Equals("3") Or insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3)) Then '1002 3002
                        ' Reached when rate 1 is 100 and the insurance pattern is "3", or "4" with
                        ' equal units for expenses 2 and 3; VB's And binds tighter than Or. If
                        ' rate 2 is also 100, expense 2 takes the remainder; any other rate takes
                        ' its gap over the insurance rate.
                        If basic.GetBenefitRate(2) = 100 Then
                            peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                        Else
                            peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetInsureBenefitRate, Short) / 100)
                        End If
                    ElseIf basic.GetBenefitRate(1) = 100 And totalUnitage > peUnitPrice(1) + peUnitPrice(2) Then '1002A xx02A '履歴
                        ' With rate 1 at 100 and units left beyond expenses 1 and 2, expense 2
                        ' takes its rate gap over the insurance rate.
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetInsureBenefitRate, Short) / 100)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetInsureBenefitRate, Short) / 100)
                    ElseIf publicPattern.Substring(1, 2).Equals("90") And basic.GetBenefitRate(2) = 100 Then '不明
                        peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                    ElseIf publicPattern.StartsWith("9") Then '1012 3012 1012A 103xA 50402 5040712 '履歴 '負担額：公費２が１００％の場合
                        ' When expense 1 covers all units, expense 2 pays only the gap between its
                        ' rate and rate 1. For example, Floor(4000 × (100 − 95) / 100) = 200.
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetBenefitRate(1), Short) / 100)
                    ElseIf publicPattern.StartsWith("0") Then '1032 3032 103xA  '履歴
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetInsureBenefitRate, Short) / 100)
                    Else
                        ' No rule fits this combination, so nothing is claimed for expense 2 and
                        ' the status becomes CalcMorePublicExpenses. A later negative cap can
                        ' still replace that status with CalcNotAccurate.
                        peAmountClaimed(2) = 0
                        retTotalInfo.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
                    End If

                    ' The subtraction is skipped when the full amount is 0, which leaves
                    ' peAmountClaimed at its current value.
                    If Not publicPattern.Substring(1, 1).Equals("0") And peAllAmountClaimed(2) <> 0 Then
                        peAmountClaimed(2) = peAllAmountClaimed(2) - peUserWeightedAmount(2)
                    End If

                    ' This is the same cap as for expense 1, now applied to insurance plus
                    ' expenses 1 and 2.
                    If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) + peAllAmountClaimed(2) And Not retTotalInfo.GetServiceKindCode.Equals("31") And Not retTotalInfo.GetServiceKindCode.Equals("81") Then
                        peAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                    End If

                    If peAmountClaimed(2) < 0 Then
                        peAmountClaimed(2) = 0
                        retTotalInfo.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If
                    '公費３
                    If publicPattern.Substring(2, 1).Equals("0") Then '103
                        ' The third cascade also works first-match. Most of its branches either
                        ' give expense 3 the whole remainder at rate 100, or a rate gap against
                        ' the insurance rate, rate 1 or rate 2.
                        peAmountClaimed(3) = 0
                        peAllAmountClaimed(3) = 0
                    ElseIf basic.GetBenefitRate(3) = 100 And publicPattern.Substring(2, 1).Equals("9") Then '履歴
                        ' An example of a remainder branch: 12600 − 11340 − 0 − 0 = 1260.
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And _
                           (publicPattern.StartsWith("9") Or publicPattern.StartsWith("0")) And insurancePattern.Equals("5") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") And insurancePattern.Equals("4") Then '履歴
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") Then 'ここにはこない可能性有り
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetInsureBenefitRate, Short) / 100)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And _
                           peUnitPrice(2) = peUnitPrice(3) And insurancePattern.Equals("4") Then '334
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then '336
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf publicPattern.Substring(1, 1).Equals("9") Then '**322 '履歴
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(2), Short) / 100)
                    ElseIf basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3) Then '334A
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(2), Short) / 100)
                    ElseIf publicPattern.Substring(0, 2).Equals("90") Then 'こないかも
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(1), Short) / 100)
                    ElseIf publicPattern.Substring(0, 2).Equals("00") Then '履歴
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetInsureBenefitRate, Short) / 100)
                    ElseIf basic.GetBenefitRate(1) = 100 And basic.GetBenefitRate(2) = 100 Then '1002A22A
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetInsureBenefitRate, Short) / 100)
                    ElseIf basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(3) = 100 And totalUnitage > peUnitPrice(2) + peUnitPrice(3) Then
                        If publicPattern.StartsWith("0") Then '履歴
                            peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetInsureBenefitRate, Short) / 100)
                        ElseIf publicPattern.StartsWith("9") Then '履歴
                            peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(1), Short) / 100)
                        Else
                            ' Inside this branch, a pattern starting with "8" claims nothing for
                            ' expense 3 but, unlike the final Else, leaves the status unchanged.
                            peAmountClaimed(3) = 0
                            peAllAmountClaimed(3) = 0
                        End If
                    Else
                        peAmountClaimed(3) = 0
                        peAllAmountClaimed(3) = 0
                        retTotalInfo.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
                    End If

                    If Not publicPattern.Substring(2, 1).Equals("0") And peAllAmountClaimed(3) <> 0 Then
                        peAmountClaimed(3) = peAllAmountClaimed(3) - peUserWeightedAmount(3)
                    End If

                    '保険分
                    If insuranceTotalMoney < insuranceAmountClaimed + peAmountClaimed(1) + peAmountClaimed(2) + peAmountClaimed(3) And Not retTotalInfo.GetServiceKindCode.Equals("31") And Not retTotalInfo.GetServiceKindCode.Equals("81") Then
                        ' This last cap compares against the capped amounts of expenses 1 and 2,
                        ' not their full amounts, and it adjusts only expense 3.
                        peAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2)
                    End If
                    If peAmountClaimed(3) < 0 Then
                        peAmountClaimed(3) = 0
                        retTotalInfo.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If

                    If Not basic.GetUser.IsLifeInsurance Then
                        ' The user share is total money minus insurance claimed minus the three
                        ' full public amounts, for example 12600 − 11340 − 1260 − 0 − 0 = 0. When
                        ' IsLifeInsurance is true it is 0.
                        insuranceUserWeightedAmount = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2) - peAllAmountClaimed(3)
                    Else
                        insuranceUserWeightedAmount = 0
                    End If

                    'totalオブジェクトに計算結果をセット
                    retTotalInfo = SetServiceData2(calcMode, syoguksn, totalUnitage, peUnitPrice, retTotalInfo, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
                    ' SetServiceData2 subtracts the syoguksn units back out before writing. The
                    ' stored unit fields therefore exclude them, while the money fields were
                    ' priced with them. UpdateTotal requires the entry to exist already and throws
                    ' BSN028 otherwise.
                    UpdateTotal(retTotalInfo)
                Else
                    ' Second-group path: results go into the second-group sub-totals of total and
                    ' back into the table through UpdateCountTotal. retTotalInfo is returned with
                    ' only the values and status it held on entry.
                    Dim totalinfoList As ArrayList = jtkInfoProcessor.GetAllSecondGroupTotalInfoList(total)
                    '2群ごとの利用者負担額を求める
                    For Each secondtotal As TotalInfo In totalinfoList
                        ' Each second group's user share is stored in two fields, so the groups
                        ' can be ranked by it below.
                        Dim userWeightedAmount As Decimal = jtkInfoProcessor.GetUserWeightedAmount(secondtotal)
                        secondtotal.SetOneUnitPrice(userWeightedAmount)
                        secondtotal.SetOneUserWeightedAmount(userWeightedAmount)
                    Next
                    ' Ranks the second groups by user share, highest first; OrderByDescending
                    ' keeps the original order for ties. This order decides which groups absorb
                    ' the unit gap in GetPublicExpenseUnitPriceOne and UnitsLimitAmountOver.
                    Dim totalinfolists As IList = totalinfoList.Cast(Of TotalInfo).OrderByDescending(Function(obj) obj.GetOneUserWeightedAmount()).ToList()

                    ' When IsSogoTeigaku is true for the code, CountUnitage and PeCountUnitage are
                    ' not set at this step.
                    If Global.ServiceKindInfo.IsSogoTeigaku(total.GetServiceKindCode) Then '総合の場合は必要ない
                    Else
                        GetPublicExpenseUnitPriceOne(total, totalinfolists, basic)
                    End If

                    '延長数=限度単位数-供給単位数
                    Dim overFlowUnitCount As Long = total.GetUnitsLimitAmountManagement() - total.GetPlanUnits()
                    For Each totalinfo As TotalInfo In totalinfolists
                        '供給オーバーしているかどうかをチェック
                        jtkInfoProcessor.UnitsLimitAmountOver(totalinfo, total, total.GetPlanUnits(), overFlowUnitCount)

                        ' Each group takes the summary pattern, service days, plan units and
                        ' food-cost total from the service-kind total before it is priced.
                        totalinfo.SetSummaryPattern(total.GetSummaryPattern)
                        totalinfo.SetServiceDays(total.GetServiceDays)
                        totalinfo.SetPlanUnits(total.GetPlanUnits)
                        totalinfo.SetFoodCostUserWeightedTotal(total.GetFoodCostUserWeightedTotal)

                        syoguKasan = 0

                        ' The syoguksn units count for a group only when ExistValidSyoguKasan
                        ' matches the group on benefit rate and, for non-satellite groups, on unit
                        ' price.
                        If ExistValidSyoguKasan(totalinfo, syoguksn) Then
                            syoguKasan = syoguksn.GetServiceUnitage()
                        End If

                        '単位数
                        Dim unitage As Long = totalinfo.GetCountUnitage
                        unitage = unitage + syoguKasan
                        ' The group's units are its CountUnitage as set while spreading the gap,
                        ' not its raw unitage.
                        totalUnitage = unitage

                        '公費分
                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            syoguKasan = 0
                            If ExistValidSyoguKasan(totalinfo, syoguksn) Then
                                syoguKasan = syoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            peUnitPrice(peNo) = CalcTotalUnitage(totalinfo, basic, totalinfo.GetPlanUnits, totalinfo.GetPublicExpenseUnitPrice(peNo), totalinfo.GetPublicExpenseUnitsLimitAmountManagement(peNo), totalinfo.GetPublicExpenseUnitsLimitAmountManagementOff(peNo))
                            peUnitPrice(peNo) = peUnitPrice(peNo) + syoguKasan
                        Next

                        ' Expense 1 is then replaced by PeCountUnitage plus the syoguksn expense 1
                        ' units. When the detail does not match, the loop above has left
                        ' syoguKasan at 0.
                        If ExistValidSyoguKasan(totalinfo, syoguksn) Then
                            syoguKasan = syoguksn.GetPublicExpenseServiceUnitage(1)
                        End If
                        peUnitPrice(1) = totalinfo.GetPeCountUnitage + syoguKasan

                        Dim publicPattern As String = CheckPublicExpensePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))
                        Dim insurancePattern As String = CheckInsurancePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))

                        ' CalcTotalJutoku prices the group with the group's own unit price and
                        ' benefit rate, and returns money and claimed amounts through the ByRef
                        ' arguments.
                        CalcTotalJutoku(basic, totalinfo, unitage, syoguKasan, syoguksn, calcMode, recuperationEmergency, consultation, recuperationEmergencySyotei, publicPattern, insurancePattern, totalUnitage, insuranceTotalMoney, insuranceAmountClaimed, insuranceUserWeightedAmount, peUnitPrice, peTotalMoney, peAllAmountClaimed, peAmountClaimed, peUserWeightedAmount)

                        'totalオブジェクトに計算結果をセット
                        totalinfo = SetServiceData(calcMode, syoguksn, totalUnitage, peUnitPrice, totalinfo, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
                        ' SetServiceData strips the syoguksn units for a matching group and writes
                        ' the results onto the group. UpdateCountTotal then hands the group to
                        ' JutokuInfoProcessor.
                        UpdateCountTotal(totalinfo)
                    Next

                    '最後にTotalInfoの集計項目を再計算
                    Dim serviceKindObj As Master.TO.ServiceKind = Master.ServiceKindMaster.GetInstance.GetServiceKind(total.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo)

                    ' Re-aggregation runs bottom-up: first the first-group sub-total from its
                    ' children, then total from its sub-totals. This way the top-level sums
                    ' reflect the newly priced groups.
                    JutokuInfoProcessor.ReAggregateTotalInfo(total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(total)), total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(total)).GetSubTotalInfoList(), serviceKindObj)
                    JutokuInfoProcessor.ReAggregateTotalInfo(total, total.GetSubTotalInfoList(), serviceKindObj)
                End If
                Return retTotalInfo

            Catch ex As BusinessException
                ' Only BusinessException is rethrown here; other exception types propagate
                ' unchanged.
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns True when a syoguKsn detail exists and matches this total's benefit rate.
        ''' Non-satellite totals must also match its unit price, while satellite totals skip that
        ''' test.
        ''' </summary>
        Private Function ExistValidSyoguKasan(ByVal totalObj As TotalInfo, ByVal syoguKsn As Business.Invoice.TO.DetailInfo) As Boolean

            If totalObj.GetSatellite Then
                If IsNothing(syoguKsn) OrElse
                    totalObj.GetBenefitRate <> syoguKsn.GetBenefitRate Then Return False

                Return True

            Else
                If IsNothing(syoguKsn) OrElse
                    totalObj.GetUnitPrice <> syoguKsn.GetUnitPrice OrElse
                    totalObj.GetBenefitRate <> syoguKsn.GetBenefitRate Then Return False

                Return True
            End If

        End Function

        ''' <summary>
        ''' The public overload passes unitsLimitAmountManagement as the plan units too. As a
        ''' result, pattern "1" always returns limit + off, and pattern "2" returns totalUnitage +
        ''' limit + off. Its arguments come in a different order from the private overload.
        ''' </summary>
        Public Function CalcTotalUnitage(ByVal total As Business.Invoice.TO.TotalInfo, ByVal basic As BasicInfo, ByVal totalUnitage As Long, ByVal unitsLimitAmountManagement As Long, ByVal unitsLimitAmountManagementOff As Long) As Long Implements ITotalInfoInvoice.CalcTotalUnitage
            Return CalcTotalUnitage(total, basic, unitsLimitAmountManagement, totalUnitage, unitsLimitAmountManagement, unitsLimitAmountManagementOff)
        End Function

        Private Function CalcTotalUnitage(ByVal total As Business.Invoice.TO.TotalInfo, ByVal basic As BasicInfo, ByVal planUnits As Long, ByVal totalUnitage As Long, ByVal unitsLimitAmountManagement As Long, ByVal unitsLimitAmountManagementOff As Long) As Long
            ' The summary pattern comes from the service kind master for this code, month and
            ' style. The master must return an object here.
            Dim serviceKindObj As Master.TO.ServiceKind = Master.ServiceKindMaster.GetInstance.GetServiceKind(total.GetServiceKindCode, basic.GetServiceYmm, basic.GetStyleNo)
            '集計パターン
            Dim summaryPattern As String = serviceKindObj.GetSummaryPattern()

            ' Pattern "1" caps plan units at the limit and adds the off units, and "2" adds that
            ' result to totalUnitage. "0" and unknown patterns return totalUnitage. For example,
            ' with plan 800, limit 1000 and off 50, "1" gives 850; with plan 1200 it gives 1050.
            Select Case summaryPattern
                Case "0"
                    Return totalUnitage
                Case "1"
                    If planUnits < unitsLimitAmountManagement Then
                        Return planUnits + unitsLimitAmountManagementOff
                    Else
                        Return unitsLimitAmountManagement + unitsLimitAmountManagementOff
                    End If
                Case "2"
                    If planUnits < unitsLimitAmountManagement Then
                        Return totalUnitage + planUnits + unitsLimitAmountManagementOff
                    Else
                        Return totalUnitage + unitsLimitAmountManagement + unitsLimitAmountManagementOff
                    End If
                Case Else
                    Return totalUnitage
            End Select

        End Function

        ''' <summary>
        ''' Builds three characters, one per public expense: 0 for no units, 9 for units equal to
        ''' the total, 8 for anything else. Position 2 can also be 1 (same as expense 1) or 3
        ''' (expenses 1 and 2 add up to the total). Position 3 can also be 1 or 2 (same as expense
        ''' 2).
        ''' </summary>
        Private Function CheckPublicExpensePattern(ByVal totalUnitage As Long, ByVal unitPrice1 As Long, ByVal unitPrice2 As Long, ByVal unitPrice3 As Long) As String

            Dim publicPattern As String = ""

            If unitPrice1 = 0 Then
                publicPattern = "0"
            ElseIf unitPrice1 = totalUnitage Then
                publicPattern = "9"
            Else
                publicPattern = "8"
            End If
            ' The tests run in order, so a value that equals both the total and expense 1 is coded
            ' 9, not 1.
            If unitPrice2 = 0 Then
                publicPattern += "0"
            ElseIf unitPrice2 = totalUnitage Then
                publicPattern += "9"
            ElseIf unitPrice2 = unitPrice1 Then
                publicPattern += "1"
            ElseIf totalUnitage = unitPrice2 + unitPrice1 Then
                publicPattern += "3"
            Else
                publicPattern += "8"
            End If
            If unitPrice3 = 0 Then
                publicPattern += "0"
            ElseIf unitPrice3 = totalUnitage Then
                publicPattern += "9"
            ElseIf unitPrice3 = unitPrice1 Then
                publicPattern += "1"
            ElseIf unitPrice3 = unitPrice2 Then
                publicPattern += "2"
            Else
                publicPattern += "8"
            End If

            ' For example, total 1000 with units 600, 400 and 400 gives "832", and total 1000 with
            ' units 1000, 0 and 0 gives "900".
            Return publicPattern

        End Function

        ''' <summary>
        ''' Returns one character naming which sum of public units equals the total: 4 for expenses
        ''' 1 and 3, 3 for 1 and 2, 5 for 2 and 3, 6 for all three, and 8 otherwise.
        ''' </summary>
        Private Function CheckInsurancePattern(ByVal totalUnitage As Long, ByVal unitPrice1 As Long, ByVal unitPrice2 As Long, ByVal unitPrice3 As Long) As String

            Dim insurancePattern As String = ""

            ' This check comes first, so whenever expenses 2 and 3 are equal a match is coded 4
            ' rather than 3. For example, total 1000 with 1000, 0 and 0 gives 4.
            If totalUnitage = unitPrice1 + unitPrice3 Then
                insurancePattern = "4"
            ElseIf totalUnitage = unitPrice1 + unitPrice2 Then
                insurancePattern = "3"
            ElseIf totalUnitage = unitPrice2 + unitPrice3 Then
                insurancePattern = "5"
            ElseIf totalUnitage = unitPrice1 + unitPrice2 + unitPrice3 Then
                insurancePattern = "6"
            Else
                insurancePattern = "8"
            End If

            Return insurancePattern

        End Function

        ''' <summary>
        ''' 【請求】公費の組合せチェックを行います。
        ''' </summary>
        ''' <param name="basic">基本情報インスタンス</param>
        ''' <param name="totalUnitage">請求総単位数</param>
        ''' <param name="pe1Unitage">公費１単位数</param>
        ''' <param name="pe2Unitage">公費２単位数</param>
        ''' <param name="pe3Unitage">公費３単位数</param>
        ''' <param name="calcMode">計算モード</param>
        ''' <remarks></remarks>
        Public Sub CheckPublicExpenseCombination(ByVal basic As BasicInfo, ByVal totalUnitage As Long, ByVal pe1Unitage As Long, ByVal pe2Unitage As Long, ByVal pe3Unitage As Long, ByVal calcMode As Short) Implements ITotalInfoInvoice.CheckPublicExpenseCombination

            ' Throws InvoiceException BSN047 when public units at benefit rate 100 add up to more
            ' than the total. Data key 1 then holds an ArrayList of the expense number blamed and
            ' the excess units.
            Dim underFlowCausePeNo As ArrayList = New ArrayList

            Try
                Dim arg(0) As String
                ' arg(0) is the label placed into the message. A mode not listed here leaves it
                ' Nothing.
                Select Case calcMode
                    Case InvoiceConstants.InvoiceProcessMode.Normal              '通常モード
                        arg(0) = "明細情報"
                    Case InvoiceConstants.InvoiceProcessMode.EmergencyTab        '緊急モード
                        arg(0) = "公費内訳"
                    Case InvoiceConstants.InvoiceProcessMode.ConsultationTab '相談モード
                        arg(0) = "公費回数"
                    Case InvoiceConstants.InvoiceProcessMode.EmergencySyoteiTab  '緊急モード(請求額0円)
                        arg(0) = "公費内訳"
                    Case InvoiceConstants.InvoiceProcessMode.DetailAdd
                        arg(0) = "明細情報追加分"
                End Select

                ' The sums checked depend on which rates are 100. With rates 1 and 2 at 100, the
                ' code checks 1+2 and then 1+2+3 or 1+3. With only rate 1, it checks 1+2 and 1+3.
                ' With only rate 2, it checks 2+3, and with neither it checks nothing.
                If basic.GetBenefitRate(1) = 100 Then
                    If basic.GetBenefitRate(2) = 100 Then
                        If totalUnitage < pe1Unitage + pe2Unitage Then
                            ' The highest-numbered expense that has units is blamed. For example,
                            ' total 1000 with expenses 700 and 500 adds 2 and then 200 to the
                            ' list.
                            If pe2Unitage > 0 Then
                                underFlowCausePeNo.Add(2)
                            Else
                                underFlowCausePeNo.Add(1)
                            End If
                            underFlowCausePeNo.Add(pe1Unitage + pe2Unitage - totalUnitage)

                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)
                        End If

                        If basic.GetBenefitRate(3) = 100 Then
                            If totalUnitage < pe1Unitage + pe2Unitage + pe3Unitage Then


                                If pe3Unitage > 0 Then
                                    underFlowCausePeNo.Add(3)
                                ElseIf pe2Unitage > 0 Then
                                    underFlowCausePeNo.Add(2)
                                Else
                                    underFlowCausePeNo.Add(1)
                                End If
                                underFlowCausePeNo.Add(pe1Unitage + pe2Unitage + pe3Unitage - totalUnitage)

                                Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)
                            End If
                        Else
                            If totalUnitage < pe1Unitage + pe3Unitage Then

                                If pe3Unitage > 0 Then
                                    underFlowCausePeNo.Add(3)
                                Else
                                    underFlowCausePeNo.Add(1)
                                End If
                                underFlowCausePeNo.Add(pe1Unitage + pe3Unitage - totalUnitage)

                                Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)

                            End If
                        End If
                    Else
                        If totalUnitage < pe1Unitage + pe2Unitage Then
                            If pe2Unitage > 0 Then
                                underFlowCausePeNo.Add(2)
                            Else
                                underFlowCausePeNo.Add(1)
                            End If
                            underFlowCausePeNo.Add(pe1Unitage + pe2Unitage - totalUnitage)

                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)

                        End If

                        If totalUnitage < pe1Unitage + pe3Unitage Then

                            If pe3Unitage > 0 Then
                                underFlowCausePeNo.Add(3)
                            Else
                                underFlowCausePeNo.Add(1)
                            End If
                            underFlowCausePeNo.Add(pe1Unitage + pe3Unitage - totalUnitage)

                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)
                        End If
                    End If
                Else
                    If basic.GetBenefitRate(2) = 100 Then
                        If totalUnitage < pe2Unitage + pe3Unitage Then
                            If pe3Unitage > 0 Then
                                underFlowCausePeNo.Add(3)
                            Else
                                underFlowCausePeNo.Add(2)
                            End If
                            underFlowCausePeNo.Add(pe2Unitage + pe3Unitage - totalUnitage)

                            Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN047", arg), New System.Exception)

                        End If
                    End If
                End If
            Catch ex As BusinessException
                ' This clause is listed first, so it takes any exception matching
                ' BusinessException before the InvoiceException clause is considered.
                Throw ex
            Catch ex As InvoiceException
                ' The list is attached as a clone before Finally clears the local reference, so
                ' the caller still sees the values.
                Dim newEx As InvoiceException = ex
                newEx.Data.Add(1, underFlowCausePeNo.Clone)
                Throw newEx
            Finally
                underFlowCausePeNo = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Writes the normal-mode results. The arrays must have indexes up to
        ''' PublicExpenseMaxCount, and index 0 is ignored.
        ''' </summary>
        Private Sub SetDefaultServiceData(ByRef total As TotalInfo, ByVal totalUnitage As Long, ByVal insuranceAmountClaimed As Long, ByVal insuranceUserWeightedAmount As Long, ByVal insuranceTotalMoney As Long, ByVal peUnitPrice() As Long, ByVal peTotalMoney() As Long, ByVal peAmountClaimed() As Long, ByVal peUserWeightedAmount() As Long)

            total.SetTotalUnitage(totalUnitage)
            total.SetInsuranceAmountClaimed(insuranceAmountClaimed)
            total.SetInsuranceUserWeightedAmount(insuranceUserWeightedAmount)
            total.SetInsuranceTotalMoney(insuranceTotalMoney)

            For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseUnitPrice(peUnitPrice(peNo), CShort(peNo))
                total.SetPublicExpenseTotalAmount(peTotalMoney(peNo), CShort(peNo))
                total.SetPublicExpenseAmountClaimed(peAmountClaimed(peNo), CShort(peNo))
                total.SetPublicExpenseUserWeightedAmount(peUserWeightedAmount(peNo), CShort(peNo))
            Next

        End Sub

        ''' <summary>
        ''' Writes the same results into the trading-volume fields, leaving total money and the
        ''' public total amounts untouched.
        ''' </summary>
        Private Sub SetTradingVolumeServiceData(ByRef total As TotalInfo, ByVal totalUnitage As Long, ByVal insuranceAmountClaimed As Long, ByVal insuranceUserWeightedAmount As Long, ByVal peUnitPrice() As Long, ByVal peAmountClaimed() As Long, ByVal peUserWeightedAmount() As Long)

            total.SetInsuranceTradingVolumeUnitPrice(totalUnitage)
            total.SetInsuranceTradingVolumeAmountClaimed(insuranceAmountClaimed)
            total.SetInsuranceTradingVolumeUserWeightedAmount(insuranceUserWeightedAmount)

            For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(peUnitPrice(peNo), CShort(peNo))
                total.SetPublicExpenseTradingVolumeAmountClaimed(peAmountClaimed(peNo), CShort(peNo))
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(peUserWeightedAmount(peNo), CShort(peNo))
            Next

        End Sub

        ''' <summary>
        ''' For each stored total whose office service has the social welfare reduction flag, builds
        ''' a reduction from the user's reduction record for the service month and appends it to
        ''' reductionList. Entries from earlier calls stay, and the whole accumulated list is
        ''' returned.
        ''' </summary>
        Public Function CreateReduction(ByVal basic As BasicInfo, ByVal imprisonedList As System.Collections.IList) As System.Collections.IList Implements ITotalInfoInvoice.CreateReduction

            Dim totallists As ICollection = totalList.Keys

            For Each totalKey As String In totallists
                Dim total As TotalInfo = CType(totalList.Item(totalKey), TotalInfo)

                Dim officeService As Ledger.MOffice.TO.OfficeService = Ledger.MOffice.OfficeLedger.GetInstance.GetOfficeService(basic.GetOfficeNo(), total.GetServiceKindCode(), basic.GetServiceYmm)
                ' Codes with no office service record for this office and month are skipped.
                If IsNothing(officeService) Then
                    Continue For
                End If

                If officeService.IsSocialWelfareReduction Then

                    Dim reduction As New ReductionInfo
                    reduction.SetServiceKindCode(total.GetServiceKindCode)
                    ' The user must have a reduction record for the service month, because its
                    ' fields are read three times without a Nothing check.
                    reduction.SetClaimInsuranceNo(basic.GetUser.GetUserSocialWelfareReduction(basic.GetServiceYmm).GetClaimInsuranceNo)
                    reduction.SetReductionRate(basic.GetUser.GetUserSocialWelfareReduction(basic.GetServiceYmm).GetReductionRate)
                    reduction.SetRemarks(basic.GetUser.GetUserSocialWelfareReduction(basic.GetServiceYmm).GetReferenceColumn)
                    reduction.SetUserWeightedTotal(total.GetInsuranceUserWeightedAmount)
                    reduction.SetFoodCostUserWeightedTotal(total.GetFoodCostUserWeightedTotal())
                    ' Rates are applied per thousand and floored. For example, a user share of
                    ' 12000 at rate 250 gives 3000 off and 9000 after the reduction.
                    reduction.SetAmountReduction(Math.Floor(reduction.GetUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                    reduction.SetFoodCostAmountReduction(Math.Floor(reduction.GetFoodCostUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                    reduction.SetUserWeightedAmountAfterReduces(reduction.GetUserWeightedTotal() - reduction.GetAmountReduction())

                    ' The specific amounts are set only when a list is passed; otherwise they keep
                    ' their ReductionInfo defaults.
                    If imprisonedList Is Nothing = False Then
                        Dim publicExpenseList As IList = basic.GetBasicPublicExpenseList
                        Dim isExistLawNo12Or25 As Boolean = False
                        Dim imprisoned25Amount As Long = 0
                        Dim specificUserWeightedTotal As Long = 0

                        'isExistLawNo12Or25に法律番号12又は法律番号25の公費が存在するならtrue
                        For Each publicExpense As BasicPublicExpense In publicExpenseList
                            ' Only law numbers "12" and "25" switch the specific reduction to the
                            ' filtered sum below.
                            If publicExpense.GetLawNo.Equals("12") OrElse publicExpense.GetLawNo.Equals("25") Then
                                isExistLawNo12Or25 = True
                                Exit For
                            End If
                        Next

                        For Each imprisonedPerson As SpecificImprisonedPersonDetail In imprisonedList
                            specificUserWeightedTotal = specificUserWeightedTotal + imprisonedPerson.GetUserWeightedAmount
                        Next

                        reduction.SetSpecificUserWeightedTotal(specificUserWeightedTotal)

                        If isExistLawNo12Or25 Then
                            '法律番号25の計算
                            For Each imprisonedperson As SpecificImprisonedPersonDetail In imprisonedList
                                ' A person counts when the third character of the service item
                                ' code is not "1" and the fourth character is "1", "2" or "3".
                                ' Codes shorter than four characters make Substring throw.
                                If imprisonedperson.GetServiceItemCode().Substring(2, 1).Equals("1") = False Then
                                    If imprisonedperson.GetServiceItemCode().Substring(3, 1).Equals("1") = False Then
                                        If imprisonedperson.GetServiceItemCode().Substring(3, 1).Equals("2") = False Then
                                            If imprisonedperson.GetServiceItemCode().Substring(3, 1).Equals("3") = False Then
                                                Continue For
                                            End If
                                        End If
                                    End If
                                    imprisoned25Amount += imprisonedperson.GetUserWeightedAmount
                                End If
                            Next

                            ' For example, a filtered sum of 8000 at rate 250 gives Floor(8000 ×
                            ' 250 / 1000) = 2000.
                            reduction.SetSpecificAmountReduction(Math.Floor(imprisoned25Amount * reduction.GetReductionRate() / 1000))

                        Else
                            ' Without those law numbers, the whole specific total is reduced at
                            ' the same rate.
                            reduction.SetSpecificAmountReduction(Math.Floor(reduction.GetSpecificUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                        End If
                    End If


                    ' A reduction is kept only when at least one of its three base totals is
                    ' positive.
                    If reduction.GetUserWeightedTotal > 0 OrElse
                        reduction.GetFoodCostUserWeightedTotal > 0 OrElse
                        reduction.GetSpecificUserWeightedTotal > 0 Then

                        reductionList.AddReduction(reduction)

                    End If

                End If
            Next

            Return reductionList.GetReductionList
        End Function

        Public Function GetReductionInfoInvoice() As IReductionInfoInvoice Implements ITotalInfoInvoice.GetReductionInfoInvoice

            Return reductionList

        End Function

        ''' <summary>
        ''' Recalculates a service-kind total from its details, cutting restricted units first when
        ''' there is a gap. It then writes the insurance, user and public amounts onto
        ''' serviceKindTotalInfo and stores its Clone. Returns Nothing when there are no details;
        ''' otherwise returns the argument itself.
        ''' </summary>
        Public Function CalcTotalFixed(ByVal serviceKindTotalInfo As TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, ByVal syoguksn As DetailInfo, ByVal serviceKindCode As String) As Business.Invoice.TO.TotalInfo Implements ITotalInfoInvoice.CalcTotalFixed

            Dim totalUnitage As Long = 0
            Dim peUnitPrice(DetailInfo.PublicExpenseMaxCount) As Long
            Dim totalAmountClaimed As Long = 0
            '供給単位数
            Dim totalUnitageBackup As Long = serviceKindTotalInfo.GetUnitsLimitAmountManagement
            Dim planUnits As Long = serviceKindTotalInfo.GetPlanUnits
            Dim summaryPattern As String = serviceKindTotalInfo.GetSummaryPattern
            Dim jutokuAmountClaimed As Long = 0
            Dim registLimitUnitPrice As Long = 0
            ' Plan units and service days are captured here and written back onto the total at the
            ' end, whatever the recalculation does to them.
            Dim serviceDays As Short = serviceKindTotalInfo.GetServiceDays

            Dim retTotalInfo As TotalInfo

            ' Empty details return Nothing before anything is changed.
            If serviceKindTotalInfo.GetDetail.Count = 0 Then
                Return Nothing
            End If

            '利用可能単位数を求める（負荷単位数から供給単位数を引く）
            Dim userCostUnit As Long = planUnits - totalUnitageBackup

            ' userCostUnit is plan minus limit. A negative value is the number of restricted units
            ' that GetTotalAmountClaimed cuts; for example, plan 700 and limit 1000 give −300.
            Dim jtkInfoProcessor As New JutokuInfoProcessor

            '合計数取得
            Dim totalInfolists As IList = jtkInfoProcessor.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)

            '明細情報を1日人単位数単価の降順、制限対象の金額、サービス項目コードの順に並び替え
            Dim orderByPersonalAmount As IList = (From P In serviceKindTotalInfo.GetDetail _
                                                 Order By CType(P, DetailInfo).GetaverageUserPriceDouble() Descending, _
                                                          CInt(IIf(CType(P, DetailInfo).GetCareService.GetControlConfiguration.GetSupplyLimitType().Equals("1"), CType(P, DetailInfo).GetServiceUnitage, 0)) * CType(P, DetailInfo).GetUnitPrice(), _
                                                          CType(P, DetailInfo).GetServiceItemCode).ToList

            ' Details are ranked by average user price descending, then by restricted amount
            ' ascending (units × unit price when the supply limit type is "1", else 0), then by
            ' item code. GetTotalAmountClaimed cuts units in this order.
            Dim serviceKindObj As Master.TO.ServiceKind = Master.ServiceKindMaster.GetInstance.GetServiceKind(serviceKindCode, basic.GetServiceYmm, basic.GetStyleNo)

            '改めて合計情報を再計算
            totalAmountClaimed = GetTotalAmountClaimed(orderByPersonalAmount, summaryPattern, userCostUnit, serviceKindTotalInfo, totalInfolists, serviceKindObj, basic, syoguksn)

            '利用者負担分
            jutokuAmountClaimed = Convert.ToInt64(serviceKindTotalInfo.GetUserWeightedAmount)

            '保険分
            registLimitUnitPrice = totalAmountClaimed - serviceKindTotalInfo.GetPublicExpenseAmountClaimed(1) - _
            serviceKindTotalInfo.GetPublicExpenseAmountClaimed(2) - serviceKindTotalInfo.GetPublicExpenseAmountClaimed(3) - _
            Convert.ToInt64(serviceKindTotalInfo.GetUserWeightedAmount)

            '供給オーバーしている場合、複数の公費がある明細合計があればエラーを投げる
            If userCostUnit < 0 AndAlso "1".Equals(summaryPattern) Then

                ' Under pattern "1" with a negative userCostUnit, any second group with positive
                ' counts on more than one public expense raises BSN070. By then the amounts have
                ' already been recomputed in place.
                Dim totalInfolist As JutokuInfoProcessor = New JutokuInfoProcessor

                Dim currentCausePe As Integer
                For Each totalinfos As TotalInfo In totalInfolist.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)
                    currentCausePe = 0
                    If totalinfos.GetPublicExpenseCount(1) > 0 Then

                        currentCausePe = currentCausePe + 1
                    End If

                    If totalinfos.GetPublicExpenseCount(2) > 0 Then

                        currentCausePe = currentCausePe + 1
                    End If

                    If totalinfos.GetPublicExpenseCount(3) > 0 Then

                        currentCausePe = currentCausePe + 1
                    End If
                    If currentCausePe > 1 Then

                        Throw New BusinessException(ErrorMessageResource.GetInstance.GetMessage("BSN070"), New System.Exception)

                    End If
                Next
            End If

            ' retTotalInfo is the same object as the argument, so the setters below change the
            ' caller's total.
            retTotalInfo = serviceKindTotalInfo


            ' When IsLifeInsurance is true, each public expense with a non-zero count gets the
            ' whole amount as both total and claimed, while insurance claimed and user share
            ' become 0.
            If basic.GetUser.IsLifeInsurance Then
                For peNo As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If Not retTotalInfo.GetPublicExpenseCount(peNo) = 0 Then
                        retTotalInfo.SetPublicExpenseTotalAmount(totalAmountClaimed, peNo)
                        retTotalInfo.SetPublicExpenseAmountClaimed(totalAmountClaimed, peNo)
                    End If
                Next

                retTotalInfo.SetInsuranceAmountClaimed(0)
                retTotalInfo.SetInsuranceUserWeightedAmount(0)
                retTotalInfo.SetInsuranceTotalMoney(totalAmountClaimed)
                retTotalInfo.SetPlanUnits(planUnits)
                retTotalInfo.SetServiceDays(serviceDays)
            Else
                ' Otherwise insurance claims what is left after the three public amounts and the
                ' user share. For example, 12600 − 1000 − 0 − 0 − 1260 = 10340.
                retTotalInfo.SetInsuranceAmountClaimed(registLimitUnitPrice)
                retTotalInfo.SetInsuranceUserWeightedAmount(jutokuAmountClaimed)
                retTotalInfo.SetInsuranceTotalMoney(totalAmountClaimed)
                retTotalInfo.SetPlanUnits(planUnits)
                retTotalInfo.SetServiceDays(serviceDays)
            End If


            '更新処理
            If (totalList.ContainsKey(retTotalInfo.GetServiceKindCode)) Then
                ' UpdateTotal and AddTotal both store the result's Clone rather than the object
                ' itself.
                UpdateTotal(retTotalInfo)
            Else
                AddTotal(retTotalInfo)
            End If

            Return serviceKindTotalInfo
        End Function

        ''' <summary>
        ''' Returns the detail list, or Nothing when there is none; serviceKind does not affect the
        ''' result.
        ''' </summary>
        Private Function GetCalcDetail(ByVal totalinfo As TotalInfo, ByVal serviceKind As String) As System.Collections.IList

            If totalinfo.GetDetail Is Nothing Then
                Return Nothing
            Else
                Return totalinfo.GetDetail
            End If

        End Function

        ''' <summary>
        ''' Recomputes the three-level tree of service kind, second group and detail total from the
        ''' ranked details, and returns the summed money. An overflowUnitCount below zero means that
        ''' many restricted units are cut.
        ''' </summary>
        Private Function GetTotalAmountClaimed(ByVal detailList As System.Collections.IList, ByVal summaryPattern As String, ByVal overflowUnitCount As Long,
                                               ByRef serviceKindTotalInfo As TotalInfo, ByRef totalInfoList As System.Collections.IList,
                                               ByVal serviceKindObj As Master.TO.ServiceKind, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As Long
            Dim totalAmountClaimed As Long = 0
            Dim totalUnitage As Long = 0
            Dim jukyuuUnitage As Long = 0
            Dim overFlowUnitage As Long = overflowUnitCount

            '各明細のserviceCountから単位数(serviceUnitage)を求め、minusUnitageに代入しておく
            For Each detail As DetailInfo In detailList
                ' Every detail first gets service units of count × unitage, and its minus units
                ' start at the same value. The minus units are what is finally billed.
                detail.SetServiceUnitage(detail.GetServiceCount * detail.GetUnitage)
                detail.SetMinusUnitage(detail.GetServiceUnitage)
            Next

            ' A worked cut: an overflow of −500 over restricted details of 300 and 400 units. The
            ' first drops to 0 with −200 left, the second keeps 200, and later details stay whole
            ' because the overflow is no longer negative.
            If Not overFlowUnitage >= 0 Then
                'まず各明細の制限対象を集計
                For Each detail As DetailInfo In detailList

                    If overFlowUnitage < 0 Then
                        ' Only details with supply limit type "1" are cut; all others keep their
                        ' full units.
                        If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType().Equals("1") Then
                            overFlowUnitage = overFlowUnitage + detail.GetServiceUnitage
                            If overFlowUnitage < 0 Then
                                detail.SetMinusUnitage(0)

                            Else
                                ' CInt narrows the leftover, which here is always below the
                                ' detail's own units.
                                detail.SetMinusUnitage(CInt(overFlowUnitage))
                            End If
                        End If
                    End If
                Next

            End If

            ' Amount fields are zeroed at every level before re-summing. The limit and off fields
            ' are zeroed separately for the two lower levels.
            ClearTotalInfoBeforeFixedReaggregate(serviceKindTotalInfo)

            For Each secondtotalinfo As TotalInfo In serviceKindTotalInfo.GetSubTotalInfoList
                secondtotalinfo.SetUnitsLimitAmountManagement(0)
                secondtotalinfo.SetUnitsLimitAmountManagementOff(0)
                ClearTotalInfoBeforeFixedReaggregate(secondtotalinfo)
                For Each detailtotalinfo As TotalInfo In secondtotalinfo.GetSubTotalInfoList
                    detailtotalinfo.SetUnitsLimitAmountManagement(0)
                    detailtotalinfo.SetUnitsLimitAmountManagementOff(0)
                    ClearTotalInfoBeforeFixedReaggregate(detailtotalinfo)
                    For Each totaldetail As DetailInfo In detailtotalinfo.GetDetail
                        ' Minus units go to the managed limit for type "1" details and to the off
                        ' amount for all others, so after a cut both fields hold billed units
                        ' only.
                        If totaldetail.GetCareService.GetControlConfiguration.GetSupplyLimitType().Equals("1") = True Then
                            detailtotalinfo.SetUnitsLimitAmountManagement(detailtotalinfo.GetUnitsLimitAmountManagement() + totaldetail.GetMinusUnitage)
                        Else
                            detailtotalinfo.SetUnitsLimitAmountManagementOff(detailtotalinfo.GetUnitsLimitAmountManagementOff() + totaldetail.GetMinusUnitage)
                        End If
                        ' UserWeightedAmount adds each detail's user cost once, while
                        ' InsuranceUserWeightedAmount adds it multiplied by the service count.
                        detailtotalinfo.SetUserWeightedAmount(detailtotalinfo.GetUserWeightedAmount + totaldetail.GetUserCost)

                        detailtotalinfo.SetInsuranceUserWeightedAmount(detailtotalinfo.GetInsuranceUserWeightedAmount() + (totaldetail.GetUserCost * totaldetail.GetServiceCount))

                        '加算分の公費も含める
                        detailtotalinfo.SetPublicExpenseCount(detailtotalinfo.GetPublicExpenseCount(1) + totaldetail.GetPublicExpenseCount(1), 1)
                        detailtotalinfo.SetPublicExpenseCount(detailtotalinfo.GetPublicExpenseCount(2) + totaldetail.GetPublicExpenseCount(2), 2)
                        detailtotalinfo.SetPublicExpenseCount(detailtotalinfo.GetPublicExpenseCount(3) + totaldetail.GetPublicExpenseCount(3), 3)

                        '供給オーバーした場合、マイナス単位数にて公費１を集計する
                        If overflowUnitCount < 0 Then
                            ' With a cut, expense 1 units take the detail's minus units, and
                            ' expenses 2 and 3 are not summed. Without a cut, each expense takes
                            ' its own service units. GetPeAmountClaimed later overwrites all three
                            ' unit fields.
                            detailtotalinfo.SetPublicExpenseUnitPrice(detailtotalinfo.GetPublicExpenseUnitPrice(1) + totaldetail.GetMinusUnitage, 1)
                        Else
                            detailtotalinfo.SetPublicExpenseUnitPrice(detailtotalinfo.GetPublicExpenseUnitPrice(1) + totaldetail.GetPublicExpenseServiceUnitage(1), 1)
                            detailtotalinfo.SetPublicExpenseUnitPrice(detailtotalinfo.GetPublicExpenseUnitPrice(2) + totaldetail.GetPublicExpenseServiceUnitage(2), 2)
                            detailtotalinfo.SetPublicExpenseUnitPrice(detailtotalinfo.GetPublicExpenseUnitPrice(3) + totaldetail.GetPublicExpenseServiceUnitage(3), 3)
                        End If
                    Next
                    ' Billed units are managed plus off, and CountUnitage gets the same value.
                    detailtotalinfo.SetTotalUnitage(detailtotalinfo.GetUnitsLimitAmountManagement + detailtotalinfo.GetUnitsLimitAmountManagementOff)

                    detailtotalinfo.SetCountUnitage(detailtotalinfo.GetUnitsLimitAmountManagement + detailtotalinfo.GetUnitsLimitAmountManagementOff)
                    '合計金額
                    totalAmountClaimed = totalAmountClaimed + CLng(Math.Floor(detailtotalinfo.GetTotalUnitage * detailtotalinfo.GetUnitPrice() / 100))

                    ' totalAmountClaimed here is the running sum over all detail totals processed
                    ' so far in this call, including this one. SetPublicExpense derives insurance
                    ' claimed from it.
                    SetPublicExpense(detailtotalinfo, totalAmountClaimed, summaryPattern, overflowUnitCount, serviceKindObj.GetServiceKindCode)

                    ' Each detail total is rolled into its second group, and each second group is
                    ' rolled into the service-kind total after all its children.
                    JutokuInfoProcessor.UpdateTotalInfo(secondtotalinfo, detailtotalinfo)

                Next

                JutokuInfoProcessor.UpdateTotalInfo2(serviceKindTotalInfo, secondtotalinfo)


            Next

            Return totalAmountClaimed

        End Function

        ''' <summary>
        ''' 公費をセットする（ユーザー負担金額も共に）
        ''' </summary>
        ''' <param name="totalObj">集計クラス</param>
        ''' <param name="totalClaimed">合計請求金額</param>
        ''' <param name="summaryPattern">集計パターン</param>
        ''' <param name="overflowUnitCount">延長時間数</param>
        ''' <param name="serviceKindCode">明細情報のサービス種類コード</param>
        ''' <remarks></remarks>
        Private Sub SetPublicExpense(ByVal totalObj As TotalInfo, ByVal totalClaimed As Long, ByVal summaryPattern As String,
                                     ByVal overflowUnitCount As Long, ByVal serviceKindCode As String)
            ' The three public claimed amounts are added to the values already on totalObj,
            ' whereas the user share replaces the old value.
            Dim registLimitUnitPrice As Long
            Dim peAmountClaimed(3) As Long
            peAmountClaimed(1) = GetPeAmountClaimed(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, 1)
            peAmountClaimed(2) = GetPeAmountClaimed(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, 2)
            peAmountClaimed(3) = GetPeAmountClaimed(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, 3)
            Dim publicCost As Long = peAmountClaimed(1) + peAmountClaimed(2) + peAmountClaimed(3)
            ' CalcUserCost already subtracts publicCost, so the stored user share is the details'
            ' user cost minus the public part.
            Dim userCost As Long = CalcUserCost(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, publicCost)

            ' For example, totalClaimed 12600, detail user costs of 1260 and public cost 300 give
            ' a user share of 960 and insurance of 12600 − 300 − 960 = 11340.
            registLimitUnitPrice = totalClaimed - publicCost - userCost

            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(1) + peAmountClaimed(1), 1)
            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(2) + peAmountClaimed(2), 2)
            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(3) + peAmountClaimed(3), 3)
            totalObj.SetUserWeightedAmount(userCost)
            totalObj.SetInsuranceAmountClaimed(registLimitUnitPrice)

        End Sub

        Private Function GetPeAmountClaimed(ByVal summaryPattern As String, ByVal overflowUnitCount As Long, ByRef total As TotalInfo, ByVal serviceKind As String, ByVal peNo As Short) As Long

            Try
                Dim totalPeAmountClaimed As Long = 0
                Dim totalServiceUnits As Long = 0
                ' AndAlso binds tighter than OrElse, so the first branch runs for pattern "0", or
                ' for pattern "1" without a cut. The second branch tests the total's own pattern
                ' rather than the argument. Any other case claims 0 and sets the unit field to 0.
                If summaryPattern.Equals("0") OrElse
                   summaryPattern.Equals("1") AndAlso overflowUnitCount >= 0 Then
                    Dim detailList As System.Collections.IList = total.GetDetail
                    Dim amountClaimed As Double = 0
                    ' Without a cut, each detail with this expense adds its expense units and
                    ' count × user cost.
                    For Each detail As DetailInfo In detailList
                        If detail.GetPublicExpenseCount(peNo) <> 0 Then
                            totalServiceUnits = totalServiceUnits + detail.GetPublicExpenseServiceUnitage(peNo)
                            amountClaimed += detail.GetPublicExpenseCount(peNo) * detail.GetUserCost
                        End If
                    Next
                    totalPeAmountClaimed = totalPeAmountClaimed + CInt(Math.Floor(amountClaimed))

                ElseIf total.GetSummaryPattern.Equals("1") AndAlso overflowUnitCount < 0 Then
                    Dim orderByPersonalAmount As IList = (From P In total.GetDetail _
                                             Order By CType(P, DetailInfo).GetaverageUserPriceDouble() Descending, _
                                                      CInt(IIf(CType(P, DetailInfo).GetCareService.GetControlConfiguration.GetSupplyLimitType().Equals("1"), CType(P, DetailInfo).GetServiceUnitage, 0)) * CType(P, DetailInfo).GetUnitPrice(), _
                                                      CType(P, DetailInfo).GetServiceItemCode).ToList

                    Dim supplyTotalAmountClaimed As Double = 0
                    For Each detail As DetailInfo In orderByPersonalAmount
                        If detail.GetPublicExpenseCount(peNo) <> 0 Then '公費がある場合
                            ' With a cut, the uncovered part is count × unitage minus the minus
                            ' units, floored at 0, and the covered units are the rest. For
                            ' example, unitage 100, count 5, minus 300 and user cost 50 leave 200
                            ' uncovered and 300 covered, claiming 300 × 50 / 100 = 150.
                            Dim supplyovertotalamount As Long = detail.GetPublicExpenseCount(peNo) * detail.GetUnitage - detail.GetMinusUnitage
                            If supplyovertotalamount < 0 Then
                                supplyovertotalamount = 0
                            End If
                            ' Details with zero unitage add nothing, which also avoids dividing by
                            ' zero.
                            If detail.GetUnitage = 0 Then
                                supplyTotalAmountClaimed += 0
                            Else
                                supplyTotalAmountClaimed += (detail.GetUnitage * detail.GetPublicExpenseCount(peNo) - supplyovertotalamount) * detail.GetUserCost() / detail.GetUnitage
                                totalServiceUnits += (detail.GetUnitage * detail.GetPublicExpenseCount(peNo) - supplyovertotalamount)
                            End If

                        End If
                    Next
                    totalPeAmountClaimed = totalPeAmountClaimed + CInt(Math.Floor(supplyTotalAmountClaimed))

                End If

                ' Overwrites the total's unit field for this expense with the units just counted.
                total.SetPublicExpenseUnitPrice(totalServiceUnits, peNo)

                Return totalPeAmountClaimed

            Catch ex As Exception

                Throw ex
            End Try
        End Function

        Private Function CalcUserCost(ByVal summaryPattern As String, ByVal overflowUnitCount As Long, ByRef total As TotalInfo, ByVal serviceKind As String,
                                      ByVal publicCost As Long) As Long

            Dim maxTotalUnitPrice As Long = 0
            Dim amountClaimed As Long = 0

            Dim detailList As System.Collections.IList = total.GetDetail

            ' Without a cut, the user share is the sum of user cost × count minus the public cost.
            ' For example, 1260 − 300 = 960.
            If summaryPattern.Equals("0") OrElse
               summaryPattern.Equals("1") AndAlso overflowUnitCount >= 0 Then

                For Each detail As DetailInfo In detailList
                    amountClaimed = amountClaimed + detail.GetUserCost * detail.GetServiceCount
                Next

                maxTotalUnitPrice = Convert.ToInt64(Math.Floor(amountClaimed)) - publicCost

            Else
                For Each detail As DetailInfo In detailList
                    ' With a cut, each detail contributes Floor(minus × user cost / unitage), for
                    ' example Floor(300 × 50 / 100) = 150. Details with zero unitage are skipped.
                    If detail.GetUnitage <> 0 Then
                        '単位当たりの金額は切り捨て
                        amountClaimed += CLng(Math.Floor(detail.GetMinusUnitage * detail.GetUserCost / detail.GetUnitage))
                    End If
                Next

                maxTotalUnitPrice = amountClaimed - publicCost

            End If

            Return maxTotalUnitPrice

        End Function

        ''' <summary>
        ''' Looks at second-group totals of the given service kind whose summary pattern is not "1".
        ''' It sums detail service units into a restricted bucket (type "1") and an unrestricted
        ''' bucket, and takes unit price and user share from each total's first detail.
        ''' </summary>
        Private Sub RebuildTotalInfo(ByRef serviceKindTotalInfo As TotalInfo, ByVal serviceKind As String, ByVal syoguksn As DetailInfo)

            Dim publicExpenseOneMinusTotalMinus As Long = 0
            Dim publicExpenseOneMinusTotalPlus As Long = 0

            Dim detailList As System.Collections.IList
            Dim jtkInfoProcessor As New JutokuInfoProcessor
            Dim totalInfoList As System.Collections.IList = jtkInfoProcessor.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)
            For Each total As TotalInfo In totalInfoList

                If "1".Equals(total.GetSummaryPattern) Then
                    Continue For
                End If

                If total.GetServiceKindCode.Equals(serviceKind) Then

                    detailList = total.GetDetail
                    ' Totals without details are skipped here, but they still receive the combined
                    ' buckets in the second pass.
                    If detailList Is Nothing OrElse detailList.Count = 0 Then
                        Continue For
                    End If
                    For Each detail As DetailInfo In detailList

                        '制限対象かどうか
                        If detail.GetCareService.GetControlConfiguration.GetSupplyLimitType().Equals("1") = True Then
                            publicExpenseOneMinusTotalPlus = publicExpenseOneMinusTotalPlus + detail.GetServiceUnitage
                        Else
                            publicExpenseOneMinusTotalMinus = publicExpenseOneMinusTotalMinus + detail.GetServiceUnitage
                        End If
                    Next

                    Dim firstDetailInfo As DetailInfo = DirectCast(detailList(0), DetailInfo)

                    total.SetUnitPrice(firstDetailInfo.GetUnitPrice)
                    total.SetUserWeightedAmount(firstDetailInfo.GetUserCost)
                End If
            Next

            ' The buckets hold the sum over all matching totals, so each matching total receives
            ' the same two values rather than its own.
            For Each total As TotalInfo In totalInfoList
                If "1".Equals(total.GetSummaryPattern) Then
                    Continue For
                End If

                If total.GetServiceKindCode.Equals(serviceKind) Then
                    total.SetUnitsLimitAmountManagement(publicExpenseOneMinusTotalPlus)
                    total.SetUnitsLimitAmountManagementOff(publicExpenseOneMinusTotalMinus)

                End If
            Next

        End Sub

        ''' <summary>
        ''' Prices one second group with the group's own unit price and benefit rate, returning the
        ''' results through the ByRef arguments. When IsLifeInsurance is true, insurance claims 0
        ''' and the insurance rate from basic replaces the group rate in the public-expense rate
        ''' gaps.
        ''' </summary>
        Private Sub CalcTotalJutoku(ByVal basic As BasicInfo, ByVal calc As TotalInfo, ByVal serviceUnitage As Long, ByVal syoguKasan As Long,
                                    ByVal syoguksn As DetailInfo, ByVal calcMode As Short,
                                    ByVal recuperationEmergency As IRecuperationEmergencyInvoice, ByVal consultation As ISpecificConsultationInvoice,
                                    ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice,
                                    ByVal publicPattern As String, ByVal insurancePattern As String,
                                    ByRef totalUnitage As Long, ByRef insuranceTotalMoney As Long,
                                    ByRef insuranceAmountClaimed As Long, ByRef insuranceUserWeightedAmount As Long,
                                    ByRef peUnitPrice() As Long, ByRef peTotalMoney() As Long,
                                    ByRef peAllAmountClaimed() As Long, ByRef peAmountClaimed() As Long,
                                    ByRef peUserWeightedAmount() As Long)
            ' kokuhorecipientSum holds the group's unit price, so insurance money is Floor(unit
            ' price × units / 100).
            Dim kokuhorecipientSum As Integer = calc.GetUnitPrice
            Dim bet As Integer = calc.GetBenefitRate

            '保険の合計額
            Dim insuranceTotalMoneyCalc As Long = Math.Floor(kokuhorecipientSum * serviceUnitage / 100)

            insuranceTotalMoney = insuranceTotalMoneyCalc


            '負担額
            If basic.GetUser.IsLifeInsurance Then
                '生活保護の場合請求額は0
                insuranceAmountClaimed = 0

                bet = basic.GetInsureBenefitRate
            Else
                ' For example, 12600 at rate 90 gives 11340.
                insuranceAmountClaimed = Math.Floor(insuranceTotalMoneyCalc * bet / 100)
            End If

            ' Recomputes expense 1 the same way CalcTotal did before the call, from PeCountUnitage
            ' and the syoguksn detail.
            If ExistValidSyoguKasan(calc, syoguksn) Then
                syoguKasan = syoguksn.GetPublicExpenseServiceUnitage(1)
            End If

            peUnitPrice(1) = calc.GetPeCountUnitage + syoguKasan


            '公費に関する計算
            For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                ' Public money is priced at the group's unit price. For example, 5000 units at
                ' 1000 give 50000.
                peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * kokuhorecipientSum / 100)
            Next

            ' In normal mode, the combination check uses totalUnitage, which CalcTotal set to this
            ' group's units.
            Select Case calcMode
                Case InvoiceConstants.InvoiceProcessMode.Normal
                    CheckPublicExpenseCombination(basic, totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3), calcMode)
                Case InvoiceConstants.InvoiceProcessMode.EmergencyTab
                    CheckPublicExpenseCombination(basic, recuperationEmergency.GetRecuperationEmergency.GetTreatmentEmergencyTotal, recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(1), recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(2), recuperationEmergency.GetRecuperationEmergency.GetPublicExpenseServiceUnits(3), calcMode)
                Case InvoiceConstants.InvoiceProcessMode.ConsultationTab
                    CheckPublicExpenseCombination(basic, consultation.GetTotalServiceUnitage, consultation.GetTotalPublicExpenseServiceUnitage(1), consultation.GetTotalPublicExpenseServiceUnitage(2), consultation.GetTotalPublicExpenseServiceUnitage(3), calcMode)
                Case InvoiceConstants.InvoiceProcessMode.EmergencySyoteiTab
                    CheckPublicExpenseCombination(basic, recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetTreatmentEmergencyTotal, recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(1), recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(2), recuperationEmergencySyotei.GetRecuperationEmergencySyotei.GetPublicExpenseServiceUnits(3), calcMode)
            End Select


            '公費分
            '公費１
            If publicPattern.StartsWith("0") Then '101
                ' The three cascades follow CalcTotal's one-block path branch for branch, except
                ' that bet replaces the insurance rate in several rate gaps.
                peAmountClaimed(1) = 0
                peAllAmountClaimed(1) = 0
            ElseIf publicPattern.Equals("900") And basic.GetBenefitRate(1) = 100 Then '102
                peAllAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
            Else
                peAllAmountClaimed(1) = Math.Floor(peTotalMoney(1) * (basic.GetBenefitRate(1) - bet) / 100)
            End If
            If Not publicPattern.StartsWith("0") And peAllAmountClaimed(1) <> 0 Then
                peAmountClaimed(1) = peAllAmountClaimed(1) - peUserWeightedAmount(1)
            End If

            If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) And Not calc.GetServiceKindCode.Equals("31") And Not calc.GetServiceKindCode.Equals("81") Then
                peAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
            End If

            If peAmountClaimed(1) < 0 Then
                peAmountClaimed(1) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
            End If


            '公費２
            If publicPattern.Substring(1, 1).Equals("0") Then '102
                peAmountClaimed(2) = 0
                peAllAmountClaimed(2) = 0
            ElseIf basic.GetBenefitRate(1) = 100 And _
                  (insurancePattern.Equals("3") Or insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3)) Then '1002 3002
                If basic.GetBenefitRate(2) = 100 Then
                    peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                Else
                    peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - bet) / 100)
                End If
            ElseIf basic.GetBenefitRate(1) = 100 And totalUnitage > peUnitPrice(1) + peUnitPrice(2) Then '1002A xx02A '履歴
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - bet) / 100)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - bet) / 100)
            ElseIf publicPattern.Substring(1, 2).Equals("90") And basic.GetBenefitRate(2) = 100 Then '不明
                peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
            ElseIf publicPattern.StartsWith("9") Then '1012 3012 1012A 103xA 50402 5040712 '履歴 '負担額：公費２が１００％の場合
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * CType(basic.GetBenefitRate(2) - basic.GetBenefitRate(1), Short) / 100)
            ElseIf publicPattern.StartsWith("0") Then '1032 3032 103xA  '履歴
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - bet) / 100)
            Else
                peAmountClaimed(2) = 0
                calc.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
            End If

            If Not publicPattern.Substring(1, 1).Equals("0") And peAllAmountClaimed(2) <> 0 Then
                peAmountClaimed(2) = peAllAmountClaimed(2) - peUserWeightedAmount(2)
            End If


            If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) + peAllAmountClaimed(2) And Not calc.GetServiceKindCode.Equals("31") And Not calc.GetServiceKindCode.Equals("81") Then
                peAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
            End If

            If peAmountClaimed(2) < 0 Then
                peAmountClaimed(2) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
            End If

            '公費３
            If publicPattern.Substring(2, 1).Equals("0") Then '103
                peAmountClaimed(3) = 0
                peAllAmountClaimed(3) = 0
            ElseIf basic.GetBenefitRate(3) = 100 And publicPattern.Substring(2, 1).Equals("9") Then '履歴
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And _
                   (publicPattern.StartsWith("9") Or publicPattern.StartsWith("0")) And insurancePattern.Equals("5") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") And insurancePattern.Equals("4") Then '履歴
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") Then 'ここにはこない可能性有り
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - bet) / 100)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And peUnitPrice(2) = peUnitPrice(3) And insurancePattern.Equals("4") Then '334
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then '336
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf publicPattern.Substring(1, 1).Equals("9") Then '**322 '履歴
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(2), Short) / 100)
            ElseIf basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3) Then '334A
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(2), Short) / 100)
            ElseIf publicPattern.Substring(0, 2).Equals("90") Then 'こないかも
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(1), Short) / 100)
            ElseIf publicPattern.Substring(0, 2).Equals("00") Then '履歴
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - bet) / 100)
            ElseIf basic.GetBenefitRate(1) = 100 And basic.GetBenefitRate(2) = 100 Then '1002A22A
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - bet) / 100)

            ElseIf basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(3) = 100 And totalUnitage > peUnitPrice(2) + peUnitPrice(3) Then
                If publicPattern.StartsWith("0") Then '履歴
                    peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - bet) / 100)
                ElseIf publicPattern.StartsWith("9") Then '履歴
                    peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * CType(basic.GetBenefitRate(3) - basic.GetBenefitRate(1), Short) / 100)
                Else
                    peAmountClaimed(3) = 0
                    peAllAmountClaimed(3) = 0
                End If
            Else
                peAmountClaimed(3) = 0
                peAllAmountClaimed(3) = 0
                calc.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
            End If

            If Not publicPattern.Substring(2, 1).Equals("0") And peAllAmountClaimed(3) <> 0 Then
                peAmountClaimed(3) = peAllAmountClaimed(3) - peUserWeightedAmount(3)
            End If


            '保険分
            If insuranceTotalMoney < insuranceAmountClaimed + peAmountClaimed(1) + peAmountClaimed(2) + peAmountClaimed(3) And Not calc.GetServiceKindCode.Equals("31") And Not calc.GetServiceKindCode.Equals("81") Then
                peAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2)
            End If
            If peAmountClaimed(3) < 0 Then
                peAmountClaimed(3) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
            End If


            ' Unlike the one-block path, the user share here subtracts the capped claimed amounts
            ' rather than the full ones, and it is not forced to 0 when IsLifeInsurance is true.
            insuranceUserWeightedAmount = insuranceTotalMoneyCalc - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2) - peAmountClaimed(3)
        End Sub


        ''' <summary>
        ''' 総合計をクリアします。
        ''' </summary>
        ''' <param name="targetTotalInfo">クリア対象の総合計</param>
        ''' <remarks></remarks>
        Private Sub ClearTotalInfoBeforeFixedReaggregate(ByRef targetTotalInfo As TotalInfo)

            ' Zeros unitage, count unitage, the public unit, claimed, total and count fields, and
            ' the insurance and user amounts. Limit, off and unit price are left for the caller to
            ' handle.
            targetTotalInfo.SetTotalUnitage(0)
            targetTotalInfo.SetCountUnitage(0)
            For peNo As Short = 1 To DetailInfo.PublicExpenseMaxCount
                targetTotalInfo.SetPublicExpenseUnitPrice(0, peNo)
                targetTotalInfo.SetPublicExpenseAmountClaimed(0, peNo)
                targetTotalInfo.SetPublicExpenseTotalAmount(0, peNo)
                targetTotalInfo.SetPublicExpenseCount(0, peNo)
            Next
            targetTotalInfo.SetInsuranceAmountClaimed(0)
            targetTotalInfo.SetInsuranceUserWeightedAmount(0)
            targetTotalInfo.SetInsuranceTotalMoney(0)
            targetTotalInfo.SetUserWeightedAmount(0)
        End Sub


        ''' <summary>
        ''' Spreads the gap between limit and plan units over the ranked second groups: each group's
        ''' CountUnitage is reduced until the gap is used up, then PeCountUnitage is set from the
        ''' public-expense limits. Throws BSN071 when a group with several public expenses meets
        ''' public units above the plan.
        ''' </summary>
        Private Sub GetPublicExpenseUnitPriceOne(ByVal serviceKindTotalInfo As TotalInfo, ByVal totalInfolists As IList, ByVal basic As BasicInfo)
            Try
                Dim todayTotalPrice As Long = 0
                Dim isOverFlowALL As Boolean = True
                ' ninzusa starts as limit minus plan, the number of units still to remove.
                Dim ninzu As Long = serviceKindTotalInfo.GetPlanUnits
                Dim ninzuSaidai As Long = serviceKindTotalInfo.GetUnitsLimitAmountManagement
                Dim ninzusa As Long = ninzuSaidai - ninzu

                Dim arg(0) As String

                arg(0) = "明細情報"

                ' todayTotalPrice sums public units over all groups: unit prices under pattern "0"
                ' and managed public limits under "1". Other patterns leave it at 0.
                For Each totalinfo As TotalInfo In totalInfolists
                    Select Case serviceKindTotalInfo.GetSummaryPattern
                        Case "0"
                            '000の場合
                            todayTotalPrice = todayTotalPrice + (totalinfo.GetPublicExpenseUnitPrice(1) + totalinfo.GetPublicExpenseUnitPrice(2) + totalinfo.GetPublicExpenseUnitPrice(3))
                        Case "1"
                            '000以外の場合
                            todayTotalPrice = todayTotalPrice + (totalinfo.GetPublicExpenseUnitsLimitAmountManagement(1) + totalinfo.GetPublicExpenseUnitsLimitAmountManagement(2) + totalinfo.GetPublicExpenseUnitsLimitAmountManagement(3))
                    End Select
                Next

                isOverFlowALL = True

                For Each totalinfo As TotalInfo In totalInfolists
                    Dim peSanteiUnitsLimitN As Long = totalinfo.GetPublicExpenseUnitsLimitAmountManagement(1)
                    Dim peOffUnitsLimitN As Long = totalinfo.GetPublicExpenseUnitsLimitAmountManagementOff(1)

                    ' Pattern "0" uses the expense 1 units as they are.
                    If serviceKindTotalInfo.GetSummaryPattern = "0" Then
                        '000の場合
                        totalinfo.SetPeCountUnitage(totalinfo.GetPublicExpenseUnitPrice(1))
                    Else
                        Dim existsCausePublicExpenseCount As Integer = 0

                        If totalinfo.GetPublicExpenseCount(1) > 0 Then
                            existsCausePublicExpenseCount += 1
                        End If
                        If totalinfo.GetPublicExpenseCount(2) > 0 Then
                            existsCausePublicExpenseCount += 1
                        End If
                        If totalinfo.GetPublicExpenseCount(3) > 0 Then
                            existsCausePublicExpenseCount += 1
                        End If

                        ' With counts on more than one expense, a limit above the plan combined
                        ' with public units above the plan raises BSN071. compareUnitage equals
                        ' the plan whenever this test can pass.
                        If (existsCausePublicExpenseCount > 1) Then

                            Dim compareUnitage As Long = 0
                            If ninzu > ninzuSaidai Then
                                compareUnitage = ninzuSaidai
                            Else
                                compareUnitage = ninzu
                            End If

                            If ninzuSaidai > ninzu AndAlso
                                todayTotalPrice > compareUnitage Then
                                Throw New InvoiceException(ErrorMessageResource.GetInstance.GetMessage("BSN071"), New System.Exception)
                            End If

                        End If


                        ' For example, limit 1000 and plan 700 leave 300 to remove. A group with
                        ' limit 200 gets 0 and 100 remains, the next with limit 400 gets 300, and
                        ' later groups keep their full limit.
                        If ninzuSaidai >= ninzu Then
                            If ninzusa > 0 Then
                                If totalinfo.GetUnitsLimitAmountManagement >= ninzusa Then
                                    totalinfo.SetCountUnitage(totalinfo.GetUnitsLimitAmountManagement - ninzusa)
                                    ' ninzuSaidai is overwritten with this group's reduced count,
                                    ' which changes the limit-versus-plan tests for every group
                                    ' after it.
                                    ninzuSaidai = totalinfo.GetUnitsLimitAmountManagement - ninzusa


                                    ninzusa = 0
                                Else
                                    totalinfo.SetCountUnitage(0)

                                    ninzusa = ninzusa - totalinfo.GetUnitsLimitAmountManagement
                                End If
                                totalinfo.SetOverUnitageFlag(True)
                            Else
                                totalinfo.SetCountUnitage(totalinfo.GetUnitsLimitAmountManagement)

                                ninzusa = 0
                                totalinfo.SetOverUnitageFlag(False)
                            End If
                        Else
                            ' When the limit is below the plan, nothing is removed and each group
                            ' counts its full limit.
                            totalinfo.SetCountUnitage(totalinfo.GetUnitsLimitAmountManagement)

                        End If

                        '制限対象単位数が供給単位数以上の場合
                        If todayTotalPrice >= ninzu Then
                            ' For example, count 300, managed public 400 and off 50 give 350,
                            ' while a managed public limit of 200 gives 250 (200 + 50).
                            If peSanteiUnitsLimitN >= totalinfo.GetCountUnitage Then
                                totalinfo.SetPeCountUnitage(totalinfo.GetCountUnitage + peOffUnitsLimitN) '単位
                                isOverFlowALL = False
                            Else
                                '制限対象単位数が供給単位数未満の場合
                                totalinfo.SetPeCountUnitage(peSanteiUnitsLimitN + peOffUnitsLimitN)
                            End If
                        Else
                            '供給をオーバーしていない場合
                            totalinfo.SetPeCountUnitage(peSanteiUnitsLimitN + peOffUnitsLimitN) '単位
                        End If
                    End If
                Next

            Catch ex As Exception

                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' In normal mode, the syoguksn units are subtracted only for a group that
        ''' ExistValidSyoguKasan matches, and the results are written by SetDefaultServiceData;
        ''' other modes write the trading-volume fields. totalUnitage and peUnitPrice are ByRef, so
        ''' the caller sees the reduced values.
        ''' </summary>
        Private Function SetServiceData(ByVal calcMode As Short,
                                        ByVal syoguksn As DetailInfo,
                                        ByRef totalUnitage As Long,
                                        ByRef peUnitPrice() As Long,
                                        ByVal calc As TotalInfo,
                                        ByVal insuranceAmountClaimed As Long,
                                        ByVal insuranceUserWeightedAmount As Long,
                                        ByVal insuranceTotalMoney As Long,
                                        ByVal peTotalMoney() As Long,
                                        ByVal peAmountClaimed() As Long,
                                        ByVal peUserWeightedAmount() As Long) As TotalInfo

            If calcMode = InvoiceConstants.InvoiceProcessMode.Normal Then
                If ExistValidSyoguKasan(calc, syoguksn) Then
                    totalUnitage = totalUnitage - syoguksn.GetServiceUnitage

                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) = peUnitPrice(peNo) - syoguksn.GetPublicExpenseServiceUnitage(peNo)
                    Next
                End If

                SetDefaultServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney, peUnitPrice, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
            Else
                SetTradingVolumeServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, peUnitPrice, peAmountClaimed, peUserWeightedAmount)
            End If

            Return calc
        End Function


        ''' <summary>
        ''' 加算情報がある場合は加算部分を取り除く
        ''' </summary>
        ''' <param name="calcMode"></param>
        ''' <param name="syoguksn"></param>
        ''' <param name="totalUnitage"></param>
        ''' <param name="peUnitPrice"></param>
        ''' <param name="calc"></param>
        ''' <param name="insuranceAmountClaimed"></param>
        ''' <param name="insuranceUserWeightedAmount"></param>
        ''' <param name="insuranceTotalMoney"></param>
        ''' <param name="peTotalMoney"></param>
        ''' <param name="peAmountClaimed"></param>
        ''' <param name="peUserWeightedAmount"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SetServiceData2(ByVal calcMode As Short,
                                        ByVal syoguksn As DetailInfo,
                                        ByRef totalUnitage As Long,
                                        ByRef peUnitPrice() As Long,
                                        ByVal calc As TotalInfo,
                                        ByVal insuranceAmountClaimed As Long,
                                        ByVal insuranceUserWeightedAmount As Long,
                                        ByVal insuranceTotalMoney As Long,
                                        ByVal peTotalMoney() As Long,
                                        ByVal peAmountClaimed() As Long,
                                        ByVal peUserWeightedAmount() As Long) As TotalInfo

            ' Works like SetServiceData, except the syoguksn units are subtracted whenever the
            ' detail exists, with no rate or unit-price match. This mirrors the one-block path in
            ' CalcTotal, which added those units whenever the detail was present.
            If calcMode = InvoiceConstants.InvoiceProcessMode.Normal Then

                If Not IsNothing(syoguksn) Then
                    totalUnitage = totalUnitage - syoguksn.GetServiceUnitage

                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) = peUnitPrice(peNo) - syoguksn.GetPublicExpenseServiceUnitage(peNo)
                    Next
                End If

                SetDefaultServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney, peUnitPrice, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
            Else
                SetTradingVolumeServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, peUnitPrice, peAmountClaimed, peUserWeightedAmount)
            End If

            Return calc
        End Function

    End Class
End Namespace
