' Two transfer objects carry a set of detail lines and the totals over them, and each can write
' itself as one CSV line and copy itself. Both CSV lines follow one column order. The detail
' writes its sequence number, service codes, day counts and amounts, then leaves every total
' column blank. The summary writes record kind 99 first, copies the service and amount columns
' from a detail passed in, and fills the total columns from its own fields. The funding arrays are
' addressed by a caller-given index, and the CSV and copy loops use slots 1 to
' DetailInfo.PublicExpenseMaxCount.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO
Imports Solratra.Zalvaria.Jigyosyo.Util

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    '''  特定入所者生介護集計レコードTO
    ''' </summary>
    Public Class SpecificImprisonedPerson
        Implements ICloneable

#Region "プロパティ"
        ''' <summary>費用額決定額計</summary>
        Private costAmountTotal As Long = 0
        ''' <summary>保険対象額内自己負担額計</summary>
        Private insuranceAmountClaimedTotal As Long = 0
        ''' <summary>保険対象額内利用者負担額計</summary>
        Private userWeightedAmountTotal As Long = 0
        ''' <summary>公費1-4 請求額計</summary>
        Private publicExpenseLoadAmountTotal(3) As Long
        ''' <summary>公費1-4 公費負担額計</summary>
        Private publicExpenseAmountClaimed(3) As Long
        ''' <summary>保険者負担額計</summary>
        Private personLoadMonthlySum(3) As Long
#End Region

#Region "コンストラクタ"
        ''' <summary>
        ''' Zeroes slots 0 through 3 of all three arrays; the CSV loop below reads only from slot 1
        ''' upward, so slot 0 never reaches the CSV line.
        ''' </summary>
        Public Sub New()
            '集計関連初期化処理
            For count As Integer = 0 To 3
                Me.publicExpenseLoadAmountTotal(count) = 0
                Me.publicExpenseAmountClaimed(count) = 0
                Me.personLoadMonthlySum(count) = 0
            Next
        End Sub
#End Region

