' Collects unit and money totals for one invoice line and turns them into a CSV fragment. The
' amounts sit in parallel groups: a base group, a group of imprisoned-person figures, a shared
' trading-volume group, and recuperation and consultation subgroups. Each group has scalar fields
' plus public-expense arrays with one slot per number up to DetailInfo.PublicExpenseMaxCount.
' Callers fill the groups through the setters and choose the trading volume with SetTradingVolume,
' then read the derived totals or call GetCSVData. GetCSVData reads the style number fixed at
' construction and the trading volume to pick what goes in each column, so both must be in place
' before it runs.
Imports Solratra.Zalvaria.Jigyosyo.Util

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

	''' <summary>
	''' Setters store values as given, with no checks and no summing. All arithmetic happens in the
	''' Get...Total functions and all formatting in GetCSVData, so the object is only as consistent
	''' as the values callers put in.
	''' </summary>
	Public Class TotalCollection

#Region "定数"
		''' <summary>
		''' リセプション受託
		''' </summary>
		Public Const TradingVolumeRecuperation As Short = 1

		''' <summary>
		''' コンサル受託
		''' </summary>
		Public Const TradingVolumeConsultation As Short = 2

		''' <summary>
		''' リセプション・コンサル受託
		''' </summary>
		Public Const TradingVolumeRecuperationAndConsultation As Short = 3

