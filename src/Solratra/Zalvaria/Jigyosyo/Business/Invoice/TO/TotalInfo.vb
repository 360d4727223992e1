' Holds one total record for an invoice's detail lines and turns it into one comma-separated line.
' The caller fills the record through the setters with service days, unit counts, insurance
' amounts and per-public-expense amounts, then calls GetCSVData. Per-expense values are kept three
' ways: in arrays indexed by the expense number, in separate scalar fields reached through the
' GetNew/SetNew methods, and in Hashtables keyed by facility type whose values are Long arrays of
' the same length. Detail rows can be attached with AddDetail, and nested subtotal records are
' kept in a dictionary by key. Clone gives a shallow copy, so arrays, tables, lists and the
' dictionary stay shared with the original.
Imports System.Text

Imports Solratra.Zalvaria.Jigyosyo.Util

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 請求書明細の集計レコードを扱う為のクラスです。
    ''' </summary>
    Public Class TotalInfo : Implements ICloneable

        ''' <summary>
        ''' First field of every CSV line. It stays Nothing until SetServiceKindCode is called, and
        ''' GetCSVData writes it whatever the style.
        ''' </summary>
        Private serviceKindCode As String
        ''' <summary>
        ''' Fixed at "10" with no setter. GetCSVData does not write it, so only GetRecordKindCode
        ''' exposes it.
        ''' </summary>
        Private ReadOnly recordKindCode As String = "10"
        ''' <summary>
        ''' This value and the next three are written by GetCSVData only when BasicInfo.isSo returns
        ''' False for the style. Otherwise empty fields take their place.
        ''' </summary>
        Private serviceDays As Short = 0
        ''' <summary>
        ''' Also read and written by GetExternalSupplyUpperBound and SetExternalSupplyUpperBound, so
        ''' those methods and the PlanUnits ones change the same value.
        ''' </summary>
        Private planUnits As Long = 0
        ''' <summary>
        ''' Also read and written by GetExternalSupplyManagement and SetExternalSupplyManagement, so
        ''' both accessor pairs share this one value.
        ''' </summary>
        Private unitsLimitAmountManagement As Long = 0
        Private unitsLimitAmountManagementOff As Long = 0
        Private totalUnitage As Long = 0
        Private unitPrice As Integer = 0
        Private insuranceAmountClaimed As Long = 0
        Private insuranceUserWeightedAmount As Long = 0
        ''' <summary>
        ''' Each per-expense array here is created in the constructor with slots 0 to 3 and indexed
        ''' directly by the caller's number. GetCSVData reads slots 1 up to
        ''' DetailInfo.PublicExpenseMaxCount, so a value stored in slot 0 never reaches the CSV
        ''' line.
        ''' </summary>
        Private publicExpenseUnitPrice() As Long
        Private publicExpenseTotalAmount() As Long
        ''' <summary>
        ''' Kept as Short, unlike the Long arrays around it. It is stored and returned but not
        ''' written by GetCSVData.
        ''' </summary>
        Private publicExpenseLimitBenefitRate() As Short
        Private publicExpenseAmountClaimed() As Long
        Private publicExpenseUserWeightedAmount() As Long
        Private insuranceTradingVolumeUnitPrice As Long = 0
        Private insuranceTradingVolumeAmountClaimed As Long = 0
        Private insuranceTradingVolumeUserWeightedAmount As Long = 0
        Private publicExpenseTradingVolumeUnitPrice() As Long
        Private publicExpenseTradingVolumeAmountClaimed() As Long
        Private publicExpenseTradingVolumeUserWeightedAmount() As Long
        Private publicExpenseUnitsLimitAmountManagement() As Long
        Private publicExpenseUnitsLimitAmountManagementOff() As Long
        ''' <summary>
        ''' The facility-type tables are keyed by a facility type string. The total unitage table
        ''' and the two non-public-expense limit tables hold one boxed Long per key. The three
        ''' public-expense tables hold a Long array per key, sized like the matching per-expense
        ''' array.
        ''' </summary>
        Private totalUnitageFacilityType As New Hashtable
        Private publicExpenseUnitPriceFacilityType As New Hashtable
        Private unitsLimitAmountManagementFacilityType As New Hashtable
        Private unitsLimitAmountManagementOffFacilityType As New Hashtable
        Private publicExpenseUnitsLimitAmountManagementFacilityType As New Hashtable
        Private publicExpenseUnitsLimitAmountManagementOffFacilityType As New Hashtable
        ''' <summary>
        ''' This flag and the taminaru and jitunisu flags are only stored and returned. GetCSVData
        ''' does not read them.
        ''' </summary>
        Private satellite As Boolean = False
        ''' <summary>
        ''' Takes whatever the shared CalcNormal holds when the instance is created. Because
        ''' CalcNormal is a writable shared field, reassigning it changes the starting status of
        ''' later instances.
        ''' </summary>
        Private calcStatus As Integer = CalcNormal
        Private foodCostUserWeightedTotal As Long = 0
        Private taminaru As Boolean = False
        Private jitunisu As Boolean = False
        Private tradingVolumeRecuperationAmountClaimed As Long = 0
        ''' <summary>
        ''' Like the consultation array below, this array is allocated in the constructor and
        ''' indexed by expense number. GetCSVData does not write either array.
        ''' </summary>
        Private tradingVolumeRecuperationPublicExpenseAmountClaimed() As Long
        Private tradingVolumeConsultationAmountClaimed As Long = 0
        Private tradingVolumeConsultationPublicExpenseAmountClaimed() As Long
        ''' <summary>
        ''' Only stored and returned through GetSSHokensyaCD and SetSSHokensyaCD.
        ''' </summary>
        Private sSHokensyaCD As String

        '2009/11/16 Ver.7.1 Begin
        Private benefitRate As Integer
        ''' <summary>
        ''' None of the fields from here through serviceCount appear in the line built by
        ''' GetCSVData. They are only stored by their setters and returned by their getters, and the
        ''' Decimal ones keep fractions that the Long totals cannot.
        ''' </summary>
        Private countUnitage As Long
        Private oneUserWeightedAmount As Decimal
        Private userWeightedAmount As Decimal
        Private oneUnitsLimitAmountManagement As Long = 0
        Private oneUnitsLimitAmountManagementOff As Long = 0
        Private oneUnitPrice As Decimal = 0
        Private changeFlag As Boolean = False
        Private summaryPattern As String = String.Empty
        Private publicExpenseCount1 As Short = 0
        Private publicExpenseCount2 As Short = 0
        Private publicExpenseCount3 As Short = 0
        Private overUnitageFlag As Boolean = False
        Private oneTotalUnitage As Long = 0
        Private insuranceTotalMoney As Long = 0
        Private serviceCount As Short = 0
        ''' <summary>
        ''' Holds the DetailInfo rows added through AddDetail. GetDetail hands out this same list,
        ''' and a clone shares it.
        ''' </summary>
        Private detailList As New ArrayList

