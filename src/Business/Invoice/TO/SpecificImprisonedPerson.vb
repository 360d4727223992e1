' Holds the summary totals of a specific-consultation record for one person: total cost, insurance
' claim and user-borne amount, plus three four-slot arrays of per-programme amounts. GetCSVData
' builds one full record line. It writes the marker "99", then the line-level values read from the
' given SpecificImprisonedPersonDetail, then these totals, so both the detail and this object must
' be filled in before the call. Setters and getters work on single values or single slots, with no
' cross-checks. Clone copies the arrays so that copies can be changed independently of each other.
Imports System.Text
Imports Business.Util

Namespace Business.Invoice.TO
    ''' <summary>
    ''' The arrays are indexed 0..3 and the CSV output reads slots 1 through
    ''' DetailInfo.PublicExpenseMaxCount, so that maximum must stay at 3 or below.
    ''' </summary>
    Public Class SpecificImprisonedPerson
        Implements System.ICloneable

        '費用額合計
        Private costAmountTotal As Long = 0
        '保険請求額合計
        Private insuranceAmountClaimedTotal As Long = 0
        '利用者負担額合計
        Private userWeightedAmountTotal As Long = 0
        '公費適用後自己負担額(ヘッダ)(以下1-4)
        Private publicExpenseLoadAmountTotal() As Long = New Long(3) {}
        '公費請求合計(以下1-4)
        Private publicExpenseAmountClaimed() As Long = New Long(3) {}
        '年月額一部負担金(1-4)
        Private personLoadMonthlySum() As Long = New Long(3) {}

        ''' <summary>
        ''' インスタンスの生成を行います
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            Dim i As Integer
            ' Every slot starts at 0, so a programme that is never set is written as zero by
            ' GetCSVData.
            For i = 0 To 3
                publicExpenseLoadAmountTotal(i) = 0
                publicExpenseAmountClaimed(i) = 0
                personLoadMonthlySum(i) = 0
            Next
        End Sub

        ''' <summary>
        ''' 費用額合計を取得します
        ''' </summary>
        ''' <returns>費用額合計</returns>
        ''' <remarks></remarks>
        Public Function GetCostAmountTotal() As Long
            Return Me.costAmountTotal
        End Function
        ''' <summary>
        ''' 保険請求額合計を取得します
        ''' </summary>
        ''' <returns>保険請求額合計</returns>
        ''' <remarks></remarks>
        Public Function GetInsuranceAmountClaimedTotal() As Long
            Return Me.insuranceAmountClaimedTotal
        End Function
        ''' <summary>
        ''' 利用者負担額合計を取得します
        ''' </summary>
        ''' <returns>利用者負担額合計</returns>
        ''' <remarks></remarks>
        Public Function GetUserWeightedAmountTotal() As Long
            Return Me.userWeightedAmountTotal
        End Function
        ''' <summary>
        ''' 公費適用後自己負担額(ヘッダ)(1-4)を取得します
        ''' </summary>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <returns>公費適用後自己負担額(ヘッダ)</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseLoadAmountTotal(ByVal no As Short) As Long
            ' An index outside 0..3 raises IndexOutOfRangeException; no range check is made here.
            Return Me.publicExpenseLoadAmountTotal(no)
        End Function
        ''' <summary>
        ''' 公費請求合計(1-4)を取得します
        ''' </summary>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <returns>公費請求合計</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseAmountClaimed(ByVal no As Short) As Long
            Return Me.publicExpenseAmountClaimed(no)
        End Function
        ''' <summary>
        ''' 年月額一部負担金(1-4)を取得します
        ''' </summary>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <returns>年月額一部負担金</returns>
        ''' <remarks></remarks>
        Public Function GetPersonLoadMonthlySum(ByVal no As Short) As Long
            Return Me.personLoadMonthlySum(no)
        End Function

        ''' <summary>
        ''' 費用額合計を設定します
        ''' </summary>
        ''' <param name="costAmountTotal">費用額合計</param>
        ''' <remarks></remarks>
        Public Sub SetCostAmountTotal(ByVal costAmountTotal As Long)
            ' Setters accept any value, including negatives; nothing ties these totals to the
            ' detail amounts written in the same record.
            Me.costAmountTotal = costAmountTotal
        End Sub
        ''' <summary>
        ''' 保険請求額合計を設定します
        ''' </summary>
        ''' <param name="insuranceAmountClaimedTotal">保険請求額合計</param>
        ''' <remarks></remarks>
        Public Sub SetInsuranceAmountClaimedTotal(ByVal insuranceAmountClaimedTotal As Long)
            Me.insuranceAmountClaimedTotal = insuranceAmountClaimedTotal
        End Sub
        ''' <summary>
        ''' 利用者負担額合計を設定します
        ''' </summary>
        ''' <param name="userWeightedAmountTotal">利用者負担額合計</param>
        ''' <remarks></remarks>
        Public Sub SetUserWeightedAmountTotal(ByVal userWeightedAmountTotal As Long)
            Me.userWeightedAmountTotal = userWeightedAmountTotal
        End Sub
        ''' <summary>
        ''' 公費適用後自己負担額(ヘッダ)(1-4)を設定します
        ''' </summary>
        ''' <param name="publicExpenseLoadAmountTotal">公費適用後自己負担額(ヘッダ)</param>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseLoadAmountTotal(ByVal publicExpenseLoadAmountTotal As Long, ByVal no As Short)
            ' The value is stored in the slot given by no; only slots 1 through
            ' PublicExpenseMaxCount reach the CSV record.
            Me.publicExpenseLoadAmountTotal(no) = publicExpenseLoadAmountTotal
        End Sub
        ''' <summary>
        ''' 公費請求合計(1-4)を設定します
        ''' </summary>
        ''' <param name="publicExpenseAmountClaimed">公費請求合計</param>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseAmountClaimed(ByVal publicExpenseAmountClaimed As Long, ByVal no As Short)
            Me.publicExpenseAmountClaimed(no) = publicExpenseAmountClaimed
        End Sub
        ''' <summary>
        ''' 年月額一部負担金(1-4)を設定します
        ''' </summary>
        ''' <param name="personLoadMonthlySum">年月額一部負担金</param>
        ''' <param name="no">1-N:公費の識別番号を指定します</param>
        ''' <remarks></remarks>
        Public Sub SetPersonLoadMonthlySum(ByVal personLoadMonthlySum As Long, ByVal no As Short)
            Me.personLoadMonthlySum(no) = personLoadMonthlySum
        End Sub

        ''' <summary>
        ''' この特定診療の請求内容(集計)の情報をCSV形式のデータに変換します
        ''' </summary>
        ''' <param name="detail">このオブジェクトが属する請求内容の情報(詳細)</param>
        ''' <returns>特定診療の請求内容の情報(集計)のCSV形式のデータ</returns>
        ''' <remarks></remarks>
        Public Function GetCSVData(ByVal detail As SpecificImprisonedPersonDetail) As String

            Dim sb As New StringBuilder

            '連番
            '特定療養費が一つの明細から構成されることを示すコードを出力します
            sb.Append(CSVUtil.ToCSV("99"))
            '入院時の交付番号
            sb.Append(CSVUtil.ToCSV(detail.GetServiceKindCode))
            '保険給付対象診療の診療行為欄
            sb.Append(CSVUtil.ToCSV(detail.GetServiceItemCode))
            '保険給付対象診療の単価欄
            sb.Append(CSVUtil.ToCSVZero(detail.GetCostUnitPrice))
            '給付限度上限額
            sb.Append(CSVUtil.ToCSVZero(detail.GetAmountLoadLimit))
            '保険給付対象診療の日数
            sb.Append(CSVUtil.ToCSVZero(detail.GetDays))
            '公費負担の日数
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' This loop and the weighted-amount loop below write slots
                ' 1..PublicExpenseMaxCount of the detail and skip slot 0.
                sb.Append(CSVUtil.ToCSVZero(detail.GetPublicExpenseDays(i)))
            Next
            '費用額
            sb.Append(CSVUtil.ToCSVZero(detail.GetAmountCost))
            '保険請求額
            sb.Append(CSVUtil.ToCSVZero(detail.GetInsuranceAmountClaimed))
            '公費適用後自己負担額
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                ' Per-programme weighted amounts come from the detail, and the per-programme
                ' totals further on come from this object, so the two sets of values are
                ' independent.
                sb.Append(CSVUtil.ToCSVZero(detail.GetPublicExpenseWeightedAmount(i)))
            Next
            '利用者負担額
            sb.Append(CSVUtil.ToCSVZero(detail.GetUserWeightedAmount))

            '費用額合計
            sb.Append(CSVUtil.ToCSVZero(Me.costAmountTotal))
            '保険請求額合計
            sb.Append(CSVUtil.ToCSVZero(Me.insuranceAmountClaimedTotal))
            '利用者負担額合計
            sb.Append(CSVUtil.ToCSVZero(Me.userWeightedAmountTotal))
            '公費負担の日数
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '給付限度上限額
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseLoadAmountTotal(i)))
                '給付額
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseAmountClaimed(i)))
                '年月額一部負担金1-4
                If i = DetailInfo.PublicExpenseMaxCount Then
                    ' The last programme's monthly sum is left out of the loop so that it can be
                    ' written after the loop through ToEndCSVZero, which ends the record. With a
                    ' maximum of 3, the tail reads load 1, claimed 1, monthly 1, load 2, claimed
                    ' 2, monthly 2, load 3, claimed 3, then monthly 3 as the final field.
                    Exit For
                End If
                sb.Append(CSVUtil.ToCSVZero(Me.personLoadMonthlySum(i)))
            Next
            ' Only this field uses ToEndCSVZero; every other field in the record goes through
            ' ToCSV or ToCSVZero.
            sb.Append(CSVUtil.ToEndCSVZero(Me.personLoadMonthlySum(DetailInfo.PublicExpenseMaxCount)))

            Return sb.ToString

        End Function

        ''' <summary>
        ''' オブジェクトの複製を作成します
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies the array references, so each of the three arrays is copied
            ' afterwards to give the clone its own.
            Dim copy As SpecificImprisonedPerson = CType(Me.MemberwiseClone(), SpecificImprisonedPerson)
            copy.publicExpenseLoadAmountTotal = CType(Me.publicExpenseLoadAmountTotal.Clone(), Long())
            copy.publicExpenseAmountClaimed = CType(Me.publicExpenseAmountClaimed.Clone(), Long())
            copy.personLoadMonthlySum = CType(Me.personLoadMonthlySum.Clone(), Long())
            ' The scalar totals are value types and were already copied by MemberwiseClone.
            Return copy
        End Function

    End Class
End Namespace
