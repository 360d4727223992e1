' Holds the totals for one invoice summary row: unit counts, unit prices, insurance amounts, up to
' three public-expense amounts and trading-volume figures. Callers fill it through plain Get/Set
' pairs, then GetCSVData turns the fields into one comma-separated row whose columns depend on the
' style number. Per-public-expense values live in four-slot arrays indexed by the caller's number.
' A separate set of scalar fields, reached only through the GetNew/SetNew methods, holds its own
' copy that the CSV never reads. Facility-type tables, a string-keyed dictionary of nested
' sub-totals and a list of DetailInfo rows hang off each instance, and Clone shares all of these
' reference members with the copy.
Imports Util = Business.Common.Util

Namespace Business.Invoice.TO
    ''' <summary>
    ''' ICloneable is implemented only through Clone, which gives a shallow copy; see that method
    ''' for what the copy shares with the original.
    ''' </summary>
    Public Class TotalInfo
        Implements ICloneable

        ''' <summary>
        ''' These are the calcStatus values. An instance starts at CalcNormal, and callers switch to
        ''' the other two through SetCalcStatus. They are shared fields rather than constants, so
        ''' calcStatus takes whatever CalcNormal holds when the instance is built.
        ''' </summary>
        Public Shared CalcNormal As Integer = 0
        Public Shared CalcMorePublicExpenses As Integer = 1
        Public Shared CalcNotAccurate As Integer = 2

        '合計行情報 START
        Private serviceKindCode As String
        ''' <summary>
        ''' The record kind code is fixed and only returned by GetRecordKindCode. It is not written
        ''' into the CSV row, which starts with serviceKindCode.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "10"

        ''' <summary>
        ''' Written as the day column of the CSV unless BasicInfo.isSo blanks it.
        ''' </summary>
        Private serviceDays As Short = 0

        Private overUnitageFlag As Boolean

        ''' <summary>
        ''' planUnits also backs the external supply upper bound accessors, so SetPlanUnits and
        ''' SetExternalSupplyUpperBound overwrite each other.
        ''' </summary>
        Private planUnits As Long = 0
        ''' <summary>
        ''' Shared in the same way with GetExternalSupplyManagement and SetExternalSupplyManagement;
        ''' both pairs read and write this one field.
        ''' </summary>
        Private unitsLimitAmountManagement As Long = 0
        Private unitsLimitAmountManagementOff As Long = 0
        Private totalUnitage As Long = 0
        ''' <summary>
        ''' An Integer, unlike the Long public-expense unit prices; it goes into the CSV for every
        ''' style.
        ''' </summary>
        Private unitPrice As Integer = 0

        Private insuranceAmountClaimed As Long = 0
        Private insuranceUserWeightedAmount As Long = 0

        ''' <summary>
        ''' The constructor sizes every public-expense array to four slots, 0 to 3. Accessors use
        ''' the caller's number as the index without checking, so a number outside 0 to 3 throws
        ''' IndexOutOfRangeException. GetCSVData reads from slot 1 upward and never outputs slot 0.
        ''' </summary>
        Private publicExpenseUnitPrice() As Long
        Private publicExpenseTotalAmount() As Long
        ''' <summary>
        ''' Stored and returned only; GetCSVData does not write the total amount or limit benefit
        ''' rate arrays.
        ''' </summary>
        Private publicExpenseLimitBenefitRate() As Short
        Private publicExpenseAmountClaimed() As Long
        Private publicExpenseUserWeightedAmount() As Long

        Private insuranceTradingVolumeUnitPrice As Long = 0
        Private insuranceTradingVolumeAmountClaimed As Long = 0
        Private insuranceTradingVolumeUserWeightedAmount As Long = 0

        ''' <summary>
        ''' Trading-volume counterparts of the arrays above, written by the last loop of GetCSVData.
        ''' </summary>
        Private publicExpenseTradingVolumeUnitPrice() As Long
        Private publicExpenseTradingVolumeAmountClaimed() As Long
        Private publicExpenseTradingVolumeUserWeightedAmount() As Long

        ''' <summary>
        ''' Held only for callers; neither limit-management array appears in the CSV row.
        ''' </summary>
        Private publicExpenseUnitsLimitAmountManagement() As Long
        Private publicExpenseUnitsLimitAmountManagementOff() As Long
        '合計行情報 END

        '予定情報(事業所種別)
        Private totalUnitageFacilityType As Hashtable = New Hashtable
        ''' <summary>
        ''' Each entry in this table and the two public-expense tables below is a four-slot Long
        ''' array keyed by facility type, filled one slot at a time. The scalar tables hold a single
        ''' boxed Long per key.
        ''' </summary>
        Private publicExpenseUnitPriceFacilityType As Hashtable = New Hashtable
        Private unitsLimitAmountManagementFacilityType As Hashtable = New Hashtable
        Private unitsLimitAmountManagementOffFacilityType As Hashtable = New Hashtable
        Private publicExpenseUnitsLimitAmountManagementFacilityType As Hashtable = New Hashtable
        Private publicExpenseUnitsLimitAmountManagementOffFacilityType As Hashtable = New Hashtable

        'サテライト事業所
        Private satellite As Boolean = False
        '計算状況（0:計算済 1;公費の上限管理対象額と上限管理対象外の計 2:精度の低い計算）
        Private calcStatus As Integer = CalcNormal

        '合計_対象額と単位数参照値の小さい方（食材費）
        Private foodCostUserWeightedTotal As Long = 0

        'タミナル
        Private taminaru As Boolean = False

        '日数
        Private jitunisu As Boolean = False

        ''' <summary>
        ''' Recuperation and consultation trading-volume amounts are stored and returned but take no
        ''' part in GetCSVData.
        ''' </summary>
        Private tradingVolumeRecuperationAmountClaimed As Long = 0
        ''' <summary>
        ''' The constructor sizes both of these per-public-expense arrays to four slots, like the
        ''' other arrays.
        ''' </summary>
        Private tradingVolumeRecuperationPublicExpenseAmountClaimed() As Long

        Private tradingVolumeConsultationAmountClaimed As Long = 0
        Private tradingVolumeConsultationPublicExpenseAmountClaimed() As Long

        Private sSHokensyaCD As String
        Private benefitRate As Integer
        Private countUnitage As Long

        ''' <summary>
        ''' Kept as Decimal, unlike most amounts here, so fractional values set by callers are
        ''' returned unchanged.
        ''' </summary>
        Private oneUserWeightedAmount As Decimal
        Private userWeightedAmount As Decimal
        Private oneUnitsLimitAmountManagement As Long = 0
        Private oneUnitsLimitAmountManagementOff As Long = 0
        Private oneUnitPrice As Decimal = 0
        Private changeFlag As Boolean = False
        Private summaryPattern As String = String.Empty

        ''' <summary>
        ''' Counts for public expenses 1 to 3, reached through GetPublicExpenseCount and
        ''' SetPublicExpenseCount. Any number other than 1 or 2 selects the third count.
        ''' </summary>
        Private publicExpenseCount1 As Short = 0
        Private publicExpenseCount2 As Short = 0
        Private publicExpenseCount3 As Short = 0

        'サマリー行の生成、バリエーション毎のサマリー行は異なる
        Private serviceCount As Short = 0

        Private oneTotalUnitage As Long = 0
        Private insuranceTotalMoney As Long = 0

        ''' <summary>
        ''' DetailInfo rows added through AddDetail. GetDetail hands out this same list, and Clone
        ''' shares it, so changes made through either appear here.
        ''' </summary>
        Private detailList As New ArrayList
        ''' <summary>
        ''' Nested totals keyed by strings the caller chooses. Each value is itself a TotalInfo, so
        ''' totals can nest into a tree.
        ''' </summary>
        Private subTotalDictionary As IDictionary(Of String, TotalInfo) = New Dictionary(Of String, TotalInfo)

        ''' <summary>
        ''' Returns the live dictionary, not a copy, so a caller that adds or removes entries
        ''' changes this instance's sub-totals directly.
        ''' </summary>
        Public Function GetSubTotalInfoDictionary() As IDictionary(Of String, TotalInfo)
            Return Me.subTotalDictionary
        End Function

        ''' <summary>
        ''' Builds a new list on each call, holding the same TotalInfo objects in the dictionary's
        ''' enumeration order. Reordering the list leaves the dictionary alone, but changing an
        ''' element changes the stored sub-total.
        ''' </summary>
        Public Function GetSubTotalInfoList() As IList(Of TotalInfo)
            Dim result As IList(Of TotalInfo) = New List(Of TotalInfo)
            For Each subTotalKey As String In Me.subTotalDictionary.Keys
                result.Add(Me.subTotalDictionary(subTotalKey))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Removing first lets a repeated key replace the earlier entry instead of making Add
        ''' throw. A Nothing key makes ContainsKey throw ArgumentNullException.
        ''' </summary>
        Public Sub SetSubTotalInfo(subTotalKey As String, subTotalInfo As TotalInfo)
            If Me.subTotalDictionary.ContainsKey(subTotalKey) Then
                Me.subTotalDictionary.Remove(subTotalKey)
            End If
            Me.subTotalDictionary.Add(subTotalKey, subTotalInfo)
        End Sub

        ''' <summary>
        ''' Returns Nothing for an unknown key instead of throwing as the dictionary indexer would,
        ''' so callers must test the result before use.
        ''' </summary>
        Public Function GetSubTotalInfo(subTotalKey As String) As TotalInfo
            If Me.subTotalDictionary.ContainsKey(subTotalKey) Then
                Return Me.subTotalDictionary(subTotalKey)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Each ReDim gives a four-element array with bounds 0 to 3. That fixes how many
        ''' public-expense slots exist, and every indexed accessor and GetCSVData depend on these
        ''' bounds.
        ''' </summary>
        Public Sub New()
            ReDim publicExpenseUnitPrice(3)
            ReDim publicExpenseTotalAmount(3)
            ReDim publicExpenseLimitBenefitRate(3)
            ReDim publicExpenseAmountClaimed(3)
            ReDim publicExpenseUserWeightedAmount(3)
            ReDim publicExpenseTradingVolumeUnitPrice(3)
            ReDim publicExpenseTradingVolumeAmountClaimed(3)
            ReDim publicExpenseTradingVolumeUserWeightedAmount(3)
            ReDim publicExpenseUnitsLimitAmountManagement(3)
            ReDim publicExpenseUnitsLimitAmountManagementOff(3)
            ReDim tradingVolumeRecuperationPublicExpenseAmountClaimed(3)
            ReDim tradingVolumeConsultationPublicExpenseAmountClaimed(3)

            ' Both this loop and the CSV loops run up to DetailInfo.PublicExpenseMaxCount, so that
            ' count has to stay at 3 or below to remain inside the arrays sized above.
            For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount
                tradingVolumeRecuperationPublicExpenseAmountClaimed(i) = 0
                tradingVolumeConsultationPublicExpenseAmountClaimed(i) = 0
            Next
        End Sub

        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function

        Public Function GetRecordKindCode() As String
            Return recordKindCode
        End Function

        Public Function GetServiceDays() As Short
            Return serviceDays
        End Function

        Public Function GetPlanUnits() As Long
            Return planUnits
        End Function

        ''' <summary>
        ''' 上限管理対象単位数分を取得
        ''' </summary>
        ''' <returns>上限管理対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetUnitsLimitAmountManagement() As Long
            Return unitsLimitAmountManagement
        End Function

        ''' <summary>
        ''' 上限管理非対象単位数分を取得
        ''' </summary>
        ''' <returns>上限管理非対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetUnitsLimitAmountManagementOff() As Long
            Return unitsLimitAmountManagementOff
        End Function

        '外部供給上限（単位数）を取得
        Public Function GetExternalSupplyUpperBound() As Long
            ' Reads planUnits, so it always returns the same value as GetPlanUnits.
            Return planUnits
        End Function

        '外部供給上限内（単位数）_計を取得
        Public Function GetExternalSupplyManagement() As Long
            ' Reads unitsLimitAmountManagement, so it always returns the same value as
            ' GetUnitsLimitAmountManagement.
            Return unitsLimitAmountManagement
        End Function

        Public Function GetTotalUnitage() As Long
            Return totalUnitage
        End Function

        Public Function GetUnitPrice() As Integer
            Return unitPrice
        End Function

        Public Function GetInsuranceAmountClaimed() As Long
            Return insuranceAmountClaimed
        End Function

        Public Function GetInsuranceUserWeightedAmount() As Long
            Return insuranceUserWeightedAmount
        End Function

        ''' <summary>
        ''' no is used directly as the array index. Pass 1 to 3 to match the slots that GetCSVData
        ''' writes.
        ''' </summary>
        Public Function GetPublicExpenseUnitPrice(no As Short) As Long
            Return Me.publicExpenseUnitPrice(no)
        End Function

        Public Function GetPublicExpenseTotalAmount(no As Short) As Long
            Return Me.publicExpenseTotalAmount(no)
        End Function

        Public Function GetPublicExpenseLimitBenefitRate(no As Short) As Short
            Return Me.publicExpenseLimitBenefitRate(no)
        End Function

        ''' <summary>
        ''' This array slot is the value written to the CSV public-expense claim column. The GetNew
        ''' variant reads a separate field.
        ''' </summary>
        Public Function GetPublicExpenseAmountClaimed(no As Short) As Long
            Return Me.publicExpenseAmountClaimed(no)
        End Function

        Public Function GetPublicExpenseUserWeightedAmount(no As Short) As Long
            Return Me.publicExpenseUserWeightedAmount(no)
        End Function

        Public Function GetInsuranceTradingVolumeUnitPrice() As Long
            Return Me.insuranceTradingVolumeUnitPrice
        End Function

        Public Function GetInsuranceTradingVolumeAmountClaimed() As Long
            Return Me.insuranceTradingVolumeAmountClaimed
        End Function

        Public Function GetInsuranceTradingVolumeUserWeightedAmount() As Long
            Return Me.insuranceTradingVolumeUserWeightedAmount
        End Function

        ''' <summary>
        ''' The trading-volume public-expense getters index their arrays the same way, with no
        ''' unchecked.
        ''' </summary>
        Public Function GetPublicExpenseTradingVolumeUnitPrice(no As Short) As Long
            Return Me.publicExpenseTradingVolumeUnitPrice(no)
        End Function

        Public Function GetPublicExpenseTradingVolumeAmountClaimed(no As Short) As Long
            Return Me.publicExpenseTradingVolumeAmountClaimed(no)
        End Function

        Public Function GetPublicExpenseTradingVolumeUserWeightedAmount(no As Short) As Long
            Return Me.publicExpenseTradingVolumeUserWeightedAmount(no)
        End Function

        ''' <summary>
        ''' 公費上限管理対象単位数分を取得
        ''' </summary>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <returns>上限管理対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseUnitsLimitAmountManagement(no As Short) As Long
            Return Me.publicExpenseUnitsLimitAmountManagement(no)
        End Function

        ''' <summary>
        ''' 公費上限管理非対象単位数分を取得
        ''' </summary>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <returns>上限管理非対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseUnitsLimitAmountManagementOff(no As Short) As Long
            Return Me.publicExpenseUnitsLimitAmountManagementOff(no)
        End Function

        Public Function GetSatellite() As Boolean
            Return satellite
        End Function

        Public Function GetFoodCostUserWeightedTotal() As Long
            Return foodCostUserWeightedTotal
        End Function

        Public Function GetTaminaru() As Boolean
            Return taminaru
        End Function

        Public Function GetJitunisu() As Boolean
            Return jitunisu
        End Function

        ''' <summary>
        ''' Returns one of the CalcNormal, CalcMorePublicExpenses or CalcNotAccurate values unless a
        ''' caller stored some other integer through SetCalcStatus.
        ''' </summary>
        Public Function GetCalcStatus() As Integer
            Return calcStatus
        End Function

        ''' <summary>
        ''' An absent key returns Nothing, which becomes 0 as a Long, so a missing facility type
        ''' reads the same as one stored as 0. Example: after SetTotalUnitageFacilityType(120, "A"),
        ''' asking for "A" gives 120 and asking for "B" gives 0.
        ''' </summary>
        Public Function GetTotalUnitageFacilityType(FacilityType As String) As Long
            If totalUnitageFacilityType.ContainsKey(FacilityType) Then
                Return CLng(totalUnitageFacilityType.Item(FacilityType))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' When the key exists, the stored array is indexed by no, so an out-of-range no throws.
        ''' When the key is missing, the result is 0 whatever no is.
        ''' </summary>
        Public Function GetPublicExpenseUnitPriceFacilityType(FacilityType As String, no As Short) As Long
            If publicExpenseUnitPriceFacilityType.ContainsKey(FacilityType) Then
                Return CType(publicExpenseUnitPriceFacilityType.Item(FacilityType), Long())(no)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same lookup as GetTotalUnitageFacilityType: a missing key yields 0, and the stored boxed
        ''' Long is unboxed by CLng.
        ''' </summary>
        Public Function GetUnitsLimitAmountManagementFacilityType(FacilityType As String) As Long
            If unitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                Return CLng(unitsLimitAmountManagementFacilityType.Item(FacilityType))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same lookup again, on the table of values outside limit management.
        ''' </summary>
        Public Function GetUnitsLimitAmountManagementOffFacilityType(FacilityType As String) As Long
            If unitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                Return CLng(unitsLimitAmountManagementOffFacilityType.Item(FacilityType))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same pattern as GetPublicExpenseUnitPriceFacilityType: 0 for a missing key, and an
        ''' indexed read of the stored array otherwise.
        ''' </summary>
        Public Function GetPublicExpenseUnitsLimitAmountManagementFacilityType(FacilityType As String, no As Short) As Long
            If publicExpenseUnitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                Return CType(publicExpenseUnitsLimitAmountManagementFacilityType.Item(FacilityType), Long())(no)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same pattern on the table of public-expense values outside limit management.
        ''' </summary>
        Public Function GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(FacilityType As String, no As Short) As Long
            If publicExpenseUnitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                Return CType(publicExpenseUnitsLimitAmountManagementOffFacilityType.Item(FacilityType), Long())(no)
            Else
                Return Nothing
            End If
        End Function

        Public Function GetSSHokensyaCD() As String
            Return Me.sSHokensyaCD
        End Function

        Public Function GetBenefitRate() As Integer
            Return Me.benefitRate
        End Function

        Public Function GetCountUnitage() As Long
            Return Me.countUnitage
        End Function

        Public Function GetOneUserWeightedAmount() As Decimal
            Return Me.oneUserWeightedAmount
        End Function

        Public Function GetUserWeightedAmount() As Decimal
            Return Me.userWeightedAmount
        End Function

        Public Function GetOneUnitsLimitAmountManagement() As Long
            Return Me.oneUnitsLimitAmountManagement
        End Function

        Public Function GetOneUnitPrice() As Decimal
            Return oneUnitPrice
        End Function

        Public Function GetChangeFlag() As Boolean
            Return changeFlag
        End Function

        Public Function GetSummaryPattern() As String
            Return summaryPattern
        End Function

        ''' <summary>
        ''' Numbers 1 and 2 select their own counts. Every other value, including 0, 3 and
        ''' negatives, returns the third count.
        ''' </summary>
        Public Function GetPublicExpenseCount(no As Integer) As Short
            If no = 1 Then
                Return Me.publicExpenseCount1
            ElseIf no = 2 Then
                Return Me.publicExpenseCount2
            End If
            Return Me.publicExpenseCount3
        End Function

        Public Function GetOverUnitageFlag() As Boolean
            Return Me.overUnitageFlag
        End Function

        Public Function GetOneTotalUnitage() As Long
            Return Me.oneTotalUnitage
        End Function

        Public Function GetInsuranceTotalMoney() As Long
            Return Me.insuranceTotalMoney
        End Function

        Public Function GetServiceCount() As Short
            Return Me.serviceCount
        End Function

        Public Function GetOneUnitsLimitAmountManagementOff() As Long
            Return Me.oneUnitsLimitAmountManagementOff
        End Function

        Public Sub SetOneUnitsLimitAmountManagementOff(oneUnitsLimitAmountManagementOff As Long)
            Me.oneUnitsLimitAmountManagementOff = oneUnitsLimitAmountManagementOff
        End Sub

        Public Sub SetServiceCount(serviceCount As Short)
            Me.serviceCount = serviceCount
        End Sub

        Public Sub SetInsuranceTotalMoney(insuranceTotalMoney As Long)
            Me.insuranceTotalMoney = insuranceTotalMoney
        End Sub

        Public Sub SetOverUnitageFlag(overUnitageFlag As Boolean)
            Me.overUnitageFlag = overUnitageFlag
        End Sub

        Public Sub SetOneTotalUnitage(oneTotalUnitage As Long)
            Me.oneTotalUnitage = oneTotalUnitage
        End Sub

        ''' <summary>
        ''' Mirrors GetPublicExpenseCount: any no other than 1 or 2 writes the third count.
        ''' </summary>
        Public Sub SetPublicExpenseCount(peCount As Short, no As Integer)
            If no = 1 Then
                Me.publicExpenseCount1 = peCount
            ElseIf no = 2 Then
                Me.publicExpenseCount2 = peCount
            Else
                Me.publicExpenseCount3 = peCount
            End If
        End Sub

        Public Sub SetSummaryPattern(summaryPattern As String)
            Me.summaryPattern = summaryPattern
        End Sub

        Public Sub SetChangeFlag(changeFlag As Boolean)
            Me.changeFlag = changeFlag
        End Sub

        Public Sub SetOneUnitPrice(oneUnitPrice As Decimal)
            Me.oneUnitPrice = oneUnitPrice
        End Sub

        Public Sub SetOneUnitsLimitAmountManagement(oneUnitsLimitAmountManagement As Long)
            Me.oneUnitsLimitAmountManagement = oneUnitsLimitAmountManagement
        End Sub

        Public Sub SetUserWeightedAmount(userWeightedAmount As Decimal)
            Me.userWeightedAmount = userWeightedAmount
        End Sub

        Public Sub SetOneUserWeightedAmount(oneUserWeightedAmount As Decimal)
            Me.oneUserWeightedAmount = oneUserWeightedAmount
        End Sub

        Public Sub SetCountUnitage(countUnitage As Long)
            Me.countUnitage = countUnitage
        End Sub

        Public Sub SetBenefitRate(benefitRate As Integer)
            Me.benefitRate = benefitRate
        End Sub

        Public Sub SetSSHokensyaCD(sSHokensyaCD As String)
            Me.sSHokensyaCD = sSHokensyaCD
        End Sub

        Public Sub SetServiceKindCode(serviceKindCode As String)
            Me.serviceKindCode = serviceKindCode
        End Sub

        Public Sub SetServiceDays(serviceDays As Short)
            Me.serviceDays = serviceDays
        End Sub

        Public Sub SetPlanUnits(planUnits As Long)
            Me.planUnits = planUnits
        End Sub

        ''' <summary>
        ''' 上限管理対象単位数分を設定
        ''' </summary>
        ''' <param name="unitsLimitAmountManagement">上限管理対象単位数分</param>
        ''' <remarks></remarks>
        Public Sub SetUnitsLimitAmountManagement(unitsLimitAmountManagement As Long)
            Me.unitsLimitAmountManagement = unitsLimitAmountManagement
        End Sub

        ''' <summary>
        ''' 上限管理非対象単位数分を設定
        ''' </summary>
        ''' <param name="unitsLimitamountManagementOff">上限管理非対象単位数分</param>
        ''' <remarks></remarks>
        Public Sub SetUnitsLimitAmountManagementOff(unitsLimitamountManagementOff As Long)
            Me.unitsLimitAmountManagementOff = unitsLimitamountManagementOff
        End Sub

        '外部供給上限（単位数）設定
        Public Sub SetExternalSupplyUpperBound(externalSupplyUpperBound As Long)
            ' Writes planUnits, so it replaces whatever SetPlanUnits stored, and the reverse.
            Me.planUnits = externalSupplyUpperBound
        End Sub

        '外部供給上限内（単位数）_計設定
        Public Sub SetExternalSupplyManagement(externalSupplyManagement As Long)
            ' Writes unitsLimitAmountManagement, so it and SetUnitsLimitAmountManagement overwrite
            ' each other.
            Me.unitsLimitAmountManagement = externalSupplyManagement
        End Sub

        Public Sub SetTotalUnitage(totalUnitage As Long)
            Me.totalUnitage = totalUnitage
        End Sub

        Public Sub SetUnitPrice(unitPrice As Integer)
            Me.unitPrice = unitPrice
        End Sub

        Public Sub SetInsuranceAmountClaimed(insuranceAmountClaimed As Long)
            Me.insuranceAmountClaimed = insuranceAmountClaimed
        End Sub

        Public Sub SetInsuranceUserWeightedAmount(insuranceUserWeightedAmount As Long)
            Me.insuranceUserWeightedAmount = insuranceUserWeightedAmount
        End Sub

        ''' <summary>
        ''' Writes array slot no. This storage is separate from SetNewPublicExpenseUnitPrice. On a
        ''' clone the array is shared with the original, so the write shows in both.
        ''' </summary>
        Public Sub SetPublicExpenseUnitPrice(peUnitPrice As Long, no As Short)
            Me.publicExpenseUnitPrice(no) = peUnitPrice
        End Sub

        Public Sub SetPublicExpenseTotalAmount(peTotalAmount As Long, no As Short)
            Me.publicExpenseTotalAmount(no) = peTotalAmount
        End Sub

        Public Sub SetPublicExpenseLimitBenefitRate(peLimitBenefitRate As Short, no As Short)
            Me.publicExpenseLimitBenefitRate(no) = peLimitBenefitRate
        End Sub

        Public Sub SetPublicExpenseAmountClaimed(peAmountClaimed As Long, no As Short)
            Me.publicExpenseAmountClaimed(no) = peAmountClaimed
        End Sub

        Public Sub SetPublicExpenseUserWeightedAmount(peUserWeightedAmount As Long, no As Short)
            Me.publicExpenseUserWeightedAmount(no) = peUserWeightedAmount
        End Sub


        Public Sub SetInsuranceTradingVolumeUnitPrice(insuranceTradingVolumeUnitPrice As Long)
            Me.insuranceTradingVolumeUnitPrice = insuranceTradingVolumeUnitPrice
        End Sub

        Public Sub SetInsuranceTradingVolumeAmountClaimed(insuranceTradingVolumeAmountClaimed As Long)
            Me.insuranceTradingVolumeAmountClaimed = insuranceTradingVolumeAmountClaimed
        End Sub

        Public Sub SetInsuranceTradingVolumeUserWeightedAmount(insuranceTradingVolumeUserWeightedAmount As Long)
            Me.insuranceTradingVolumeUserWeightedAmount = insuranceTradingVolumeUserWeightedAmount
        End Sub

        Public Sub SetPublicExpenseTradingVolumeUnitPrice(peTradingVolumeUnitPrice As Long, no As Short)
            Me.publicExpenseTradingVolumeUnitPrice(no) = peTradingVolumeUnitPrice
        End Sub

        Public Sub SetPublicExpenseTradingVolumeAmountClaimed(peTradingVolumeAmountClaimed As Long, no As Short)
            Me.publicExpenseTradingVolumeAmountClaimed(no) = peTradingVolumeAmountClaimed
        End Sub

        Public Sub SetPublicExpenseTradingVolumeUserWeightedAmount(peTradingVolumeUserWeightedAmount As Long, no As Short)
            Me.publicExpenseTradingVolumeUserWeightedAmount(no) = peTradingVolumeUserWeightedAmount
        End Sub

        ''' <summary>
        ''' 公費上限管理対象単位数分を設定
        ''' </summary>
        ''' <param name="peUnitsLimitAmountManagement">上限管理対象単位数分</param>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseUnitsLimitAmountManagement(peUnitsLimitAmountManagement As Long, no As Short)
            Me.publicExpenseUnitsLimitAmountManagement(no) = peUnitsLimitAmountManagement
        End Sub

        ''' <summary>
        ''' 公費上限管理非対象単位数分を設定
        ''' </summary>
        ''' <param name="peUnitLimitAmountManagementOff">上限管理非対象単位数分</param>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseUnitsLimitAmountManagementOff(peUnitLimitAmountManagementOff As Long, no As Short)
            Me.publicExpenseUnitsLimitAmountManagementOff(no) = peUnitLimitAmountManagementOff
        End Sub

        Public Sub SetSatellite(satellite As Boolean)
            Me.satellite = satellite
        End Sub

        Public Sub SetFoodCostUserWeightedTotal(foodCostUserWeightedTotal As Long)
            Me.foodCostUserWeightedTotal = foodCostUserWeightedTotal
        End Sub

        Public Sub SetTaminaru(taminaru As Boolean)
            Me.taminaru = taminaru
        End Sub

        Public Sub SetJitunisu(jitunisu As Boolean)
            Me.jitunisu = jitunisu
        End Sub

        ''' <summary>
        ''' Remove then Add keeps one entry per facility type, with the latest value winning. The
        ''' value is stored boxed and converted back by CLng on read.
        ''' </summary>
        Public Sub SetTotalUnitageFacilityType(totalUnitage As Long, FacilityType As String)
            If totalUnitageFacilityType.ContainsKey(FacilityType) Then
                totalUnitageFacilityType.Remove(FacilityType)
            End If
            totalUnitageFacilityType.Add(FacilityType, totalUnitage)
        End Sub

        ''' <summary>
        ''' Updates one slot of the array stored for a facility type. Example: (100, "A", 1) creates
        ''' [0, 100, 0, 0]; a later call with (200, "A", 2) fetches that array, sets slot 2 and
        ''' re-adds it, giving [0, 100, 200, 0].
        ''' </summary>
        Public Sub SetPublicExpenseUnitPriceFacilityType(peUnitPrice As Long, FacilityType As String, no As Short)
            Dim unitPriceNum() As Long

            ' The existing array is taken before Remove and re-added after the write, so slots set
            ' by earlier calls survive.
            If publicExpenseUnitPriceFacilityType.ContainsKey(FacilityType) Then
                unitPriceNum = CType(publicExpenseUnitPriceFacilityType.Item(FacilityType), Long())
                publicExpenseUnitPriceFacilityType.Remove(FacilityType)
            Else
                ' A new array is sized from publicExpenseUnitPrice so that its slots line up with
                ' the instance arrays.
                ReDim unitPriceNum(publicExpenseUnitPrice.GetUpperBound(0))
            End If

            ' If no is out of range, this throws after the old entry has already been removed, and
            ' that key is then absent from the table.
            unitPriceNum(no) = peUnitPrice

            publicExpenseUnitPriceFacilityType.Add(FacilityType, unitPriceNum)
        End Sub

        Public Sub SetUnitsLimitAmountManagementFacilityType(unitsLimitAmountManagement As Long, FacilityType As String)
            If unitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagementFacilityType.Remove(FacilityType)
            End If
            unitsLimitAmountManagementFacilityType.Add(FacilityType, unitsLimitAmountManagement)
        End Sub

        Public Sub SetUnitsLimitAmountManagementOffFacilityType(unitsLimitamountManagementOff As Long, FacilityType As String)
            If unitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagementOffFacilityType.Remove(FacilityType)
            End If
            unitsLimitAmountManagementOffFacilityType.Add(FacilityType, unitsLimitamountManagementOff)
        End Sub

        ''' <summary>
        ''' Same slot-update pattern as SetPublicExpenseUnitPriceFacilityType, on the limit-managed
        ''' table. Inside this method the local array shadows the instance field named
        ''' unitsLimitAmountManagement.
        ''' </summary>
        Public Sub SetPublicExpenseUnitsLimitAmountManagementFacilityType(peUnitsLimitAmountManagement As Long, FacilityType As String, no As Short)
            Dim unitsLimitAmountManagement() As Long

            If publicExpenseUnitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagement = CType(publicExpenseUnitsLimitAmountManagementFacilityType.Item(FacilityType), Long())
                publicExpenseUnitsLimitAmountManagementFacilityType.Remove(FacilityType)
            Else
                ReDim unitsLimitAmountManagement(publicExpenseUnitsLimitAmountManagement.GetUpperBound(0))
            End If

            unitsLimitAmountManagement(no) = peUnitsLimitAmountManagement

            publicExpenseUnitsLimitAmountManagementFacilityType.Add(FacilityType, unitsLimitAmountManagement)
        End Sub

        ''' <summary>
        ''' Same slot-update pattern again. Here the local array shadows the instance field named
        ''' unitsLimitAmountManagementOff.
        ''' </summary>
        Public Sub SetPublicExpenseUnitsLimitAmountManagementOffFacilityType(peUnitLimitAmountManagementOff As Long, FacilityType As String, no As Short)
            Dim unitsLimitAmountManagementOff() As Long

            If publicExpenseUnitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagementOff = CType(publicExpenseUnitsLimitAmountManagementOffFacilityType.Item(FacilityType), Long())
                publicExpenseUnitsLimitAmountManagementOffFacilityType.Remove(FacilityType)
            Else
                ReDim unitsLimitAmountManagementOff(publicExpenseUnitsLimitAmountManagementOff.GetUpperBound(0))
            End If

            unitsLimitAmountManagementOff(no) = peUnitLimitAmountManagementOff

            publicExpenseUnitsLimitAmountManagementOffFacilityType.Add(FacilityType, unitsLimitAmountManagementOff)
        End Sub

        Public Sub SetTradingVolumeRecuperationAmountClaimed(tradingVolumeRecuperationAmountClaimed As Long)
            Me.tradingVolumeRecuperationAmountClaimed = tradingVolumeRecuperationAmountClaimed
        End Sub

        ''' <summary>
        ''' no indexes the four-slot array that the constructor sets up.
        ''' </summary>
        Public Sub SetTradingVolumeRecuperationPublicExpenseAmountClaimed(tradingVolumeRecuperationPublicExpenseAmountClaimed As Long, no As Short)
            Me.tradingVolumeRecuperationPublicExpenseAmountClaimed(no) = tradingVolumeRecuperationPublicExpenseAmountClaimed
        End Sub

        Public Function GetTradingVolumeRecuperationAmountClaimed() As Long
            Return tradingVolumeRecuperationAmountClaimed
        End Function

        Public Function GetTradingVolumeRecuperationPublicExpenseAmountClaimed(no As Short) As Long
            Return tradingVolumeRecuperationPublicExpenseAmountClaimed(no)
        End Function

        Public Sub SetTradingVolumeConsultationAmountClaimed(tradingVolumeConsultationAmountClaimed As Long)
            Me.tradingVolumeConsultationAmountClaimed = tradingVolumeConsultationAmountClaimed
        End Sub

        ''' <summary>
        ''' Indexed the same way as the recuperation array, with slots 0 to 3.
        ''' </summary>
        Public Sub SetTradingVolumeConsultationPublicExpenseAmountClaimed(tradingVolumeConsultationPublicExpenseAmountClaimed As Long, no As Short)
            Me.tradingVolumeConsultationPublicExpenseAmountClaimed(no) = tradingVolumeConsultationPublicExpenseAmountClaimed
        End Sub

        Public Function GetTradingVolumeConsultationAmountClaimed() As Long
            Return tradingVolumeConsultationAmountClaimed
        End Function

        Public Function GetTradingVolumeConsultationPublicExpenseAmountClaimed(no As Short) As Long
            Return tradingVolumeConsultationPublicExpenseAmountClaimed(no)
        End Function

        ''' <summary>
        ''' 合計行データをCSV形式化する
        ''' </summary>
        ''' <param name="styleNo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetCSVData(Optional styleNo As String = "7111") As String
            Dim csv As New Text.StringBuilder

            ' The first column is the service kind code; recordKindCode never appears in the row.
            csv.Append(Util.CSVUtil.ToCSV(serviceKindCode))
            If BasicInfo.isSo(styleNo) Then
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                       '日数
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                       '限度基準額対象単位数
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                       '上限管理対象単位数
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                       '上限管理対象外単位数
            Else
                ' Numeric columns go through ToCSVZero and blank columns through ToCSV, in this
                ' branch and throughout the method.
                csv.Append(Util.CSVUtil.ToCSVZero(serviceDays))             '日数
                csv.Append(Util.CSVUtil.ToCSVZero(planUnits))               '限度基準額対象単位数
                csv.Append(Util.CSVUtil.ToCSVZero(unitsLimitAmountManagement))    '上限管理対象単位数
                csv.Append(Util.CSVUtil.ToCSVZero(unitsLimitAmountManagementOff))     '上限管理対象外単位数
            End If

            ' These two columns are empty for every style.
            csv.Append(Util.CSVUtil.ToCSV(String.Empty))                           '公費請求額（上限）
            csv.Append(Util.CSVUtil.ToCSV(String.Empty))                           '公費請求額（超過）

            ' Total units, unit price and insurance claim are written for every style, including
            ' when isSo is true.
            csv.Append(Util.CSVUtil.ToCSVZero(totalUnitage))                '総単位数
            csv.Append(Util.CSVUtil.ToCSVZero(unitPrice))                   '単位数単価
            csv.Append(Util.CSVUtil.ToCSVZero(insuranceAmountClaimed))     '保険請求額

            If BasicInfo.isSo(styleNo) Then
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                        '保険対象者負担額
            Else
                csv.Append(Util.CSVUtil.ToCSVZero(insuranceUserWeightedAmount))     '保険対象者負担額
            End If

            '総合事業の場合
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' For style "28" only public expense 1 gets its unit price and claim. For any
                ' other style every slot is written. Example: with "28", slots 2 and 3 each give
                ' two empty columns, but their user-burden column still follows unless isSo is
                ' true.
                If i = 1 OrElse Not "28".Equals(styleNo) Then
                    csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseUnitPrice(i)))     '公費単位数単価     'UPD 2012/01/27
                    csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseAmountClaimed(i))) '公費請求額            'UPD 2012/01/27
                Else
                    csv.Append(Util.CSVUtil.ToCSV(String.Empty))     '公費単位数単価
                    csv.Append(Util.CSVUtil.ToCSV(String.Empty))     '公費請求額
                End If

                If BasicInfo.isSo(styleNo) Then
                    csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                 '公費対象者負担額
                Else
                    csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseUserWeightedAmount(i)))       '公費対象者負担額
                End If
            Next

            '保険_取引保険分
            If BasicInfo.isSo(styleNo) Then
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                '取引保険_単位数単価
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                '取引保険_保険請求額
                csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                '取引保険_保険対象者負担額
            Else
                csv.Append(Util.CSVUtil.ToCSVZero(insuranceTradingVolumeUnitPrice))         '取引保険_単位数単価
                csv.Append(Util.CSVUtil.ToCSVZero(insuranceTradingVolumeAmountClaimed))     '取引保険_保険請求額
                csv.Append(Util.CSVUtil.ToCSVZero(insuranceTradingVolumeUserWeightedAmount))    '取引保険_保険対象者負担額
            End If

            ' Each public expense adds three trading-volume columns. The index starts at 1, so
            ' slot 0 of each array is never output.
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '保険_公費取引
                If BasicInfo.isSo(styleNo) Then
                    csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                '取引保険_単位数単価
                    csv.Append(Util.CSVUtil.ToCSV(String.Empty))                                '取引保険_保険請求額
                Else
                    csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseTradingVolumeUnitPrice(i)))         '取引保険_単位数単価
                    csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseTradingVolumeAmountClaimed(i)))     '取引保険_保険請求額
                End If

                If BasicInfo.isSo(styleNo) Then
                    ' Only the last column of the row goes through ToEndCSV or ToEndCSVZero; every
                    ' earlier column uses the plain form. Reordering columns means moving this End
                    ' call to the new last column.
                    If i = DetailInfo.PublicExpenseMaxCount Then
                        csv.Append(Util.CSVUtil.ToEndCSV(String.Empty))    '取引保険_保険対象者負担額(最後の１回
                    Else
                        csv.Append(Util.CSVUtil.ToCSV(String.Empty))    '取引保険_保険対象者負担額
                    End If
                Else
                    If i = DetailInfo.PublicExpenseMaxCount Then
                        csv.Append(Util.CSVUtil.ToEndCSVZero(publicExpenseTradingVolumeUserWeightedAmount(i)))    '取引保険_保険対象者負担額(最後の１回
                    Else
                        csv.Append(Util.CSVUtil.ToCSVZero(publicExpenseTradingVolumeUserWeightedAmount(i)))    '取引保険_保険対象者負担額
                    End If
                End If
            Next

            Return csv.ToString
        End Function

        Public Sub SetCalcStatus(calcStatus As Integer)
            Me.calcStatus = calcStatus
        End Sub

        ''' <summary>
        ''' MemberwiseClone copies value fields but shares every array, Hashtable, the detail list
        ''' and the sub-total dictionary with the original. An indexed Set, AddDetail or
        ''' SetSubTotalInfo on the clone therefore changes the original too, while scalar setters
        ''' affect only the clone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' The For Each casts each element to DetailInfo, so a list holding any other type throws
        ''' InvalidCastException partway through, after the earlier elements have already been
        ''' added.
        ''' </summary>
        Public Sub AddDetail(details As IList)
            For Each detail As DetailInfo In details
                AddDetail(detail)
            Next
        End Sub

        ''' <summary>
        ''' Appends without checking for duplicates, so adding the same DetailInfo twice lists it
        ''' twice.
        ''' </summary>
        Public Sub AddDetail(detail As DetailInfo)
            detailList.Add(detail)
        End Sub

        ''' <summary>
        ''' Returns the internal ArrayList itself, so callers see later additions and can change its
        ''' contents.
        ''' </summary>
        Public Function GetDetail() As IList
            Return detailList
        End Function

        ''' <summary>
        ''' Empties only the detail list and keeps totals and sub-totals. A clone sharing the list
        ''' loses its details as well.
        ''' </summary>
        Public Sub ClearDetailList()
            detailList.Clear()
        End Sub

        ''' <summary>
        ''' Reads the per-number scalar fields, not the publicExpenseUnitPrice array, so this and
        ''' GetPublicExpenseUnitPrice can disagree. Any no other than 1 or 2 reads the third field.
        ''' </summary>
        Public Function GetNewPublicExpenseUnitPrice(no As Integer) As Long
            If no = 1 Then
                Return publicExpenseUnitPrice1
            ElseIf no = 2 Then
                Return publicExpenseUnitPrice2
            Else
                Return publicExpenseUnitPrice3
            End If
        End Function

        ''' <summary>
        ''' Writes only the scalar field. GetCSVData never reads these fields, so values set here do
        ''' not reach the CSV row.
        ''' </summary>
        Public Sub SetNewPublicExpenseUnitPrice(peUnitPrice As Long, no As Integer)
            If no = 1 Then
                publicExpenseUnitPrice1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseUnitPrice2 = peUnitPrice
            Else
                publicExpenseUnitPrice3 = peUnitPrice
            End If
        End Sub

        ''' <summary>
        ''' Same number mapping as GetNewPublicExpenseUnitPrice, on the total-amount scalars;
        ''' independent of publicExpenseTotalAmount.
        ''' </summary>
        Public Function GetNewPublicExpenseTotalAmount(no As Integer) As Long
            If no = 1 Then
                Return publicExpenseTotalAmount1
            ElseIf no = 2 Then
                Return publicExpenseTotalAmount2
            Else
                Return publicExpenseTotalAmount3
            End If
        End Function

        ''' <summary>
        ''' Stores the value in the total-amount scalar chosen by no, with any no other than 1 or 2
        ''' going to the third.
        ''' </summary>
        Public Sub SetNewPublicExpenseTotalAmount(peUnitPrice As Long, no As Integer)
            If no = 1 Then
                publicExpenseTotalAmount1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseTotalAmount2 = peUnitPrice
            Else
                publicExpenseTotalAmount3 = peUnitPrice
            End If
        End Sub

        ''' <summary>
        ''' Reads the claim scalars, which are separate from the publicExpenseAmountClaimed array
        ''' that feeds the CSV.
        ''' </summary>
        Public Function GetNewPublicExpenseAmountClaimed(no As Integer) As Long
            If no = 1 Then
                Return publicExpenseAmountClaimed1
            ElseIf no = 2 Then
                Return publicExpenseAmountClaimed2
            Else
                Return publicExpenseAmountClaimed3
            End If
        End Function

        ''' <summary>
        ''' Same mapping on the claim scalars; 0 and 3 both write the third.
        ''' </summary>
        Public Sub SetNewPublicExpenseAmountClaimed(peUnitPrice As Long, no As Integer)
            If no = 1 Then
                publicExpenseAmountClaimed1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseAmountClaimed2 = peUnitPrice
            Else
                publicExpenseAmountClaimed3 = peUnitPrice
            End If
        End Sub

        ''' <summary>
        ''' Reads the user-burden scalars, separate from the publicExpenseUserWeightedAmount array.
        ''' </summary>
        Public Function GetNewPublicExpenseUserWeightedAmount(no As Integer) As Long
            If no = 1 Then
                Return publicExpenseUserWeightedAmount1
            ElseIf no = 2 Then
                Return publicExpenseUserWeightedAmount2
            Else
                Return publicExpenseUserWeightedAmount3
            End If
        End Function

        ''' <summary>
        ''' 公費上限管理対象単位数分を取得
        ''' </summary>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <returns>上限管理対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetNewPublicExpenseUnitsLimitAmountManagement(no As Short) As Long
            ' no is a Short here but is mapped the same way: 1 and 2 select their own fields and
            ' anything else selects the third.
            If no = 1 Then
                Return publicExpenseUnitsLimitAmountManagement1
            ElseIf no = 2 Then
                Return publicExpenseUnitsLimitAmountManagement2
            Else
                Return publicExpenseUnitsLimitAmountManagement3
            End If
        End Function

        ''' <summary>
        ''' 公費上限管理非対象単位数分を取得
        ''' </summary>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <returns>上限管理非対象単位数分</returns>
        ''' <remarks></remarks>
        Public Function GetNewPublicExpenseUnitsLimitAmountManagementOff(no As Short) As Long
            ' Same mapping on the scalars outside limit management; independent of the
            ' publicExpenseUnitsLimitAmountManagementOff array.
            If no = 1 Then
                Return publicExpenseUnitsLimitAmountManagementOff1
            ElseIf no = 2 Then
                Return publicExpenseUnitsLimitAmountManagementOff2
            Else
                Return publicExpenseUnitsLimitAmountManagementOff3
            End If
        End Function

        ''' <summary>
        ''' Writes the user-burden scalar for no; the CSV user-burden columns still come from the
        ''' array.
        ''' </summary>
        Public Sub SetNewPublicExpenseUserWeightedAmount(peUnitPrice As Long, no As Integer)
            If no = 1 Then
                publicExpenseUserWeightedAmount1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseUserWeightedAmount2 = peUnitPrice
            Else
                publicExpenseUserWeightedAmount3 = peUnitPrice
            End If
        End Sub

        ''' <summary>
        ''' 公費上限管理対象単位数分を設定
        ''' </summary>
        ''' <param name="peUnitLimitAmount">上限管理対象単位数分</param>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <remarks></remarks>
        Public Sub SetNewPublicExpenseUnitsLimitAmountManagement(peUnitLimitAmount As Long, no As Integer)
            ' Writes the limit-managed scalar for no, with any value other than 1 or 2 going to
            ' the third.
            If no = 1 Then
                publicExpenseUnitsLimitAmountManagement1 = peUnitLimitAmount
            ElseIf no = 2 Then
                publicExpenseUnitsLimitAmountManagement2 = peUnitLimitAmount
            Else
                publicExpenseUnitsLimitAmountManagement3 = peUnitLimitAmount
            End If
        End Sub

        ''' <summary>
        ''' 公費上限管理非対象単位数分を設定
        ''' </summary>
        ''' <param name="peUnitLimitAmountOff">上限管理非対象単位数分</param>
        ''' <param name="no">記録区分に応じた連番</param>
        ''' <remarks></remarks>
        Public Sub SetNewPublicExpenseUnitsLimitAmountManagementOff(peUnitLimitAmountOff As Long, no As Integer)
            ' Writes the scalar outside limit management, with the same 1, 2 or otherwise-third
            ' mapping.
            If no = 1 Then
                publicExpenseUnitsLimitAmountManagementOff1 = peUnitLimitAmountOff
            ElseIf no = 2 Then
                publicExpenseUnitsLimitAmountManagementOff2 = peUnitLimitAmountOff
            Else
                publicExpenseUnitsLimitAmountManagementOff3 = peUnitLimitAmountOff
            End If
        End Sub

        ''' <summary>
        ''' peCountUnitage is only stored and returned. It is declared further down, which VB
        ''' allows.
        ''' </summary>
        Public Sub SetPeCountUnitage(peCountUnitage As Long)
            Me.peCountUnitage = peCountUnitage
        End Sub

        Public Function GetPeCountUnitage() As Long
            Return peCountUnitage
        End Function

        '訪問介護全額事業所の場合に総合事業の単位数を加算するためのカウント
        Private peCountUnitage As Long
        '-----------------------------------------------------------------------
        'サマリー行の生成、バリエーション毎のサマリー行は異なる
        Private publicExpenseUnitPrice1 As Long
        ''' <summary>
        ''' These are the scalar counterparts of the public-expense arrays for numbers 1 to 3. Only
        ''' the GetNew and SetNew methods touch them, and as value fields Clone copies them rather
        ''' than sharing them.
        ''' </summary>
        Private publicExpenseUnitPrice2 As Long
        Private publicExpenseUnitPrice3 As Long

        Private publicExpenseTotalAmount1 As Long
        Private publicExpenseTotalAmount2 As Long
        Private publicExpenseTotalAmount3 As Long

        ''' <summary>
        ''' The claim scalars hold whatever SetNewPublicExpenseAmountClaimed last stored and stay 0
        ''' until then.
        ''' </summary>
        Private publicExpenseAmountClaimed1 As Long
        Private publicExpenseAmountClaimed2 As Long
        Private publicExpenseAmountClaimed3 As Long

        Private publicExpenseUserWeightedAmount1 As Long
        Private publicExpenseUserWeightedAmount2 As Long
        Private publicExpenseUserWeightedAmount3 As Long

        ''' <summary>
        ''' The limit-managed scalars default to 0 until the matching SetNew method writes them.
        ''' </summary>
        Private publicExpenseUnitsLimitAmountManagement1 As Long
        Private publicExpenseUnitsLimitAmountManagement2 As Long
        Private publicExpenseUnitsLimitAmountManagement3 As Long

        Private publicExpenseUnitsLimitAmountManagementOff1 As Long
        Private publicExpenseUnitsLimitAmountManagementOff2 As Long
        Private publicExpenseUnitsLimitAmountManagementOff3 As Long
        '-----------------------------------------------------------------------

    End Class
End Namespace