#Region "2013/07/02 開始国調対応"
        ''' <summary>
        ''' Maps each subtotal key to one nested TotalInfo. The dictionary object itself is shared
        ''' with any copy made by Clone.
        ''' </summary>
        Private subTotalDictionary As IDictionary(Of String, TotalInfo) = New Dictionary(Of String, TotalInfo)

        ''' <summary>
        ''' Returns the live dictionary rather than a copy, so a caller's Add or Remove changes this
        ''' record's subtotals directly.
        ''' </summary>
        Public Function GetSubTotalInfoDictionary() As IDictionary(Of String, TotalInfo)
            Return subTotalDictionary
        End Function
        ''' <summary>
        ''' Builds a new list on each call, but the items are the stored TotalInfo objects
        ''' themselves, so changing an item changes the stored subtotal. The order follows
        ''' Dictionary key enumeration, which .NET does not promise to be insertion order.
        ''' </summary>
        Public Function GetSubTotalInfoList() As IList(Of TotalInfo)
            Dim subTotalList As IList(Of TotalInfo) = New List(Of TotalInfo)
            Dim key As String
            For Each key In subTotalDictionary.Keys
                subTotalList.Add(subTotalDictionary(key))
            Next
            Return subTotalList
        End Function
        ''' <summary>
        ''' Removing before adding makes this a replace: setting the same key twice keeps only the
        ''' last TotalInfo, where a plain Add would throw ArgumentException. A Nothing key makes
        ''' ContainsKey throw ArgumentNullException.
        ''' </summary>
        Public Sub SetSubTotalInfo(ByVal subTotalKey As String, ByVal subTotalInfo As TotalInfo)
            If subTotalDictionary.ContainsKey(subTotalKey) Then
                subTotalDictionary.Remove(subTotalKey)
            End If
            subTotalDictionary.Add(subTotalKey, subTotalInfo)
        End Sub
        ''' <summary>
        ''' Returns Nothing for a key that is not present instead of letting the indexer throw
        ''' KeyNotFoundException, so callers must check the result for Nothing.
        ''' </summary>
        Public Function GetSubTotalInfo(ByVal subTotalKey As String) As TotalInfo
            If Not subTotalDictionary.ContainsKey(subTotalKey) Then
                Return Nothing
            End If
            Return subTotalDictionary(subTotalKey)
        End Function