#End Region

		''' <summary>
		''' Only IsImprisonedPerson reads this flag. The imprisoned amount columns in GetCSVData do
		''' not depend on it.
		''' </summary>
		Dim imprisonedPerson As Boolean = False ' 入所者
		''' <summary>
		''' Zero means no trading volume. GetCSVData compares with the literals 1, 2 and 3, which
		''' match the constants above. Any other value, including 0, writes zeros in both
		''' trading-volume columns for styles other than "28".
		''' </summary>
		Dim tradingVolume As Short = 0 ' 受託区分

		''' <summary>
		''' Holds one law number per public-expense slot. The constructor fills it with empty
		''' strings, so GetLawNo returns an empty string, not Nothing, for a slot that was never
		''' set. GetCSVData does not output these values.
		''' </summary>
		Dim lawNo() As String  '公費法別番号
		''' <summary>
		''' This is the first column of every line GetCSVData builds, whatever the style.
		''' </summary>
		Dim unitNumberTotal As Long = 0  '単位数 介護費計
		Dim amountClaimed As Long = 0            '請求金額 介護費本人一部負担額
		Dim userWeightedAmount As Long = 0       '利用者負担額
		''' <summary>
		''' Index 0 exists and starts at zero, but GetCSVData and the total functions only read
		''' slots from 1 upward.
		''' </summary>
		Dim publicExpenseUnitNumberTotal() As Long '単位数 公費
		Dim publicExpenseAmountClaimed() As Long '実請求額 公費   発行時もセット
		Dim publicExpenseUserWeightedAmount() As Long '利用者負担額 公費

		''' <summary>
		''' Only its own setter and getter use this field. No total and no CSV column includes it.
		''' </summary>
		Dim imprisonedCostAmountTotal As Long = 0        '単位数 介護費計
		Dim imprisonedAmountClaimed As Long = 0     '請求金額 介護費本人一部負担額 入所者
		Dim imprisonedUserWeightedAmount As Long = 0        '利用者負担額
		''' <summary>
		''' For styles other than "28", slot i becomes the last column of the i-th slot block in
		''' GetCSVData.
		''' </summary>
		Dim imprisonedPublicExpenseAmountClaimed() As Long '請求金額 公費  入所者
		Dim imprisonedPublicExpenseUserWeightedAmount() As Long  '自己負担額 公費 入所者

		''' <summary>
		''' GetTradingVolumeCostAmountTotal multiplies this by 10. GetCSVData never writes it.
		''' </summary>
		Dim tradingVolumeUnitNumberTotal As Long = 0    '単位数 介護費合計
		Dim tradingVolumeAmountClaimed As Long = 0      '請求金額 介護費本人一部負担額     発行時もセット
		Dim tradingVolumeUserWeightedAmount As Long = 0    '利用者負担額

		''' <summary>
		''' Of these three arrays, only the AmountClaimed one reaches the CSV, and only when
		''' tradingVolume is 1 or 2. The user amounts feed GetTradingVolumeUserWeightedAmountTotal.
		''' </summary>
		Dim tradingVolumePublicExpenseUnitNumberTotal() As Long  '単位数 公費
		Dim tradingVolumePublicExpenseAmountClaimed() As Long    '請求金額 公費   '発行時もセット
		Dim tradingVolumePublicExpensePersonUserWeightedAmount() As Long  '利用者負担額 公費

		'手数料
		Dim costAmountTotal As Long = 0                  '単位数 介護費計

		'発行時もセット
		'リセプション受託
		Dim tradingVolumeRecuperationUnitNumberTotal As Long = 0 	'単位数 介護費　リセプション受託
		''' <summary>
		''' This fills the recuperation column of GetCSVData only when tradingVolume is 3. For 1,
		''' the shared tradingVolumeAmountClaimed fills that column instead.
		''' </summary>
		Dim tradingVolumeRecuperationAmountClaimed As Long = 0     '請求金額 介護費本人一部負担額 '発行時もセット  'リセプション受託
		Dim tradingVolumeRecuperationUserWeightedAmount As Long = 0  'リセプション受託

		''' <summary>
		''' As with the consultation arrays below, only the AmountClaimed array reaches the CSV, and
		''' only when tradingVolume is 3.
		''' </summary>
		Dim tradingVolumeRecuperationPublicExpenseUnitNumberTotal() As Long  '単位数 公費　リセプション受託
		Dim tradingVolumeRecuperationPublicExpenseAmountClaimed() As Long '請求金額 公費 '発行時もセット  'リセプション受託
		Dim tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount() As Long 'リセプション受託

		'コンサル受託
		Dim tradingVolumeConsultationUnitNumberTotal As Long = 0 	'単位数 介護費　コンサル受託
		''' <summary>
		''' This fills the consultation column only when tradingVolume is 3. For 2, the shared
		''' tradingVolumeAmountClaimed is used.
		''' </summary>
		Dim tradingVolumeConsultationAmountClaimed As Long = 0     '請求金額 介護費本人一部負担額 '発行時もセット  'コンサル受託
		Dim tradingVolumeConsultationUserWeightedAmount As Long = 0  '利用者負担額

		Dim tradingVolumeConsultationPublicExpenseUnitNumberTotal() As Long  '単位数 公費　コンサル受託
		Dim tradingVolumeConsultationPublicExpenseAmountClaimed() As Long '請求金額 公費 '発行時もセット   'コンサル受託
		Dim tradingVolumeConsultationPublicExpensePersonUserWeightedAmount() As Long 'コンサル受託

		''' <summary>
		''' Only the second constructor sets this; with the parameterless one it stays empty.
		''' GetCSVData compares it exactly with "28" and passes it to BasicInfo.isSo, and those two
		''' checks decide the column contents.
		''' </summary>
		Dim styleNo As String = String.Empty

		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New()
			' ReDim takes an upper bound, so each array gets PublicExpenseMaxCount + 1 elements,
			' indexed 0 to PublicExpenseMaxCount. Every array must be sized here, because the
			' accessors index them directly and an unallocated array would throw
			' NullReferenceException.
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


			' ReDim already leaves the Long elements at 0. The loop matters for lawNo, whose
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
		''' コンストラクタ
		''' </summary>
		''' <param name="styleNo">様式番号</param>
		Public Sub New(ByVal styleNo As String)
			' Calls the parameterless constructor first, so every array is allocated before the
			' style is recorded.
			Me.New()
			Me.styleNo = styleNo
		End Sub

#Region "セッター関数"
		''' <summary>
		''' Like every indexed accessor here, no is used as the array index without checks. A value
		''' below 0 or above PublicExpenseMaxCount raises IndexOutOfRangeException.
		''' </summary>
		Public Sub SetLawNo(ByVal lawNo As String, ByVal no As Short)
			Me.lawNo(no) = lawNo
		End Sub

		Public Sub SetCostAmountTotal(ByVal costAmountTotal As Long)
			Me.costAmountTotal = costAmountTotal
		End Sub

		Public Sub SetUnitNumberTotal(ByVal unitNumberTotal As Long)
			Me.unitNumberTotal = unitNumberTotal
		End Sub

		Public Sub SetAmountClaimed(ByVal amountClaimed As Long)
			Me.amountClaimed = amountClaimed
		End Sub

		Public Sub SetUserWeightedAmount(ByVal userWeightedAmount As Long)
			Me.userWeightedAmount = userWeightedAmount
		End Sub

		Public Sub SetPublicExpenseUnitNumberTotal(ByVal unitNumberTotal As Long, ByVal no As Short)
			Me.publicExpenseUnitNumberTotal(no) = unitNumberTotal
		End Sub

		Public Sub SetPublicExpenseAmountClaimed(ByVal amountClaimed As Long, ByVal no As Short)
			Me.publicExpenseAmountClaimed(no) = amountClaimed
		End Sub

		Public Sub SetPublicExpenseUserWeightedAmount(ByVal userWeightedAmount As Long, ByVal no As Short)
			Me.publicExpenseUserWeightedAmount(no) = userWeightedAmount
		End Sub

		'入所者
		Public Sub SetImprisonedCostAmountTotal(ByVal costAmountTotal As Long)
			Me.imprisonedCostAmountTotal = costAmountTotal
		End Sub

		Public Sub SetImprisonedPersonAmountClaimed(ByVal amountClaimed As Long)
			Me.imprisonedAmountClaimed = amountClaimed
		End Sub

		Public Sub SetImprisonedUserWeightedAmount(ByVal userWeightedAmount As Long)
			Me.imprisonedUserWeightedAmount = userWeightedAmount
		End Sub

		''' <summary>
		''' GetCSVData reads slot i of this array in the same loop pass as slot i of the base
		''' arrays. Callers must therefore use one slot numbering for every group.
		''' </summary>
		Public Sub SetImprisonedPublicExpensePersonAmountClaimed(ByVal amountClaimed As Long, ByVal no As Short)
			Me.imprisonedPublicExpenseAmountClaimed(no) = amountClaimed
		End Sub

		Public Sub SetimprisonedPublicExpenseUserWeightedAmount(ByVal userWeightedAmoun As Long, ByVal no As Short)
			Me.imprisonedPublicExpenseUserWeightedAmount(no) = userWeightedAmoun
		End Sub

		'受託
		Public Sub SetTradingVolumeUnitNumberTotal(ByVal tradingVolumeUnitNumberTotal As Long)
			Me.tradingVolumeUnitNumberTotal = tradingVolumeUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumeAmountClaimed(ByVal tradingVolumeAmountClaimed As Long)
			Me.tradingVolumeAmountClaimed = tradingVolumeAmountClaimed
		End Sub

		Public Sub SetTradingVolumeUserWeightedAmount(ByVal tradingVolumeUserWeightedAmount As Long)
			Me.tradingVolumeUserWeightedAmount = tradingVolumeUserWeightedAmount
		End Sub

		Public Sub SetTradingVolumePublicExpenseUnitNumberTotal(ByVal publicExpenseUnitNumberTotal As Long, ByVal no As Short)
			Me.tradingVolumePublicExpenseUnitNumberTotal(no) = publicExpenseUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumePublicExpenseAmountClaimed(ByVal publicExpenseAmountClaimed As Long, ByVal no As Short)
			Me.tradingVolumePublicExpenseAmountClaimed(no) = publicExpenseAmountClaimed
		End Sub

		Public Sub SetTradingVolumePublicExpensePersonUserWeightedAmount(ByVal userWeightedAmount As Long, ByVal no As Short)
			Me.tradingVolumePublicExpensePersonUserWeightedAmount(no) = userWeightedAmount
		End Sub


		''' <summary>
		''' Setting this only changes what IsImprisonedPerson returns.
		''' </summary>
		Public Sub SetImprisonedPerson(ByVal imprisonedPerson As Boolean)
			Me.imprisonedPerson = imprisonedPerson
		End Sub

		''' <summary>
		''' The value is stored unchecked. An unexpected nonzero value makes IsTradingVolume return
		''' True, while GetCSVData writes zeros in both trading-volume columns.
		''' </summary>
		Public Sub SetTradingVolume(ByVal tradingVolume As Short)
			Me.tradingVolume = tradingVolume
		End Sub