#Region "ゲッターメソッド"
        Public Function GetCostAmountTotal() As Long
            Return Me.costAmountTotal
        End Function
        Public Function GetInsuranceAmountClaimedTotal() As Long
            Return Me.insuranceAmountClaimedTotal
        End Function
        Public Function GetUserWeightedAmountTotal() As Long
            Return Me.userWeightedAmountTotal
        End Function

        ''' <summary>
        ''' The no argument is used as the array index itself, so only 0 through 3 are valid and
        ''' other values throw IndexOutOfRangeException; the loops in this document pass slot
        ''' numbers starting at 1.
        ''' </summary>
        Public Function GetPublicExpenseLoadAmountTotal(ByVal no As Short) As Long
            Return Me.publicExpenseLoadAmountTotal(no)
        End Function
        Public Function GetPublicExpenseAmountClaimed(ByVal no As Short) As Long
            Return Me.publicExpenseAmountClaimed(no)
        End Function
        Public Function GetPersonLoadMonthlySum(ByVal no As Short) As Long
            Return Me.personLoadMonthlySum(no)
        End Function
#End Region

#Region "セッターメソッド"
        Public Sub SetCostAmountTotal(ByVal costAmountTotal As Long)
            Me.costAmountTotal = costAmountTotal
        End Sub
        Public Sub SetInsuranceAmountClaimedTotal(ByVal insuranceAmountClaimedTotal As Long)
            Me.insuranceAmountClaimedTotal = insuranceAmountClaimedTotal
        End Sub
        Public Sub SetUserWeightedAmountTotal(ByVal userWeightedAmountTotal As Long)
            Me.userWeightedAmountTotal = userWeightedAmountTotal
        End Sub

        ''' <summary>
        ''' As with the indexed getters, no is the raw array index 0 through 3; CalcImprisonedPerson
        ''' in the invoice class fills these slots from 1 upward.
        ''' </summary>
        Public Sub SetPublicExpenseLoadAmountTotal( _
            ByVal publicExpenseLoadAmountTotal As Long, _
            ByVal no As Short)
            Me.publicExpenseLoadAmountTotal(no) = publicExpenseLoadAmountTotal
        End Sub
        Public Sub SetPublicExpenseAmountClaimed( _
            ByVal publicExpenseAmountClaimed As Long, _
            ByVal no As Short)
            Me.publicExpenseAmountClaimed(no) = publicExpenseAmountClaimed
        End Sub
        Public Sub SetPersonLoadMonthlySum( _
            ByVal personLoadMonthlySum As Long, _
            ByVal no As Short)
            Me.personLoadMonthlySum(no) = personLoadMonthlySum
        End Sub
#End Region

#Region "CSV出力データ取得処理"
        ''' <summary>
        ''' CSV出力データ取得処理
        ''' </summary>
        ''' <param name="detail">特定入所者生介護集計明細レコードTO</param>
        ''' <returns>CSV出力データ(集計レコード+明細レコード)</returns>
        ''' <remarks>
        ''' お知らせCSV出力に使用する出力データに加工します。
        ''' </remarks>
        Public Function GetCSVData(ByVal detail As SpecificImprisonedPersonDetail) As String

            ' The leading columns are read from detail rather than from this object, so detail
            ' must not be Nothing, and its codes, unit price, days and amounts are what appear
            ' beside these totals.
            Dim sb As New System.Text.StringBuilder

            'レコード種別コード「９９」
            sb.Append(CSVUtil.ToCSV("99"))
            'サービス種類コード
            sb.Append(CSVUtil.ToCSV(detail.GetServiceKindCode))
            'サービス項目コード
            sb.Append(CSVUtil.ToCSV(detail.GetServiceItemCode))
            '費用単価
            sb.Append(CSVUtil.ToCSVZero(detail.GetCostUnitPrice))
            '上限額管理対象額
            sb.Append(CSVUtil.ToCSVZero(detail.GetAmountLoadLimit))
            '日数
            sb.Append(CSVUtil.ToCSVZero(detail.GetDays))
            '公費1-4負担対象日数
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' One column per funding slot, in slot order, matching the same loop in the detail
                ' record's GetCSVData so both lines keep one column order.
                sb.Append(CSVUtil.ToCSVZero(detail.GetPublicExpenseDays(count)))
            Next
            '費用額決定額
            sb.Append(CSVUtil.ToCSVZero(detail.GetAmountCost))
            '保険対象額内自己負担額
            sb.Append(CSVUtil.ToCSVZero(detail.GetInsuranceAmountClaimed))
            '公費1-4加重対象額
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                sb.Append(CSVUtil.ToCSVZero(detail.GetPublicExpenseWeightedAmount(count)))
            Next
            '保険対象額内利用者負担額
            sb.Append(CSVUtil.ToCSVZero(detail.GetUserWeightedAmount))
            '「費用額決定額計」
            sb.Append(CSVUtil.ToCSVZero(Me.costAmountTotal))
            '「保険対象額内自己負担額計」
            sb.Append(CSVUtil.ToCSVZero(Me.insuranceAmountClaimedTotal))
            '「保険対象額内利用者負担額計」
            sb.Append(CSVUtil.ToCSVZero(Me.userWeightedAmountTotal))
            ' Per slot the order is billed total, publicly borne total, then insurer total. With
            ' PublicExpenseMaxCount at 3, slots 1 and 2 write three columns each and slot 3 writes
            ' two, which gives eight; the closing insurer column makes nine, the same number of
            ' columns the detail record leaves blank.
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '「公費１－４請求額計」
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseLoadAmountTotal(count)))
                '「公費１－４公費負担額計」
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseAmountClaimed(count)))
                ' The exit at slot 3 skips that slot's insurer column inside the loop; the line
                ' after the loop writes the insurer total of slot DetailInfo.PublicExpenseMaxCount
                ' with the ending variant of the CSV helper instead.
                If count = 3 Then Exit For
                '「保険者負担額計」
                sb.Append(CSVUtil.ToCSVZero(Me.personLoadMonthlySum(count)))
            Next
            '「保険者負担額計」
            sb.Append(CSVUtil.ToEndCSVZero(Me.personLoadMonthlySum(DetailInfo.PublicExpenseMaxCount)))

            Return sb.ToString

        End Function
#End Region

#Region "クローン生成処理"
        ''' <summary>
        ''' クローンを生成します。
        ''' </summary>
        ''' <returns>特定入所者生介護集計レコードTO</returns>
        ''' <remarks>
        ''' クローンを生成します。
        ''' </remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies the array references, not the arrays, so each of the three
            ' funding arrays is copied afterwards to give the clone its own.
            Dim cln As SpecificImprisonedPerson = CType(Me.MemberwiseClone, SpecificImprisonedPerson)
            cln.publicExpenseLoadAmountTotal = CType(Me.publicExpenseLoadAmountTotal.Clone, Long())
            cln.publicExpenseAmountClaimed = CType(Me.publicExpenseAmountClaimed.Clone, Long())
            cln.personLoadMonthlySum = CType(Me.personLoadMonthlySum.Clone, Long())
            Return cln
        End Function
#End Region
    End Class

    ''' <summary>
    '''  特定入所者生介護集計明細レコードTO
    ''' </summary>
    Public Class SpecificImprisonedPersonDetail
        Implements ICloneable

        ''' <summary>レコード種別コード(11)</summary>
        Public Const RecordKindCode As String = "11"

