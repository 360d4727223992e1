' Keeps the per-service-kind totals of one invoice in a Hashtable and computes their insurance,
' public-expense and user amounts. Entries are keyed by service kind code or by a second-group
' key. They come in through AddTotal, AddSOTotal or UpdateNewSOTotal and are merged by
' UpdateSOTotal. GetTotal and GetSOTotal hand back Clone results, while GetTotalList and
' GetHashTotalList hand back the stored objects. CalcTotal either prices one registered entry and
' stores it with UpdateTotal, or, for some style numbers, prices each second-group sub total and
' re-aggregates; CalcTotalFixed rebuilds an entry from its details, and CreateReduction derives
' reduction records into a second field.
Imports Business.Ledger.MOffice
Imports Business.Master

Namespace Business.Invoice.TO

    ''' <summary>
    ''' State lives in the two fields below and persists between calls, so what CalcTotal,
    ''' GetSOTotal and CreateReduction produce depends on which entries earlier Add and Update calls
    ''' left in the table.
    ''' </summary>
    Public Class TotalInfoInvoice
        Implements ITotalInfoInvoice

        ''' <summary>
        ''' Maps a key string to a TotalInfo. Keys are service kind codes (AddTotal, UpdateTotal,
        ''' UpdateNewSOTotal, CalcTotalFixed) or second-group keys (AddSOTotal). Several methods
        ''' compare the first two characters of every key, so each key must be at least two
        ''' characters long or Substring raises ArgumentOutOfRangeException.
        ''' </summary>
        Private totalList As Hashtable
        ''' <summary>
        ''' Created once in the constructor and filled by CreateReduction; no method in this class
        ''' replaces or clears it, and GetReductionInfoInvoice returns this same object.
        ''' </summary>
        Private reductionList As IReductionInfoInvoice

        ''' <summary>
        ''' Both fields start empty, so GetTotal and GetSOTotal return Nothing until an Add method,
        ''' UpdateNewSOTotal or CalcTotalFixed registers an entry.
        ''' </summary>
        Public Sub New()
            totalList = New Hashtable()
            reductionList = New ReductionInfoInvoice()
        End Sub

        '----------------------------------------------------------------------
        ' 各種集計情報を登録する処理
        '----------------------------------------------------------------------
        Public Sub AddTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.AddTotal
            Try
                ' Keyed by service kind code. Hashtable.Add raises ArgumentException when the key
                ' is already present, and that becomes a BusinessException with message WKB027, so
                ' each kind can be added once and must be replaced through UpdateTotal. The value
                ' stored is what Clone returns rather than the passed object.
                totalList.Add(total.GetServiceKindCode(), total.Clone())
            Catch ex As BusinessException
                ' A BusinessException raised while reading the key or cloning is rethrown as it
                ' is, so it is not reported as a duplicate key.
                Throw ex
            Catch ex As ArgumentException
                Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB027").GetMessage(), ex)
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' 各種集計情報を登録する処理
        '----------------------------------------------------------------------
        Public Sub AddSOTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.AddSOTotal
            Try
                ' Keyed by the second-group key built from the total, so several entries of one
                ' service kind can sit side by side as long as their keys differ; UpdateSOTotal
                ' and GetSOTotal find them by this key and by its first two characters. A repeated
                ' key is reported as WKB027, as in AddTotal.
                totalList.Add(JutokuInfoProcessor.GetSecondGroupKeyTotalInfo(total), total.Clone())
            Catch ex As BusinessException
                Throw ex
            Catch ex As ArgumentException
                Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                        .GetUIMessage("WKB027").GetMessage(), ex)
            End Try

        End Sub

        '----------------------------------------------------------------------
        ' 集計単位ごとの内訳情報を登録する処理
        '   総合事業は ｻｰﾋﾞｽ種類ｺｰﾄﾞ ＋ 訪問看護ステーション有無　と
        '              ｻｰﾋﾞｽ種類ｺｰﾄﾞ ＋ 単位数単価　で集計管理する
        '----------------------------------------------------------------------
        Public Sub UpdateSOTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateSOTotal

            ' Adds the incoming figures into the entry stored under the incoming total's
            ' second-group key, then makes every entry of the same service kind carry kind-wide
            ' sums. That entry must have been registered through AddSOTotal first; otherwise the
            ' lookup yields Nothing and the first setter raises NullReferenceException, which the
            ' BusinessException handler does not catch.
            Try
                ' Running sums of limit-managed units and of total units over all entries of the
                ' kind; the spreading loops write them back into each of those entries.
                Dim kindLimitUnitage As Long
                Dim kindTotalUnitage As Long
                ' Copy of the keys taken before the loops, which then reach entries by indexing
                ' the table with each copied key.
                Dim keyList As ArrayList
                Dim sokey As String
                Dim updatedTotal As TotalInfo

                ' Off-limit units of the incoming total, used to raise the off units of the kind's
                ' entries.
                Dim offUnitage As Long

                Dim temttl As TotalInfo
                Dim temttlkey As String

                'キーリスト格納領域
                '総合事業から呼び出されたときは，サービス種類単位
                keyList = New ArrayList()
                ' Holds the service kind code that picks the branch; the second branch later
                ' reuses this variable for the merged entry's second-group key.
                sokey = total.GetServiceKindCode()
                ' Kinds A4, A8, AA, AC and AE are looked up under the second-group key that
                ' AddSOTotal stores; they differ from the other kinds in how the sums are spread.
                If sokey = "A4" _
                    OrElse sokey = "A8" _
                    OrElse sokey = "AA" _
                    OrElse sokey = "AC" _
                    OrElse sokey = "AE" Then

                    'ﾃﾞｨｸｼｮﾅﾘから現在行われている総合事業のキー（サービス種類コード）を取り出した後、
                    'キーリストにかえす
                    For Each key As String In totalList.Keys
                        keyList.Add(key)
                    Next

                    ' The entry returned by the indexer is the stored object itself, so the
                    ' setters below change the table's entry directly.
                    temttlkey = JutokuInfoProcessor.GetSecondGroupKeyTotalInfo(total)
                    temttl = CType(totalList(temttlkey), TotalInfo)

                    ' Limit-managed units are merged only when the incoming total has no off
                    ' units. When it has some, its limit units reach no entry in this branch,
                    ' while its off units are added to every entry of the kind, the merged one
                    ' included, by the spreading loop below.
                    If total.GetUnitsLimitAmountManagementOff() = 0 Then
                        temttl.SetUnitsLimitAmountManagement(total.GetUnitsLimitAmountManagement() + temttl.GetUnitsLimitAmountManagement())
                    End If

                    ' Total units always accumulate, while the satellite flag is simply taken from
                    ' the incoming total and overwrites the entry's.
                    temttl.SetTotalUnitage(total.GetTotalUnitage + temttl.GetTotalUnitage)
                    temttl.SetSatellite(total.GetSatellite)

                    ' Service count and the three public-expense counts are summed here; the
                    ' per-slot unit figures that the other branch merges are left untouched in
                    ' this one.
                    temttl.SetServiceCount(total.GetServiceCount() + temttl.GetServiceCount())

                    temttl.SetPublicExpenseCount(total.GetPublicExpenseCount(1) + temttl.GetPublicExpenseCount(1), 1)
                    temttl.SetPublicExpenseCount(total.GetPublicExpenseCount(2) + temttl.GetPublicExpenseCount(2), 2)
                    temttl.SetPublicExpenseCount(total.GetPublicExpenseCount(3) + temttl.GetPublicExpenseCount(3), 3)

                    ' Sums restart at zero, and the incoming off units are captured once so each
                    ' entry of the kind receives the same increment.
                    kindLimitUnitage = 0
                    kindTotalUnitage = 0
                    offUnitage = total.GetUnitsLimitAmountManagementOff()

                    ' Sums over every entry whose key starts with the incoming service kind code,
                    ' the just-merged entry included. Example: entries with limits 130 and 50 and
                    ' totals 190 and 60 give kind sums of 180 and 250.
                    For i As Integer = 0 To keyList.Count - 1
                        If keyList(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode()) Then
                            kindLimitUnitage = kindLimitUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetUnitsLimitAmountManagement()
                            kindTotalUnitage = kindTotalUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetTotalUnitage()
                        End If
                    Next

                    ' Gives each entry of the kind the kind-wide limit and total sums and raises
                    ' its off units by the incoming off units, so afterwards all entries of the
                    ' kind show identical limit and total figures. Passing the same incoming total
                    ' twice adds its units twice. A service kind code whose length is not two
                    ' matches no key here.
                    For i As Integer = 0 To keyList.Count - 1
                        If keyList(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode()) Then
                            CType(totalList(keyList(i).ToString()), TotalInfo).SetUnitsLimitAmountManagement(kindLimitUnitage)
                            CType(totalList(keyList(i).ToString()), TotalInfo).SetUnitsLimitAmountManagementOff(offUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetUnitsLimitAmountManagementOff)
                            CType(totalList(keyList(i).ToString()), TotalInfo).SetTotalUnitage(kindTotalUnitage)
                        End If
                    Next
                Else
                    '総合事業から呼び出されたときは，2つのｻｰﾋﾞｽ種類内容は別と考えるため，キー+内容
                    For Each key As String In totalList.Keys
                        keyList.Add(key)
                    Next

                    ' From here sokey is the merged entry's second-group key; the spreading loop
                    ' compares keys with it to keep the merged entry out of the off-unit raise.
                    sokey = JutokuInfoProcessor.GetSecondGroupKeyTotalInfo(total)
                    updatedTotal = CType(totalList(sokey), TotalInfo)

                    ' Exactly one of the two units figures is merged. Example: an incoming total
                    ' with limit 30 and off 0 adds 30 to the entry's limit units; one with off 20
                    ' adds 20 to the entry's off units and its limit units are not added.
                    If total.GetUnitsLimitAmountManagementOff() = 0 Then
                        updatedTotal.SetUnitsLimitAmountManagement(total.GetUnitsLimitAmountManagement() _
                                                                   + updatedTotal.GetUnitsLimitAmountManagement())
                    Else
                        updatedTotal.SetUnitsLimitAmountManagementOff(total.GetUnitsLimitAmountManagementOff() _
                                                                      + updatedTotal.GetUnitsLimitAmountManagementOff())
                    End If


                    ' Per slot, the unit figure, the limit-managed units and the off units are
                    ' each summed; this branch merges these where the other branch merges the
                    ' counts instead.
                    updatedTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(1) + updatedTotal.GetPublicExpenseUnitPrice(1), 1)
                    updatedTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(2) + updatedTotal.GetPublicExpenseUnitPrice(2), 2)
                    updatedTotal.SetPublicExpenseUnitPrice(total.GetPublicExpenseUnitPrice(3) + updatedTotal.GetPublicExpenseUnitPrice(3), 3)

                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(1) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagement(1), 1)
                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(2) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagement(2), 2)
                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagement(total.GetPublicExpenseUnitsLimitAmountManagement(3) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagement(3), 3)

                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(1) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagementOff(1), 1)
                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(2) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagementOff(2), 2)
                    updatedTotal.SetPublicExpenseUnitsLimitAmountManagementOff(total.GetPublicExpenseUnitsLimitAmountManagementOff(3) + updatedTotal.GetPublicExpenseUnitsLimitAmountManagementOff(3), 3)

                    ' Total units accumulate and the satellite flag is overwritten, as in the
                    ' other branch.
                    updatedTotal.SetTotalUnitage(total.GetTotalUnitage + updatedTotal.GetTotalUnitage)
                    updatedTotal.SetSatellite(total.GetSatellite)

                    kindLimitUnitage = 0
                    kindTotalUnitage = 0
                    offUnitage = total.GetUnitsLimitAmountManagementOff()
                    ' Kind-wide sums are taken and spread only when the incoming total has no off
                    ' units. Otherwise each other entry of the kind has its own off units raised by
                    ' the incoming ones; the matched entry has them from the merge above.
                    For i As Integer = 0 To keyList.Count - 1
                        If keyList(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode()) _
                        AndAlso total.GetUnitsLimitAmountManagementOff = 0 Then

                            ' Example: if the kind's entries hold limits 200 and 40 and totals 300
                            ' and 70 after the merge, the sums are 240 and 370 and every entry of
                            ' the kind is set to them below.
                            kindLimitUnitage = kindLimitUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetUnitsLimitAmountManagement()
                            kindTotalUnitage = kindTotalUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetTotalUnitage()
                        End If
                    Next

                    ' With no incoming off units each entry of the kind gets the kind-wide total
                    ' and limit sums. Otherwise only the off units of the other entries are
                    ' raised, because the merged entry already received them in the merge above
                    ' and would count them twice without the sokey test.
                    For i As Integer = 0 To keyList.Count - 1
                        If keyList(i).ToString.Substring(0, 2).Equals(total.GetServiceKindCode()) Then

                            If total.GetUnitsLimitAmountManagementOff() = 0 Then
                                CType(totalList(keyList(i).ToString()), TotalInfo).SetTotalUnitage(kindTotalUnitage)
                                CType(totalList(keyList(i).ToString()), TotalInfo).SetUnitsLimitAmountManagement(kindLimitUnitage)
                            ElseIf Not keyList(i).ToString().Equals(sokey) Then
                                CType(totalList(keyList(i).ToString()), TotalInfo).SetUnitsLimitAmountManagementOff(offUnitage + CType(totalList(keyList(i).ToString()), TotalInfo).GetUnitsLimitAmountManagementOff)
                            End If
                        End If
                    Next

                End If

            Catch ex As BusinessException
                Throw ex
            End Try

        End Sub

        '----------------------------------------------------------------------
        ' 総合事業計を取得する処理
        ' 引数：集計グループキー
        ' 出力：該当する計がない場合はNothing、ある場合は総合事業計
        '----------------------------------------------------------------------
        Public Function GetSOTotal(ByVal totalInfoGroupKey As String) As TotalInfo Implements ITotalInfoInvoice.GetSOTotal

            ' Returns Nothing when the table is empty or the key is missing. Otherwise it returns
            ' a copy of the entry carrying the summed insurer claim and user share of all entries
            ' sharing the key's first two characters; the stored entries are left as they were.
            If totalList.Count <> 0 Then
                ' Fresh accumulator; only its insurance claim and user amount are used, to collect
                ' sums across the kind.
                Dim kindSumTotalInfo As New TotalInfo
                Dim soTotalInfo As TotalInfo

                ' Hashtable returns Nothing for a missing key rather than throwing, so a key that
                ' was never added ends here.
                If totalList(totalInfoGroupKey) Is Nothing Then
                    Return Nothing

                Else

                    ' Example: with two entries sharing the key's first two characters that claim
                    ' 1000 and 500 from insurance and charge users 200 and 100, the returned copy
                    ' carries 1500 and 300, while the stored entry for the requested key keeps its
                    ' own figures. The requested key must also be at least two characters long.
                    For Each listKey As String In totalList.Keys
                        If listKey.Substring(0, 2) = totalInfoGroupKey.Substring(0, 2) Then
                            kindSumTotalInfo.SetInsuranceAmountClaimed(CType(totalList(listKey), TotalInfo).GetInsuranceAmountClaimed() + kindSumTotalInfo.GetInsuranceAmountClaimed())
                            kindSumTotalInfo.SetInsuranceUserWeightedAmount(CType(totalList(listKey), TotalInfo).GetInsuranceUserWeightedAmount() + kindSumTotalInfo.GetInsuranceUserWeightedAmount())
                        End If
                    Next

                    '総合事業
                    soTotalInfo = CType(CType(totalList(totalInfoGroupKey), TotalInfo).Clone(), TotalInfo)

                    ' Every other figure comes from the requested entry's Clone result, and the
                    ' two sums are written onto that copy, so the table keeps its per-entry
                    ' amounts.
                    soTotalInfo.SetInsuranceAmountClaimed(kindSumTotalInfo.GetInsuranceAmountClaimed)

                    soTotalInfo.SetInsuranceUserWeightedAmount(kindSumTotalInfo.GetInsuranceUserWeightedAmount)

                    Return soTotalInfo

                End If
            Else
                Return Nothing
            End If

        End Function

        '----------------------------------------------------------------------
        ' サービス種類コードの計を再集計して取得する処理
        ' 引数：サービス種類コード、所定外減算の明細情報
        ' 出力：該当する計がない場合はNothing
        '----------------------------------------------------------------------
        Public Function GetNewSOTotal(ByVal serviceKindCode As String, _
                                       ByVal syoguKsnDetailInfo As DetailInfo _
                                       ) As TotalInfo Implements ITotalInfoInvoice.GetNewSOTotal

            ' Ends as the last stored entry whose service kind code equals the argument, not a
            ' Clone result, so the changes made below are visible both in the table and to the
            ' caller; it stays Nothing when no entry matches.
            Dim returnTotalInfo As TotalInfo = Nothing  '戻り値
            Dim syoguKsnServiceUnitage As Long          '所定外減算単位数


            ' An empty table returns Nothing before any work.
            If totalList.Count = 0 Then
                Return Nothing
            End If

            '単位数合計の再計算を行う（所定単位数の合計に所定外単位数の合計を加算）

            syoguKsnServiceUnitage = 0
            ' Units of the syoguKsnDetailInfo detail, added to a large total's units only in the
            ' cases chosen below; zero when no detail is given.
            If Not syoguKsnDetailInfo Is Nothing Then
                syoguKsnServiceUnitage = syoguKsnDetailInfo.GetServiceUnitage()
            End If


            ' Walks the stored entries in sorted key order through GetTotalList, which returns the
            ' table's own objects, so the clearing and re-adding below rewrite the entries in
            ' place.
            For Each total As TotalInfo In GetTotalList()
                If total.GetServiceKindCode() = serviceKindCode Then

                    returnTotalInfo = total

                    'サービス種類コードの計を一度再集計する
                    JutokuInfoProcessor.ClearBeforeReaggregateCalcResult(total)      '再集計前の計算結果のクリア

                    ' Each large total is cleared and rebuilt from its own sub totals before its
                    ' money is recomputed, and only then is it passed to the entry, so the entry
                    ' is rebuilt from the bottom up across three levels.
                    For Each largeTotal As TotalInfo In total.GetSubTotalInfoList()
                        JutokuInfoProcessor.ClearBeforeReaggregateCalcResult(largeTotal) '再集計前の計算結果のクリア

                        For Each microTotal As TotalInfo In largeTotal.GetSubTotalInfoList()
                            JutokuInfoProcessor.UpdateTotalInfo(largeTotal, microTotal)
                        Next

                        '所定外減算による単位数の加算
                        If largeTotal.GetSatellite() _
                        AndAlso Not syoguKsnDetailInfo Is Nothing Then            'サテライト加算がある場合

                            ' A satellite large total takes the detail's units whenever a detail
                            ' is given. Example: 1000 units plus 50 at a unit price of 1072 give
                            ' floor(1050 × 1072 / 100) = 11256.
                            largeTotal.SetInsuranceTotalMoney( _
                                Math.Floor((largeTotal.GetTotalUnitage() + syoguKsnServiceUnitage) * largeTotal.GetUnitPrice / 100) _
                                )

                        ElseIf Not largeTotal.GetSatellite() _
                            AndAlso Not syoguKsnDetailInfo Is Nothing _
                            AndAlso largeTotal.GetUnitPrice() = syoguKsnDetailInfo.GetUnitPrice() Then   'サテライト加算が無い場合

                            ' A non-satellite large total takes the detail's units only when its
                            ' unit price equals the detail's, so a detail priced at another unit
                            ' price leaves it alone.
                            largeTotal.SetInsuranceTotalMoney( _
                                Math.Floor((largeTotal.GetTotalUnitage() + syoguKsnServiceUnitage) * largeTotal.GetUnitPrice() / 100) _
                                )

                        Else
                            ' No detail units apply: the money is the large total's own units
                            ' times its unit price over 100, floored. Example: 1000 units at 1072
                            ' give 10720.
                            largeTotal.SetInsuranceTotalMoney( _
                                Math.Floor(largeTotal.GetTotalUnitage() * largeTotal.GetUnitPrice() / 100) _
                                )

                        End If

                        '保険請求額及び公費請求額を除いた分をユーザー負担額とする
                        Dim publicExpenseAmountClaimed As Long
                        ' The three public-expense claims are read as the rebuild left them; they
                        ' are not recomputed here.
                        publicExpenseAmountClaimed = largeTotal.GetPublicExpenseAmountClaimed(1) _
                                                    + largeTotal.GetPublicExpenseAmountClaimed(2) _
                                                    + largeTotal.GetPublicExpenseAmountClaimed(3)

                        ' User share is what is left of the money after the insurance claim and
                        ' the public claims. Example: money 10720, insurance claim 9648 and public
                        ' claims 500 leave 572 for the user; a negative result is kept as it is.
                        largeTotal.SetInsuranceUserWeightedAmount( _
                                largeTotal.GetInsuranceTotalMoney _
                                - largeTotal.GetInsuranceAmountClaimed _
                                - publicExpenseAmountClaimed _
                                )


                        '総合事業サービス種類コードの計への加算
                        JutokuInfoProcessor.UpdateTotalInfo(total, largeTotal)

                    Next


                End If

            Next

            Return returnTotalInfo

        End Function

        '----------------------------------------------------------------------
        ' 集計単位ごとの内訳情報を更新する処理
        '----------------------------------------------------------------------
        Public Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As IList) Implements ITotalInfoInvoice.UpdateNewSOTotal

            ' Registers or refreshes the entry for total's service kind code while a caller walks
            ' its own list. The parameter totalList hides the field, so the field is reached as
            ' Me.totalList and the parameter is used only to find the position of total.
            Try

                Dim cancelTotalInfo As TotalInfo
                Dim kindSumTotalInfo As New TotalInfo

                ' Position of total in the caller's list. Position 0 empties the whole table
                ' first, so the first total of a pass starts from an empty table and later ones
                ' add to it; a total missing from the list gives -1 and never clears.
                Dim index As Integer = totalList.IndexOf(total)
                Dim serviceKindCodeString As String = total.GetServiceKindCode


                ' Both branches run the same steps; they differ only in which field of the scratch
                ' total holds the summed OneUnits figure, and both write that sum into the entry's
                ' limit-managed units.
                If serviceKindCodeString = "A4" _
                    OrElse serviceKindCodeString = "A8" _
                    OrElse serviceKindCodeString = "AA" _
                    OrElse serviceKindCodeString = "AC" _
                    OrElse serviceKindCodeString = "AE" Then

                    ' A total without the change flag is given the kind-wide sums of the entries
                    ' already stored; a flagged total is stored as given, and only when its key is
                    ' not yet taken.
                    If total.GetChangeFlag = False Then

                        ' Same object as total, so the setters below also change the caller's
                        ' object.
                        cancelTotalInfo = total

                        '同じサービス種類コードの計を合算する
                        For Each rowKey As String In Me.totalList.Keys
                            ' Sums are taken before the first-position clear. For the first total
                            ' they are therefore discarded: the table is emptied, Contains fails
                            ' and total is added with its own figures. Example: for a later total,
                            ' with stored entries of the kind holding 300 and 200 units, the entry
                            ' is overwritten with 500.
                            If rowKey.Substring(0, 2) = total.GetServiceKindCode.Substring(0, 2) Then
                                kindSumTotalInfo.SetTotalUnitage(CType(Me.totalList(rowKey), TotalInfo).GetTotalUnitage + kindSumTotalInfo.GetTotalUnitage)
                                kindSumTotalInfo.SetOneUnitsLimitAmountManagement(CType(Me.totalList(rowKey), TotalInfo).GetOneUnitsLimitAmountManagement + kindSumTotalInfo.GetOneUnitsLimitAmountManagement)
                                kindSumTotalInfo.SetInsuranceAmountClaimed(CType(Me.totalList(rowKey), TotalInfo).GetInsuranceAmountClaimed + kindSumTotalInfo.GetInsuranceAmountClaimed)
                                kindSumTotalInfo.SetInsuranceUserWeightedAmount(CType(Me.totalList(rowKey), TotalInfo).GetInsuranceUserWeightedAmount + kindSumTotalInfo.GetInsuranceUserWeightedAmount)
                            End If
                        Next

                        '先頭の場合は計をクリアする
                        If index = 0 Then
                            Me.totalList.Clear()
                        End If


                        ' The entry is overwritten with the sums only when its key is already
                        ' present; otherwise the total is added with its own figures.
                        If Me.totalList.Contains(cancelTotalInfo.GetServiceKindCode) Then
                            cancelTotalInfo.SetTotalUnitage(kindSumTotalInfo.GetTotalUnitage())
                            cancelTotalInfo.SetUnitsLimitAmountManagement(kindSumTotalInfo.GetOneUnitsLimitAmountManagement())
                            cancelTotalInfo.SetInsuranceAmountClaimed(kindSumTotalInfo.GetInsuranceAmountClaimed())
                            cancelTotalInfo.SetInsuranceUserWeightedAmount(kindSumTotalInfo.GetInsuranceUserWeightedAmount())

                            ' Assigning through the indexer replaces the value without the
                            ' duplicate-key check that Add performs.
                            Me.totalList(cancelTotalInfo.GetServiceKindCode) = cancelTotalInfo.Clone()
                        Else
                            Me.totalList.Add(cancelTotalInfo.GetServiceKindCode, cancelTotalInfo.Clone())
                        End If

                    Else
                        ' Flagged total: the table is still emptied at the first position, but an
                        ' entry already stored under the key is kept unchanged rather than
                        ' replaced.
                        If index = 0 Then
                            Me.totalList.Clear()
                        End If
                        If Not Me.totalList.Contains(total.GetServiceKindCode) Then
                            ' Add cannot hit a duplicate here because the key was just checked.
                            Me.totalList.Add(total.GetServiceKindCode, total.Clone())
                        End If
                    End If

                Else

                    ' Same steps as the branch above, for all remaining service kinds.
                    If total.GetChangeFlag = False Then

                        cancelTotalInfo = total

                        '同じサービス種類コードの計を合算する
                        For Each rowKey As String In Me.totalList.Keys
                            If rowKey.Substring(0, 2) = total.GetServiceKindCode.Substring(0, 2) Then
                                kindSumTotalInfo.SetTotalUnitage(CType(Me.totalList(rowKey), TotalInfo).GetTotalUnitage + kindSumTotalInfo.GetTotalUnitage)
                                ' Reads OneUnits from each entry but accumulates into the scratch
                                ' total's limit-managed field, which yields the same value the
                                ' branch above keeps in its OneUnits field.
                                kindSumTotalInfo.SetUnitsLimitAmountManagement(CType(Me.totalList(rowKey), TotalInfo).GetOneUnitsLimitAmountManagement + kindSumTotalInfo.GetUnitsLimitAmountManagement)
                                kindSumTotalInfo.SetInsuranceAmountClaimed(CType(Me.totalList(rowKey), TotalInfo).GetInsuranceAmountClaimed + kindSumTotalInfo.GetInsuranceAmountClaimed)
                                kindSumTotalInfo.SetInsuranceUserWeightedAmount(CType(Me.totalList(rowKey), TotalInfo).GetInsuranceUserWeightedAmount + kindSumTotalInfo.GetInsuranceUserWeightedAmount)
                            End If
                        Next

                        '先頭の場合は計をクリアする
                        If index = 0 Then
                            Me.totalList.Clear()
                        End If


                        If Me.totalList.Contains(cancelTotalInfo.GetServiceKindCode) Then
                            cancelTotalInfo.SetTotalUnitage(kindSumTotalInfo.GetTotalUnitage())
                            cancelTotalInfo.SetUnitsLimitAmountManagement(kindSumTotalInfo.GetUnitsLimitAmountManagement())
                            cancelTotalInfo.SetInsuranceAmountClaimed(kindSumTotalInfo.GetInsuranceAmountClaimed())
                            cancelTotalInfo.SetInsuranceUserWeightedAmount(kindSumTotalInfo.GetInsuranceUserWeightedAmount())

                            Me.totalList(cancelTotalInfo.GetServiceKindCode) = cancelTotalInfo.Clone()
                        Else
                            Me.totalList.Add(cancelTotalInfo.GetServiceKindCode, cancelTotalInfo.Clone())
                        End If

                    Else
                        If index = 0 Then
                            Me.totalList.Clear()
                        End If
                        If Not Me.totalList.Contains(total.GetServiceKindCode) Then
                            Me.totalList.Add(total.GetServiceKindCode, total.Clone())
                        End If
                    End If

                End If

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' 計保持の集計保持HashList取得処理
        '----------------------------------------------------------------------
        Public Function GetHashTotalList() As Hashtable Implements ITotalInfoInvoice.GetHashTotalList
            ' Returns the live table rather than a copy, so callers that add, remove or change
            ' entries through it change this object's state and bypass the checks in AddTotal and
            ' UpdateTotal.
            Return Me.totalList
        End Function


        '----------------------------------------------------------------------
        ' 計を削除する処理
        '----------------------------------------------------------------------
        Public Sub RemoveTotal(ByVal serviceKindCode As String) Implements ITotalInfoInvoice.RemoveTotal

            Try
                ' Removing a key that is not present raises a BusinessException with message
                ' WKB028, whereas Hashtable.Remove alone would do nothing.
                If totalList.ContainsKey(serviceKindCode) = False Then
                    Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                           .GetUIMessage("WKB028").GetMessage(), New Exception())
                End If

                totalList.Remove(serviceKindCode)

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' 集計情報を全て削除
        '----------------------------------------------------------------------
        Public Sub RemoveAllTotal() Implements ITotalInfoInvoice.RemoveAllTotal
            ' Clears the entries only; reductionList keeps its records.
            totalList.Clear()
        End Sub

        '----------------------------------------------------------------------
        ' 計を更新する処理
        '----------------------------------------------------------------------
        Public Sub UpdateTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateTotal
            Try
                ' Only an existing key can be updated; a missing one raises WKB028, so new kinds
                ' have to go through AddTotal. The value stored is the Clone result rather than
                ' the passed object.
                If totalList.ContainsKey(total.GetServiceKindCode) = False Then
                    Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                           .GetUIMessage("WKB028").GetMessage(), New Exception())
                End If
                totalList(total.GetServiceKindCode) = total.Clone()
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' 第2グループの計を戻す処理
        '----------------------------------------------------------------------
        Public Sub UpdateCountTotal(ByVal total As TotalInfo) Implements ITotalInfoInvoice.UpdateCountTotal


            Try
                ' All the work is done by RestoreSecondGroupTotalInfo, which is handed this
                ' instance along with the total; CalcTotal calls this once for each second-group
                ' sub total.
                JutokuInfoProcessor.RestoreSecondGroupTotalInfo(Me, total)

            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' 計を取得する処理
        ' 引数：サービス種類コード
        ' 出力：該当する計がない場合はNothing、ある場合は計の複製
        '----------------------------------------------------------------------
        Public Function GetTotal(ByVal serviceKindCode As String) As TotalInfo Implements ITotalInfoInvoice.GetTotal

            ' A missing key makes the Hashtable yield Nothing, so absence is reported through the
            ' return value and not by an exception. A found entry comes back as a Clone result,
            ' unlike GetTotalList, which returns the stored objects.
            If totalList(serviceKindCode) Is Nothing Then
                Return Nothing
            Else
                Return CType(CType(totalList(serviceKindCode), TotalInfo).Clone(), TotalInfo)
            End If
        End Function

        '----------------------------------------------------------------------
        ' 集計情報を取得する処理
        '----------------------------------------------------------------------
        Public Function GetTotalList() As IList Implements ITotalInfoInvoice.GetTotalList
            ' Keys come sorted from GetTotalServiceList, so the list follows key order, not
            ' insertion order; the items are the stored objects themselves.
            Dim keyList As IList = GetTotalServiceList()
            Dim infoList As IList = New ArrayList()
            For i As Integer = 0 To keyList.Count - 1
                infoList.Add(totalList(CType(keyList(i), String)))
            Next
            Return infoList
        End Function

        '----------------------------------------------------------------------
        ' 公費単位の限度額管理単位から公費請求額の計算に使用する公費限度額給付率を求める処理
        '----------------------------------------------------------------------
        Public Sub SetPublicExpenseLimitBenefitRate(ByVal basic As BasicInfo) Implements ITotalInfoInvoice.SetPublicExpenseLimitBenefitRate
            For Each serviceKind As String In totalList.Keys
                Dim tempTotal As TotalInfo = CType(totalList(serviceKind), TotalInfo)

                ' Per entry and per slot, a slot with any positive unit figure gets a limit
                ' benefit rate: its rate minus the insurer rate minus the rates already stored for
                ' the lower slots. Example: insurer rate 90 and slot rates 100 and 100 give 10 for
                ' slot 1 and 100 − 90 − 10 = 0 for slot 2.
                For tempPublicNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                    If tempTotal.GetPublicExpenseUnitPrice(tempPublicNo) > 0 _
                    OrElse tempTotal.GetPublicExpenseUnitsLimitAmountManagement(tempPublicNo) > 0 _
                    OrElse tempTotal.GetPublicExpenseUnitsLimitAmountManagementOff(tempPublicNo) > 0 Then

                        Dim benefitRate As Short = basic.GetBenefitRate(tempPublicNo) - basic.GetInsureBenefitRate()

                        ' Lower slots are read back from the entry, so slot 1 is set before slot 2
                        ' is computed; a lower slot skipped for having no units contributes
                        ' whatever rate it already held.
                        For preIndex As Integer = tempPublicNo - 1 To 1 Step -1
                            benefitRate = benefitRate - tempTotal.GetPublicExpenseLimitBenefitRate(CType(preIndex, Short))
                        Next

                        tempTotal.SetPublicExpenseLimitBenefitRate(benefitRate, tempPublicNo)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' For style numbers 03, 14 and 27, caps every entry's service days at
        ''' basic.GetFromStartEnd; for other styles the entries are left unchanged. Example: 31
        ''' service days against a value of 20 become 20, while 15 stays 15.
        ''' </summary>
        Public Sub ModifyServiceDays(ByVal basic As BasicInfo) Implements ITotalInfoInvoice.ModifyServiceDays

            For Each serviceKind As String In totalList.Keys
                Dim tempTotal As TotalInfo = CType(totalList(serviceKind), TotalInfo)

                If basic.GetStyleNo().Equals("03") _
                OrElse basic.GetStyleNo().Equals("14") _
                OrElse basic.GetStyleNo().Equals("27") Then

                    If tempTotal.GetServiceDays() > basic.GetFromStartEnd() Then
                        tempTotal.SetServiceDays(basic.GetFromStartEnd())
                    End If

                End If
            Next
        End Sub

        '----------------------------------------------------------------------
        ' List型変数 totalList に格納された コードを返す処理
        '----------------------------------------------------------------------
        Public Function GetTotalServiceList() As IList Implements ITotalInfoInvoice.GetTotalServiceList
            Dim list As ArrayList = New ArrayList()
            For Each key As String In totalList.Keys
                list.Add(key)
            Next
            ' ArrayList.Sort orders the strings with the default comparer, so GetTotalList and
            ' this list share one order.
            list.Sort()
            Return list
        End Function


        '----------------------------------------------------------------------
        ' List型変数 totalList の総数を返す処理
        '----------------------------------------------------------------------
        Public Function CountTotalInfo() As Integer Implements ITotalInfoInvoice.CountTotalInfo
            Return totalList.Count
        End Function

        '----------------------------------------------------------------------
        ' 総合事業計の計算を行う処理
        '----------------------------------------------------------------------
        Public Function CalcTotal(ByVal total As TotalInfo, _
                                  ByVal basic As BasicInfo, _
                                  ByVal calcMode As Short, _
                                  ByVal recuperationEmergency As IRecuperationEmergencyInvoice, _
                                  ByVal consultation As ISpecificConsultationInvoice, _
                                  ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, _
                                  ByVal syoguksn As DetailInfo, _
                                  ByVal tktSyoguksn As DetailInfo, _
                                  ByVal baseUpksn As DetailInfo) As TotalInfo Implements ITotalInfoInvoice.CalcTotal

            ' Working figures for one calculation: insuranceTotalMoney is the money before it is
            ' split, and the pe arrays hold per-slot units, money, full claims, net claims and
            ' user shares.
            Dim insuranceTotalMoney As Long = 0
            Dim insuranceAmountClaimed As Long = 0
            Dim insuranceUserWeightedAmount As Long = 0
            Dim totalUnitage As Long = 0
            ' Each array has PublicExpenseMaxCount + 1 elements; index 0 stays unused, slots are
            ' numbered from 1, and the claim logic below addresses slots 1 to 3 directly.
            Dim peTotalMoney(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peAmountClaimed(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peAllAmountClaimed(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peUnitPrice(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peUserWeightedAmount(DetailInfo.PublicExpenseMaxCount) As Long

            Dim processor As JutokuInfoProcessor = New JutokuInfoProcessor()
            ' Works on the Clone result, so the first branch never writes to the caller's total.
            ' Status starts normal; later steps may set CalcNotAccurate or CalcMorePublicExpenses,
            ' and the last one set is what remains.
            Dim calc As TotalInfo = CType(total.Clone(), TotalInfo)
            calc.SetCalcStatus(TotalInfo.CalcNormal)

            Dim syoguksnCount As Long = 0
            Dim tktSyoguksnCount As Long = 0
            Dim baseUpksnCount As Long = 0

            Try
                ' Style numbers 03, 14, 27 and 28 take the second-group path in the Else part;
                ' every other style computes one set of figures for the whole entry.
                If Not (basic.GetStyleNo() = "03" _
                OrElse basic.GetStyleNo() = "14" _
                OrElse basic.GetStyleNo() = "27" _
                OrElse basic.GetStyleNo() = "28") Then

                    ' A zero unit price is filled from the registered entry of the same kind. That
                    ' entry must exist, since GetTotal returns Nothing otherwise and reading its
                    ' unit price raises NullReferenceException.
                    If total.GetUnitPrice() = 0 Then
                        calc.SetUnitPrice(GetTotal(calc.GetServiceKindCode).GetUnitPrice)
                    End If


                    '所定外減算の単位数チェック
                    If Not IsNothing(syoguksn) Then
                        ' Each of the three adjustment details must not give any slot more units
                        ' than its own total; a breach stops the calculation with
                        ' InvalidDataException WKN183, WK0061 or WK0085. Example: a detail with
                        ' 100 units and 120 for slot 1 raises WKN183.
                        syoguksnCount = syoguksn.GetServiceUnitage()
                        For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            If syoguksn.GetPublicExpenseServiceUnitage(index) > syoguksnCount Then
                                Throw New UI.InvalidDataException("WKN183")
                            End If
                        Next
                    End If

                    If Not IsNothing(tktSyoguksn) Then
                        tktSyoguksnCount = tktSyoguksn.GetServiceUnitage()
                        For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            If tktSyoguksn.GetPublicExpenseServiceUnitage(index) > tktSyoguksnCount Then
                                Throw New UI.InvalidDataException("WK0061")
                            End If
                        Next
                    End If

                    If Not IsNothing(baseUpksn) Then
                        baseUpksnCount = baseUpksn.GetServiceUnitage()
                        For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            If baseUpksn.GetPublicExpenseServiceUnitage(index) > baseUpksnCount Then
                                Throw New UI.InvalidDataException("WK0085")
                            End If
                        Next
                    End If

                    ' Mode 0 computes from the entry's units; every other mode uses the
                    ' trading-volume unit figures already on the entry.
                    If calcMode = 0 Then

                        syoguksnCount = 0
                        If Not IsNothing(syoguksn) Then
                            syoguksnCount = syoguksn.GetServiceUnitage()
                        End If

                        tktSyoguksnCount = 0
                        If Not IsNothing(tktSyoguksn) Then
                            tktSyoguksnCount = tktSyoguksn.GetServiceUnitage()
                        End If

                        baseUpksnCount = 0
                        If Not IsNothing(baseUpksn) Then
                            baseUpksnCount = baseUpksn.GetServiceUnitage()
                        End If


                        ' Base units come from the summary-pattern rule in the private
                        ' CalcTotalUnitage, and the units of the three adjustment details are then
                        ' added. Example: pattern 0 with 900 units and adjustments of 50, 0 and 30
                        ' gives 980.
                        totalUnitage = CalcTotalUnitage(total, basic, total.GetPlanUnits(), total.GetTotalUnitage(), _
                                                        total.GetUnitsLimitAmountManagement(), _
                                                        total.GetUnitsLimitAmountManagementOff())
                        totalUnitage = totalUnitage + syoguksnCount + tktSyoguksnCount + baseUpksnCount

                        ' Money is units times unit price over 100, floored. Example: 980 units at
                        ' 1072 give floor(10505.6) = 10505.
                        insuranceTotalMoney = Math.Floor(totalUnitage * calc.GetUnitPrice() / 100)

                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            syoguksnCount = 0
                            If Not IsNothing(syoguksn) Then
                                syoguksnCount = syoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            tktSyoguksnCount = 0
                            If Not IsNothing(tktSyoguksn) Then
                                tktSyoguksnCount = tktSyoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            baseUpksnCount = 0
                            If Not IsNothing(baseUpksn) Then
                                baseUpksnCount = baseUpksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            ' Per slot, the same rule runs on the slot's unit figure and its
                            ' limit-managed and off units; each adjustment's units for that slot
                            ' are then added, and the slot's money is priced like the total.
                            peUnitPrice(peNo) = CalcTotalUnitage(total, basic, total.GetPlanUnits(), total.GetPublicExpenseUnitPrice(peNo), _
                                                                total.GetPublicExpenseUnitsLimitAmountManagement(peNo), _
                                                                total.GetPublicExpenseUnitsLimitAmountManagementOff(peNo))

                            peUnitPrice(peNo) = peUnitPrice(peNo) + syoguksnCount + tktSyoguksnCount + baseUpksnCount
                            peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * calc.GetUnitPrice() / 100)
                        Next
                    Else
                        ' Other modes price the trading-volume units at a fixed factor of 1000
                        ' over 100, so 123 units give 1230; the slots are priced the same way.
                        totalUnitage = total.GetInsuranceTradingVolumeUnitPrice()
                        insuranceTotalMoney = Math.Floor(totalUnitage * 1000 / 100)

                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            peUnitPrice(peNo) = total.GetPublicExpenseTradingVolumeUnitPrice(CType(peNo, Short))
                            peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * 1000 / 100)
                        Next
                    End If

                    '集計単位数の限度額チェック
                    Select Case calcMode
                        ' Checks that the public-expense units fit within the total, using the
                        ' figures of the chosen mode: the computed units for mode 0, the
                        ' recuperation or consultation objects for modes 1 to 3. Any other mode
                        ' skips the check. The object matching the mode must be supplied, since
                        ' its case calls into it.
                        Case 0 ' 通常計算
                            CheckPublicExpenseCombination(basic, totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3), calcMode)
                        Case 1 ' 療養費
                            CheckPublicExpenseCombination(basic, recuperationEmergency.GetRecuperationEmergency().GetTreatmentEmergencyTotal(), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(1), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(2), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(3), calcMode)
                        Case 2 ' 難病等
                            CheckPublicExpenseCombination(basic, consultation.GetTotalServiceUnitage(), consultation.GetTotalPublicExpenseServiceUnitage(1), consultation.GetTotalPublicExpenseServiceUnitage(2), consultation.GetTotalPublicExpenseServiceUnitage(3), calcMode)
                        Case 3 ' 療養費所定算定分
                            CheckPublicExpenseCombination(basic, recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetTreatmentEmergencyTotal(), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(1), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(2), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(3), calcMode)
                    End Select

                    'パターン取得
                    Dim publicPattern As String = CheckPublicExpensePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))
                    ' Both patterns are built from this method's own units, even in modes 1 to 3,
                    ' where those units are trading-volume figures. Example: 500 units with slots
                    ' 500, 0 and 0 give public pattern 900 and insurance pattern 4.
                    Dim insurancePattern As String = CheckInsurancePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))

                    '保険請求額の計算
                    If basic.GetUser().IsLifeInsurance() Then
                        insuranceAmountClaimed = 0
                    Else
                        ' Insurance claim is the money times the insurer rate over 100, floored;
                        ' it is zero for users flagged IsLifeInsurance. Example: 13228 at rate 90
                        ' gives floor(11905.2) = 11905.
                        insuranceAmountClaimed = Math.Floor(insuranceTotalMoney * basic.GetInsureBenefitRate() / 100)
                    End If

                    '公費請求額の計算
                    If publicPattern.StartsWith("0") Then
                        ' Slot 1: a public pattern starting with 0 means no slot-1 units and no
                        ' claim. Pattern 900 with a slot rate of 100 takes everything the insurer
                        ' leaves; every other case prices the slot's money on the gap between its
                        ' rate and the insurer rate.
                        peAmountClaimed(1) = 0
                        peAllAmountClaimed(1) = 0
                    ElseIf publicPattern = "900" And basic.GetBenefitRate(1) = 100 Then
                        ' Example: money 13228 with insurance claim 11905 gives 1323 here, whereas
                        ' the rate-gap formula on slot money 13228 with rates 100 and 90 would
                        ' give floor(1322.8) = 1322 and leave 1 for the user.
                        peAllAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
                    Else
                        peAllAmountClaimed(1) = Math.Floor(peTotalMoney(1) * (basic.GetBenefitRate(1) - basic.GetInsureBenefitRate()) / 100)
                    End If
                    ' Net claim is the full claim less the slot's user share; when the full claim
                    ' is zero the net is left as it was.
                    If Not publicPattern.StartsWith("0") And peAllAmountClaimed(1) <> 0 Then
                        peAmountClaimed(1) = peAllAmountClaimed(1) - peUserWeightedAmount(1)
                    End If
                    ' Service kinds 31 and 81 are exempt. For any other kind, the net claim is
                    ' trimmed so that insurance plus slot 1 does not pass the money, while the
                    ' full figure used for the user share keeps its value.
                    If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) And Not (total.GetServiceKindCode.Equals("31")) And Not (total.GetServiceKindCode.Equals("81")) Then
                        peAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
                    End If
                    ' A negative net claim is clamped to zero and the result marked
                    ' CalcNotAccurate, which callers read from the returned status.
                    If peAmountClaimed(1) < 0 Then
                        peAmountClaimed(1) = 0
                        calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If

                    ' Slot 2 takes the first matching case: no units. Slot 1 at rate 100 with
                    ' insurance pattern 3, or 4 with equal slot 2 and 3 units (remainder if slot 2
                    ' is at 100). Slot 1 at 100 with units beyond slots 1 and 2. All three at 100
                    ' with pattern 6. Slot 2 covering everything and slot 3 empty at 100. Slot 1
                    ' covering everything, priced on the gap to slot 1's rate. No slot-1 units,
                    ' priced on the gap to the insurer rate. Otherwise nothing is claimed and
                    ' CalcMorePublicExpenses is set.
                    If publicPattern.Substring(1, 1).Equals("0") Then
                        peAmountClaimed(2) = 0
                        peAllAmountClaimed(2) = 0
                    ElseIf basic.GetBenefitRate(1) = 100 And (insurancePattern.Equals("3") Or (insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3))) Then
                        If basic.GetBenefitRate(2) = 100 Then
                            peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                        Else
                            peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetInsureBenefitRate()) / 100)
                        End If
                    ElseIf basic.GetBenefitRate(1) = 100 And totalUnitage > peUnitPrice(1) + peUnitPrice(2) Then
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetInsureBenefitRate()) / 100)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetInsureBenefitRate()) / 100)
                    ElseIf publicPattern.Substring(1, 2).Equals("90") And basic.GetBenefitRate(2) = 100 Then
                        peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                    ElseIf publicPattern.StartsWith("9") Then
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetBenefitRate(1)) / 100)
                    ElseIf publicPattern.StartsWith("0") Then
                        peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetInsureBenefitRate()) / 100)
                    Else
                        peAmountClaimed(2) = 0
                        calc.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
                    End If
                    ' Same net and cap rules as slot 1, with the cap now counting the full claims
                    ' of slots 1 and 2; in the fall-through case the full claim keeps its initial
                    ' zero.
                    If Not publicPattern.Substring(1, 1).Equals("0") And peAllAmountClaimed(2) <> 0 Then
                        peAmountClaimed(2) = peAllAmountClaimed(2) - peUserWeightedAmount(2)
                    End If
                    ' Kinds 31 and 81 are again exempt from the cap.
                    If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) + peAllAmountClaimed(2) And Not (calc.GetServiceKindCode.Equals("31")) And Not (calc.GetServiceKindCode.Equals("81")) Then
                        peAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                    End If
                    If peAmountClaimed(2) < 0 Then
                        peAmountClaimed(2) = 0
                        calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If

                    ' Slot 3 follows a longer ordered chain. Most rate-100 cases take whatever
                    ' insurance and the first two slots leave; the others price slot-3 money on
                    ' the difference between its rate and slot 2's, slot 1's or the insurer's
                    ' rate, depending on the pattern. A case matching none sets
                    ' CalcMorePublicExpenses.
                    If publicPattern.Substring(2, 1).Equals("0") Then
                        peAmountClaimed(3) = 0
                        peAllAmountClaimed(3) = 0
                    ElseIf basic.GetBenefitRate(3) = 100 And publicPattern.Substring(2, 1).Equals("9") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And (publicPattern.StartsWith("9") Or publicPattern.StartsWith("0")) And insurancePattern.Equals("5") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") And insurancePattern.Equals("4") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetInsureBenefitRate()) / 100)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And peUnitPrice(2) = peUnitPrice(3) And insurancePattern.Equals("4") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                        peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
                    ElseIf publicPattern.Substring(1, 1).Equals("9") Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(2)) / 100)
                    ElseIf basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3) Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(2)) / 100)
                    ElseIf publicPattern.Substring(0, 2).Equals("90") Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(1)) / 100)
                    ElseIf publicPattern.Substring(0, 2).Equals("00") Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetInsureBenefitRate()) / 100)
                    ElseIf basic.GetBenefitRate(1) = 100 And basic.GetBenefitRate(2) = 100 Then
                        peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetInsureBenefitRate()) / 100)
                    ElseIf basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(3) = 100 And totalUnitage > peUnitPrice(2) + peUnitPrice(3) Then
                        ' With slots 2 and 3 at rate 100 and units beyond them, the slot-1 pattern
                        ' digit picks the rate to subtract; a partial slot 1 leaves slot 3 with
                        ' nothing and the status unchanged.
                        If publicPattern.StartsWith("0") Then
                            peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetInsureBenefitRate()) / 100)
                        ElseIf publicPattern.StartsWith("9") Then
                            peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(1)) / 100)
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
                    ' Unlike slots 1 and 2, this cap adds up the net claims of all three slots,
                    ' and what gets trimmed is slot 3's net claim.
                    If insuranceTotalMoney < (insuranceAmountClaimed + peAmountClaimed(1) + peAmountClaimed(2) + peAmountClaimed(3)) And Not (calc.GetServiceKindCode.Equals("31")) And Not (calc.GetServiceKindCode.Equals("81")) Then
                        peAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2)
                    End If
                    If peAmountClaimed(3) < 0 Then
                        peAmountClaimed(3) = 0
                        calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
                    End If

                    '利用者負担額
                    If Not basic.GetUser().IsLifeInsurance() Then
                        ' User share subtracts the full claims, not the net ones, and is zero for
                        ' IsLifeInsurance users. Example: 13228 − 11905 − 1323 − 0 − 0 = 0.
                        insuranceUserWeightedAmount = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2) - peAllAmountClaimed(3)
                    Else
                        insuranceUserWeightedAmount = 0
                    End If

                    ' In mode 0, SetServiceData2 takes every given adjustment's units back out of
                    ' totalUnitage and the slot units before storing, so the stored units exclude
                    ' them while the stored money includes them; other modes store into the
                    ' trading-volume fields.
                    calc = SetServiceData2(calcMode, syoguksn, tktSyoguksn, baseUpksn, totalUnitage, peUnitPrice, calc, _
                                          insuranceAmountClaimed, _
                                          insuranceUserWeightedAmount, _
                                          insuranceTotalMoney, _
                                          peTotalMoney, _
                                          peAmountClaimed, _
                                          peUserWeightedAmount)
                    ' Writes the result into the table; the entry must already exist, or
                    ' UpdateTotal raises WKB028.
                    UpdateTotal(calc)
                Else
                    '第2グループの計ごとに請求額を計算する

                    Dim totalInfolists As ArrayList = processor.GetAllSecondGroupTotalInfoList(total)

                    ' Each second-group sub total's user amount from the processor is stored both
                    ' as OneUnitPrice and as OneUserWeightedAmount; the latter decides the
                    ' processing order, highest first.
                    For Each secondGroupTotal As TotalInfo In totalInfolists
                        Dim tmpPeUnitPrice As Decimal = processor.GetUserWeightedAmount(secondGroupTotal)
                        secondGroupTotal.SetOneUnitPrice(tmpPeUnitPrice)
                        secondGroupTotal.SetOneUserWeightedAmount(tmpPeUnitPrice)
                    Next

                    '利用者負担額の多い順に並び替える
                    Dim orderTotalInfoList As IList = totalInfolists _
                                                        .Cast(Of Object)() _
                                                        .OrderByDescending(Function(obj As Object) DirectCast(obj, TotalInfo).GetOneUserWeightedAmount()) _
                                                        .ToList()

                    ' These checks run only when an adjustment detail matches the whole entry by
                    ' ExistValidSyoguKasan, with the same per-slot limits and messages as the
                    ' first branch; a non-matching detail is not checked.
                    If ExistValidSyoguKasan(total, syoguksn) Then

                        totalUnitage = syoguksn.GetServiceUnitage()
                        For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            '公費分の単位数が所定外減算の単位数を上回る時警告
                            If syoguksn.GetPublicExpenseServiceUnitage(index) > totalUnitage Then
                                Throw New UI.InvalidDataException("WKN183")
                            End If
                        Next
                    End If
                    If ExistValidSyoguKasan(total, tktSyoguksn) Then

                        If Not IsNothing(tktSyoguksn) Then
                            tktSyoguksnCount = tktSyoguksn.GetServiceUnitage()
                            For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                                If tktSyoguksn.GetPublicExpenseServiceUnitage(index) > tktSyoguksnCount Then
                                    Throw New UI.InvalidDataException("WK0061")
                                End If
                            Next
                        End If
                    End If
                    If ExistValidSyoguKasan(total, baseUpksn) Then

                        If Not IsNothing(baseUpksn) Then
                            baseUpksnCount = baseUpksn.GetServiceUnitage()
                            For index As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                                If baseUpksn.GetPublicExpenseServiceUnitage(index) > baseUpksnCount Then
                                    Throw New UI.InvalidDataException("WK0085")
                                End If
                            Next
                        End If
                    End If



                    ' Unless IsSogoTeigaku holds for the kind, count units are first distributed
                    ' over the ordered sub totals; those count units are the starting point of
                    ' totalCount below.
                    If (Global.ServiceKindInfo.IsSogoTeigaku(total.GetServiceKindCode())) = False Then
                        GetPublicExpenseUnitPriceOne(total, orderTotalInfoList, basic)


                    End If
                    ' Units the limit still allows beyond the plan, negative when the plan exceeds
                    ' the limit. Example: limit 1000 and plan 700 give 300.
                    Dim salableUnitage As Long
                    salableUnitage = total.GetUnitsLimitAmountManagement() - total.GetPlanUnits()

                    ' Sub totals are processed highest user amount first. The pe arrays and amount
                    ' locals are shared across iterations, so an element the claim logic leaves
                    ' unassigned keeps the previous sub total's value.
                    For Each subCalc As TotalInfo In orderTotalInfoList

                        ' Summary pattern, service days, plan units and food cost are copied from
                        ' the entry onto each sub total before it is calculated.
                        subCalc.SetSummaryPattern(total.GetSummaryPattern)

                        processor.UnitsLimitAmountOver(subCalc, total, total.GetPlanUnits, salableUnitage)

                        subCalc.SetServiceDays(total.GetServiceDays)

                        subCalc.SetPlanUnits(total.GetPlanUnits)

                        subCalc.SetFoodCostUserWeightedTotal(total.GetFoodCostUserWeightedTotal)

                        '所定外減算
                        syoguksnCount = 0
                        ' Adjustment units count only for sub totals that match the detail by
                        ' ExistValidSyoguKasan, here and in the per-slot loop below.
                        If ExistValidSyoguKasan(subCalc, syoguksn) Then
                            syoguksnCount = syoguksn.GetServiceUnitage()
                        End If

                        tktSyoguksnCount = 0
                        If ExistValidSyoguKasan(subCalc, tktSyoguksn) Then
                            tktSyoguksnCount = tktSyoguksn.GetServiceUnitage()
                        End If

                        baseUpksnCount = 0
                        If ExistValidSyoguKasan(subCalc, baseUpksn) Then
                            baseUpksnCount = baseUpksn.GetServiceUnitage()
                        End If

                        Dim totalCount As Long
                        ' Units start from the sub total's count units, and matching adjustments
                        ' are added. Example: 400 count units and a matching 50-unit adjustment
                        ' give 450.
                        totalCount = subCalc.GetCountUnitage
                        totalCount = totalCount + syoguksnCount + tktSyoguksnCount + baseUpksnCount
                        totalUnitage = totalCount

                        For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                            syoguksnCount = 0
                            If ExistValidSyoguKasan(subCalc, syoguksn) Then
                                syoguksnCount = syoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            tktSyoguksnCount = 0
                            If ExistValidSyoguKasan(subCalc, tktSyoguksn) Then
                                tktSyoguksnCount = tktSyoguksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            baseUpksnCount = 0
                            If ExistValidSyoguKasan(subCalc, baseUpksn) Then
                                baseUpksnCount = baseUpksn.GetPublicExpenseServiceUnitage(peNo)
                            End If

                            ' Per-slot units follow the same summary-pattern rule as the first
                            ' branch, applied to the sub total's own figures, plus the matching
                            ' per-slot adjustment units.
                            peUnitPrice(peNo) = CalcTotalUnitage(subCalc, basic, subCalc.GetPlanUnits(), subCalc.GetPublicExpenseUnitPrice(peNo), _
                                                   subCalc.GetPublicExpenseUnitsLimitAmountManagement(peNo), _
                                                   subCalc.GetPublicExpenseUnitsLimitAmountManagementOff(peNo))
                            peUnitPrice(peNo) = peUnitPrice(peNo) + syoguksnCount + tktSyoguksnCount + baseUpksnCount
                        Next


                        '公費のパターン取得
                        Dim publicPattern As String = CheckPublicExpensePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))
                        '保険のパターン取得

                        Dim insurancePattern As String = CheckInsurancePattern(totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3))

                        ' Fills the money, the claims and the user share through ByRef arguments;
                        ' money is priced on totalCount with the sub total's own unit price and
                        ' benefit rate.
                        CalcTotalJutoku(basic, subCalc, totalCount, syoguksnCount, syoguksn, calcMode, recuperationEmergency, consultation, recuperationEmergencySyotei, publicPattern, insurancePattern, totalUnitage, insuranceTotalMoney, insuranceAmountClaimed, insuranceUserWeightedAmount, peUnitPrice, peTotalMoney, peAllAmountClaimed, peAmountClaimed, peUserWeightedAmount)


                        ' SetServiceData subtracts only the syoguksn detail, and only when it
                        ' matches the sub total, before storing the figures on it.
                        subCalc = SetServiceData(calcMode, syoguksn, totalUnitage, peUnitPrice, subCalc, _
                                              insuranceAmountClaimed, _
                                              insuranceUserWeightedAmount, _
                                              insuranceTotalMoney, _
                                              peTotalMoney, _
                                              peAmountClaimed, _
                                              peUserWeightedAmount)

                        ' Writes the calculated sub total back through RestoreSecondGroupTotalInfo
                        ' before the next one is processed.
                        UpdateCountTotal(subCalc)

                    Next


                    '計を再集計する
                    Dim slctSrvcInfo As Business.Master.TO.ServiceKind
                    ' Master data for the kind in the service month and style; its code decides
                    ' whether re-aggregation runs.
                    slctSrvcInfo = ServiceKindMaster.GetInstance() _
                                    .GetServiceKind(total.GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo())

                    ' For every kind except 81, the first-group sub total is re-aggregated from
                    ' its children first and the entry from its sub totals after, so the outer
                    ' step runs on inner figures that are already re-aggregated.
                    If Not slctSrvcInfo.GetServiceKindCode.Equals("81") Then
                        JutokuInfoProcessor.ReAggregateTotalInfo(total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(total)), total.GetSubTotalInfo(JutokuInfoProcessor.GetFirstGroupKeyTotalInfo(total)).GetSubTotalInfoList(), slctSrvcInfo)
                        JutokuInfoProcessor.ReAggregateTotalInfo(total, total.GetSubTotalInfoList, slctSrvcInfo)
                    End If


                End If

                ' In the second-group branch calc is still the Clone result with normal status;
                ' that branch's results live in the sub totals and the entry.
                Return calc


            Catch ex As BusinessException
                Throw ex
            End Try

        End Function

        ' 所定外減算のデータが有効かどうかを返す
        Private Function ExistValidSyoguKasan(ByVal totalObj As TotalInfo, ByVal syoguKsn As DetailInfo) As Boolean

            ' A detail applies to a satellite total when the benefit rates match; for any other
            ' total the unit prices must match too, and Nothing never applies. Example: a
            ' non-satellite total at 1072 and rate 90 does not match a detail at 1000 and 90.
            If totalObj.GetSatellite Then
                If Not IsNothing(syoguKsn) _
                AndAlso totalObj.GetBenefitRate() = syoguKsn.GetBenefitRate() Then

                    Return True
                Else
                    Return False

                End If

            Else
                If Not IsNothing(syoguKsn) _
                AndAlso totalObj.GetUnitPrice = syoguKsn.GetUnitPrice _
                AndAlso totalObj.GetBenefitRate() = syoguKsn.GetBenefitRate() Then

                    Return True
                Else
                    Return False

                End If

            End If
        End Function

        '----------------------------------------------------------------------
        ' 総単位数を計算する処理
        '----------------------------------------------------------------------
        Public Function CalcTotalUnitage(ByVal total As TotalInfo, ByVal basic As BasicInfo _
                , ByVal totalUnitage As Long, ByVal unitsLimitAmountManagement As Long _
                , ByVal unitsLimitAmountManagementOff As Long) As Long Implements ITotalInfoInvoice.CalcTotalUnitage

            ' Passes the limit-managed units as the plan units too, so under pattern 1 the result
            ' is limit + off, under pattern 2 totalUnitage + limit + off, and other patterns
            ' return totalUnitage. Example: limit 600 and off 100 give 700 under pattern 1.
            Return CalcTotalUnitage(total, basic, unitsLimitAmountManagement, totalUnitage, _
                                    unitsLimitAmountManagement, unitsLimitAmountManagementOff)

        End Function

        '----------------------------------------------------------------------
        ' 計画単位数を考慮して総単位数を計算する処理
        '----------------------------------------------------------------------
        Private Function CalcTotalUnitage(ByVal total As TotalInfo, ByVal basic As BasicInfo _
                , ByVal planUnits As Long, ByVal totalUnitage As Long _
                , ByVal unitsLimitAmountManagement As Long _
                , ByVal unitsLimitAmountManagementOff As Long) As Long

            Dim serviceKindObj As Business.Master.TO.ServiceKind
            ' The pattern comes from the service kind master for the service month and style, not
            ' from the total itself.
            serviceKindObj = ServiceKindMaster.GetInstance().GetServiceKind(total.GetServiceKindCode(), basic.GetServiceYmm(), basic.GetStyleNo())
            ' サマリーパターン
            Dim summaryPattern As String = serviceKindObj.GetSummaryPattern()
            ' Pattern 1 caps the limit-managed units at the plan: plan 800, limit 1000 and off 200
            ' give 1000, while plan 1200 gives 1200. Pattern 2 adds the same capped figure to
            ' totalUnitage. Any other pattern behaves like 0 and returns totalUnitage unchanged.
            Select Case summaryPattern

                Case "0" ' 0ならば、通常のサービス種別
                    Return totalUnitage
                Case "1" ' 1ならば、単位数が超えたら、上限管理事業所とそれ以外に分割
                    If planUnits < unitsLimitAmountManagement Then
                        Return planUnits + unitsLimitAmountManagementOff
                    Else
                        Return unitsLimitAmountManagement + unitsLimitAmountManagementOff
                    End If
                Case "2" ' 2ならば、単位数が超えたら、上限管理事業所以外にする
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
        ''' 公費のパターンを返す
        ''' </summary>
        ''' <param name="totalUnitage">集計単位数</param>
        ''' <param name="unitPrice1">第1公費単位数</param>
        ''' <param name="unitPrice2">第2公費単位数</param>
        ''' <param name="unitPrice3">第3公費単位数</param>
        ''' <returns>公費パターン</returns>
        Private Function CheckPublicExpensePattern(ByVal totalUnitage As Long, ByVal unitPrice1 As Long, ByVal unitPrice2 As Long, ByVal unitPrice3 As Long) As String
            ' Builds three characters, one per slot: 0 for no units and 9 for all units; slot 2
            ' can also be 1 (equal to slot 1) or 3 (slots 1 and 2 add up to the total), slot 3 can
            ' be 1 or 2 (equal to slot 1 or 2), and 8 covers the rest. Earlier tests win, so total
            ' 500 with slots 500 and 500 starts 99. Example: total 500 with slots 200, 300 and 0
            ' gives 830.
            Dim pattern As String = ""

            ' 公費第1
            If unitPrice1 = 0 Then
                pattern = "0"
            ElseIf unitPrice1 = totalUnitage Then
                pattern = "9"
            Else
                pattern = "8"
            End If

            ' 公費第2
            If unitPrice2 = 0 Then
                pattern = pattern + "0"
            ElseIf unitPrice2 = totalUnitage Then
                pattern = pattern + "9"
            ElseIf unitPrice2 = unitPrice1 Then
                pattern = pattern + "1"
            ElseIf totalUnitage = unitPrice2 + unitPrice1 Then
                pattern = pattern + "3"
            Else
                pattern = pattern + "8"
            End If

            ' 公費第3
            If unitPrice3 = 0 Then
                pattern = pattern + "0"
            ElseIf unitPrice3 = totalUnitage Then
                pattern = pattern + "9"
            ElseIf unitPrice3 = unitPrice1 Then
                pattern = pattern + "1"
            ElseIf unitPrice3 = unitPrice2 Then
                pattern = pattern + "2"
            Else
                pattern = pattern + "8"
            End If

            Return pattern
        End Function

        ''' <summary>
        ''' 保険請求外のパターンを返す
        ''' </summary>
        ''' <param name="totalUnitage">集計単位数</param>
        ''' <returns>保険パターン</returns>
        Private Function CheckInsurancePattern(ByVal totalUnitage As Long, ByVal unitPrice1 As Long, ByVal unitPrice2 As Long, ByVal unitPrice3 As Long) As String
            Dim pattern As String = ""

            ' Tests run in a fixed order and the first match wins: 4 when slots 1 and 3 add up to
            ' the total, 3 for slots 1 and 2, 5 for slots 2 and 3, 6 for all three, 8 otherwise.
            ' Because of that order, total 500 with slots 500, 0, 0 gives 4, and with slots 200,
            ' 300, 0 gives 3.
            If totalUnitage = unitPrice1 + unitPrice3 Then
                pattern = "4"
            ElseIf totalUnitage = unitPrice1 + unitPrice2 Then
                pattern = "3"
            ElseIf totalUnitage = unitPrice2 + unitPrice3 Then
                pattern = "5"
            ElseIf totalUnitage = unitPrice1 + unitPrice2 + unitPrice3 Then
                pattern = "6"
            Else
                pattern = "8"
            End If

            Return pattern
        End Function

        ''' <summary>
        ''' Raises an InvoiceException with message WKB047 when slots at rate 100, together with a
        ''' partner slot, hold more units than the total, and returns quietly otherwise. The list
        ''' data records the highest slot of the pair that has units and the excess units.
        ''' </summary>
        Public Sub CheckPublicExpenseCombination(ByVal basic As BasicInfo, ByVal totalUnitage As Long, _
                                                  ByVal pe1Unitage As Long, ByVal pe2Unitage As Long, _
                                                  ByVal pe3Unitage As Long, ByVal calcMode As Short) Implements ITotalInfoInvoice.CheckPublicExpenseCombination
            Dim data As ArrayList = New ArrayList()
            Try
                ' Label inserted into WKB047 according to the mode; a mode outside 0 to 4 leaves
                ' it Nothing.
                Dim message(0) As String
                Select Case calcMode
                    Case 0
                        message(0) = "明細情報"
                    Case 1
                        message(0) = "公費内訳"
                    Case 2
                        message(0) = "公費回数"
                    Case 3
                        message(0) = "公費内訳"
                    Case 4
                        message(0) = "明細情報追加分"
                End Select
                ' 第1公費があるか？
                If basic.GetBenefitRate(1) = 100 Then
                    ' 第2公費があるか？
                    If basic.GetBenefitRate(2) = 100 Then

                        ' Slots 1 and 2 both at rate 100 must not exceed the total together.
                        ' Example: total 400 with slots 300 and 200 records slot 2 and an excess
                        ' of 100, then throws.
                        If totalUnitage < pe1Unitage + pe2Unitage Then
                            If pe2Unitage > 0 Then
                                data.Add(2)
                            Else
                                data.Add(1)
                            End If

                            data.Add(pe1Unitage + pe2Unitage - totalUnitage)
                            Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                    .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                        End If


                        ' 第3公費があるか？
                        If basic.GetBenefitRate(3) = 100 Then

                            ' When slot 3 is also at rate 100, all three slots are checked
                            ' together; otherwise slots 1 and 3 are checked as a pair.
                            If totalUnitage < pe1Unitage + pe2Unitage + pe3Unitage Then
                                If pe3Unitage > 0 Then
                                    data.Add(3)
                                ElseIf pe2Unitage > 0 Then
                                    data.Add(2)
                                Else
                                    data.Add(1)
                                End If

                                data.Add(pe1Unitage + pe2Unitage + pe3Unitage - totalUnitage)
                                Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                        .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                            End If

                        Else

                            If totalUnitage < pe1Unitage + pe3Unitage Then
                                If pe3Unitage > 0 Then
                                    data.Add(3)
                                Else
                                    data.Add(1)
                                End If

                                data.Add(pe1Unitage + pe3Unitage - totalUnitage)
                                Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                        .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                            End If
                        End If


                    Else
                        ' Slot 1 at rate 100 without slot 2 at 100: the pair 1 and 2 is checked
                        ' first, then the pair 1 and 3.
                        If totalUnitage < pe1Unitage + pe2Unitage Then
                            If pe2Unitage > 0 Then
                                data.Add(2)
                            Else
                                data.Add(1)
                            End If

                            data.Add(pe1Unitage + pe2Unitage - totalUnitage)
                            Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                    .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                        End If
                        If totalUnitage < pe1Unitage + pe3Unitage Then
                            If pe3Unitage > 0 Then
                                data.Add(3)
                            Else
                                data.Add(1)
                            End If

                            data.Add(pe1Unitage + pe3Unitage - totalUnitage)
                            Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                    .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                        End If
                    End If
                Else
                    ' With slot 1 not at rate 100, only the pair 2 and 3 is checked, and only when
                    ' slot 2 is at rate 100; otherwise nothing is checked.
                    If basic.GetBenefitRate(2) = 100 Then
                        If totalUnitage < pe2Unitage + pe3Unitage Then
                            If pe3Unitage > 0 Then
                                data.Add(3)
                            Else
                                data.Add(2)
                            End If

                            data.Add(pe2Unitage + pe3Unitage - totalUnitage)
                            Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                    .GetUIMessage("WKB047", message).GetMessage(), New Exception)
                        End If
                    End If
                End If
            Catch ex As BusinessException
                Throw ex
            Catch ex As InvoiceException
                ' The recorded slot and excess are attached under key 1 of the exception's Data
                ' before it is rethrown, for the caller to report.
                ex.Data.Add(1, data.Clone())
                Throw ex
            Finally
                data = Nothing
            End Try
        End Sub

        '----------------------------------------------------------------------
        ' デフォルトの計値をセットする処理
        '----------------------------------------------------------------------
        Private Sub SetDefaultServiceData(ByRef total As TotalInfo _
                                          , ByVal totalUnitage As Long _
                                          , ByVal insuranceAmountClaimed As Long _
                                          , ByVal insuranceUserWeightedAmount As Long _
                                          , ByVal insuranceTotalMoney As Long _
                                          , ByVal peUnitPrice() As Long _
                                          , ByVal peTotalMoney() As Long _
                                          , ByVal peAmountClaimed() As Long _
                                          , ByVal peUserWeightedAmount() As Long)
            ' Writes the main figures: units, insurance claim, user share and money, then each
            ' slot's units, money, net claim and user share.
            total.SetTotalUnitage(totalUnitage)
            total.SetInsuranceAmountClaimed(insuranceAmountClaimed)
            total.SetInsuranceUserWeightedAmount(insuranceUserWeightedAmount)
            total.SetInsuranceTotalMoney(insuranceTotalMoney)
            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseUnitPrice(peUnitPrice(i), CType(i, Short))
                total.SetPublicExpenseTotalAmount(peTotalMoney(i), CType(i, Short))
                total.SetPublicExpenseAmountClaimed(peAmountClaimed(i), CType(i, Short))
                total.SetPublicExpenseUserWeightedAmount(peUserWeightedAmount(i), CType(i, Short))
            Next
        End Sub

        '----------------------------------------------------------------------
        ' （実績根拠資料用）計値をセットする処理
        '----------------------------------------------------------------------
        Private Sub SetTradingVolumeServiceData(ByRef total As TotalInfo _
                                              , ByVal totalUnitage As Long _
                                              , ByVal insuranceAmountClaimed As Long _
                                              , ByVal insuranceUserWeightedAmount As Long _
                                              , ByVal peUnitPrice() As Long _
                                              , ByVal peAmountClaimed() As Long _
                                              , ByVal peUserWeightedAmount() As Long)
            ' Writes the same kinds of figures into the trading-volume fields; there is no money
            ' field here.
            total.SetInsuranceTradingVolumeUnitPrice(totalUnitage)
            total.SetInsuranceTradingVolumeAmountClaimed(insuranceAmountClaimed)
            total.SetInsuranceTradingVolumeUserWeightedAmount(insuranceUserWeightedAmount)
            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                total.SetPublicExpenseTradingVolumeUnitPrice(peUnitPrice(i), CType(i, Short))
                total.SetPublicExpenseTradingVolumeAmountClaimed(peAmountClaimed(i), CType(i, Short))
                total.SetPublicExpenseTradingVolumeUserWeightedAmount(peUserWeightedAmount(i), CType(i, Short))
            Next
        End Sub

        '----------------------------------------------------------------------
        ' 減免対象情報を作成する
        '----------------------------------------------------------------------
        Public Function CreateReduction(ByVal basic As BasicInfo, ByVal imprisonedList As IList) As IList Implements ITotalInfoInvoice.CreateReduction

            ' An entry yields a record only when its office service is marked for social welfare
            ' reduction, and the record is kept only when one of its three user totals is
            ' positive.
            Dim serviceKindList As ICollection = totalList.Keys
            For Each serviceKind As String In serviceKindList
                Dim total As TotalInfo = CType(totalList.Item(serviceKind), TotalInfo)
                ' Looked up by office number, the entry's service kind and the service month;
                ' Nothing skips the entry.
                Dim offService As Business.Ledger.MOffice.TO.OfficeService _
                        = Business.Ledger.MOffice.OfficeLedger.GetInstance().GetOfficeService(basic.GetOfficeNo(), total.GetServiceKindCode(), basic.GetServiceYmm())

                If Not offService Is Nothing AndAlso offService.IsSocialWelfareReduction() Then
                    Dim reduction As ReductionInfo = New ReductionInfo()
                    reduction.SetServiceKindCode(total.GetServiceKindCode())
                    ' Insurance number, rate and remarks come from the user's reduction setting
                    ' for the service month; that setting must exist for any qualifying kind.
                    reduction.SetClaimInsuranceNo(basic.GetUser().GetUserSocialWelfareReduction(basic.GetServiceYmm()).GetClaimInsuranceNo())
                    reduction.SetReductionRate(basic.GetUser().GetUserSocialWelfareReduction(basic.GetServiceYmm()).GetReductionRate())
                    reduction.SetRemarks(basic.GetUser().GetUserSocialWelfareReduction(basic.GetServiceYmm()).GetReferenceColumn())

                    reduction.SetUserWeightedTotal(total.GetInsuranceUserWeightedAmount())
                    ' 食費の場合に利用者負担額合計
                    reduction.SetFoodCostUserWeightedTotal(total.GetFoodCostUserWeightedTotal())

                    ' A reduction is the amount times the rate over 1000, floored. Example: 12000
                    ' at rate 250 gives 3000, leaving 9000 after reduction; the food cost is
                    ' reduced with the same rate.
                    reduction.SetAmountReduction(Math.Floor(reduction.GetUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                    reduction.SetFoodCostAmountReduction(Math.Floor(reduction.GetFoodCostUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                    reduction.SetUserWeightedAmountAfterReduces(reduction.GetUserWeightedTotal() - reduction.GetAmountReduction())

                    ' 減免対象者であれば、特定対象者の集計情報を計算する。
                    If Not imprisonedList Is Nothing Then
                        Dim basicPublicExpenseList As IList = basic.GetBasicPublicExpenseList()
                        ' 生活保護か？
                        Dim isPublicAssistance As Boolean = False
                        Dim publicAssistanceTotal As Long = 0
                        Dim specificUserWeightedTotal As Long = 0
                        ' 生活保護であれば、生活保護への減免について計算する。
                        For Each tmpBasicPublicExpense As BasicPublicExpense In basicPublicExpenseList
                            ' Any basic public-expense entry with law number 12 or 25 sets the
                            ' flag, and the first match ends the scan.
                            If tmpBasicPublicExpense.GetLawNo().Equals("12") OrElse tmpBasicPublicExpense.GetLawNo().Equals("25") Then
                                isPublicAssistance = True
                                Exit For
                            End If
                        Next
                        ' 特定対象者の金額を合計する
                        For Each imprisoned As SpecificImprisonedPersonDetail In imprisonedList

                            ' The specific total sums every listed person's user amount, whether
                            ' or not the flag is set.
                            specificUserWeightedTotal = specificUserWeightedTotal + imprisoned.GetUserWeightedAmount()
                        Next
                        reduction.SetSpecificUserWeightedTotal(specificUserWeightedTotal)
                        ' 特定対象者への減免対象分があれば、計算する。
                        If isPublicAssistance Then
                            For Each imprisoned As SpecificImprisonedPersonDetail In imprisonedList
                                ' With the flag set, only items whose code has something other
                                ' than 1 at index 2 and a 1, 2 or 3 at index 3 count, so item
                                ' codes need at least four characters.
                                If (imprisoned.GetServiceItemCode().Substring(2, 1).Equals("1") = False) Then
                                    If imprisoned.GetServiceItemCode().Substring(3, 1).Equals("1") _
                                    OrElse imprisoned.GetServiceItemCode().Substring(3, 1).Equals("2") _
                                    OrElse imprisoned.GetServiceItemCode().Substring(3, 1).Equals("3") Then
                                        publicAssistanceTotal = publicAssistanceTotal + imprisoned.GetUserWeightedAmount()
                                    End If
                                End If
                            Next
                            ' The specific reduction uses the filtered sum when the flag is set
                            ' and the full specific total otherwise, both at the same rate over
                            ' 1000.
                            reduction.SetSpecificAmountReduction(Math.Floor(publicAssistanceTotal * reduction.GetReductionRate() / 1000))
                        Else
                            reduction.SetSpecificAmountReduction(Math.Floor(reduction.GetSpecificUserWeightedTotal() * reduction.GetReductionRate() / 1000))
                        End If
                    End If

                    ' A record whose three totals are all zero or below is dropped.
                    If reduction.GetUserWeightedTotal() > 0 OrElse reduction.GetFoodCostUserWeightedTotal() > 0 OrElse reduction.GetSpecificUserWeightedTotal() > 0 Then
                        reductionList.AddReduction(reduction)
                    End If
                End If
            Next
            Return reductionList.GetReductionList()
        End Function

        '----------------------------------------------------------------------
        ' 減免情報を返す処理
        '----------------------------------------------------------------------
        Public Function GetReductionInfoInvoice() As IReductionInfoInvoice Implements ITotalInfoInvoice.GetReductionInfoInvoice
            Return reductionList
        End Function

        '----------------------------------------------------------------------
        ' 明細情報から計を再集計し、保険請求額・利用者負担額を確定する処理
        '----------------------------------------------------------------------
        Public Function CalcTotalFixed( _
                        ByVal serviceKindTotalInfo As TotalInfo, _
                        ByVal basic As BasicInfo, _
                        ByVal calcMode As Short, _
                        ByVal syoguksn As DetailInfo, _
                        ByVal serviceKindCode As String _
                    ) As TotalInfo Implements ITotalInfoInvoice.CalcTotalFixed

            Dim peTotalMoney(DetailInfo.PublicExpenseMaxCount) As Long
            Dim insuranceTotalMoney As Long = 0

            '初期状態の取得
            Dim unitsLimitAmountManagement As Long = serviceKindTotalInfo.GetUnitsLimitAmountManagement()
            ' Plan units, summary pattern and service days are read before the rebuild and written
            ' back afterwards, so the final entry keeps these values whatever the rebuild does.
            Dim planUnits As Long = serviceKindTotalInfo.GetPlanUnits()
            Dim summaryPattern As String = serviceKindTotalInfo.GetSummaryPattern()

            Dim userWeightedAmount As Long = 0
            Dim serviceDays As Short = serviceKindTotalInfo.GetServiceDays()

            ' With no details there is nothing to rebuild: Nothing is returned and the table is
            ' left unchanged.
            If serviceKindTotalInfo.GetDetail().Count = 0 Then
                Return Nothing
            End If

            'オーバーした単位数
            Dim overUnitCount As Long = planUnits - unitsLimitAmountManagement

            ' The difference above is plan minus limit, negative when the plan stays below the
            ' limit; that negative case makes GetTotalAmountClaimed cut limit-type units.
            Dim processor As JutokuInfoProcessor = New JutokuInfoProcessor()
            ' The second-group list is fetched before the rebuild and passed on to
            ' GetTotalAmountClaimed.
            Dim totalInfoList As IList = processor.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)

            '明細を平均利用者単価の大きい順に並び替える
            Dim detailList As IList = serviceKindTotalInfo.GetDetail() _
                            .Cast(Of Object)() _
                            .OrderByDescending(Function(detail As Object) DirectCast(detail, DetailInfo).GetaverageUserPriceDouble()) _
                            .ThenBy(Function(detail As Object) CType(IIf(DirectCast(detail, DetailInfo).GetCareService().GetControlConfiguration().GetSupplyLimitType().Equals("1"), DirectCast(detail, DetailInfo).GetServiceUnitage(), 0), Integer) * DirectCast(detail, DetailInfo).GetUnitPrice()) _
                            .ThenBy(Function(detail As Object) DirectCast(detail, DetailInfo).GetServiceItemCode()) _
                            .ToList()

            ' The detail order just built decides which limit-type units are cut first: highest
            ' average user price first, then smaller limit-type money (units times unit price,
            ' zero for other types), then item code.
            Dim serviceKindObj As Business.Master.TO.ServiceKind
            serviceKindObj = ServiceKindMaster.GetInstance().GetServiceKind(serviceKindCode, basic.GetServiceYmm(), basic.GetStyleNo())

            '請求金額を再集計する
            insuranceTotalMoney = GetTotalAmountClaimed(detailList, summaryPattern, overUnitCount, serviceKindTotalInfo, totalInfoList, serviceKindObj, basic, syoguksn)

            ' Read after the rebuild, so this is the user amount the rebuild produced.
            userWeightedAmount = CLng(serviceKindTotalInfo.GetUserWeightedAmount())

            Dim insuranceAmountClaimed As Long
            ' The insurance claim is the rebuilt money minus the three public claims and the user
            ' amount. Example: 10000 − 2000 − 0 − 0 − 1000 = 7000.
            insuranceAmountClaimed = insuranceTotalMoney _
                                    - serviceKindTotalInfo.GetPublicExpenseAmountClaimed(1) _
                                    - serviceKindTotalInfo.GetPublicExpenseAmountClaimed(2) _
                                    - serviceKindTotalInfo.GetPublicExpenseAmountClaimed(3) _
                                    - CLng(serviceKindTotalInfo.GetUserWeightedAmount())

            '単位数がオーバーしている場合、複数の公費を併用していればエラー
            If overUnitCount < 0 AndAlso "1".Equals(summaryPattern) Then
                ' When the plan stays below the limit under pattern 1, any second-group total
                ' using more than one public-expense slot is rejected with WKB070.
                Dim checkProcessor As JutokuInfoProcessor = New JutokuInfoProcessor()
                For Each groupTotal As TotalInfo In checkProcessor.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)
                    Dim peCount As Integer = 0
                    If groupTotal.GetPublicExpenseCount(1) > 0 Then
                        peCount += 1
                    End If
                    If groupTotal.GetPublicExpenseCount(2) > 0 Then
                        peCount += 1
                    End If
                    If groupTotal.GetPublicExpenseCount(3) > 0 Then
                        peCount += 1
                    End If

                    If peCount > 1 Then
                        Throw New BusinessException(Util.Resource.UIMessageResource.GetInstance() _
                               .GetUIMessage("WKB070").GetMessage(), New Exception())
                    End If
                Next
            End If

            ' Same object as the argument, so the setters below change the caller's total as well
            ' as what gets stored.
            Dim fixedTotal As TotalInfo = serviceKindTotalInfo
            If basic.GetUser().IsLifeInsurance() Then
                ' For IsLifeInsurance users, each slot with a count gets the whole money as both
                ' its total and its claim, and insurance gets nothing.
                For peNo As Short = 1 To DetailInfo.PublicExpenseMaxCount
                    If fixedTotal.GetPublicExpenseCount(peNo) <> 0 Then
                        fixedTotal.SetPublicExpenseTotalAmount(insuranceTotalMoney, peNo)
                        fixedTotal.SetPublicExpenseAmountClaimed(insuranceTotalMoney, peNo)
                    End If
                Next
                fixedTotal.SetInsuranceAmountClaimed(0)
                fixedTotal.SetInsuranceUserWeightedAmount(0)
                fixedTotal.SetInsuranceTotalMoney(insuranceTotalMoney)
                fixedTotal.SetPlanUnits(planUnits)
                fixedTotal.SetServiceDays(serviceDays)
            Else
                fixedTotal.SetInsuranceAmountClaimed(insuranceAmountClaimed)
                fixedTotal.SetInsuranceUserWeightedAmount(userWeightedAmount)
                fixedTotal.SetInsuranceTotalMoney(insuranceTotalMoney)
                fixedTotal.SetPlanUnits(planUnits)
                fixedTotal.SetServiceDays(serviceDays)
            End If

            '計を登録または更新する
            If totalList.ContainsKey(fixedTotal.GetServiceKindCode()) Then
                ' An existing entry is replaced and a missing one added, both under the service
                ' kind code; either way the table receives a Clone result.
                UpdateTotal(fixedTotal)
            Else
                AddTotal(fixedTotal)
            End If

            ' Returns the argument itself, now carrying the fixed figures.
            Return serviceKindTotalInfo

        End Function

        ''' <summary>
        ''' Returns the total's detail list as it is, or Nothing when it has none.
        ''' </summary>
        Private Function GetCalcDetail(ByVal targetTotal As TotalInfo, ByVal serviceKind As String) As IList
            If targetTotal.GetDetail Is Nothing Then
                Return Nothing
            Else
                Return targetTotal.GetDetail
            End If
        End Function

        '請求金額を再集計する
        Private Function GetTotalAmountClaimed( _
                    ByVal detailList As IList, _
                    ByVal summaryPattern As String, _
                    ByVal overflowUnitCount As Long, _
                    ByRef serviceKindTotalInfo As TotalInfo, _
                    ByRef totalInfoList As IList, _
                    ByVal serviceKindObj As Business.Master.TO.ServiceKind, _
                    ByVal basic As BasicInfo, _
                    ByVal syoguksn As DetailInfo _
                ) As Long

            ' Sum of the floored money of every micro total; flooring each one separately can
            ' leave the result below the floored grand total. Example: two micro totals worth 15.5
            ' each give 30, not 31.
            Dim totalAmountClaimed As Long = 0
            Dim unitcount As Long = overflowUnitCount

            '請求単位割り振り処理開始
            For index2 As Integer = 0 To detailList.Count - 1
                Dim tempDetail As DetailInfo = CType(detailList(index2), DetailInfo)
                ' Each detail's units are recomputed as count times unitage, and its minus units
                ' start equal to them. Example: count 4 and unitage 250 give 1000.
                tempDetail.SetServiceUnitage(tempDetail.GetServiceCount() * tempDetail.GetUnitage())

                'サービス分単位(MinusUnitageも再集計時の総単位に同じ）
                tempDetail.SetMinusUnitage(tempDetail.GetServiceUnitage())
            Next

            ' A negative difference cuts that many units from limit-type details in sort order:
            ' while the running sum stays negative a detail's minus units become 0, and the detail
            ' that crosses zero keeps only the surplus. Example: −300 with details of 200, 250 and
            ' 100 units leaves 0, 150 and 100.
            If unitcount < 0 Then
                For index2 As Integer = 0 To detailList.Count - 1
                    Dim tempDetail As DetailInfo = CType(detailList(index2), DetailInfo)

                    If unitcount < 0 AndAlso tempDetail.GetCareService().GetControlConfiguration().GetSupplyLimitType().Equals("1") Then
                        unitcount = unitcount + tempDetail.GetServiceUnitage()

                        'オーバーフロー分累計単位数が0未満の場合
                        If unitcount < 0 Then
                            tempDetail.SetMinusUnitage(0)
                        Else
                            tempDetail.SetMinusUnitage(CType(unitcount, Integer))
                        End If

                    End If

                Next
            End If

            ' The entry itself is cleared but keeps its limit-managed and off units; sub totals
            ' and micro totals also have those two zeroed.
            ClearTotalInfoBeforeFixedReaggregate(serviceKindTotalInfo)   '再集計前の単位数の初期化

            '再集計前の単位数の初期化
            For Each targetTotalInfo As TotalInfo In serviceKindTotalInfo.GetSubTotalInfoList()
                targetTotalInfo.SetUnitsLimitAmountManagement(0)
                targetTotalInfo.SetUnitsLimitAmountManagementOff(0)
                ClearTotalInfoBeforeFixedReaggregate(targetTotalInfo)   '再集計前の単位数の初期化

                For Each microTotalInfo As TotalInfo In targetTotalInfo.GetSubTotalInfoList()
                    microTotalInfo.SetUnitsLimitAmountManagement(0)
                    microTotalInfo.SetUnitsLimitAmountManagementOff(0)
                    ClearTotalInfoBeforeFixedReaggregate(microTotalInfo)   '再集計前の単位数の初期化

                    'このmicroTotalInfoは、サービス提供実績。つまり1日分のサービス。もっとも内側のループ。
                    'その中をもう一重ループする。それが、サービス項目。
                    For Each serviceItem As DetailInfo In microTotalInfo.GetDetail()
                        ' Minus units go to the limit-managed or the off units according to the
                        ' detail's supply limit type.
                        If serviceItem.GetCareService().GetControlConfiguration().GetSupplyLimitType().Equals("1") Then
                            microTotalInfo.SetUnitsLimitAmountManagement(microTotalInfo.GetUnitsLimitAmountManagement() + serviceItem.GetMinusUnitage())
                        Else
                            microTotalInfo.SetUnitsLimitAmountManagementOff(microTotalInfo.GetUnitsLimitAmountManagementOff() + serviceItem.GetMinusUnitage())
                        End If

                        ' The user amount adds the item's user cost once, while the insurance user
                        ' amount adds it times the service count.
                        microTotalInfo.SetUserWeightedAmount( _
                        microTotalInfo.GetUserWeightedAmount() + serviceItem.GetUserCost() _
                        )
                        microTotalInfo.SetInsuranceUserWeightedAmount(microTotalInfo.GetInsuranceUserWeightedAmount() + serviceItem.GetUserCost() * serviceItem.GetServiceCount())
                        microTotalInfo.SetPublicExpenseCount(microTotalInfo.GetPublicExpenseCount(1) + serviceItem.GetPublicExpenseCount(1), 1)
                        microTotalInfo.SetPublicExpenseCount(microTotalInfo.GetPublicExpenseCount(2) + serviceItem.GetPublicExpenseCount(2), 2)
                        microTotalInfo.SetPublicExpenseCount(microTotalInfo.GetPublicExpenseCount(3) + serviceItem.GetPublicExpenseCount(3), 3)

                        '単位数がオーバーしている場合は第1公費にまず割り当てる
                        If overflowUnitCount < 0 Then
                            ' In the cut case every detail's minus units are credited to slot 1
                            ' whatever the detail's own public-expense counts; without a cut each
                            ' slot takes the detail's per-slot units.
                            microTotalInfo.SetPublicExpenseUnitPrice(microTotalInfo.GetPublicExpenseUnitPrice(1) + serviceItem.GetMinusUnitage(), 1)
                        Else
                            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                                microTotalInfo.SetPublicExpenseUnitPrice(microTotalInfo.GetPublicExpenseUnitPrice(i) + serviceItem.GetPublicExpenseServiceUnitage(i), i)
                            Next
                        End If

                    Next

                    '単位数を再設定
                    microTotalInfo.SetTotalUnitage(microTotalInfo.GetUnitsLimitAmountManagement() + microTotalInfo.GetUnitsLimitAmountManagementOff())
                    ' Count units are set equal to the rebuilt total units.
                    microTotalInfo.SetCountUnitage(microTotalInfo.GetUnitsLimitAmountManagement() + microTotalInfo.GetUnitsLimitAmountManagementOff())

                    '請求金額の累計
                    totalAmountClaimed = totalAmountClaimed + Math.Floor(microTotalInfo.GetTotalUnitage * microTotalInfo.GetUnitPrice / 100)
                    '公費自動計算
                    SetPublicExpense(microTotalInfo, Math.Floor(microTotalInfo.GetTotalUnitage * microTotalInfo.GetUnitPrice / 100), summaryPattern, overflowUnitCount, serviceKindObj.GetServiceKindCode())

                    ' Each micro total is handed to UpdateTotalInfo with its sub total, and after
                    ' the loop each sub total to UpdateTotalInfo2 with the entry.
                    JutokuInfoProcessor.UpdateTotalInfo(targetTotalInfo, microTotalInfo)       '再集計用ｻｰﾋﾞｽ種類コードの計_第2グループ
                Next

                JutokuInfoProcessor.UpdateTotalInfo2(serviceKindTotalInfo, targetTotalInfo)
            Next

            Return totalAmountClaimed

        End Function

        '----------------------------------------------------------------------
        ' 公費負担額を設定する
        '----------------------------------------------------------------------
        Private Sub SetPublicExpense(ByVal totalObj As TotalInfo, _
                                     ByVal totalClaimed As Long, _
                                     ByVal summaryPattern As String, _
                                     ByVal overflowUnitCount As Long, _
                                     ByVal serviceKindCode As String _
                                    )

            ' Splits a micro total's money: per-slot claims from the details, the user amount from
            ' CalcUserCost after those claims, and insurance takes the rest. Example: money 10000,
            ' public claims 2000 and a user cost of 3000 before subtraction give user 1000 and
            ' insurance 7000.
            Dim peClaimed(DetailInfo.PublicExpenseMaxCount) As Long
            Dim peAllClaimed As Long
            Dim riyoushaClaimed As Long
            Dim insuranceClaimed As Long

            For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                peClaimed(i) = GetPeAmountClaimed(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, CType(i, Short))
            Next

            peAllClaimed = peClaimed(1) + peClaimed(2) + peClaimed(3)
            riyoushaClaimed = CalcUserCost(summaryPattern, overflowUnitCount, totalObj, serviceKindCode, peAllClaimed)
            insuranceClaimed = totalClaimed - peAllClaimed - riyoushaClaimed

            ' Public claims are added to what the total held, while the user and insurance amounts
            ' overwrite it; the micro total was cleared just before, so on a rebuild both give the
            ' same result.
            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(1) + peClaimed(1), 1)
            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(2) + peClaimed(2), 2)
            totalObj.SetPublicExpenseAmountClaimed(totalObj.GetPublicExpenseAmountClaimed(3) + peClaimed(3), 3)
            totalObj.SetUserWeightedAmount(riyoushaClaimed)
            totalObj.SetInsuranceAmountClaimed(insuranceClaimed)

        End Sub


        '----------------------------------------------------------------------
        ' 公費ごとの請求額を再集計する
        '----------------------------------------------------------------------
        Private Function GetPeAmountClaimed(ByVal summaryPattern As String, _
                                        ByVal overflowUnitCount As Long, _
                                        ByRef total As TotalInfo, _
                                        ByVal serviceKind As String, _
                                        ByVal peNo As Short) As Long

            ' Pattern 0, or pattern 1 without a cut, sums each slot-using detail's slot units and
            ' count times user cost. Pattern 1 with a cut, read from the total instead of the
            ' argument, credits each slot-using detail the smaller of its minus units and count ×
            ' unitage, with the matching share of user cost. Any other pattern yields 0 and sets
            ' the slot's units to 0.
            Try
                Dim peSum As Long = 0
                Dim peUnitPrice As Long = 0

                '(1) サマリパターンが0もしくは、オーバーフローがない場合
                If summaryPattern.Equals("0") OrElse (summaryPattern.Equals("1") AndAlso overflowUnitCount >= 0) Then
                    Dim details As IList = total.GetDetail()
                    Dim unitPrice As Double = 0

                    For Each detail As DetailInfo In details
                        If detail.GetPublicExpenseCount(peNo) <> 0 Then
                            ' 総単位数
                            peUnitPrice = peUnitPrice + detail.GetPublicExpenseServiceUnitage(peNo)
                            ' 単位料金
                            unitPrice = unitPrice + detail.GetPublicExpenseCount(peNo) * detail.GetUserCost()
                        End If
                    Next

                    ' CInt raises OverflowException when the floored sum lies outside the Integer
                    ' range.
                    peSum = peSum + CInt(Math.Floor(unitPrice))
                ElseIf total.GetSummaryPattern.Equals("1") AndAlso overflowUnitCount < 0 Then
                    ' 平均利用者単価の大きい順に並び替える
                    Dim detailList As IList = total.GetDetail() _
                                    .Cast(Of Object)() _
                                    .OrderByDescending(Function(detail As Object) DirectCast(detail, DetailInfo).GetaverageUserPriceDouble()) _
                                    .ThenBy(Function(detail As Object) CType(IIf(DirectCast(detail, DetailInfo).GetCareService().GetControlConfiguration().GetSupplyLimitType().Equals("1"), DirectCast(detail, DetailInfo).GetServiceUnitage(), 0), Integer) * DirectCast(detail, DetailInfo).GetUnitPrice()) _
                                    .ThenBy(Function(detail As Object) DirectCast(detail, DetailInfo).GetServiceItemCode()) _
                                    .ToList()

                    Dim unitPrice As Double = 0

                    '減じられる前の請求単位数取得
                    For Each detail As DetailInfo In detailList
                        If detail.GetPublicExpenseCount(peNo) <> 0 Then
                            ' Example: unitage 100, count 3 and minus 120 give 180 here, so 120
                            ' units and 120 × user cost / 100 are credited; with minus 400 this
                            ' clamps to 0 and all 300 units are credited.
                            Dim tempUnitage As Long = detail.GetPublicExpenseCount(peNo) * detail.GetUnitage() - detail.GetMinusUnitage()
                            If tempUnitage < 0 Then
                                tempUnitage = 0
                            End If

                            ' A detail with zero unitage adds neither cost nor units, which also
                            ' keeps the division below from dividing by zero.
                            If detail.GetUnitage() = 0 Then
                                unitPrice = unitPrice + 0
                            Else
                                unitPrice = unitPrice + (detail.GetUnitage() * detail.GetPublicExpenseCount(peNo) - tempUnitage) * detail.GetUserCost() / detail.GetUnitage()

                                ' 総単位数
                                peUnitPrice = peUnitPrice + (detail.GetUnitage() * detail.GetPublicExpenseCount(peNo) - tempUnitage)
                            End If

                        End If
                    Next
                    peSum = peSum + CInt(Math.Floor(unitPrice))
                End If
                ' The slot's unit figure is stored on the total as a side effect of computing the
                ' claim.
                total.SetPublicExpenseUnitPrice(peUnitPrice, peNo)
                Return peSum
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        '----------------------------------------------------------------------
        ' 利用者負担金額を再集計する処理
        '----------------------------------------------------------------------
        Private Function CalcUserCost(ByVal summaryPattern As String, _
                                        ByVal overflowUnitCount As Long, _
                                        ByRef total As TotalInfo, _
                                        ByVal serviceKind As String, _
                                        ByVal publicCost As Long) As Long

            Dim totalClaimed As Long = 0

            ' Pattern 0 or uncut pattern 1 sums user cost times count over all details; otherwise
            ' each detail adds its minus units times user cost over unitage, floored per detail.
            ' The public claims are subtracted in both cases, so the result can be negative.
            ' Example: minus 120, user cost 50 and unitage 100 give 60.
            Dim detailList As IList = total.GetDetail()
            '(1) サマリパターンが0もしくは、オーバーフローがない場合
            If summaryPattern.Equals("0") OrElse (summaryPattern.Equals("1") AndAlso overflowUnitCount >= 0) Then
                For Each detail As DetailInfo In detailList
                    totalClaimed = totalClaimed + detail.GetUserCost() * detail.GetServiceCount()
                Next
                Return Math.Floor(totalClaimed) - publicCost
            Else
                For Each detail As DetailInfo In detailList
                    If detail.GetUnitage() <> 0 Then
                        totalClaimed = totalClaimed + CLng(Math.Floor(CType(detail.GetMinusUnitage() * detail.GetUserCost(), Double) / detail.GetUnitage()))
                    End If
                Next
                Return totalClaimed - publicCost
            End If

        End Function

        '----------------------------------------------------------------------
        '　計保持の明細情報へ確定した分の単位数を設定する
        '----------------------------------------------------------------------
        Private Sub RebuildTotalInfo(ByRef serviceKindTotalInfo As TotalInfo, _
                                     ByVal serviceKind As String, _
                                     ByVal syoguksn As DetailInfo _
                                    )


            ' For second-group totals of the given kind whose pattern is not 1, detail units are
            ' summed over all of them by supply limit type, and every such total then gets the
            ' same combined limit and off figures. Unit price and user amount come from each
            ' total's first detail.
            Dim unitsLimitAmountManagement As Long = 0
            Dim unitsLimitAmountManagementOff As Long = 0

            Dim processor As JutokuInfoProcessor = New JutokuInfoProcessor()

            Dim oneGroupTotalInfoList As IList = processor.GetAllSecondGroupTotalInfoList(serviceKindTotalInfo)
            For Each total As TotalInfo In oneGroupTotalInfoList
                If Not "1".Equals(total.GetSummaryPattern()) AndAlso total.GetServiceKindCode.Equals(serviceKind) Then
                    '詳細データ集計
                    Dim details As IList = total.GetDetail()

                    If Not (details Is Nothing OrElse details.Count = 0) Then

                        For Each detail As DetailInfo In details
                            If detail.GetCareService().GetControlConfiguration().GetSupplyLimitType().Equals("1") Then
                                unitsLimitAmountManagement = unitsLimitAmountManagement + detail.GetServiceUnitage()
                            Else
                                unitsLimitAmountManagementOff = unitsLimitAmountManagementOff + detail.GetServiceUnitage()
                            End If
                        Next

                        Dim tempDetail As DetailInfo = CType(details(0), DetailInfo)
                        '単位単価
                        total.SetUnitPrice(tempDetail.GetUnitPrice())
                        '利用者負担額
                        total.SetUserWeightedAmount(tempDetail.GetUserCost())

                    End If
                End If
            Next

            '単位(総合事業第2グループ)
            For Each total As TotalInfo In oneGroupTotalInfoList
                If Not "1".Equals(total.GetSummaryPattern()) AndAlso total.GetServiceKindCode.Equals(serviceKind) Then
                    total.SetUnitsLimitAmountManagement(unitsLimitAmountManagement)
                    total.SetUnitsLimitAmountManagementOff(unitsLimitAmountManagementOff)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Applies CalcTotal's slot rules to one sub total, but prices the money on serviceUnitage
        ''' with the sub total's unit price and uses its benefit rate in place of the insurer rate.
        ''' Example: 450 units at 1072 give 4824, and rate 90 gives an insurance claim of
        ''' floor(4341.6) = 4341.
        ''' </summary>
        Private Sub CalcTotalJutoku(ByVal basic As BasicInfo _
                                        , ByVal calc As TotalInfo _
                                        , ByVal serviceUnitage As Long _
                                        , ByVal syoguKasan As Long _
                                        , ByVal syoguksn As DetailInfo _
                                        , ByVal calcMode As Short _
                                        , ByVal recuperationEmergency As IRecuperationEmergencyInvoice _
                                        , ByVal consultation As ISpecificConsultationInvoice _
                                        , ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice _
                                        , ByVal publicPattern As String _
                                        , ByVal insurancePattern As String _
                                        , ByRef totalUnitage As Long _
                                        , ByRef insuranceTotalMoney As Long _
                                        , ByRef insuranceAmountClaimed As Long _
                                        , ByRef insuranceUserWeightedAmount As Long _
                                        , ByRef peUnitPrice() As Long _
                                        , ByRef peTotalMoney() As Long _
                            , ByRef peAllAmountClaimed() As Long _
                            , ByRef peAmountClaimed() As Long _
                                        , ByRef peUserWeightedAmount() As Long _
                )

            Dim unitPrice As Integer = calc.GetUnitPrice()
            Dim benefitRate As Integer = calc.GetBenefitRate()
            insuranceTotalMoney = Math.Floor(unitPrice * serviceUnitage / 100)

            ' For IsLifeInsurance users the claim is zero and the basic insurer rate replaces the
            ' sub total's rate in every rate-gap formula below.
            If basic.GetUser().IsLifeInsurance() Then
                insuranceAmountClaimed = 0
                benefitRate = basic.GetInsureBenefitRate()
            Else
                insuranceAmountClaimed = Math.Floor(insuranceTotalMoney * benefitRate / 100)
            End If

            For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                ' Slot money uses the units the caller already placed in peUnitPrice.
                peTotalMoney(peNo) = Math.Floor(peUnitPrice(peNo) * unitPrice / 100)
            Next

            ' 集計単位数の限度額チェック
            Select Case calcMode
                ' Same mode-dependent combination check as in CalcTotal, run here once per sub
                ' total.
                Case 0 ' 通常計算
                    CheckPublicExpenseCombination(basic, totalUnitage, peUnitPrice(1), peUnitPrice(2), peUnitPrice(3), calcMode)
                Case 1 ' 療養費
                    CheckPublicExpenseCombination(basic, recuperationEmergency.GetRecuperationEmergency().GetTreatmentEmergencyTotal(), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(1), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(2), recuperationEmergency.GetRecuperationEmergency().GetPublicExpenseServiceUnits(3), calcMode)
                Case 2 ' 難病等
                    CheckPublicExpenseCombination(basic, consultation.GetTotalServiceUnitage(), consultation.GetTotalPublicExpenseServiceUnitage(1), consultation.GetTotalPublicExpenseServiceUnitage(2), consultation.GetTotalPublicExpenseServiceUnitage(3), calcMode)
                Case 3 ' 療養費所定算定分
                    CheckPublicExpenseCombination(basic, recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetTreatmentEmergencyTotal(), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(1), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(2), recuperationEmergencySyotei.GetRecuperationEmergencySyotei().GetPublicExpenseServiceUnits(3), calcMode)
            End Select

            '第1公費
            If publicPattern.StartsWith("0") Then
                peAmountClaimed(1) = 0
                peAllAmountClaimed(1) = 0
            ElseIf publicPattern.Equals("900") And basic.GetBenefitRate(1) = 100 Then
                peAllAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
            Else
                peAllAmountClaimed(1) = Math.Floor(peTotalMoney(1) * (basic.GetBenefitRate(1) - benefitRate) / 100)
            End If

            If Not publicPattern.StartsWith("0") And peAllAmountClaimed(1) <> 0 Then
                peAmountClaimed(1) = peAllAmountClaimed(1) - peUserWeightedAmount(1)
            End If
            ' Caps, clamping and status rules match CalcTotal's, with kinds 31 and 81 again exempt
            ' from the caps.
            If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) And Not (calc.GetServiceKindCode.Equals("31")) And Not (calc.GetServiceKindCode.Equals("81")) Then
                peAmountClaimed(1) = insuranceTotalMoney - insuranceAmountClaimed
            End If
            If peAmountClaimed(1) < 0 Then
                peAmountClaimed(1) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)

            End If

            '第2公費
            If publicPattern.Substring(1, 1).Equals("0") Then
                peAmountClaimed(2) = 0
                peAllAmountClaimed(2) = 0
            ElseIf basic.GetBenefitRate(1) = 100 And (insurancePattern.Equals("3") Or (insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3))) Then
                If basic.GetBenefitRate(2) = 100 Then
                    peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
                Else
                    peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - benefitRate) / 100)
                End If
            ElseIf basic.GetBenefitRate(1) = 100 And totalUnitage > peUnitPrice(1) + peUnitPrice(2) Then
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - benefitRate) / 100)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - benefitRate) / 100)
            ElseIf publicPattern.Substring(1, 2).Equals("90") And basic.GetBenefitRate(2) = 100 Then
                peAllAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
            ElseIf publicPattern.StartsWith("9") Then
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - basic.GetBenefitRate(1)) / 100)
            ElseIf publicPattern.StartsWith("0") Then
                peAllAmountClaimed(2) = Math.Floor(peTotalMoney(2) * (basic.GetBenefitRate(2) - benefitRate) / 100)
            Else
                peAmountClaimed(2) = 0
                calc.SetCalcStatus(TotalInfo.CalcMorePublicExpenses)
            End If

            If Not publicPattern.Substring(1, 1).Equals("0") And peAllAmountClaimed(2) <> 0 Then
                peAmountClaimed(2) = peAllAmountClaimed(2) - peUserWeightedAmount(2)
            End If
            If insuranceTotalMoney < insuranceAmountClaimed + peAllAmountClaimed(1) + peAllAmountClaimed(2) And Not (calc.GetServiceKindCode.Equals("31")) And Not (calc.GetServiceKindCode.Equals("81")) Then
                peAmountClaimed(2) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1)
            End If
            If peAmountClaimed(2) < 0 Then
                peAmountClaimed(2) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
            End If

            '第3公費
            If publicPattern.Substring(2, 1).Equals("0") Then
                peAmountClaimed(3) = 0
                peAllAmountClaimed(3) = 0
            ElseIf basic.GetBenefitRate(3) = 100 And publicPattern.Substring(2, 1).Equals("9") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And (publicPattern.StartsWith("9") Or publicPattern.StartsWith("0")) And insurancePattern.Equals("5") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") And insurancePattern.Equals("4") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And publicPattern.Substring(1, 1).Equals("0") Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - benefitRate) / 100)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(1) = 100 And peUnitPrice(2) = peUnitPrice(3) And insurancePattern.Equals("4") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf basic.GetBenefitRate(3) = 100 And basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("6") Then
                peAllAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAllAmountClaimed(1) - peAllAmountClaimed(2)
            ElseIf publicPattern.Substring(1, 1).Equals("9") Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(2)) / 100)
            ElseIf basic.GetBenefitRate(1) = 100 And insurancePattern.Equals("4") And peUnitPrice(2) = peUnitPrice(3) Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(2)) / 100)
            ElseIf publicPattern.Substring(0, 2).Equals("90") Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(1)) / 100)
            ElseIf publicPattern.Substring(0, 2).Equals("00") Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - benefitRate) / 100)
            ElseIf basic.GetBenefitRate(1) = 100 And basic.GetBenefitRate(2) = 100 Then
                peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - benefitRate) / 100)
            ElseIf basic.GetBenefitRate(2) = 100 And basic.GetBenefitRate(3) = 100 And totalUnitage > peUnitPrice(2) + peUnitPrice(3) Then
                If publicPattern.StartsWith("0") Then
                    peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - benefitRate) / 100)
                ElseIf publicPattern.StartsWith("9") Then
                    peAllAmountClaimed(3) = Math.Floor(peTotalMoney(3) * (basic.GetBenefitRate(3) - basic.GetBenefitRate(1)) / 100)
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
            If insuranceTotalMoney < insuranceAmountClaimed + peAmountClaimed(1) + peAmountClaimed(2) + peAmountClaimed(3) And Not (calc.GetServiceKindCode.Equals("31")) And Not (calc.GetServiceKindCode.Equals("81")) Then
                peAmountClaimed(3) = insuranceTotalMoney - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2)
            End If
            If peAmountClaimed(3) < 0 Then
                peAmountClaimed(3) = 0
                calc.SetCalcStatus(TotalInfo.CalcNotAccurate)
            End If
            ' The user share here subtracts the net claims, where CalcTotal subtracts the full
            ' ones, and it is not forced to zero for IsLifeInsurance users.
            insuranceUserWeightedAmount = insuranceTotalMoney - insuranceAmountClaimed - peAmountClaimed(1) - peAmountClaimed(2) - peAmountClaimed(3)
        End Sub

        ' 集計情報を初期化する
        Private Sub ClearTotalInfoBeforeFixedReaggregate(ByRef targetTotalInfo As TotalInfo)
            ' Zeroes units, per-slot figures, insurance amounts and user amount; limit-managed and
            ' off units, unit price and service days are left for the caller.
            targetTotalInfo.SetTotalUnitage(0)
            targetTotalInfo.SetCountUnitage(0)
            For index As Short = 1 To DetailInfo.PublicExpenseMaxCount
                targetTotalInfo.SetPublicExpenseUnitPrice(0, index)
                targetTotalInfo.SetPublicExpenseAmountClaimed(0, index)
                targetTotalInfo.SetPublicExpenseTotalAmount(0, index)
                targetTotalInfo.SetPublicExpenseCount(0, index)
            Next
            targetTotalInfo.SetInsuranceAmountClaimed(0)
            targetTotalInfo.SetInsuranceUserWeightedAmount(0)
            targetTotalInfo.SetInsuranceTotalMoney(0)

            targetTotalInfo.SetUserWeightedAmount(Decimal.Zero)
        End Sub

        ''' <summary>
        ''' Sets each second-group sub total's count units and public count units, taking the
        ''' surplus of the limit over the plan out of the sub totals in the order given and
        ''' rejecting, with WKB071, multi-slot sub totals whose slot units pass the plan.
        ''' </summary>
        Private Sub GetPublicExpenseUnitPriceOne(ByVal serviceKindTotalInfo As TotalInfo, ByVal totalInfolists As IList, ByVal basic As BasicInfo)

            Try
                ' Sums the slot units of all sub totals: per-slot units under pattern 0, per-slot
                ' limit-managed units under pattern 1, and nothing for other patterns, which leave
                ' it at 0.
                Dim unitPriceMaxTotal As Long = 0
                Dim serviceUnit As Long = serviceKindTotalInfo.GetPlanUnits
                Dim unitUpperLimitCost As Long = serviceKindTotalInfo.GetUnitsLimitAmountManagement
                ' Limit minus plan, the opposite sign to the difference in CalcTotalFixed: a
                ' positive value means the limit exceeds the plan by that many units.
                Dim overUnitCount As Long = unitUpperLimitCost - serviceUnit
                Dim groupTotal As TotalInfo

                'サマリーパターン単位合計

                For Each groupTotal In totalInfolists

                    Select Case serviceKindTotalInfo.GetSummaryPattern
                        Case "0"
                            unitPriceMaxTotal = unitPriceMaxTotal _
                                + groupTotal.GetPublicExpenseUnitPrice(1) _
                                + groupTotal.GetPublicExpenseUnitPrice(2) _
                                + groupTotal.GetPublicExpenseUnitPrice(3)

                        Case "1"
                            unitPriceMaxTotal = unitPriceMaxTotal _
                                + groupTotal.GetPublicExpenseUnitsLimitAmountManagement(1) _
                                + groupTotal.GetPublicExpenseUnitsLimitAmountManagement(2) _
                                + groupTotal.GetPublicExpenseUnitsLimitAmountManagement(3)

                    End Select

                Next

                Dim unitUpper As Long
                Dim unitUpperOff As Long
                For Each groupTotal In totalInfolists
                    '公費ごとの上限管理事業所内外の単位数を分ける
                    unitUpper = groupTotal.GetPublicExpenseUnitsLimitAmountManagement(1)
                    unitUpperOff = groupTotal.GetPublicExpenseUnitsLimitAmountManagementOff(1)

                    ' Under pattern 0 the public count units are just slot 1's units.
                    If serviceKindTotalInfo.GetSummaryPattern = "0" Then
                        groupTotal.SetPeCountUnitage(groupTotal.GetPublicExpenseUnitPrice(1))
                    Else
                        Dim peCount As Integer = 0
                        If groupTotal.GetPublicExpenseCount(1) > 0 Then
                            peCount += 1
                        End If
                        If groupTotal.GetPublicExpenseCount(2) > 0 Then
                            peCount += 1
                        End If
                        If groupTotal.GetPublicExpenseCount(3) > 0 Then
                            peCount += 1
                        End If

                        ' A sub total using more than one slot fails with WKB071 when the limit
                        ' exceeds the plan and the summed slot units exceed the plan.
                        If peCount > 1 Then
                            Dim lowerValue As Long
                            If serviceUnit > unitUpperLimitCost Then
                                lowerValue = unitUpperLimitCost
                            Else
                                lowerValue = serviceUnit
                            End If

                            If unitUpperLimitCost > serviceUnit Then
                                If unitPriceMaxTotal > lowerValue Then
                                    Throw New InvoiceException(Util.Resource.UIMessageResource.GetInstance() _
                                            .GetUIMessage("WKB071").GetMessage(), New Exception)
                                End If
                            End If
                        End If

                        ' While the limit covers the plan, the surplus is taken out of the sub
                        ' totals' limit-managed units in order. Example: plan 700 and limit 1000
                        ' give 300; a sub total with 200 gets count 0 and leaves 100, and the next
                        ' with 500 gets 400.
                        If unitUpperLimitCost >= serviceUnit Then
                            If overUnitCount > 0 Then
                                'オーバーフロー数が上限管理単位数以下の場合
                                If groupTotal.GetUnitsLimitAmountManagement >= overUnitCount Then
                                    groupTotal.SetCountUnitage(groupTotal.GetUnitsLimitAmountManagement - overUnitCount)
                                    ' unitUpperLimitCost is reassigned here, so later sub totals
                                    ' compare against this remainder instead of the kind's limit;
                                    ' with 400 against a plan of 700 they take the last branch and
                                    ' keep their full limit-managed units.
                                    unitUpperLimitCost = groupTotal.GetUnitsLimitAmountManagement - overUnitCount
                                    overUnitCount = 0
                                Else
                                    groupTotal.SetCountUnitage(0)
                                    overUnitCount = overUnitCount - groupTotal.GetUnitsLimitAmountManagement

                                End If
                                groupTotal.SetOverUnitageFlag(True)

                            Else
                                ' With no surplus left, the full limit-managed units count and the
                                ' over flag is cleared.
                                groupTotal.SetCountUnitage(groupTotal.GetUnitsLimitAmountManagement)
                                overUnitCount = 0
                                groupTotal.SetOverUnitageFlag(False)

                            End If
                        Else
                            ' A limit below the plan cuts nothing.
                            groupTotal.SetCountUnitage(groupTotal.GetUnitsLimitAmountManagement)

                        End If

                        '公費詳細集計

                        If unitPriceMaxTotal >= serviceUnit Then
                            ' When the summed slot units reach the plan, slot 1 contributes at
                            ' most the count units plus its off units; otherwise it contributes
                            ' its full limit-managed and off units.
                            If unitUpper >= groupTotal.GetCountUnitage Then

                                groupTotal.SetPeCountUnitage(groupTotal.GetCountUnitage + unitUpperOff)

                            Else
                                groupTotal.SetPeCountUnitage(unitUpper + unitUpperOff)

                            End If
                        Else
                            groupTotal.SetPeCountUnitage(unitUpper + unitUpperOff)
                        End If

                    End If

                Next
            Catch ex As Exception
                Throw ex
            End Try


        End Sub

        ''' <summary>
        ''' 所定外減算を除いた単位数で計値をセットする
        ''' </summary>
        Private Function SetServiceData(ByVal calcMode As Short, _
                                        ByVal syoguksn As DetailInfo, _
                                        ByRef totalUnitage As Long, _
                                        ByRef peUnitPrice() As Long, _
                          ByVal calc As TotalInfo, _
                          ByVal insuranceAmountClaimed As Long, _
                          ByVal insuranceUserWeightedAmount As Long, _
                          ByVal insuranceTotalMoney As Long, _
                          ByVal peTotalMoney() As Long, _
                          ByVal peAmountClaimed() As Long, _
                          ByVal peUserWeightedAmount() As Long) As TotalInfo

            ' Mode 0 subtracts the syoguksn units from the total and from each slot when
            ' ExistValidSyoguKasan matches, then stores the main figures; other modes store the
            ' trading-volume figures unchanged. totalUnitage is ByRef and the array is shared, so
            ' the caller sees the subtraction too.
            If calcMode = 0 Then

                If ExistValidSyoguKasan(calc, syoguksn) Then
                    '所定外減算の単位数を総単位数から引く
                    totalUnitage = totalUnitage - syoguksn.GetServiceUnitage()

                    '公費の単位数から所定外減算の単位数を引く
                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) -= syoguksn.GetPublicExpenseServiceUnitage(CType(peNo, Short))
                    Next

                End If

                SetDefaultServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney,
                                          peUnitPrice, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
            Else
                SetTradingVolumeServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount,
                                     peUnitPrice, peAmountClaimed, peUserWeightedAmount)
            End If

            Return calc

        End Function


        Private Function SetServiceData2(ByVal calcMode As Short, _
                                        ByVal syoguksn As DetailInfo, _
                                        ByVal tktSyoguksn As DetailInfo, _
                                        ByVal baseUpksn As DetailInfo, _
                                        ByRef totalUnitage As Long, _
                                        ByRef peUnitPrice() As Long, _
                          ByVal calc As TotalInfo, _
                          ByVal insuranceAmountClaimed As Long, _
                          ByVal insuranceUserWeightedAmount As Long, _
                          ByVal insuranceTotalMoney As Long, _
                          ByVal peTotalMoney() As Long, _
                          ByVal peAmountClaimed() As Long, _
                          ByVal peUserWeightedAmount() As Long) As TotalInfo

            ' Like SetServiceData, but each of the three details given is subtracted with no match
            ' test. Example: 980 units with adjustments of 50, 0 and 30 are stored as 900.
            If calcMode = 0 Then

                If Not IsNothing(syoguksn) Then
                    '所定外減算の単位数を総単位数から引く
                    totalUnitage = totalUnitage - syoguksn.GetServiceUnitage()

                    '公費の単位数から所定外減算の単位数を引く
                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) -= syoguksn.GetPublicExpenseServiceUnitage(CType(peNo, Short))
                    Next

                End If

                If Not IsNothing(tktSyoguksn) Then
                    '所定外減算の単位数を総単位数から引く
                    totalUnitage = totalUnitage - tktSyoguksn.GetServiceUnitage()

                    '公費の単位数から所定外減算の単位数を引く
                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) -= tktSyoguksn.GetPublicExpenseServiceUnitage(CType(peNo, Short))
                    Next

                End If

                If Not IsNothing(baseUpksn) Then
                    '所定外減算の単位数を総単位数から引く
                    totalUnitage = totalUnitage - baseUpksn.GetServiceUnitage()

                    '公費の単位数から所定外減算の単位数を引く
                    For peNo As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                        peUnitPrice(peNo) -= baseUpksn.GetPublicExpenseServiceUnitage(CType(peNo, Short))
                    Next

                End If

                SetDefaultServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount, insuranceTotalMoney,
                                          peUnitPrice, peTotalMoney, peAmountClaimed, peUserWeightedAmount)
            Else
                SetTradingVolumeServiceData(calc, totalUnitage, insuranceAmountClaimed, insuranceUserWeightedAmount,
                                     peUnitPrice, peAmountClaimed, peUserWeightedAmount)
            End If

            Return calc

        End Function

    End Class

End Namespace