#End Region

#Region "ゲッター関数"
		Public Function GetLawNo(ByVal no As Short) As String
			Return lawNo(no)
		End Function

		Public Function GetUnitNumberTotal() As Long
			Return Me.unitNumberTotal
		End Function

		Public Function GetCostAmountTotal() As Long
			Return Me.costAmountTotal
		End Function

		''' <summary>
		''' Adds the scalar user amount to public-expense slots 1 to 3 only; slot 0 and any slot
		''' above 3 are left out. PublicExpenseMaxCount must be at least 3 or the loop throws.
		''' Example: 500 plus slots of 100, 0 and 50 gives 650.
		''' </summary>
		Public Function GetUserWeightedAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.userWeightedAmount
			For i As Short = 1 To 3
				result = result + Me.publicExpenseUserWeightedAmount(i)
			Next

			Return result
		End Function

		Public Function GetAmountClaimed() As Long
			Return Me.amountClaimed
		End Function

		Public Function GetUserWeightedAmount() As Long
			Return Me.userWeightedAmount
		End Function

		Public Function GetPublicExpenseUnitNumberTotal(ByVal no As Short) As Long
			Return Me.publicExpenseUnitNumberTotal(no)
		End Function

		Public Function GetPublicExpenseAmountClaimed(ByVal no As Short) As Long
			Return Me.publicExpenseAmountClaimed(no)
		End Function

		Public Function GetPublicExpenseUserWeightedAmount(ByVal no As Short) As Long
			Return Me.publicExpenseUserWeightedAmount(no)
		End Function

		'入所者
		Public Function GetImprisonedCostAmountTotal() As Long
			Return Me.imprisonedCostAmountTotal
		End Function

		Public Function GetImprisonedPersonAmountClaimed() As Long
			Return Me.imprisonedAmountClaimed
		End Function

		''' <summary>
		''' Sums the imprisoned group the same way as GetUserWeightedAmountTotal: the scalar plus
		''' slots 1 to 3.
		''' </summary>
		Public Function GetImprisonedUserWeightedAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.imprisonedUserWeightedAmount
			For i As Short = 1 To 3
				result = result + Me.imprisonedPublicExpenseUserWeightedAmount(i)
			Next

			Return result
		End Function

		Public Function GetImprisonedUserWeightedAmount() As Long
			Return Me.imprisonedUserWeightedAmount
		End Function

		Public Function GetImprisonedPublicExpensePersonAmountClaimed(ByVal no As Short) As Long
			Return Me.imprisonedPublicExpenseAmountClaimed(no)
		End Function

		Public Function GetimprisonedPublicExpenseUserWeightedAmount(ByVal no As Short) As Long
			Return Me.imprisonedPublicExpenseUserWeightedAmount(no)
		End Function

		'受託
		Public Function GetTradingVolumeUnitNumberTotal() As Long
			Return Me.tradingVolumeUnitNumberTotal
		End Function

		''' <summary>
		''' Derives the cost from units at a fixed factor of 10, so 1234 units gives 12340. The
		''' stored tradingVolumeAmountClaimed plays no part.
		''' </summary>
		Public Function GetTradingVolumeCostAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeUnitNumberTotal * 10L

			Return result
		End Function

		''' <summary>
		''' Returns the scalar plus slots 1 to 3 of the shared trading-volume user amounts, with the
		''' same fixed bounds as the other totals.
		''' </summary>
		Public Function GetTradingVolumeUserWeightedAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeUserWeightedAmount
			For i As Short = 1 To 3
				result = result + Me.tradingVolumePublicExpensePersonUserWeightedAmount(i)
			Next

			Return result
		End Function

		Public Function GetTradingVolumeAmountClaimed() As Long
			Return Me.tradingVolumeAmountClaimed
		End Function

		Public Function GetTradingVolumeUserWeightedAmount() As Long
			Return Me.tradingVolumeUserWeightedAmount
		End Function

		Public Function GetTradingVolumePublicExpenseUnitNumberTotal(ByVal no As Short) As Long
			Return Me.tradingVolumePublicExpenseUnitNumberTotal(no)
		End Function

		Public Function GetTradingVolumePublicExpenseAmountClaimed(ByVal no As Short) As Long
			Return Me.tradingVolumePublicExpenseAmountClaimed(no)
		End Function

		Public Function GetTradingVolumePublicExpensePersonUserWeightedAmount(ByVal no As Short) As Long
			Return Me.tradingVolumePublicExpensePersonUserWeightedAmount(no)
		End Function

		Public Function IsImprisonedPerson() As Boolean
			Return Me.imprisonedPerson
		End Function

		''' <summary>
		''' Any nonzero value returns True, unexpected values included. Only the default 0 returns
		''' False.
		''' </summary>
		Public Function IsTradingVolume() As Boolean
			If Me.tradingVolume = 0 Then
				Return False
			End If
			Return True
		End Function

		Public Function GetTradingVolume() As Short
			Return Me.tradingVolume
		End Function

#End Region

		' ↓ 20111110 リセプション分ここから
#Region "リセプション受託セッター関数"

		''' <summary>
		''' These setters never touch the shared trading-volume fields. GetCSVData reads this
		''' subgroup only when tradingVolume is 3.
		''' </summary>
		Public Sub SetTradingVolumeRecuperationUnitNumberTotal(ByVal tradingVolumeRecuperationUnitNumberTotal As Long)
			Me.tradingVolumeRecuperationUnitNumberTotal = tradingVolumeRecuperationUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumeRecuperationAmountClaimed(ByVal tradingVolumeRecuperationAmountClaimed As Long)
			Me.tradingVolumeRecuperationAmountClaimed = tradingVolumeRecuperationAmountClaimed
		End Sub

		Public Sub SetTradingVolumeRecuperationUserWeightedAmount(ByVal tradingVolumeRecuperationUserWeightedAmount As Long)
			Me.tradingVolumeRecuperationUserWeightedAmount = tradingVolumeRecuperationUserWeightedAmount
		End Sub

		Public Sub SetTradingVolumeRecuperationPublicExpenseUnitNumberTotal(ByVal tradingVolumeRecuperationPublicExpenseUnitNumberTotal As Long, ByVal no As Short)
			Me.tradingVolumeRecuperationPublicExpenseUnitNumberTotal(no) = tradingVolumeRecuperationPublicExpenseUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumeRecuperationPublicExpenseAmountClaimed(ByVal tradingVolumeRecuperationPublicExpenseAmountClaimed As Long, ByVal no As Short)
			Me.tradingVolumeRecuperationPublicExpenseAmountClaimed(no) = tradingVolumeRecuperationPublicExpenseAmountClaimed
		End Sub

		Public Sub SetTradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(ByVal tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount As Long, ByVal no As Short)
			Me.tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no) = tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount
		End Sub

#End Region

#Region "リセプション受託ゲッター関数"

		Public Function GettradingVolumeRecuperationUnitNumberTotal() As Long
			Return Me.tradingVolumeRecuperationUnitNumberTotal
		End Function

		''' <summary>
		''' Applies the same units-times-10 rule to the recuperation units alone; 250 units gives
		''' 2500.
		''' </summary>
		Public Function GetTradingVolumeRecuperationCostAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeRecuperationUnitNumberTotal * 10L

			Return result
		End Function

		''' <summary>
		''' Returns the recuperation scalar plus slots 1 to 3. It never includes the shared
		''' trading-volume group, even when tradingVolume is 1.
		''' </summary>
		Public Function GetTradingVolumeRecuperationUserWeightedAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeRecuperationUserWeightedAmount
			For i As Short = 1 To 3
				result = result + Me.tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(i)
			Next
			Return result
		End Function

		Public Function GetTradingVolumeRecuperationAmountClaimed() As Long
			Return Me.tradingVolumeRecuperationAmountClaimed
		End Function

		Public Function GetTradingVolumeRecuperationUserWeightedAmount() As Long

			Return Me.tradingVolumeRecuperationUserWeightedAmount
		End Function

		Public Function GetTradingVolumeRecuperationPublicExpenseUnitNumberTotal(ByVal no As Short) As Long
			Return Me.tradingVolumeRecuperationPublicExpenseUnitNumberTotal(no)
		End Function

		Public Function GetTradingVolumeRecuperationPublicExpenseAmountClaimed(ByVal no As Short) As Long
			Return Me.tradingVolumeRecuperationPublicExpenseAmountClaimed(no)
		End Function

		Public Function GettradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(ByVal no As Short) As Long
			Return Me.tradingVolumeRecuperationPublicExpensePersonUserWeightedAmount(no)
		End Function
#End Region
		' ↑ 20111110 リセプション分ここまで

		' ↓ 20111110 コンサル分ここから
#Region "コンサル受託セッター関数"

		''' <summary>
		''' Like the recuperation setters, these fill a subgroup that GetCSVData reads only when
		''' tradingVolume is 3.
		''' </summary>
		Public Sub SetTradingVolumeConsultationUnitNumberTotal(ByVal tradingVolumeConsultationUnitNumberTotal As Long)
			Me.tradingVolumeConsultationUnitNumberTotal = tradingVolumeConsultationUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumeConsultationAmountClaimed(ByVal tradingVolumeConsultationAmountClaimed As Long)
			Me.tradingVolumeConsultationAmountClaimed = tradingVolumeConsultationAmountClaimed
		End Sub

		Public Sub SetTradingVolumeConsultationUserWeightedAmount(ByVal tradingVolumeConsultationUserWeightedAmount As Long)
			Me.tradingVolumeConsultationUserWeightedAmount = tradingVolumeConsultationUserWeightedAmount
		End Sub

		Public Sub SetTradingVolumeConsultationPublicExpenseUnitNumberTotal(ByVal tradingVolumeConsultationPublicExpenseUnitNumberTotal As Long, ByVal no As Short)
			Me.tradingVolumeConsultationPublicExpenseUnitNumberTotal(no) = tradingVolumeConsultationPublicExpenseUnitNumberTotal
		End Sub

		Public Sub SetTradingVolumeConsultationPublicExpenseAmountClaimed(ByVal tradingVolumeConsultationPublicExpenseAmountClaimed As Long, ByVal no As Short)
			Me.tradingVolumeConsultationPublicExpenseAmountClaimed(no) = tradingVolumeConsultationPublicExpenseAmountClaimed
		End Sub

		Public Sub SetTradingVolumeConsultationPublicExpensePersonUserWeightedAmount(ByVal tradingVolumeConsultationPublicExpensePersonUserWeightedAmount As Long, ByVal no As Short)
			Me.tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no) = tradingVolumeConsultationPublicExpensePersonUserWeightedAmount
		End Sub

#End Region

#Region "コンサル受託ゲッター関数"

		Public Function GettradingVolumeConsultationUnitNumberTotal() As Long
			Return Me.tradingVolumeConsultationUnitNumberTotal
		End Function

		''' <summary>
		''' Multiplies the consultation units alone by 10.
		''' </summary>
		Public Function GetTradingVolumeConsultationCostAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeConsultationUnitNumberTotal * 10L

			Return result
		End Function

		''' <summary>
		''' Returns the consultation scalar plus slots 1 to 3, separate from the recuperation and
		''' shared trading-volume totals.
		''' </summary>
		Public Function GetTradingVolumeConsultationUserWeightedAmountTotal() As Long
			Dim result As Long = 0

			result = result + Me.tradingVolumeConsultationUserWeightedAmount
			For i As Short = 1 To 3
				result = result + Me.tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(i)
			Next

			Return result
		End Function

		Public Function GetTradingVolumeConsultationAmountClaimed() As Long
			Return Me.tradingVolumeConsultationAmountClaimed
		End Function

		Public Function GetTradingVolumeConsultationUserWeightedAmount() As Long

			Return Me.tradingVolumeConsultationUserWeightedAmount
		End Function

		Public Function GetTradingVolumeConsultationPublicExpenseUnitNumberTotal(ByVal no As Short) As Long
			Return Me.tradingVolumeConsultationPublicExpenseUnitNumberTotal(no)
		End Function

		Public Function GetTradingVolumeConsultationPublicExpenseAmountClaimed(ByVal no As Short) As Long
			Return Me.tradingVolumeConsultationPublicExpenseAmountClaimed(no)
		End Function

		Public Function GettradingVolumeConsultationPublicExpensePersonUserWeightedAmount(ByVal no As Short) As Long
			Return Me.tradingVolumeConsultationPublicExpensePersonUserWeightedAmount(no)
		End Function