#Region "プロパティ"
        ''' <summary>
        ''' GetCSVData writes this zero-padded to two digits, so 3 becomes 03. The invoice class
        ''' assigns it on add, renumbers it after a removal, and uses it minus one as the record's
        ''' list position.
        ''' </summary>
        Private recordSeqNo As Short = 0 '明細連番（01～）【2】
        Private serviceKindCode As String = "59" '給付種類 【2】
        Private serviceItemCode As String = "" '給付コード  【5】
        Private costUnitPrice As Integer = 0 '費用単価： 【7】
        Private amountLoadLimit As Integer = 0 '包括サービス費用額上限: 【7】
        Private days As Short = 0 '日数【2】
        Private amountCost As Long = 0 '費用額決定額【7】
        Private insuranceAmountClaimed As Long = 0 '保険対象額内自己負担額 【7】
        ''' <summary>
        ''' Four slots, 0 through 3, addressed directly by the indexed accessors; the CSV and copy
        ''' loops use slots 1 to DetailInfo.PublicExpenseMaxCount.
        ''' </summary>
        Private publicExpenseDays(3) As Short '公費１－４負担対象日数【2】
        Private publicExpenseWeightedAmount(3) As Long '公費１－４加重対象額【7】
        Private userWeightedAmount As Long = 0 '保険対象額内利用者負担額 【7】
        ''' <summary>
        ''' This stays Nothing until SetCareService is called. Clone and the invoice class's
        ''' CheckImprisonedPersonDetail both call members on it, so it has to be set before either
        ''' runs.
        ''' </summary>
        Private careService As CareService = Nothing
#End Region

#Region "コンストラクタ"
        ''' <summary>
        ''' Zeroes slots 0 through 3 of both funding arrays. A fresh instance made in Clone
        ''' therefore has slot 0 at zero, since Clone copies only from slot 1.
        ''' </summary>
        Public Sub New()
            '明細関連初期化処理
            For count As Short = 0 To 3
                Me.publicExpenseDays(count) = 0
                Me.publicExpenseWeightedAmount(count) = 0
            Next
        End Sub
#End Region

#Region "ゲッターメソッド"
        Public Function GetRecordSeqNo() As Short
            Return Me.recordSeqNo
        End Function
        Public Function GetServiceKindCode() As String
            Return Me.serviceKindCode
        End Function
        Public Function GetServiceItemCode() As String
            Return Me.serviceItemCode
        End Function
        Public Function GetCostUnitPrice() As Integer
            Return Me.costUnitPrice
        End Function
        Public Function GetAmountLoadLimit() As Integer
            Return Me.amountLoadLimit
        End Function
        Public Function GetDays() As Short
            Return Me.days
        End Function
        Public Function GetAmountCost() As Long
            Return Me.amountCost
        End Function
        Public Function GetInsuranceAmountClaimed() As Long
            Return Me.insuranceAmountClaimed
        End Function

        ''' <summary>
        ''' no is the raw array index, valid only from 0 to 3; the setters below take it the same
        ''' way.
        ''' </summary>
        Public Function GetPublicExpenseDays(ByVal no As Short) As Short
            Return Me.publicExpenseDays(no)
        End Function
        Public Function GetPublicExpenseWeightedAmount(ByVal no As Short) As Long
            Return Me.publicExpenseWeightedAmount(no)
        End Function
        Public Function GetUserWeightedAmount() As Long
            Return Me.userWeightedAmount
        End Function
        Public Function GetCareService() As CareService
            Return Me.careService
        End Function
#End Region

#Region "セッターメソッド"
        Public Sub SetRecordSeqNo(ByVal recordSeqNo As Short)
            Me.recordSeqNo = recordSeqNo
        End Sub
        Public Sub SetServiceKindCode(ByVal serviceKindCode As String)
            Me.serviceKindCode = serviceKindCode
        End Sub
        Public Sub SetServiceItemCode(ByVal serviceItemCode As String)
            Me.serviceItemCode = serviceItemCode
        End Sub
        Public Sub SetCostUnitPrice(ByVal costUnitPrice As Integer)
            Me.costUnitPrice = costUnitPrice
        End Sub
        Public Sub SetAmountLoadLimit(ByVal amountLoadLimit As Integer)
            Me.amountLoadLimit = amountLoadLimit
        End Sub
        Public Sub SetDays(ByVal days As Short)
            Me.days = days
        End Sub
        Public Sub SetAmountCost(ByVal amountCost As Long)
            Me.amountCost = amountCost
        End Sub
        Public Sub SetInsuranceAmountClaimed(ByVal insuranceAmountClaimed As Long)
            Me.insuranceAmountClaimed = insuranceAmountClaimed
        End Sub
        Public Sub SetPublicExpenseDays( _
            ByVal publicExpenseDays As Short, _
            ByVal no As Short)
            Me.publicExpenseDays(no) = publicExpenseDays
        End Sub
        Public Sub SetPublicExpenseWeightedAmount( _
            ByVal publicExpenseWeightedAmount As Long, _
            ByVal no As Short)
            Me.publicExpenseWeightedAmount(no) = publicExpenseWeightedAmount
        End Sub
        Public Sub SetUserWeightedAmount(ByVal userWeightedAmount As Long)
            Me.userWeightedAmount = userWeightedAmount
        End Sub
        Public Sub SetCareService(ByVal careService As CareService)
            Me.careService = careService
        End Sub
