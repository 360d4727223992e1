' Holds one detail line of a specific-resident care service invoice and turns it into a CSV
' record. Callers fill the fields through the setters. GetCSVData then writes them in a fixed
' column order, followed by a run of empty provider columns. Clone rebuilds a copy through the
' same setters, and the invoice class below uses it so that its stored list and its callers never
' share a detail object. The public expense arrays are indexed by slot number starting at 1,
' bounded by DetailInfo.PublicExpenseMaxCount.
Imports System.Text

Namespace Business.Invoice.TO

    ''' <summary>
    ''' 特定入所者介護サービス費明細TO
    ''' </summary>
    Public Class SpecificImprisonedPersonDetail
        Implements ICloneable


#Region " ENUM定義 "

#End Region

#Region " 定数宣言 "
        '' 010 レコード区分コード
        Public Const RecordKindCode As String = "11"
#End Region

#Region " メンバー変数 "
        '' 020 ファイル内連番
        Private recordSeqNo As Short = 0

        '' 021 サービス種類コード
        Private serviceKindCode As String = "59"

        '' 022 サービス項目コード
        Private serviceItemCode As String = ""

        '' 023 サービス単位数
        Private costUnitPrice As Integer = 0

        '' 024 限度額対象単位数
        Private amountLoadLimit As Integer = 0

        '' 025 日数・回数
        Private days As Short = 0

        '' 026 サービス費用額
        Private amountCost As Long = 0

        '' 027 保険請求額
        Private insuranceAmountClaimed As Long = 0

        '' 030 公費日数（複数）
        Private publicExpenseDays(3) As Short

        '' 031 公費請求額（複数）
        Private publicExpenseWeightedAmount(3) As Long

        '' 110 利用者負担額
        Private userWeightedAmount As Long = 0

        ''' <summary>
        ''' Service master entry for this line. Clone calls its own Clone instead of sharing the
        ''' reference. The invoice's food/room check reads its control configuration room type to
        ''' decide whether Days counts as food days or room days.
        ''' </summary>
        Private careService As Business.Master.TO.CareService = Nothing
#End Region

#Region " 初期化処理 "
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
            ' Both arrays have indices 0 to 3. Every loop in this document uses only 1 up to
            ' DetailInfo.PublicExpenseMaxCount, so slot 0 stays zero. That count must not exceed
            ' 3, or those loops raise IndexOutOfRangeException.
            For i As Integer = 0 To 3
                publicExpenseDays(i) = 0
                publicExpenseWeightedAmount(i) = 0
            Next
        End Sub
#End Region

#Region " ゲッター "
        Public Function GetRecordSeqNo() As Short
            Return recordSeqNo
        End Function

        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function

        Public Function GetServiceItemCode() As String
            Return serviceItemCode
        End Function


        Public Function GetCostUnitPrice() As Integer
            Return costUnitPrice
        End Function

        Public Function GetAmountLoadLimit() As Integer
            Return amountLoadLimit
        End Function

        Public Function GetDays() As Short
            Return days
        End Function

        Public Function GetAmountCost() As Long
            Return amountCost
        End Function

        Public Function GetInsuranceAmountClaimed() As Long
            Return insuranceAmountClaimed
        End Function

        ''' <summary>
        ''' no is used directly as the array index, so slots are numbered from 1. Values 0 to 3 are
        ''' accepted, and any other value throws IndexOutOfRangeException.
        ''' </summary>
        Public Function GetPublicExpenseDays(ByVal no As Short) As Short
            Return publicExpenseDays(no)
        End Function

        Public Function GetPublicExpenseWeightedAmount(ByVal no As Short) As Long
            Return publicExpenseWeightedAmount(no)
        End Function

        Public Function GetUserWeightedAmount() As Long
            Return userWeightedAmount
        End Function

        Public Function GetCareService() As Business.Master.TO.CareService
            Return careService
        End Function
#End Region

#Region " セッター "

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

        ''' <summary>
        ''' The value comes first and the slot number second. The slot is used directly as the array
        ''' index, with the same 0 to 3 range as the getter.
        ''' </summary>
        Public Sub SetPublicExpenseDays(ByVal publicExpenseDays As Short, ByVal no As Short)
            Me.publicExpenseDays(no) = publicExpenseDays
        End Sub

        Public Sub SetPublicExpenseWeightedAmount(ByVal publicExpenseWeightedAmount As Long, ByVal no As Short)
            Me.publicExpenseWeightedAmount(no) = publicExpenseWeightedAmount
        End Sub

        Public Sub SetUserWeightedAmount(ByVal userWeightedAmount As Long)
            Me.userWeightedAmount = userWeightedAmount
        End Sub

        Public Sub SetCareService(ByVal careService As Business.Master.TO.CareService)
            Me.careService = careService
        End Sub
