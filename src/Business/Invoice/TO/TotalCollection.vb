' Holds the totals area of one invoice as plain fields and fixed-size per-fund arrays, filled
' through Set methods and read back through Get methods or turned into one CSV row by GetCSVData.
' The constructor sizes each per-fund array to DetailInfo.PublicExpenseMaxCount plus one, and
' callers address a fund by its index no. The same layout repeats for the general totals, the
' imprisoned-person totals, a single traffic set, and separate recuperation and consultation
' traffic sets. The traffic code and the style number decide which of these GetCSVData writes, and
' which columns it leaves blank or zero.
Option Strict On
Option Explicit On

Namespace Business.Invoice.TO
    ''' <summary>
    ''' 合計エリア明細TOクラス
    ''' </summary>
    Public Class TotalCollection
        ''' <summary>
        ''' Codes for tradingVolume: 1 fills only the recuperation traffic columns, 2 only the
        ''' consultation ones, and 3 fills both from their own Recuperation and Consultation fields.
        ''' </summary>
        Public Const TradingVolumeRecuperation As Short = 1
        ''' <summary>
        ''' These codes are compared by value against tradingVolume in GetCSVData; 0, the field
        ''' default, matches none of them, so both traffic columns get zero.
        ''' </summary>
        Public Const TradingVolumeConsultation As Short = 2
        Public Const TradingVolumeRecuperationAndConsultation As Short = 3

        ''' <summary>身柄者</summary>
        Private imprisonedPerson As Boolean = False
        ''' <summary>
        ''' Traffic code. The default 0 makes IsTradingVolume false, and only the constants 1, 2 and
        ''' 3 select traffic values in GetCSVData.
        ''' </summary>
        Private tradingVolume As Short = 0

        ''' <summary>
        ''' Law number per fund slot, indexed like the per-fund amount arrays. The constructor sets
        ''' each slot to an empty string, so GetLawNo returns an empty string rather than Nothing
        ''' for a slot that was never set.
        ''' </summary>
        Private lawNo As String()
        ''' <summary>数量(実数)</summary>
        Private unitNumberTotal As Long = 0
        ''' <summary>請求額(実額)</summary>
        Private amountClaimed As Long = 0
        ''' <summary>利用者負担金(実額)</summary>
        Private userWeightedAmount As Long = 0
        ''' <summary>諸経費数量(実数)</summary>
        Private publicExpenseUnitNumberTotal As Long()
        ''' <summary>諸経費費用(実額)</summary>
        Private publicExpenseAmountClaimed As Long()
        ''' <summary>諸経費利用者負担金</summary>
        Private publicExpenseUserWeightedAmount As Long()

        ''' <summary>経費(実額)</summary>
        Private imprisonedCostAmountTotal As Long = 0
        ''' <summary>人数別実績(実額)</summary>
        Private imprisonedAmountClaimed As Long = 0
        ''' <summary>利用者負担金(実額)</summary>
        Private imprisonedUserWeightedAmount As Long = 0

        ''' <summary>身柄 諸経費費用小計(実額)</summary>
        Private imprisonedPublicExpenseAmountClaimed As Long()
        ''' <summary>身柄 諸経費利用者負担分(実額)</summary>
        Private imprisonedPublicExpenseUserWeightedAmount As Long()

        ''' <summary>交通量数量(実数)</summary>
        Private tradingVolumeUnitNumberTotal As Long = 0
        ''' <summary>
        ''' Claimed amount for the single-sided traffic codes: GetCSVData writes it to the
        ''' recuperation column when the code is 1 and to the consultation column when it is 2.
        ''' </summary>
        Private tradingVolumeAmountClaimed As Long = 0
        ''' <summary>交通量利用者負担分(実額)</summary>
        Private tradingVolumeUserWeightedAmount As Long = 0

        Private tradingVolumePublicExpenseUnitNumberTotal As Long()
        ''' <summary>
        ''' Per-fund traffic claimed amounts, written per slot by GetCSVData under the same rule as
        ''' tradingVolumeAmountClaimed: recuperation column for code 1, consultation column for code
        ''' 2.
        ''' </summary>
        Private tradingVolumePublicExpenseAmountClaimed As Long()
        ''' <summary>交通量 諸経費利用者負担分(実額)</summary>
        Private tradingVolumePublicExpensePersonUserWeightedAmount As Long()


        ''' <summary>経費(実額) </summary>
        Private costAmountTotal As Long = 0
        ''' <summary>交通量 数量(実数)</summary>
        Private tradingVolumeRecuperationUnitNumberTotal As Long = 0
        ''' <summary>交通量 請求額(実額)</summary>
        Private tradingVolumeRecuperationAmountClaimed As Long = 0
        ''' <summary>交通量 利用者負担分(実額)</summary>
        Private tradingVolumeRecuperationUserWeightedAmount As Long = 0
        Private tradingVolumeRecuperationPublicExpenseUnitNumberTotal As Long()
        ''' <summary>
        ''' Recuperation traffic figures per fund slot. GetCSVData reads the claimed amounts only
        ''' when the traffic code is 3.
        ''' </summary>
        Private tradingVolumeRecuperationPublicExpenseAmountClaimed As Long()
        ''' <summary>交通量 諸経費利用者負担分(実額)</summary>
        Private tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount As Long()
        ''' <summary>交通量 数量(実数)</summary>
        Private tradingVolumeConsultationUnitNumberTotal As Long = 0
        ''' <summary>交通量 請求額(実額)</summary>
        Private tradingVolumeConsultationAmountClaimed As Long = 0
        ''' <summary>交通量 利用者負担分(実額)</summary>
        Private tradingVolumeConsultationUserWeightedAmount As Long = 0
        Private tradingVolumeConsultationPublicExpenseUnitNumberTotal As Long()
        ''' <summary>
        ''' Consultation traffic figures per fund slot. GetCSVData reads the claimed amounts only
        ''' when the traffic code is 3, in the column after the recuperation one.
        ''' </summary>
        Private tradingVolumeConsultationPublicExpenseAmountClaimed As Long()
        ''' <summary>交通量 諸経費利用者負担分(実額)</summary>
        Private tradingVolumeConsultationPublicExpensePersonUserWeightedAmount As Long()

        ''' <summary>
        ''' Compared against "28" and passed to BasicInfo.isSo in GetCSVData; it stays String.Empty
        ''' when the parameterless constructor is used.
        ''' </summary>
        Private styleNo As String = String.Empty

        ''' <summary>
        ''' Every per-fund array gets upper bound DetailInfo.PublicExpenseMaxCount, so valid indexes
        ''' run from 0 through that bound. Any no outside that range passed to a Set or Get method
        ''' raises IndexOutOfRangeException.
        ''' </summary>
        Public Sub New()
            ReDim lawNo(DetailInfo.PublicExpenseMaxCount)
            ReDim publicExpenseUnitNumberTotal(DetailInfo.PublicExpenseMaxCount)
            ReDim publicExpenseAmountClaimed(DetailInfo.PublicExpenseMaxCount)
            ReDim publicExpenseUserWeightedAmount(DetailInfo.PublicExpenseMaxCount)

            ReDim imprisonedPublicExpenseAmountClaimed(DetailInfo.PublicExpenseMaxCount)
            ReDim imprisonedPublicExpenseUserWeightedAmount(DetailInfo.PublicExpenseMaxCount)

            ReDim tradingVolumePublicExpenseUnitNumberTotal(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumePublicExpenseAmountClaimed(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumePublicExpensePersonUserWeightedAmount(DetailInfo.PublicExpenseMaxCount)

            ReDim tradingVolumeRecuperationPublicExpenseUnitNumberTotal(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumeRecuperationPublicExpenseAmountClaimed(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(DetailInfo.PublicExpenseMaxCount)

            ReDim tradingVolumeConsultationPublicExpenseUnitNumberTotal(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumeConsultationPublicExpenseAmountClaimed(DetailInfo.PublicExpenseMaxCount)
            ReDim tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(DetailInfo.PublicExpenseMaxCount)

            ' Long elements are already zero after ReDim. The loop matters for lawNo, whose
            ' elements would otherwise be Nothing.
            For i As Integer = 0 To DetailInfo.PublicExpenseMaxCount
                lawNo(i) = ""
                publicExpenseUnitNumberTotal(i) = 0
                publicExpenseAmountClaimed(i) = 0
                publicExpenseUserWeightedAmount(i) = 0
                imprisonedPublicExpenseAmountClaimed(i) = 0
                imprisonedPublicExpenseUserWeightedAmount(i) = 0
                tradingVolumePublicExpenseUnitNumberTotal(i) = 0
                tradingVolumePublicExpenseAmountClaimed(i) = 0
                tradingVolumePublicExpensePersonUserWeightedAmount(i) = 0
                tradingVolumeRecuperationPublicExpenseUnitNumberTotal(i) = 0
                tradingVolumeRecuperationPublicExpenseAmountClaimed(i) = 0
                tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(i) = 0
                tradingVolumeConsultationPublicExpenseUnitNumberTotal(i) = 0
                tradingVolumeConsultationPublicExpenseAmountClaimed(i) = 0
                tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(i) = 0
            Next
        End Sub
        ''' <summary>
        ''' MyClass.New runs the parameterless constructor first, so the arrays exist before styleNo
        ''' is stored. A Nothing styleNo never equals "28" in GetCSVData.
        ''' </summary>
        Public Sub New(styleNo As String)
            MyClass.New()
            Me.styleNo = styleNo
        End Sub
        ''' <summary>
        ''' Each indexed setter overwrites one slot and does not accumulate. Calling it twice for
        ''' the same no keeps only the second value.
        ''' </summary>
        Public Sub SetLawNo(lawNo As String, no As Short)
            Me.lawNo(no) = lawNo
        End Sub
        Public Sub SetCostAmountTotal(costAmountTotal As Long)
            Me.costAmountTotal = costAmountTotal
        End Sub
        Public Sub SetUnitNumberTotal(unitNumberTotal As Long)
            Me.unitNumberTotal = unitNumberTotal
        End Sub
        Public Sub SetAmountClaimed(amountClaimed As Long)
            Me.amountClaimed = amountClaimed
        End Sub
        Public Sub SetUserWeightedAmount(userWeightedAmount As Long)
            Me.userWeightedAmount = userWeightedAmount
        End Sub
        ''' <summary>
        ''' Slot 0 can be set and read here, but the Total getters and GetCSVData only use slots 1
        ''' and above.
        ''' </summary>
        Public Sub SetPublicExpenseUnitNumberTotal(unitNumberTotal As Long, no As Short)
            Me.publicExpenseUnitNumberTotal(no) = unitNumberTotal
        End Sub
        Public Sub SetPublicExpenseAmountClaimed(amountClaimed As Long, no As Short)
            Me.publicExpenseAmountClaimed(no) = amountClaimed
        End Sub

        Public Sub SetPublicExpenseUserWeightedAmount(userWeightedAmount As Long, no As Short)
            Me.publicExpenseUserWeightedAmount(no) = userWeightedAmount
        End Sub

        Public Sub SetImprisonedCostAmountTotal(costAmountTotal As Long)
            Me.imprisonedCostAmountTotal = costAmountTotal
        End Sub
        Public Sub SetImprisonedPersonAmountClaimed(amountClaimed As Long)
            Me.imprisonedAmountClaimed = amountClaimed
        End Sub
        Public Sub SetImprisonedUserWeightedAmount(userWeightedAmount As Long)
            Me.imprisonedUserWeightedAmount = userWeightedAmount
        End Sub
        ''' <summary>
        ''' GetCSVData writes this per-slot imprisoned claimed amount in the last column of every
        ''' slot unless the style is 28, whatever IsImprisonedPerson returns.
        ''' </summary>
        Public Sub SetImprisonedPublicExpensePersonAmountClaimed(amountClaimed As Long, no As Short)
            Me.imprisonedPublicExpenseAmountClaimed(no) = amountClaimed
        End Sub
        Public Sub SetimprisonedPublicExpenseUserWeightedAmount(userWeightedAmoun As Long, no As Short)
            Me.imprisonedPublicExpenseUserWeightedAmount(no) = userWeightedAmoun
        End Sub

        ''' <summary>
        ''' 交通量 数量(実数)
        ''' </summary>
        ''' <param name="tradingVolumeUnitNumberTotal"></param>
        Public Sub SetTradingVolumeUnitNumberTotal(tradingVolumeUnitNumberTotal As Long)
            Me.tradingVolumeUnitNumberTotal = tradingVolumeUnitNumberTotal
        End Sub
        ''' <summary>
        ''' 交通量 請求額(実額)
        ''' </summary>
        ''' <param name="tradingVolumeAmountClaimed"></param>
        Public Sub SetTradingVolumeAmountClaimed(tradingVolumeAmountClaimed As Long)
            Me.tradingVolumeAmountClaimed = tradingVolumeAmountClaimed
        End Sub
        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        ''' <param name="tradingVolumeUserWeightedAmount"></param>
        Public Sub SetTradingVolumeUserWeightedAmount(tradingVolumeUserWeightedAmount As Long)
            Me.tradingVolumeUserWeightedAmount = tradingVolumeUserWeightedAmount
        End Sub
        Public Sub SetTradingVolumePublicExpenseUnitNumberTotal(publicExpenseUnitNumberTotal As Long, no As Short)
            Me.tradingVolumePublicExpenseUnitNumberTotal(no) = publicExpenseUnitNumberTotal
        End Sub
        Public Sub SetTradingVolumePublicExpenseAmountClaimed(publicExpenseAmountClaimed As Long, no As Short)
            Me.tradingVolumePublicExpenseAmountClaimed(no) = publicExpenseAmountClaimed
        End Sub
        ''' <summary>
        ''' 交通量 額面別 利用者負担分
        ''' </summary>
        ''' <param name="userWeightedAmount"></param>
        ''' <param name="no"></param>
        Public Sub SetTradingVolumePublicExpensePersonUserWeightedAmount(userWeightedAmount As Long, no As Short)
            Me.tradingVolumePublicExpensePersonUserWeightedAmount(no) = userWeightedAmount
        End Sub


        ''' <summary>
        ''' 身柄者・引取人の区分をセットする
        ''' </summary>
        ''' <param name="imprisonedPerson"></param>
        Public Sub SetImprisonedPerson(imprisonedPerson As Boolean)
            Me.imprisonedPerson = imprisonedPerson
        End Sub
        ''' <summary>
        ''' 交通量を設定する
        ''' </summary>
        ''' <param name="tradingVolume"></param>
        Public Sub SetTradingVolume(tradingVolume As Short)
            ' Stores the code as given, without checking it against the TradingVolume constants.
            Me.tradingVolume = tradingVolume
        End Sub
        Public Function GetLawNo(no As Short) As String
            Return lawNo(no)
        End Function
        Public Function GetUnitNumberTotal() As Long
            Return unitNumberTotal
        End Function
        Public Function GetCostAmountTotal() As Long
            Return costAmountTotal
        End Function
        Public Function GetUserWeightedAmountTotal() As Long
            ' Own co-payment plus fund slots 1 to PublicExpenseMaxCount; slot 0 is left out. For
            ' example, 1000 plus slots of 200, 0 and 50 gives 1250.
            Dim ans As Long = 0
            ans = ans + userWeightedAmount
            For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ans = ans + publicExpenseUserWeightedAmount(no)
            Next
            Return (ans)
        End Function

        Public Function GetAmountClaimed() As Long
            Return amountClaimed
        End Function
        Public Function GetUserWeightedAmount() As Long
            Return userWeightedAmount
        End Function
        Public Function GetPublicExpenseUnitNumberTotal(no As Short) As Long
            Return publicExpenseUnitNumberTotal(no)
        End Function
        Public Function GetPublicExpenseAmountClaimed(no As Short) As Long
            Return publicExpenseAmountClaimed(no)
        End Function
        Public Function GetPublicExpenseUserWeightedAmount(no As Short) As Long
            Return publicExpenseUserWeightedAmount(no)
        End Function

        Public Function GetImprisonedCostAmountTotal() As Long
            Return imprisonedCostAmountTotal
        End Function
        Public Function GetImprisonedPersonAmountClaimed() As Long
            Return imprisonedAmountClaimed
        End Function

        Public Function GetImprisonedUserWeightedAmountTotal() As Long
            ' Same sum for the imprisoned figures: own co-payment plus imprisoned fund slots 1 to
            ' PublicExpenseMaxCount.
            Dim ans As Long = 0
            ans = ans + imprisonedUserWeightedAmount
            For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ans = ans + imprisonedPublicExpenseUserWeightedAmount(no)
            Next
            Return (ans)
        End Function

        Public Function GetImprisonedUserWeightedAmount() As Long
            Return imprisonedUserWeightedAmount
        End Function
        Public Function GetImprisonedPublicExpensePersonAmountClaimed(no As Short) As Long
            Return imprisonedPublicExpenseAmountClaimed(no)
        End Function
        Public Function GetimprisonedPublicExpenseUserWeightedAmount(no As Short) As Long
            Return imprisonedPublicExpenseUserWeightedAmount(no)
        End Function
        ''' <summary>
        ''' 交通量 数量(実数) 
        ''' </summary>
        Public Function GetTradingVolumeUnitNumberTotal() As Long
            Return tradingVolumeUnitNumberTotal
        End Function
        ''' <summary>
        ''' 交通量 経費(実額) 10x数量 
        ''' </summary>
        Public Function GetTradingVolumeCostAmountTotal() As Long
            ' The cost is derived, not stored: ten times the unit total, so 37 units return 370.
            ' The leading 0 does not change the value.
            Return 0 + tradingVolumeUnitNumberTotal * 10
        End Function

        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeUserWeightedAmountTotal() As Long
            Dim ans As Long = 0
            ' Traffic co-payment plus traffic fund slots 1 to PublicExpenseMaxCount, with slot 0 left
            ' out.
            ans = ans + tradingVolumeUserWeightedAmount
            For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ans = ans + tradingVolumePublicExpensePersonUserWeightedAmount(no)
            Next
            Return (ans)
        End Function
        ''' <summary>
        ''' 交通量 請求額
        ''' </summary>
        Public Function GetTradingVolumeAmountClaimed() As Long
            Return tradingVolumeAmountClaimed
        End Function
        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeUserWeightedAmount() As Long
            Return tradingVolumeUserWeightedAmount
        End Function
        Public Function GetTradingVolumePublicExpenseUnitNumberTotal(no As Short) As Long
            Return tradingVolumePublicExpenseUnitNumberTotal(no)
        End Function
        Public Function GetTradingVolumePublicExpenseAmountClaimed(no As Short) As Long
            Return tradingVolumePublicExpenseAmountClaimed(no)
        End Function
        ''' <summary>
        ''' 交通量 額面別 利用者負担分
        ''' </summary>
        ''' <param name="no"></param>
        Public Function GetTradingVolumePublicExpensePersonUserWeightedAmount(no As Short) As Long
            Return tradingVolumePublicExpensePersonUserWeightedAmount(no)
        End Function

        ''' <summary>
        ''' 身柄の有無
        ''' </summary>
        Public Function IsImprisonedPerson() As Boolean
            Return imprisonedPerson
        End Function
        ''' <summary>
        ''' Any nonzero code counts as traffic, including codes outside 1 to 3; for those codes
        ''' GetCSVData still writes zeros to every traffic column.
        ''' </summary>
        Public Function IsTradingVolume() As Boolean
            If tradingVolume = 0 Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Function GetTradingVolume() As Short
            Return tradingVolume
        End Function
        ''' <summary>
        ''' These setters fill the separate recuperation set that GetCSVData reads only for code 3.
        ''' Its Total and Cost getters compute in the same way as those for the single traffic set.
        ''' </summary>
        Public Sub SetTradingVolumeRecuperationUnitNumberTotal(tradingVolumeRecuperationUnitNumberTotal As Long)
            Me.tradingVolumeRecuperationUnitNumberTotal = tradingVolumeRecuperationUnitNumberTotal
        End Sub
        Public Sub SetTradingVolumeRecuperationAmountClaimed(tradingVolumeRecuperationAmountClaimed As Long)
            Me.tradingVolumeRecuperationAmountClaimed = tradingVolumeRecuperationAmountClaimed
        End Sub
        Public Sub SetTradingVolumeRecuperationUserWeightedAmount(tradingVolumeRecuperationUserWeightedAmount As Long)
            Me.tradingVolumeRecuperationUserWeightedAmount = tradingVolumeRecuperationUserWeightedAmount
        End Sub

        Public Sub SetTradingVolumeRecuperationPublicExpenseUnitNumberTotal(tradingVolumeRecuperationPublicExpenseUnitNumberTotal As Long, no As Short)
            Me.tradingVolumeRecuperationPublicExpenseUnitNumberTotal(no) = tradingVolumeRecuperationPublicExpenseUnitNumberTotal
        End Sub
        Public Sub SetTradingVolumeRecuperationPublicExpenseAmountClaimed(tradingVolumeRecuperationPublicExpenseAmountClaimed As Long, no As Short)
            Me.tradingVolumeRecuperationPublicExpenseAmountClaimed(no) = tradingVolumeRecuperationPublicExpenseAmountClaimed
        End Sub

        Public Sub SetTradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount As Long, no As Short)
            Me.tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no) = tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount
        End Sub
        ''' <summary>
        ''' 交通量 数量(実数) 
        ''' </summary>
        Public Function GettradingVolumeRecuperationUnitNumberTotal() As Long
            Return tradingVolumeRecuperationUnitNumberTotal
        End Function
        ''' <summary>
        ''' 交通量 経費(実額) 10x数量 
        ''' </summary>
        Public Function GetTradingVolumeRecuperationCostAmountTotal() As Long
            ' Same ten-times rule on the recuperation units: 12 units give 120.
            Return 0 + tradingVolumeRecuperationUnitNumberTotal * 10
        End Function

        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeRecuperationUserWeightedAmountTotal() As Long
            Dim ans As Long = 0
            ' Recuperation co-payment plus recuperation fund slots 1 to PublicExpenseMaxCount.
            ans = ans + tradingVolumeRecuperationUserWeightedAmount
            For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ans = ans + tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no)
            Next
            Return (ans)
        End Function
        ''' <summary>
        ''' 交通量 請求額
        ''' </summary>
        Public Function GetTradingVolumeRecuperationAmountClaimed() As Long
            Return tradingVolumeRecuperationAmountClaimed
        End Function
        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeRecuperationUserWeightedAmount() As Long
            Return tradingVolumeRecuperationUserWeightedAmount
        End Function
        Public Function GetTradingVolumeRecuperationPublicExpenseUnitNumberTotal(no As Short) As Long
            Return tradingVolumeRecuperationPublicExpenseUnitNumberTotal(no)
        End Function
        Public Function GetTradingVolumeRecuperationPublicExpenseAmountClaimed(no As Short) As Long
            Return tradingVolumeRecuperationPublicExpenseAmountClaimed(no)
        End Function

        ''' <summary>
        ''' 交通量 額面別 利用者負担分
        ''' </summary>
        ''' <param name="no"></param>
        Public Function GettradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no As Short) As Long
            Return tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no)
        End Function


        ''' <summary>
        ''' Consultation counterpart of the recuperation setters above. GetCSVData likewise reads
        ''' these values only for code 3.
        ''' </summary>
        Public Sub SetTradingVolumeConsultationUnitNumberTotal(tradingVolumeConsultationUnitNumberTotal As Long)
            Me.tradingVolumeConsultationUnitNumberTotal = tradingVolumeConsultationUnitNumberTotal
        End Sub
        Public Sub SetTradingVolumeConsultationAmountClaimed(tradingVolumeConsultationAmountClaimed As Long)
            Me.tradingVolumeConsultationAmountClaimed = tradingVolumeConsultationAmountClaimed
        End Sub
        Public Sub SetTradingVolumeConsultationUserWeightedAmount(tradingVolumeConsultationUserWeightedAmount As Long)
            Me.tradingVolumeConsultationUserWeightedAmount = tradingVolumeConsultationUserWeightedAmount
        End Sub

        Public Sub SetTradingVolumeConsultationPublicExpenseUnitNumberTotal(tradingVolumeConsultationPublicExpenseUnitNumberTotal As Long, no As Short)
            Me.tradingVolumeConsultationPublicExpenseUnitNumberTotal(no) = tradingVolumeConsultationPublicExpenseUnitNumberTotal
        End Sub
        Public Sub SetTradingVolumeConsultationPublicExpenseAmountClaimed(tradingVolumeConsultationPublicExpenseAmountClaimed As Long, no As Short)
            Me.tradingVolumeConsultationPublicExpenseAmountClaimed(no) = tradingVolumeConsultationPublicExpenseAmountClaimed
        End Sub
        Public Sub SetTradingVolumeConsultationPublicExpensePersonUserWeightedAmount(tradingVolumeConsultationPublicExpensePersonUserWeightedAmount As Long, no As Short)
            Me.tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no) = tradingVolumeConsultationPublicExpensePersonUserWeightedAmount
        End Sub
        ''' <summary>
        ''' 交通量 数量(実数) 
        ''' </summary>
        Public Function GettradingVolumeConsultationUnitNumberTotal() As Long
            Return tradingVolumeConsultationUnitNumberTotal
        End Function
        ''' <summary>
        ''' 交通量 経費(実額) 10x数量 
        ''' </summary>
        Public Function GetTradingVolumeConsultationCostAmountTotal() As Long
            ' Same ten-times rule on the consultation units: 5 units give 50.
            Return 0 + tradingVolumeConsultationUnitNumberTotal * 10
        End Function

        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeConsultationUserWeightedAmountTotal() As Long
            Dim ans As Long = 0
            ' Consultation co-payment plus consultation fund slots 1 to PublicExpenseMaxCount.
            ans = ans + tradingVolumeConsultationUserWeightedAmount
            For no As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ans = ans + tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no)
            Next
            Return (ans)
        End Function
        ''' <summary>
        ''' 交通量 請求額
        ''' </summary>
        Public Function GetTradingVolumeConsultationAmountClaimed() As Long
            Return tradingVolumeConsultationAmountClaimed
        End Function
        ''' <summary>
        ''' 交通量 利用者負担分
        ''' </summary>
        Public Function GetTradingVolumeConsultationUserWeightedAmount() As Long
            Return tradingVolumeConsultationUserWeightedAmount
        End Function
        Public Function GetTradingVolumeConsultationPublicExpenseUnitNumberTotal(no As Short) As Long
            Return tradingVolumeConsultationPublicExpenseUnitNumberTotal(no)
        End Function
        Public Function GetTradingVolumeConsultationPublicExpenseAmountClaimed(no As Short) As Long
            Return tradingVolumeConsultationPublicExpenseAmountClaimed(no)
        End Function

        ''' <summary>
        ''' 交通量 額面別 利用者負担分
        ''' </summary>
        ''' <param name="no"></param>
        Public Function GettradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no As Short) As Long
            Return tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no)
        End Function

        ''' <summary>
        ''' Builds one CSV row of the totals area: six leading columns, then six columns for each
        ''' fund slot from 1 to DetailInfo.PublicExpenseMaxCount, while slot 0 is never written.
        ''' Whether a field carries a number or stays blank depends on styleNo,
        ''' BasicInfo.isSo(styleNo), the traffic code and, for style 28, the optional user. If
        ''' PublicExpenseMaxCount were 3, the row would have 6 + 3 × 6 = 24 fields. Only the last
        ''' field goes through an End variant of the CSVUtil helpers.
        ''' </summary>
        Public Function GetCSVData(Optional user As Business.Ledger.MUser.TO.User = Nothing) As String
            Dim sb As New System.Text.StringBuilder()

            ' Numeric fields go through ToCSVZero. Fields meant to stay blank go through
            ' ToCSV(String.Empty), so a blank column still keeps its place in the row.
            sb.Append(Util.CSVUtil.ToCSVZero(unitNumberTotal))
            sb.Append(Util.CSVUtil.ToCSVZero(amountClaimed))
            ' When BasicInfo.isSo is true, the user-burden column is written empty instead of as a
            ' number. The same test blanks the imprisoned claimed column and every per-slot
            ' user-burden column below.
            If BasicInfo.isSo(styleNo) = True Then
                sb.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(Util.CSVUtil.ToCSVZero(userWeightedAmount))
            End If

            ' Style 28 leaves both traffic columns empty whatever the traffic code. Other styles
            ' always write two numbers, recuperation first and then consultation.
            If "28".Equals(styleNo) Then
                sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                sb.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                ' Worked case: code 2 with tradingVolumeAmountClaimed 500 writes zero here and 500
                ' in the next column. Code 3 writes the separate recuperation and consultation
                ' claimed fields instead, and code 0 writes zero to both.
                If tradingVolume = TradingVolumeRecuperation Then
                    sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeAmountClaimed))
                ElseIf tradingVolume = TradingVolumeRecuperationAndConsultation Then
                    sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeRecuperationAmountClaimed))
                Else
                    sb.Append(Util.CSVUtil.ToCSVZero(0))
                End If

                If tradingVolume = TradingVolumeConsultation Then
                    sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeAmountClaimed))
                ElseIf tradingVolume = TradingVolumeRecuperationAndConsultation Then
                    sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeConsultationAmountClaimed))
                Else
                    sb.Append(Util.CSVUtil.ToCSVZero(0))
                End If
            End If
            ' The imprisoned claimed amount closes the six leading columns.
            If BasicInfo.isSo(styleNo) = True Then
                sb.Append(Util.CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(Util.CSVUtil.ToCSVZero(imprisonedAmountClaimed))
            End If

            ' Slots start at 1, matching the Total getters. Each pass writes exactly six fields,
            ' so the column count does not depend on which branches are taken.
            For no As Integer = 1 To DetailInfo.PublicExpenseMaxCount
                ' For styles other than 28 this test always passes and the inner style check
                ' fails, so the unit total and claimed amount are written for every slot. For
                ' style 28 only slot 1 can carry numbers, and slots 2 and above fall to the blank
                ' pair below.
                If no = 1 OrElse ("28").Equals(styleNo) = False Then
                    ' Style 28, slot 1: both fields are blank when a user is given and
                    ' IsLifeInsurance returns false. When user is Nothing the numbers are written,
                    ' so style 28 with no user gives slot 1's unit total and claimed amount, then
                    ' blanks for slots 2 onward.
                    If ("28").Equals(styleNo) AndAlso Not IsNothing(user) AndAlso Not user.IsLifeInsurance() Then
                        sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                        sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                    Else
                        sb.Append(Util.CSVUtil.ToCSVZero(publicExpenseUnitNumberTotal(no)))
                        sb.Append(Util.CSVUtil.ToCSVZero(publicExpenseAmountClaimed(no)))
                    End If
                Else
                    sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                    sb.Append(Util.CSVUtil.ToCSV(String.Empty))

                End If

                ' The per-slot user burden follows the same isSo rule as the leading user-burden
                ' column.
                If BasicInfo.isSo(styleNo) = True Then
                    sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                Else
                    sb.Append(Util.CSVUtil.ToCSVZero(publicExpenseUserWeightedAmount(no)))
                End If
                ' Three more fields per slot. Style 28 writes blanks. Other styles write
                ' recuperation traffic, consultation traffic and the imprisoned claimed amount,
                ' with the traffic sources picked as in the leading columns: the single traffic
                ' array for codes 1 and 2, the separate arrays for code 3, and zero otherwise.
                If ("28").Equals(styleNo) Then
                    sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                    sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                    ' Only the final slot's last field uses the End variant; every earlier blank
                    ' uses ToCSV.
                    If no <> DetailInfo.PublicExpenseMaxCount Then
                        sb.Append(Util.CSVUtil.ToCSV(String.Empty))
                    Else
                        sb.Append(Util.CSVUtil.ToEndCSV(String.Empty))
                    End If


                Else
                    '交通量
                    If tradingVolume = TradingVolumeRecuperation Then
                        sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumePublicExpenseAmountClaimed(no)))
                    ElseIf tradingVolume = TradingVolumeRecuperationAndConsultation Then
                        sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeRecuperationPublicExpenseAmountClaimed(no)))
                    Else
                        sb.Append(Util.CSVUtil.ToCSVZero(0))
                    End If
                    If tradingVolume = TradingVolumeConsultation Then
                        sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumePublicExpenseAmountClaimed(no)))
                    ElseIf tradingVolume = TradingVolumeRecuperationAndConsultation Then
                        sb.Append(Util.CSVUtil.ToCSVZero(tradingVolumeConsultationPublicExpenseAmountClaimed(no)))
                    Else
                        sb.Append(Util.CSVUtil.ToCSVZero(0))
                    End If
                    ' The same rule for other styles: the final slot's imprisoned amount is
                    ' written with ToEndCSVZero, and every earlier one with ToCSVZero.
                    If no <> DetailInfo.PublicExpenseMaxCount Then
                        sb.Append(Util.CSVUtil.ToCSVZero(imprisonedPublicExpenseAmountClaimed(no)))
                    Else
                        sb.Append(Util.CSVUtil.ToEndCSVZero(imprisonedPublicExpenseAmountClaimed(no)))
                    End If
                End If
            Next

            Return sb.ToString()
        End Function

    End Class
End Namespace