#End Region

#Region "CSV出力データ取得処理"
        ''' <summary>
        ''' CSV出力データ取得処理
        ''' </summary>
        ''' <returns>CSV出力データ</returns>
        ''' <remarks>
        ''' お知らせCSV出力に使用する出力データに加工します。
        ''' </remarks>
        Public Function GetCSVData() As String

            ' Writes a detail line in the summary's column order. The sequence number sits where
            ' the summary puts its record kind, the service and amount columns follow, and every
            ' total column is left blank.
            Dim sb As New System.Text.StringBuilder

            '明細連番
            sb.Append(CSVUtil.ToCSV(Me.recordSeqNo.ToString("00")))
            'サービス種類コード
            sb.Append(CSVUtil.ToCSV(Me.serviceKindCode))
            'サービス項目コード
            sb.Append(CSVUtil.ToCSV(Me.serviceItemCode))
            '費用単価
            sb.Append(CSVUtil.ToCSVZero(Me.costUnitPrice))
            '上限額管理対象額
            sb.Append(CSVUtil.ToCSVZero(Me.amountLoadLimit))
            '日数
            sb.Append(CSVUtil.ToCSVZero(Me.days))
            '公費1-4負担対象日数
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseDays(count)))
            Next
            '費用額決定額
            sb.Append(CSVUtil.ToCSVZero(Me.amountCost))
            '保険対象額内自己負担額
            sb.Append(CSVUtil.ToCSVZero(Me.insuranceAmountClaimed))
            '公費1-4加重対象額
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseWeightedAmount(count)))
            Next
            '保険対象額内利用者負担額
            sb.Append(CSVUtil.ToCSVZero(Me.userWeightedAmount))
            '「費用額決定額計」
            sb.Append(CSVUtil.ToCSV(String.Empty))
            '「保険対象額内自己負担額計」
            sb.Append(CSVUtil.ToCSV(String.Empty))
            '「保険対象額内利用者負担額計」
            sb.Append(CSVUtil.ToCSV(String.Empty))
            ' Blank columns for the per-slot totals, three per slot minus one, because the closing
            ' insurer column after the loop uses the ending variant; with PublicExpenseMaxCount at
            ' 3 that is eight here plus one after.
            For count As Short = 1 To (DetailInfo.PublicExpenseMaxCount * 3 - 1)
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Next
            '「保険者負担額計」
            sb.Append(CSVUtil.ToEndCSV(String.Empty))

            Return sb.ToString

        End Function
#End Region

#Region "複製処理"
        ''' <summary>オブジェクトの複製を返します。</summary>
        ''' <returns>複製されたオブジェクト。</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Builds the copy field by field through the setters instead of MemberwiseClone, so
            ' the new instance keeps the arrays its own constructor made; only slots 1 to
            ' DetailInfo.PublicExpenseMaxCount are copied into them.
            Dim cln As New SpecificImprisonedPersonDetail

            '明細情報
            cln.SetRecordSeqNo(Me.recordSeqNo)
            cln.SetServiceKindCode(Me.serviceKindCode)
            cln.SetServiceItemCode(Me.serviceItemCode)
            cln.SetCostUnitPrice(Me.costUnitPrice)
            cln.SetAmountLoadLimit(Me.amountLoadLimit)
            cln.SetDays(Me.days)
            cln.SetAmountCost(Me.amountCost)
            cln.SetInsuranceAmountClaimed(Me.insuranceAmountClaimed)
            For count As Short = 1 To DetailInfo.PublicExpenseMaxCount
                cln.SetPublicExpenseDays(Me.publicExpenseDays(count), count)
                cln.SetPublicExpenseWeightedAmount(Me.publicExpenseWeightedAmount(count), count)
            Next
            cln.SetUserWeightedAmount(Me.userWeightedAmount)
            ' Calls Clone on the care service, so this throws NullReferenceException when
            ' careService is Nothing; the invoice class copies each added detail through this
            ' method.
            cln.SetCareService(CType(Me.careService.Clone, CareService))

            Return cln
        End Function
#End Region

    End Class
End Namespace