#End Region

#Region " CSV出力 "
        '---------------------------------------------------------------------
        ' CSV出力
        '---------------------------------------------------------------------
        Public Function GetCSVData() As String
            ' Columns are appended in output order, not in field-number order. The sequence number
            ' is padded to two digits, so 3 becomes "03", while 12 stays "12".
            Dim data As StringBuilder = New StringBuilder()

            '' 020 ファイル内連番
            '' 021 サービス種類コード
            '' 022 サービス項目コード
            '' 023 サービス単位数
            '' 024 限度額対象単位数
            '' 025 日数・回数
            data.Append(Util.CSVUtil.ToCSV(recordSeqNo.ToString("00")))
            data.Append(Util.CSVUtil.ToCSV(serviceKindCode))
            data.Append(Util.CSVUtil.ToCSV(serviceItemCode))
            ' Numeric columns go through ToCSVZero and text columns through ToCSV, so a new column
            ' must pick the helper matching its type.
            data.Append(Util.CSVUtil.ToCSVZero(costUnitPrice))
            data.Append(Util.CSVUtil.ToCSVZero(amountLoadLimit))
            data.Append(Util.CSVUtil.ToCSVZero(days))

            '' 030 公費日数（複数）	
            For pei As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Public expense day counts sit right after Days and before the cost and insurance
                ' amounts. This is why the output order differs from the item numbering in the
                ' field comments.
                data.Append(Util.CSVUtil.ToCSVZero(publicExpenseDays(pei)))
            Next

            '' 026 サービス費用額
            '' 027 保険請求額
            data.Append(Util.CSVUtil.ToCSVZero(amountCost))
            data.Append(Util.CSVUtil.ToCSVZero(insuranceAmountClaimed))

            '' 031 公費請求額（複数）
            For pei As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Claim amounts use the same slots 1 to PublicExpenseMaxCount as the day counts,
                ' so both blocks always have the same width.
                data.Append(Util.CSVUtil.ToCSVZero(publicExpenseWeightedAmount(pei)))
            Next

            '' 110 利用者負担額
            data.Append(Util.CSVUtil.ToCSVZero(userWeightedAmount))

            '' 040 請求事業者種類（複数）
            '' 041 事業者番号（複数）
            '' 042 事業者名（複数）
            data.Append(Util.CSVUtil.ToCSV(String.Empty))
            ' Together with the loop below, these write 3 × PublicExpenseMaxCount + 2 empty
            ' provider columns. For a count of 3 that is 3 + 8 = 11 empty fields, before the
            ' closing one.
            data.Append(Util.CSVUtil.ToCSV(String.Empty))
            data.Append(Util.CSVUtil.ToCSV(String.Empty))
            For pei As Short = 1 To DetailInfo.PublicExpenseMaxCount * 3 - 1
                data.Append(Util.CSVUtil.ToCSV(String.Empty))
            Next

            ' The final empty field is the only one written through ToEndCSV, so any column added
            ' to the record must be appended before this line.
            data.Append(Util.CSVUtil.ToEndCSV(String.Empty))

            Return data.ToString
        End Function

#End Region

#Region " Cloneの実装 "

        ''' <summary>
        ''' Builds the copy through the public setters, so any field added to the class needs a
        ''' matching line here or the copy will keep its default.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloneDetail As New SpecificImprisonedPersonDetail
            cloneDetail.SetRecordSeqNo(Me.recordSeqNo)
            cloneDetail.SetServiceKindCode(Me.serviceKindCode)
            cloneDetail.SetServiceItemCode(Me.serviceItemCode)
            cloneDetail.SetCostUnitPrice(Me.costUnitPrice)
            cloneDetail.SetAmountLoadLimit(Me.amountLoadLimit)
            cloneDetail.SetDays(Me.days)
            cloneDetail.SetAmountCost(Me.amountCost)
            cloneDetail.SetInsuranceAmountClaimed(Me.insuranceAmountClaimed)
            ' Only slots 1 to PublicExpenseMaxCount are copied. Slot 0 of the copy keeps the zero
            ' set by its constructor.
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                cloneDetail.SetPublicExpenseDays(Me.publicExpenseDays(i), i)
                cloneDetail.SetPublicExpenseWeightedAmount(Me.publicExpenseWeightedAmount(i), i)
            Next
            cloneDetail.SetUserWeightedAmount(Me.userWeightedAmount)
            cloneDetail.SetCareService(DirectCast(Me.careService.Clone, Business.Master.TO.CareService))
            Return cloneDetail
        End Function
#End Region

    End Class
End Namespace