#End Region
		' ↑ 20111110 コンサル分ここまで

		''' <summary>
		''' CSVLineデータを返す
		''' </summary>
		Public Function GetCSVData() As String
			' Builds the line in a fixed order: unit total, amount claimed, user amount, two
			' trading-volume columns and the imprisoned amount, then six columns for each slot
			' from 1 to PublicExpenseMaxCount. Columns a style does not use are still written as
			' empty values, so every style yields the same number of columns.
			Dim sb As New System.Text.StringBuilder

			' 単位数 介護費計
			sb.Append(CSVUtil.ToCSVZero(unitNumberTotal))
			' 請求金額 (総括表) 又は 実請求額 (明細書)
			sb.Append(CSVUtil.ToCSVZero(amountClaimed))
			' For styles BasicInfo.isSo accepts, the user amount is written as an empty value
			' rather than a number. The same rule applies in each slot block.
			If BasicInfo.isSo(styleNo) Then ' 様式が総括表の場合
				' 利用者負担額
				sb.Append(CSVUtil.ToCSV(String.Empty))
			Else
				' 利用者負担額
				sb.Append(CSVUtil.ToCSVZero(userWeightedAmount))
			End If
			' Style "28" leaves both trading-volume columns empty. Other styles pick their source
			' from tradingVolume.
			If "28".Equals(styleNo) Then  ' 様式が入所者を含む介護費用請求書（ （2―8））の場合
				' リスト上で入所者を含む介護費用請求書（（2-8））の明細書とは別中項目の受託区分などの列を出力
				' 中項目
				sb.Append(CSVUtil.ToCSV(String.Empty))
				' 請求金額
				sb.Append(CSVUtil.ToCSV(String.Empty))
			Else
				' In the recuperation column, tradingVolume 1 writes the shared amount, 3 writes
				' the recuperation amount, and anything else writes 0. For example, with 1 and a
				' shared amount of 8000, the two columns read 8000 and 0.
				If tradingVolume = 1 Then
					sb.Append(CSVUtil.ToCSVZero(tradingVolumeAmountClaimed))
				ElseIf tradingVolume = 3 Then
					sb.Append(CSVUtil.ToCSVZero(tradingVolumeRecuperationAmountClaimed))
				Else
					sb.Append(CSVUtil.ToCSVZero(0))
				End If
				' The consultation column mirrors the one above: the shared amount for 2, the
				' consultation amount for 3, otherwise 0. With 3, both subgroup amounts appear
				' side by side.
				If tradingVolume = 2 Then
					sb.Append(CSVUtil.ToCSVZero(tradingVolumeAmountClaimed))
				ElseIf tradingVolume = 3 Then
					sb.Append(CSVUtil.ToCSVZero(tradingVolumeConsultationAmountClaimed))
				Else
					sb.Append(CSVUtil.ToCSVZero(0))
				End If
			End If
			' The imprisoned amount is empty for isSo styles and written as a number for any style
			' isSo rejects.
			If BasicInfo.isSo(styleNo) Then ' 総括表の場合
				sb.Append(CSVUtil.ToCSV(String.Empty))
			Else
				sb.Append(CSVUtil.ToCSVZero(imprisonedAmountClaimed))
			End If


			' The loop starts at 1, so slot 0 of each array is never written.
			For i As Integer = 1 To DetailInfo.PublicExpenseMaxCount

				' Under style "28", only slot 1 writes its unit and amount values. Later slots
				' keep both columns but leave them empty.
				If i = 1 OrElse Not "28".Equals(styleNo) Then
					' 単位数 公費
					sb.Append(CSVUtil.ToCSVZero(publicExpenseUnitNumberTotal(i)))
					' 請求金額 又は 実請求額  (明細書)
					sb.Append(CSVUtil.ToCSVZero(publicExpenseAmountClaimed(i)))
				Else
					' 単位数 公費
					sb.Append(CSVUtil.ToCSV(String.Empty))
					' 請求金額 又は 実請求額  (明細書)
					sb.Append(CSVUtil.ToCSV(String.Empty))
				End If

				' The slot's user amount follows the same isSo rule as the user amount column
				' before the loop.
				If BasicInfo.isSo(styleNo) Then ' 総括表の場合
					' 利用者負担額 公費
					sb.Append(CSVUtil.ToCSV(String.Empty))
				Else
					' 利用者負担額 公費
					sb.Append(CSVUtil.ToCSVZero(publicExpenseUserWeightedAmount(i)))
				End If


				' Style "28" leaves the trailing columns of each slot empty. It switches to
				' ToEndCSV only on the final slot, just as the other branch switches to
				' ToEndCSVZero.
				If "28".Equals(styleNo) Then  ' 様式が入所者を含む介護費用請求書（ （2―8））の場合
					' 単位数 介護費計 公費
					sb.Append(CSVUtil.ToCSV(String.Empty))
					' 請求金額 公費
					sb.Append(CSVUtil.ToCSV(String.Empty))
					' リスト上で入所者を含む介護費用請求書（（2-8））の明細書とは別中項目の受託区分などの列を出力
					' 中項目
					If i <> DetailInfo.PublicExpenseMaxCount Then
						sb.Append(CSVUtil.ToCSV(String.Empty))
					Else
						sb.Append(CSVUtil.ToEndCSV(String.Empty))
					End If
				Else
					' リセプション受託 入所者を除くサービス利用の場合
					If tradingVolume = 1 Then
						' Applies the same rule as the first trading-volume column, per slot: the
						' shared array for 1, the recuperation array for 3, otherwise 0.
						sb.Append(CSVUtil.ToCSVZero(tradingVolumePublicExpenseAmountClaimed(i)))
					ElseIf tradingVolume = 3 Then
						sb.Append(CSVUtil.ToCSVZero(tradingVolumeRecuperationPublicExpenseAmountClaimed(i)))
					Else
						sb.Append(CSVUtil.ToCSVZero(0))
					End If
					' コンサル受託 入所者を除くサービス利用の場合
					If tradingVolume = 2 Then
						' Uses the shared array for 2, the consultation array for 3, otherwise 0.
						sb.Append(CSVUtil.ToCSVZero(tradingVolumePublicExpenseAmountClaimed(i)))
					ElseIf tradingVolume = 3 Then
						sb.Append(CSVUtil.ToCSVZero(tradingVolumeConsultationPublicExpenseAmountClaimed(i)))
					Else
						sb.Append(CSVUtil.ToCSVZero(0))
					End If

					' The last slot's imprisoned amount goes through ToEndCSVZero. In both
					' branches, the line's final column comes from an End writer.
					If i <> DetailInfo.PublicExpenseMaxCount Then
						' 入所者を除くサービス利用の場合
						sb.Append(CSVUtil.ToCSVZero(imprisonedPublicExpenseAmountClaimed(i)))
					Else
						sb.Append(CSVUtil.ToEndCSVZero(imprisonedPublicExpenseAmountClaimed(i)))
					End If
				End If

			Next

			Return sb.ToString()
		End Function

	End Class

End Namespace