#End Region

        ''' <summary>
        ''' These three status values are writable shared fields, not constants. Code anywhere can
        ''' reassign them, and SetCalcStatus does not check its argument against them.
        ''' </summary>
        Public Shared CalcNormal As Integer = 0
        Public Shared CalcMorePublicExpenses As Integer = 1
        Public Shared CalcNotAccurate As Integer = 2

        '2009/11/16 Ver.7.1 End

        Public Sub New()
            ' New Long(3) {} allocates four slots, 0 to 3, so every per-expense index passed to
            ' the array accessors must fall within 0 to 3.
            publicExpenseUnitPrice = New Long(3) {}
            publicExpenseTotalAmount = New Long(3) {}
            publicExpenseLimitBenefitRate = New Short(3) {}
            publicExpenseAmountClaimed = New Long(3) {}
            publicExpenseUserWeightedAmount = New Long(3) {}

            publicExpenseTradingVolumeUnitPrice = New Long(3) {}
            publicExpenseTradingVolumeAmountClaimed = New Long(3) {}
            publicExpenseTradingVolumeUserWeightedAmount = New Long(3) {}
            publicExpenseUnitsLimitAmountManagement = New Long(3) {}
            publicExpenseUnitsLimitAmountManagementOff = New Long(3) {}
            tradingVolumeRecuperationPublicExpenseAmountClaimed = New Long(3) {}
            tradingVolumeConsultationPublicExpenseAmountClaimed = New Long(3) {}
            ' The loop runs from 0 to DetailInfo.PublicExpenseMaxCount over arrays with upper
            ' bound 3. If that count ever exceeds 3, the constructor throws
            ' IndexOutOfRangeException.
            Dim i As Integer
            For i = 0 To DetailInfo.PublicExpenseMaxCount
                tradingVolumeRecuperationPublicExpenseAmountClaimed(i) = 0
                tradingVolumeConsultationPublicExpenseAmountClaimed(i) = 0
            Next i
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

        Public Function GetUnitsLimitAmountManagement() As Long
            Return unitsLimitAmountManagement
        End Function

        Public Function GetUnitsLimitAmountManagementOff() As Long
            Return unitsLimitAmountManagementOff
        End Function

        '2009/10/20 ADD---S
        Public Function GetExternalSupplyUpperBound() As Long
            ' Returns the same field as GetPlanUnits; there is no separate storage for the
            ' external supply upper bound.
            Return planUnits
        End Function
        Public Function GetExternalSupplyManagement() As Long
            ' Returns the same field as GetUnitsLimitAmountManagement.
            Return unitsLimitAmountManagement
        End Function
        '2009/10/20 ADD---E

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

        Public Function GetPublicExpenseUnitPrice(ByVal no As Short) As Long
            ' The number is used directly as the array index. A value outside 0 to 3 throws
            ' IndexOutOfRangeException, and the same holds for every per-expense array getter and
            ' setter.
            Return publicExpenseUnitPrice(no)
        End Function

        Public Function GetPublicExpenseTotalAmount(ByVal no As Short) As Long
            Return publicExpenseTotalAmount(no)
        End Function

        Public Function GetPublicExpenseLimitBenefitRate(ByVal no As Short) As Short
            ' Returns the Short rate stored by SetPublicExpenseLimitBenefitRate. Slots never set
            ' read back as 0.
            Return publicExpenseLimitBenefitRate(no)
        End Function

        Public Function GetPublicExpenseAmountClaimed(ByVal no As Short) As Long
            Return publicExpenseAmountClaimed(no)
        End Function

        Public Function GetPublicExpenseUserWeightedAmount(ByVal no As Short) As Long
            Return publicExpenseUserWeightedAmount(no)
        End Function

        Public Function GetInsuranceTradingVolumeUnitPrice() As Long
            Return insuranceTradingVolumeUnitPrice
        End Function

        Public Function GetInsuranceTradingVolumeAmountClaimed() As Long
            Return insuranceTradingVolumeAmountClaimed
        End Function

        Public Function GetInsuranceTradingVolumeUserWeightedAmount() As Long
            Return insuranceTradingVolumeUserWeightedAmount
        End Function

        Public Function GetPublicExpenseTradingVolumeUnitPrice(ByVal no As Short) As Long
            Return publicExpenseTradingVolumeUnitPrice(no)
        End Function

        Public Function GetPublicExpenseTradingVolumeAmountClaimed(ByVal no As Short) As Long
            Return publicExpenseTradingVolumeAmountClaimed(no)
        End Function

        Public Function GetPublicExpenseTradingVolumeUserWeightedAmount(ByVal no As Short) As Long
            Return publicExpenseTradingVolumeUserWeightedAmount(no)
        End Function

        Public Function GetPublicExpenseUnitsLimitAmountManagement(ByVal no As Short) As Long
            Return publicExpenseUnitsLimitAmountManagement(no)
        End Function

        Public Function GetPublicExpenseUnitsLimitAmountManagementOff(ByVal no As Short) As Long
            Return publicExpenseUnitsLimitAmountManagementOff(no)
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

        Public Function GetCalcStatus() As Integer
            Return calcStatus
        End Function

        Public Function GetTotalUnitageFacilityType(ByVal FacilityType As String) As Long
            If totalUnitageFacilityType.ContainsKey(FacilityType) Then
                ' CLng unboxes the Long that SetTotalUnitageFacilityType stored. A facility type
                ' that was never set returns 0 rather than throwing.
                Return CLng(totalUnitageFacilityType(FacilityType))
            End If
            Return 0
        End Function

        Public Function GetPublicExpenseUnitPriceFacilityType(ByVal FacilityType As String, ByVal no As Short) As Long
            If publicExpenseUnitPriceFacilityType.ContainsKey(FacilityType) Then
                ' The stored array is cast back and indexed directly. A missing facility type
                ' returns 0, but a present type with a number outside 0 to 3 throws
                ' IndexOutOfRangeException.
                Return (CType(publicExpenseUnitPriceFacilityType(FacilityType), Long()))(no)
            End If
            Return 0
        End Function

        Public Function GetUnitsLimitAmountManagementFacilityType(ByVal FacilityType As String) As Long
            If unitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                ' Same lookup as the total unitage table: an unknown facility type gives 0.
                Return CLng(unitsLimitAmountManagementFacilityType(FacilityType))
            End If
            Return 0
        End Function

        Public Function GetUnitsLimitAmountManagementOffFacilityType(ByVal FacilityType As String) As Long
            If unitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                ' An unknown facility type gives 0. A value is present only after
                ' SetUnitsLimitAmountManagementOffFacilityType has run for that type.
                Return CLng(unitsLimitAmountManagementOffFacilityType(FacilityType))
            End If
            Return 0
        End Function

        '2010/02/22 v7.0.5(仕様追加 No56:国調制約) Begin

        Public Function GetPublicExpenseUnitsLimitAmountManagementFacilityType(ByVal FacilityType As String, ByVal no As Short) As Long
            If publicExpenseUnitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                ' Follows the same rule as the unit price lookup: 0 for an unknown type, direct
                ' array indexing otherwise.
                Return (CType(publicExpenseUnitsLimitAmountManagementFacilityType(FacilityType), Long()))(no)
            End If
            Return 0
        End Function

        Public Function GetPublicExpenseUnitsLimitAmountManagementOffFacilityType(ByVal FacilityType As String, ByVal no As Short) As Long
            If publicExpenseUnitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                ' Reads the array kept by
                ' SetPublicExpenseUnitsLimitAmountManagementOffFacilityType, with 0 for an unknown
                ' facility type.
                Return (CType(publicExpenseUnitsLimitAmountManagementOffFacilityType(FacilityType), Long()))(no)
            End If
            Return 0
        End Function

        '2010/02/22 End
        '#3853

        Public Function GetSSHokensyaCD() As String
            Return sSHokensyaCD
        End Function

        '2009/11/16 Ver.7.1 Begin
        Public Function GetBenefitRate() As Integer
            ' The benefit rate is held as Integer and is independent of the per-expense limit
            ' benefit rate array.
            Return benefitRate
        End Function

        Public Function GetCountUnitage() As Long
            Return countUnitage
        End Function

        Public Function GetOneUserWeightedAmount() As Decimal
            ' Decimal, unlike most amounts in this class, so fractional values set by the caller
            ' come back unchanged.
            Return oneUserWeightedAmount
        End Function

        Public Function GetUserWeightedAmount() As Decimal
            Return userWeightedAmount
        End Function

        Public Function GetOneUnitsLimitAmountManagement() As Long
            Return oneUnitsLimitAmountManagement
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
        Public Function GetPublicExpenseCount(ByVal no As Integer) As Short
            ' Only 1 and 2 have their own cases. Any other number, such as 0, 3 or 5, returns
            ' publicExpenseCount3.
            Select Case no
                Case 1
                    Return publicExpenseCount1
                Case 2
                    Return publicExpenseCount2
                Case Else
                    Return publicExpenseCount3
            End Select
        End Function
        Public Function GetOverUnitageFlag() As Boolean
            Return overUnitageFlag
        End Function
        Public Function GetOneTotalUnitage() As Long
            Return oneTotalUnitage
        End Function
        Public Function GetInsuranceTotalMoney() As Long
            Return insuranceTotalMoney
        End Function
        Public Function GetServiceCount() As Short
            Return serviceCount
        End Function
        Public Function GetOneUnitsLimitAmountManagementOff() As Long
            Return oneUnitsLimitAmountManagementOff
        End Function
        '2013/06/25 P-2858 TR-2861 Add Start
        Public Sub SetOneUnitsLimitAmountManagementOff(ByVal oneUnitsLimitAmountManagementOff As Long)
            ' Stores the per-record value only. unitsLimitAmountManagementOff and the
            ' facility-type tables are not touched.
            Me.oneUnitsLimitAmountManagementOff = oneUnitsLimitAmountManagementOff
        End Sub
        '2013/06/25 P-2858 TR-2861 Add End

        Public Sub SetServiceCount(ByVal serviceCount As Short)
            ' Stored as Short, so the caller's count must fit within Short's range.
            Me.serviceCount = serviceCount
        End Sub
        Public Sub SetInsuranceTotalMoney(ByVal insuranceTotalMoney As Long)
            Me.insuranceTotalMoney = insuranceTotalMoney
        End Sub
        Public Sub SetOverUnitageFlag(ByVal overUnitageFlag As Boolean)
            Me.overUnitageFlag = overUnitageFlag
        End Sub
        Public Sub SetOneTotalUnitage(ByVal oneTotalUnitage As Long)
            Me.oneTotalUnitage = oneTotalUnitage
        End Sub
        Public Sub SetPublicExpenseCount(ByVal peCount As Short, ByVal no As Integer)
            ' Mirrors GetPublicExpenseCount: any number other than 1 or 2 writes
            ' publicExpenseCount3. For example, SetPublicExpenseCount(4, 0) sets the third count
            ' to 4.
            If no = 1 Then
                publicExpenseCount1 = peCount
            ElseIf no = 2 Then
                publicExpenseCount2 = peCount
            Else
                publicExpenseCount3 = peCount
            End If
        End Sub
        Public Sub SetSummaryPattern(ByVal summaryPattern As String)
            ' The pattern string starts as String.Empty rather than Nothing, so GetSummaryPattern
            ' returns an empty string until this is called.
            Me.summaryPattern = summaryPattern
        End Sub
        Public Sub SetChangeFlag(ByVal changeFlag As Boolean)
            Me.changeFlag = changeFlag
        End Sub
        Public Sub SetOneUnitPrice(ByVal oneUnitPrice As Decimal)
            Me.oneUnitPrice = oneUnitPrice
        End Sub
        Public Sub SetOneUnitsLimitAmountManagement(ByVal oneUnitsLimitAmountManagement As Long)
            Me.oneUnitsLimitAmountManagement = oneUnitsLimitAmountManagement
        End Sub
        Public Sub SetUserWeightedAmount(ByVal userWeightedAmount As Decimal)
            Me.userWeightedAmount = userWeightedAmount
        End Sub
        Public Sub SetOneUserWeightedAmount(ByVal oneUserWeightedAmount As Decimal)
            Me.oneUserWeightedAmount = oneUserWeightedAmount
        End Sub
        Public Sub SetCountUnitage(ByVal countUnitage As Long)
            ' Stored as given. GetCSVData writes totalUnitage, not this value.
            Me.countUnitage = countUnitage
        End Sub
        Public Sub SetBenefitRate(ByVal benefitRate As Integer)
            Me.benefitRate = benefitRate
        End Sub
        '2009/11/16 Ver.7.1 End

        Public Sub SetSSHokensyaCD(ByVal sSHokensyaCD As String)
            Me.sSHokensyaCD = sSHokensyaCD
        End Sub

        Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
            Me.serviceKindCode = serviceKindCode
        End Sub

        Public Sub SetServiceDays(ByVal serviceDays As Short)
            Me.serviceDays = serviceDays
        End Sub

        Public Sub SetPlanUnits(ByVal planUnits As Long)
            Me.planUnits = planUnits
        End Sub

        Public Sub SetUnitsLimitAmountManagement(ByVal unitsLimitAmountManagement As Long)
            Me.unitsLimitAmountManagement = unitsLimitAmountManagement
        End Sub

        '2013/06/25 P-2858 TR-2861 Add Start
        Public Sub SetUnitsLimitAmountManagementOff(ByVal unitsLimitamountManagementOff As Long)
            ' This is the value GetCSVData writes in the fourth unit-count column when the style
            ' is not an isSo style.
            Me.unitsLimitAmountManagementOff = unitsLimitamountManagementOff
        End Sub
        '2013/06/25 P-2858 TR-2861 Add End

        '2009/10/20 ADD---S
        Public Sub SetExternalSupplyUpperBound(ByVal externalSupplyUpperBound As Long)
            ' Writes planUnits. For example, SetPlanUnits(500) followed by
            ' SetExternalSupplyUpperBound(300) leaves GetPlanUnits returning 300.
            Me.planUnits = externalSupplyUpperBound
        End Sub

        Public Sub SetExternalSupplyManagement(ByVal externalSupplyManagement As Long)
            ' Writes unitsLimitAmountManagement, the same field SetUnitsLimitAmountManagement
            ' writes, so whichever runs last wins.
            Me.unitsLimitAmountManagement = externalSupplyManagement
        End Sub
        '2009/10/20 ADD---E

        Public Sub SetTotalUnitage(ByVal totalUnitage As Long)
            ' Written by GetCSVData in both branches, right after the two empty unit-price fields.
            Me.totalUnitage = totalUnitage
        End Sub

        Public Sub SetUnitPrice(ByVal unitPrice As Integer)
            ' Kept as Integer while the other amounts are Long. GetCSVData writes it right after
            ' totalUnitage.
            Me.unitPrice = unitPrice
        End Sub

        Public Sub SetInsuranceAmountClaimed(ByVal insuranceAmountClaimed As Long)
            Me.insuranceAmountClaimed = insuranceAmountClaimed
        End Sub

        Public Sub SetInsuranceUserWeightedAmount(ByVal insuranceUserWeightedAmount As Long)
            Me.insuranceUserWeightedAmount = insuranceUserWeightedAmount
        End Sub

        Public Sub SetPublicExpenseUnitPrice(ByVal peUnitPrice As Long, ByVal no As Short)
            ' Writes only the array slot. The scalar field set through
            ' SetNewPublicExpenseUnitPrice is left unchanged, so the two stores can hold different
            ' values.
            Me.publicExpenseUnitPrice(no) = peUnitPrice
        End Sub

        Public Sub SetPublicExpenseTotalAmount(ByVal peTotalAmount As Long, ByVal no As Short)
            Me.publicExpenseTotalAmount(no) = peTotalAmount
        End Sub

        Public Sub SetPublicExpenseLimitBenefitRate(ByVal peLimitBenefitRate As Short, ByVal no As Short)
            ' Slot 0 can be written here even though GetCSVData starts reading per-expense arrays
            ' at slot 1.
            Me.publicExpenseLimitBenefitRate(no) = peLimitBenefitRate
        End Sub

        Public Sub SetPublicExpenseAmountClaimed(ByVal peAmountClaimed As Long, ByVal no As Short)
            ' GetCSVData writes this slot for expense 1 always, and for higher expenses only when
            ' styleNo is not "28".
            Me.publicExpenseAmountClaimed(no) = peAmountClaimed
        End Sub

        Public Sub SetPublicExpenseUserWeightedAmount(ByVal peUserWeightedAmount As Long, ByVal no As Short)
            ' Written to the CSV line only when BasicInfo.isSo returns False for the style.
            Me.publicExpenseUserWeightedAmount(no) = peUserWeightedAmount
        End Sub

        Public Sub SetInsuranceTradingVolumeUnitPrice(ByVal insuranceTradingVolumeUnitPrice As Long)
            Me.insuranceTradingVolumeUnitPrice = insuranceTradingVolumeUnitPrice
        End Sub

        Public Sub SetInsuranceTradingVolumeAmountClaimed(ByVal insuranceTradingVolumeAmountClaimed As Long)
            Me.insuranceTradingVolumeAmountClaimed = insuranceTradingVolumeAmountClaimed
        End Sub

        Public Sub SetInsuranceTradingVolumeUserWeightedAmount(ByVal insuranceTradingVolumeUserWeightedAmount As Long)
            Me.insuranceTradingVolumeUserWeightedAmount = insuranceTradingVolumeUserWeightedAmount
        End Sub

        Public Sub SetPublicExpenseTradingVolumeUnitPrice(ByVal peTradingVolumeUnitPrice As Long, ByVal no As Short)
            ' Like the other two trading volume public-expense arrays, this one is written only in
            ' the non-isSo branch of GetCSVData.
            Me.publicExpenseTradingVolumeUnitPrice(no) = peTradingVolumeUnitPrice
        End Sub

        Public Sub SetPublicExpenseTradingVolumeAmountClaimed(ByVal peTradingVolumeAmountClaimed As Long, ByVal no As Short)
            Me.publicExpenseTradingVolumeAmountClaimed(no) = peTradingVolumeAmountClaimed
        End Sub

        Public Sub SetPublicExpenseTradingVolumeUserWeightedAmount(ByVal peTradingVolumeUserWeightedAmount As Long, ByVal no As Short)
            Me.publicExpenseTradingVolumeUserWeightedAmount(no) = peTradingVolumeUserWeightedAmount
        End Sub

        Public Sub SetPublicExpenseUnitsLimitAmountManagement(ByVal peUnitsLimitAmountManagement As Long, ByVal no As Short)
            ' Writes only the array slot. The facility-type table and the scalar fields read by
            ' GetNewPublicExpenseUnitsLimitAmountManagement are separate stores.
            Me.publicExpenseUnitsLimitAmountManagement(no) = peUnitsLimitAmountManagement
        End Sub
        '2013/06/25 P-2858 TR-2861 Add Start
        Public Sub SetPublicExpenseUnitsLimitAmountManagementOff(ByVal peUnitLimitAmountManagementOff As Long, ByVal no As Short)
            ' Writes only the per-record array. The facility-type Off table is updated separately
            ' through its own setter.
            Me.publicExpenseUnitsLimitAmountManagementOff(no) = peUnitLimitAmountManagementOff
        End Sub
        '2013/06/25 P-2858 TR-2861 Add End

        Public Sub SetSatellite(ByVal satellite As Boolean)
            Me.satellite = satellite
        End Sub

        Public Sub SetFoodCostUserWeightedTotal(ByVal foodCostUserWeightedTotal As Long)
            Me.foodCostUserWeightedTotal = foodCostUserWeightedTotal
        End Sub

        Public Sub SetTaminaru(ByVal taminaru As Boolean)
            Me.taminaru = taminaru
        End Sub

        Public Sub SetJitunisu(ByVal jitunisu As Boolean)
            Me.jitunisu = jitunisu
        End Sub

        Public Sub SetTotalUnitageFacilityType(ByVal totalUnitage As Long, ByVal FacilityType As String)
            ' Removing first lets a second call for the same facility type replace the earlier
            ' value. Hashtable.Add alone would throw ArgumentException on an existing key.
            If totalUnitageFacilityType.ContainsKey(FacilityType) Then
                totalUnitageFacilityType.Remove(FacilityType)
            End If
            totalUnitageFacilityType.Add(FacilityType, totalUnitage)
        End Sub

        Public Sub SetPublicExpenseUnitPriceFacilityType(ByVal peUnitPrice As Long, ByVal FacilityType As String, ByVal no As Short)
            Dim array As Long()
            ' An existing array for the facility type is updated in place and put back, so other
            ' slots keep their values. For example, on an empty table Set(120, "A", 2) creates
            ' {0,0,120,0}, and a later Set(80, "A", 1) gives {0,80,120,0}.
            If publicExpenseUnitPriceFacilityType.ContainsKey(FacilityType) Then
                array = CType(publicExpenseUnitPriceFacilityType(FacilityType), Long())
                publicExpenseUnitPriceFacilityType.Remove(FacilityType)
            Else
                ' A new array takes its size from publicExpenseUnitPrice, so it has four slots
                ' like the per-record array, and index no must be 0 to 3.
                array = New Long(publicExpenseUnitPrice.GetUpperBound(0)) {}
            End If
            array(no) = peUnitPrice
            publicExpenseUnitPriceFacilityType.Add(FacilityType, array)
        End Sub

        Public Sub SetUnitsLimitAmountManagementFacilityType(ByVal unitsLimitAmountManagement As Long, ByVal FacilityType As String)
            If unitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagementFacilityType.Remove(FacilityType)
            End If
            ' Replace semantics as for the total unitage table: the last value set for a facility
            ' type is the one kept.
            unitsLimitAmountManagementFacilityType.Add(FacilityType, unitsLimitAmountManagement)
        End Sub

        '2013/06/25 P-2858 TR-2861 Add Start
        Public Sub SetUnitsLimitAmountManagementOffFacilityType(ByVal unitsLimitamountManagementOff As Long, ByVal FacilityType As String)
            If unitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                unitsLimitAmountManagementOffFacilityType.Remove(FacilityType)
            End If
            ' The last value set for a facility type is kept.
            ' GetUnitsLimitAmountManagementOffFacilityType returns 0 until this has run.
            unitsLimitAmountManagementOffFacilityType.Add(FacilityType, unitsLimitamountManagementOff)
        End Sub
        '2013/06/25 P-2858 TR-2861 Add End

        Public Sub SetPublicExpenseUnitsLimitAmountManagementFacilityType(ByVal peUnitsLimitAmountManagement As Long, ByVal FacilityType As String, ByVal no As Short)
            Dim array As Long()
            ' Same read-update-reinsert pattern as the unit price table, so earlier slots for the
            ' same facility type survive a later call for another slot.
            If publicExpenseUnitsLimitAmountManagementFacilityType.ContainsKey(FacilityType) Then
                array = CType(publicExpenseUnitsLimitAmountManagementFacilityType(FacilityType), Long())
                publicExpenseUnitsLimitAmountManagementFacilityType.Remove(FacilityType)
            Else
                ' Sized from publicExpenseUnitsLimitAmountManagement, giving slots 0 to 3.
                array = New Long(publicExpenseUnitsLimitAmountManagement.GetUpperBound(0)) {}
            End If
            array(no) = peUnitsLimitAmountManagement
            publicExpenseUnitsLimitAmountManagementFacilityType.Add(FacilityType, array)
        End Sub

        '2013/06/25 P-2858 TR-2861 Add Start
        Public Sub SetPublicExpenseUnitsLimitAmountManagementOffFacilityType(ByVal peUnitLimitAmountManagementOff As Long, ByVal FacilityType As String, ByVal no As Short)
            Dim array As Long()
            ' Keeps the other slots of an existing facility type's array and changes only slot no.
            If publicExpenseUnitsLimitAmountManagementOffFacilityType.ContainsKey(FacilityType) Then
                array = CType(publicExpenseUnitsLimitAmountManagementOffFacilityType(FacilityType), Long())
                publicExpenseUnitsLimitAmountManagementOffFacilityType.Remove(FacilityType)
            Else
                ' Sized from publicExpenseUnitsLimitAmountManagementOff, giving slots 0 to 3.
                array = New Long(publicExpenseUnitsLimitAmountManagementOff.GetUpperBound(0)) {}
            End If
            array(no) = peUnitLimitAmountManagementOff
            publicExpenseUnitsLimitAmountManagementOffFacilityType.Add(FacilityType, array)
        End Sub
        '2013/06/25 P-2858 TR-2861 Add End

        Public Sub SetTradingVolumeRecuperationAmountClaimed(ByVal tradingVolumeRecuperationAmountClaimed As Long)
            Me.tradingVolumeRecuperationAmountClaimed = tradingVolumeRecuperationAmountClaimed
        End Sub

        Public Sub SetTradingVolumeRecuperationPublicExpenseAmountClaimed(ByVal tradingVolumeRecuperationPublicExpenseAmountClaimed As Long, ByVal no As Short)
            ' Indexes the array made in the constructor, so no must be 0 to 3.
            Me.tradingVolumeRecuperationPublicExpenseAmountClaimed(no) = tradingVolumeRecuperationPublicExpenseAmountClaimed
        End Sub

        Public Function GetTradingVolumeRecuperationAmountClaimed() As Long
            Return tradingVolumeRecuperationAmountClaimed
        End Function

        Public Function GetTradingVolumeRecuperationPublicExpenseAmountClaimed(ByVal no As Short) As Long
            Return tradingVolumeRecuperationPublicExpenseAmountClaimed(no)
        End Function

        Public Sub SetTradingVolumeConsultationAmountClaimed(ByVal tradingVolumeConsultationAmountClaimed As Long)
            Me.tradingVolumeConsultationAmountClaimed = tradingVolumeConsultationAmountClaimed
        End Sub

        Public Sub SetTradingVolumeConsultationPublicExpenseAmountClaimed(ByVal tradingVolumeConsultationPublicExpenseAmountClaimed As Long, ByVal no As Short)
            ' Same indexing rule as the recuperation array: no must be 0 to 3.
            Me.tradingVolumeConsultationPublicExpenseAmountClaimed(no) = tradingVolumeConsultationPublicExpenseAmountClaimed
        End Sub

        Public Function GetTradingVolumeConsultationAmountClaimed() As Long
            Return tradingVolumeConsultationAmountClaimed
        End Function

        Public Function GetTradingVolumeConsultationPublicExpenseAmountClaimed(ByVal no As Short) As Long
            Return tradingVolumeConsultationPublicExpenseAmountClaimed(no)
        End Function

        ''' <summary>
        ''' 合計レコード行のcsvデータを作ります。
        ''' </summary>
        Public Function GetCSVData( _
            Optional ByVal styleNo As String = "7111") As String

            '返却用文字列
            Dim sb As New StringBuilder()

            '2010/01/16 割引対応 開始 ********************************************

            'サービス種類コード
            sb.Append(CSVUtil.ToCSV(serviceKindCode))

            'サ責記号対応 Add Start 2011/09/29
            If (BasicInfo.isSo(styleNo)) Then

                ' For isSo styles, the service days field and the three unit counts become four
                ' empty fields, so every later column sits at the same position in both branches.
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))

            Else
                '要宿泊日数数
                sb.Append(CSVUtil.ToCSVZero(serviceDays))
                '単位数
                sb.Append(CSVUtil.ToCSVZero(planUnits))
                '上限額管理対象単位数
                sb.Append(CSVUtil.ToCSVZero(unitsLimitAmountManagement))
                '上限額管理対象外単位数
                sb.Append(CSVUtil.ToCSVZero(unitsLimitAmountManagementOff))
                'サ責記号対応 Add End 2011/09/29

            End If

            '上限額管理対象     単位数単価
            sb.Append(CSVUtil.ToCSV(String.Empty))
            '上限額管理対象外 　単位数単価
            sb.Append(CSVUtil.ToCSV(String.Empty))

            '単位数合計
            sb.Append(CSVUtil.ToCSVZero(totalUnitage))

            'サ単位数単価
            sb.Append(CSVUtil.ToCSVZero(unitPrice))
            '算定額
            sb.Append(CSVUtil.ToCSVZero(insuranceAmountClaimed))
            ' Up to this point both branches have written 11 fields: the service kind code, four
            ' day and unit fields, two empty unit prices, total unitage, unit price, amount
            ' claimed and this user amount.
            If (BasicInfo.isSo(styleNo)) Then
                '介護保険対象利用者負担額
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                '介護保険対象利用者負担額
                sb.Append(CSVUtil.ToCSVZero(insuranceUserWeightedAmount))
            End If

            '【上限額管理対象】公費項目ごとの項目 を 3回繰り返す
            Dim i As Short
            ' Each pass writes three fields for expense i, reading slots 1 up to
            ' DetailInfo.PublicExpenseMaxCount. That count must stay at 3 or below, or the array
            ' index fails. With a count of 3 the line has 11 + 9 + 3 + 9 = 32 fields.
            For i = 1 To DetailInfo.PublicExpenseMaxCount

                '2013/06/25 P-2858 TR-2861 Add Start
                If i = 1 OrElse Not "28".Equals(styleNo) Then
                    '公費単位数単価
                    sb.Append(CSVUtil.ToCSVZero(publicExpenseUnitPrice(i)))
                    '公費請求額
                    sb.Append(CSVUtil.ToCSVZero(publicExpenseAmountClaimed(i)))
                Else
                    ' When styleNo is "28", expense 1 keeps its unit price and claimed amount,
                    ' while expenses 2 and up get two empty fields each. This keeps the column
                    ' count the same as for other styles. A Nothing styleNo is simply not equal to
                    ' "28".
                    sb.Append(CSVUtil.ToCSV(String.Empty))
                    sb.Append(CSVUtil.ToCSV(String.Empty))
                End If
                '2013/06/25 P-2858 TR-2861 Add End

                If (BasicInfo.isSo(styleNo)) Then
                    '公費分本人負担額
                    sb.Append(CSVUtil.ToCSV(String.Empty))
                Else
                    '公費分本人負担額
                    sb.Append(CSVUtil.ToCSVZero(publicExpenseUserWeightedAmount(i)))
                End If

            Next i

            '【上限額管理対象外】 介護相当分 

            If (BasicInfo.isSo(styleNo)) Then
                '単位数単価
                sb.Append(CSVUtil.ToCSV(String.Empty))
                '算出金額 
                sb.Append(CSVUtil.ToCSV(String.Empty))
                '利用者負担数
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                '単位数単価
                sb.Append(CSVUtil.ToCSVZero(insuranceTradingVolumeUnitPrice))
                '算出金額 
                sb.Append(CSVUtil.ToCSVZero(insuranceTradingVolumeAmountClaimed))
                '利用者負担数
                sb.Append(CSVUtil.ToCSVZero(insuranceTradingVolumeUserWeightedAmount))
            End If

            '【上限額管理対象外】 公費項目ごとの項目 を 3回繰り返す
            For i = 1 To DetailInfo.PublicExpenseMaxCount

                ' The isSo test is separate from the "28" test above, and each applies on its own
                ' to the fields it guards.
                If (BasicInfo.isSo(styleNo)) Then
                    '公費の単位数単価
                    sb.Append(CSVUtil.ToCSV(String.Empty))
                    '公費の算出金額
                    sb.Append(CSVUtil.ToCSV(String.Empty))
                Else
                    '公費の単位数単価
                    sb.Append(CSVUtil.ToCSVZero(publicExpenseTradingVolumeUnitPrice(i)))
                    '公費の算出金額
                    sb.Append(CSVUtil.ToCSVZero(publicExpenseTradingVolumeAmountClaimed(i)))
                End If

                If (BasicInfo.isSo(styleNo)) Then
                    '公費分本人負担額
                    If i = DetailInfo.PublicExpenseMaxCount Then
                        ' Even when empty, the final field goes through the end-of-line helper so
                        ' the line closes the same way in both branches.
                        sb.Append(CSVUtil.ToEndCSV(String.Empty))
                    Else
                        sb.Append(CSVUtil.ToCSV(String.Empty))
                    End If
                Else
                    '公費分本人負担額
                    If i = DetailInfo.PublicExpenseMaxCount Then
                        ' The last field of the line goes through ToEndCSVZero and every other
                        ' field through ToCSVZero or ToCSV. Keep this the final Append if columns
                        ' are added. The isSo branch ends the line with ToEndCSV in the same way.
                        sb.Append(CSVUtil.ToEndCSVZero(publicExpenseTradingVolumeUserWeightedAmount(i)))
                    Else
                        ' Every expense before the last one is written with the plain helper so
                        ' the line stays open for the next fields.
                        sb.Append(CSVUtil.ToCSVZero(publicExpenseTradingVolumeUserWeightedAmount(i)))
                    End If

                End If
            Next i

            '2010/01/16 割引対応 終了 ********************************************

            Return sb.ToString()
        End Function

        Public Sub SetCalcStatus(ByVal calcStatus As Integer)
            ' Any Integer is accepted. Nothing here checks it against CalcNormal,
            ' CalcMorePublicExpenses or CalcNotAccurate.
            Me.calcStatus = calcStatus
        End Sub

        '2009/02/27 修正 start ------------------------------------------------------------
        'サブトータル行のコピーオブジェクトを生成します。
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies field values only. The clone shares every array, Hashtable,
            ' detailList and subTotalDictionary with the original, so writing a per-expense slot
            ' or adding a detail through one shows in both.
            Return MemberwiseClone()
        End Function
        '2009/02/27 修正 end --------------------------------------------------------------

        Public Sub AddDetail(ByVal details As IList)
            ' Each element is cast to DetailInfo. An element of another type throws
            ' InvalidCastException after the earlier elements have already been added, and a
            ' Nothing list throws NullReferenceException.
            For Each detail As DetailInfo In details
                AddDetail(detail)
            Next detail
        End Sub

        Public Sub AddDetail(ByVal detail As DetailInfo)
            ' No duplicate check is made, so adding the same DetailInfo twice puts it in the list
            ' twice.
            detailList.Add(detail)
        End Sub

        Public Function GetDetail() As IList
            ' Returns the live list, so changes through the result alter this record's details.
            Return detailList
        End Function

        Public Sub ClearDetailList()
            ' Because clones share detailList, clearing it here also empties the list seen by any
            ' clone.
            detailList.Clear()
        End Sub

        Public Function GetNewPublicExpenseUnitPrice(ByVal no As Integer) As Long
            ' Reads the scalar fields declared at the end of the class, not the
            ' publicExpenseUnitPrice array. Any number other than 1 or 2 returns the third value.
            If no = 1 Then
                Return publicExpenseUnitPrice1
            ElseIf no = 2 Then
                Return publicExpenseUnitPrice2
            Else
                Return publicExpenseUnitPrice3
            End If
        End Function

        Public Sub SetNewPublicExpenseUnitPrice(ByVal peUnitPrice As Long, ByVal no As Integer)
            If no = 1 Then
                ' Any number other than 1 or 2 writes the third field. GetCSVData does not read
                ' these scalar fields.
                publicExpenseUnitPrice1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseUnitPrice2 = peUnitPrice
            Else
                publicExpenseUnitPrice3 = peUnitPrice
            End If
        End Sub

        Public Function GetNewPublicExpenseTotalAmount(ByVal no As Integer) As Long
            ' Scalar store, separate from the publicExpenseTotalAmount array; numbers other than 1
            ' and 2 select the third value.
            If no = 1 Then
                Return publicExpenseTotalAmount1
            ElseIf no = 2 Then
                Return publicExpenseTotalAmount2
            Else
                Return publicExpenseTotalAmount3
            End If
        End Function

        Public Sub SetNewPublicExpenseTotalAmount(ByVal peUnitPrice As Long, ByVal no As Integer)
            ' The parameter is named peUnitPrice but the value goes into the total amount fields.
            If no = 1 Then
                publicExpenseTotalAmount1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseTotalAmount2 = peUnitPrice
            Else
                publicExpenseTotalAmount3 = peUnitPrice
            End If
        End Sub

        Public Function GetNewPublicExpenseAmountClaimed(ByVal no As Integer) As Long
            ' Separate from the publicExpenseAmountClaimed array that GetCSVData writes; numbers
            ' other than 1 and 2 read the third field.
            If no = 1 Then
                Return publicExpenseAmountClaimed1
            ElseIf no = 2 Then
                Return publicExpenseAmountClaimed2
            Else
                Return publicExpenseAmountClaimed3
            End If
        End Function

        Public Sub SetNewPublicExpenseAmountClaimed(ByVal peUnitPrice As Long, ByVal no As Integer)
            ' Writes only the scalar field. The array slot written to the CSV line keeps its own
            ' value.
            If no = 1 Then
                publicExpenseAmountClaimed1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseAmountClaimed2 = peUnitPrice
            Else
                publicExpenseAmountClaimed3 = peUnitPrice
            End If
        End Sub

        Public Function GetNewPublicExpenseUserWeightedAmount(ByVal no As Integer) As Long
            ' Numbers other than 1 and 2 return publicExpenseUserWeightedAmount3.
            If no = 1 Then
                Return publicExpenseUserWeightedAmount1
            ElseIf no = 2 Then
                Return publicExpenseUserWeightedAmount2
            Else
                Return publicExpenseUserWeightedAmount3
            End If
        End Function

        Public Sub SetNewPublicExpenseUserWeightedAmount(ByVal peUnitPrice As Long, ByVal no As Integer)
            ' Writes the scalar user amount fields, leaving the publicExpenseUserWeightedAmount
            ' array untouched.
            If no = 1 Then
                publicExpenseUserWeightedAmount1 = peUnitPrice
            ElseIf no = 2 Then
                publicExpenseUserWeightedAmount2 = peUnitPrice
            Else
                publicExpenseUserWeightedAmount3 = peUnitPrice
            End If
        End Sub

        Public Function GetNewPublicExpenseUnitsLimitAmountManagement(ByVal no As Short) As Long
            ' Takes Short while the matching setter takes Integer. The dispatch is the same: 1, 2,
            ' or anything else for the third field.
            If no = 1 Then
                Return publicExpenseUnitsLimitAmountManagement1
            ElseIf no = 2 Then
                Return publicExpenseUnitsLimitAmountManagement2
            Else
                Return publicExpenseUnitsLimitAmountManagement3
            End If
        End Function

        Public Function GetNewPublicExpenseUnitsLimitAmountManagementOff(ByVal no As Short) As Long
            ' Reads the scalar Off fields, which are separate from the array written by
            ' SetPublicExpenseUnitsLimitAmountManagementOff.
            If no = 1 Then
                Return publicExpenseUnitsLimitAmountManagementOff1
            ElseIf no = 2 Then
                Return publicExpenseUnitsLimitAmountManagementOff2
            Else
                Return publicExpenseUnitsLimitAmountManagementOff3
            End If
        End Function

        Public Sub SetNewPublicExpenseUnitsLimitAmountManagement(ByVal peUnitLimitAmount As Long, ByVal no As Integer)
            ' Any number other than 1 or 2, including 0, writes the third field.
            If no = 1 Then
                publicExpenseUnitsLimitAmountManagement1 = peUnitLimitAmount
            ElseIf no = 2 Then
                publicExpenseUnitsLimitAmountManagement2 = peUnitLimitAmount
            Else
                publicExpenseUnitsLimitAmountManagement3 = peUnitLimitAmount
            End If
        End Sub

        Public Sub SetNewPublicExpenseUnitsLimitAmountManagementOff(ByVal peUnitLimitAmountOff As Long, ByVal no As Integer)
            ' Pairs with GetNewPublicExpenseUnitsLimitAmountManagementOff, using the same 1, 2 or
            ' else selection.
            If no = 1 Then
                publicExpenseUnitsLimitAmountManagementOff1 = peUnitLimitAmountOff
            ElseIf no = 2 Then
                publicExpenseUnitsLimitAmountManagementOff2 = peUnitLimitAmountOff
            Else
                publicExpenseUnitsLimitAmountManagementOff3 = peUnitLimitAmountOff
            End If
        End Sub

        Public Sub SetPeCountUnitage(ByVal peCountUnitage As Long)
            ' Stored as Long and returned by GetPeCountUnitage. It is independent of countUnitage.
            Me.peCountUnitage = peCountUnitage
        End Sub

        Public Function GetPeCountUnitage() As Long
            Return Me.peCountUnitage
        End Function

        ''' <summary>
        ''' These scalar fields back the GetNew and SetNew methods, three per kind, and start at 0.
        ''' They are kept apart from the per-expense arrays, so keeping the two in step is up to the
        ''' caller.
        ''' </summary>
        Private publicExpenseUnitPrice1 As Long
        Private publicExpenseUnitPrice2 As Long
        Private publicExpenseUnitPrice3 As Long
        Private publicExpenseTotalAmount1 As Long
        Private publicExpenseTotalAmount2 As Long
        Private publicExpenseTotalAmount3 As Long
        Private publicExpenseAmountClaimed1 As Long
        Private publicExpenseAmountClaimed2 As Long
        Private publicExpenseAmountClaimed3 As Long
        Private publicExpenseUserWeightedAmount1 As Long
        Private publicExpenseUserWeightedAmount2 As Long
        Private publicExpenseUserWeightedAmount3 As Long
        Private publicExpenseUnitsLimitAmountManagement1 As Long
        Private publicExpenseUnitsLimitAmountManagement2 As Long
        Private publicExpenseUnitsLimitAmountManagement3 As Long
        Private publicExpenseUnitsLimitAmountManagementOff1 As Long
        Private publicExpenseUnitsLimitAmountManagementOff2 As Long
        Private publicExpenseUnitsLimitAmountManagementOff3 As Long
        ''' <summary>
        ''' Backs SetPeCountUnitage and GetPeCountUnitage and starts at 0.
        ''' </summary>
        Private peCountUnitage As Long
        '2009/11/16 Ver.7.1 End

    End Class

End Namespace
