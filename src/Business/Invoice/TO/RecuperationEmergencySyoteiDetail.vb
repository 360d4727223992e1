' Extends the breakdown record with three other-facility (他施設) wound names and three periods, and
' writes a CSV row that adds those columns plus three blank unit, day and subtotal columns after
' the base columns. The base fields are private, so the row reads them through the inherited
' getters. Clone overrides the base method, so a copy made through any reference keeps the derived
' type and its two extra arrays.
Imports System.Text

Namespace Business.Invoice.TO
    ''' <summary>
    ''' 療養費明細内訳情報
    ''' </summary>
    Public Class RecuperationEmergencySyoteiDetail
        Inherits RecuperationEmergencyDetail

        ''' <summary>事他施設が複数の場合</summary>
        ''' <remarks>傷病院日数計</remarks>
        Private SyoteiWoundName(3) As String

        ''' <summary>他施設の日数計が複数の場合</summary>
        ''' <remarks>療養期間[b-1][b-1-1]～[b-1]最大6種類</remarks>
        Private SyoteistartDate(3) As String

        '------------

        ''' <summary>
        ''' コンストラクタです。
        ''' </summary>
        Public Sub New()
            ' The base constructor has already run and filled its own arrays; this fills all four
            ' slots, 0 to 3, of each Syotei array with empty strings so the getters never return
            ' Nothing.
            For index As Integer = 0 To 3
                SyoteiWoundName(index) = ""
                SyoteistartDate(index) = ""
            Next
        End Sub

        ''' <summary>事他施設が複数の場合を取得します。</summary>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        ''' <remarks>傷病院日数計</remarks>
        ''' <returns>事他施設が複数の場合</returns>
        Public Function GetSyoteiWoundName(ByVal no As Short) As String
            ' no is the raw index, 0 to 3; other values throw IndexOutOfRangeException.
            Return SyoteiWoundName(no)
        End Function

        ''' <summary>他施設の日数計が複数の場合を取得します。</summary>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        ''' <remarks>療養期間[b-1][b-1-1]～[b-1]最大6種類</remarks>
        ''' <returns>他施設の日数計が複数の場合</returns>
        Public Function GetSyoteiStartDate(ByVal no As Short) As String
            ' Same index range as the wound names; the CSV row reads slots 1 to 3.
            Return SyoteistartDate(no)
        End Function

        ''' <summary>事他施設が複数の場合を設定します。</summary>
        ''' <param name="SyoteiWoundName">事他施設が複数の場合</param>
        ''' <param name="no"><c>SyoteiDetailInfo</c>で定義されている</param>
        ''' <remarks>傷病院日数計</remarks>
        Public Sub SetSyoteiWoundName(ByVal SyoteiWoundName As String, ByVal no As Short)
            ' The parameter has the same name as the field and hides it, so Me. is what selects
            ' the field; no must be 0 to 3.
            Me.SyoteiWoundName(no) = SyoteiWoundName
        End Sub

        ''' <summary>他施設の日数計が複数の場合を設定します。</summary>
        ''' <param name="SyoteiStartDate">他施設が日数計が複数の場合</param>
        ''' <param name="no"><c>SyoteiDetailInfo</c>で定義されている</param>
        ''' <remarks>施設内訳データ数回数療養期間[b-1][b-1-1]～[b-1]最大6種類</remarks>
        Public Overloads Sub SetSyoteiStartDate(ByVal SyoteiStartDate As String, ByVal no As Short)
            ' The parameter name differs from the field SyoteistartDate only in case, which Visual
            ' Basic ignores, so Me. selects the field here as well.
            Me.SyoteistartDate(no) = SyoteiStartDate
        End Sub

        ''' <summary>
        ''' CSV出力行データを返します
        ''' </summary>
        ''' <returns>CSV出力行データ</returns>
        Public Overloads Function GetCSVData() As String
            ' Declared Overloads, not Overrides: through a RecuperationEmergencyDetail reference
            ' the base GetCSVData runs and the Syotei columns are left out.
            Dim recuperationEmergencyDetailString As New System.Text.StringBuilder

            '' 1.    内訳情報通番 [a-1] [a-2]
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetSeqNo.ToString("00")))

            ''2.    療養費明細内訳負傷名 [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                ' Base wound names, slots 1 to 3, read through the inherited getter because the
                ' base array is private.
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetWoundName(i)))
            Next

            '3.    療養費明細内訳療養期間 [b-1][b-2][b-3]
            For i As Short = 1 To 3
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetStartDate(i)))
            Next

            '' 4.     11 往診日数 [h-1] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 5.    往診傷病院名 [g-1] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetHouseCallMedicalInstitutionName))

            '' 6.     12 傷病院日数 [h-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 7.    傷病院名 [g-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetMedicalInstitutionHospitalName))

            '' 8.     13 療養費単位数 [z-1]
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 9.     14 療養費日数 [z-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 10.     15 療養費小計金額 [z-3] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 11.     16 リハビリテーション単位数 [r-1] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 12.     17 処置単位数 [r-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 13.     18 手術単位数 [r-3] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 14.     19 麻酔単位数 [r-4] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 15.     20 放射線治療単位数 [r-5] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 16.     21 療養費明細摘要欄 [p-1][p-2][p-3]・・・[p-18][p-19][p-20] 
            For i As Short = 1 To 20
                ' Column 17 below uses ToCSV rather than the base row's ToEndCSV, because more
                ' columns follow it.
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetRecapitulation(i)))
            Next

            '' 17.     22 療養費合計算項目金額 [z-4] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '18.     11 他施設[b-1] [b-2] [b-3]
            For i As Short = 1 To 3
                ' Slots 1 to 3, in the same order as the base wound-name loop.
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetSyoteiWoundName(i)))
            Next

            '19.     12 療養期間[b-1] [b-2] [b-3]
            For i As Short = 1 To 3
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(GetSyoteiStartDate(i)))
            Next

            '' 20.     13 療養費単位数[z-1]
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 21.     14 療養費日数計[z-2]
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 22.     15 療養費小計金額 [z-3] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToEndCSV(String.Empty))

            ' Only the last blank subtotal column goes through ToEndCSV, so new columns belong
            ' before it.
            Return recuperationEmergencyDetailString.ToString()
        End Function

        ''' <summary>コピーを作成する</summary>
        Public Overrides Function Clone() As Object
            ' The base copy, with its own copies of the two Syotei arrays.
            Dim copy As RecuperationEmergencySyoteiDetail = CType(MyBase.Clone, RecuperationEmergencySyoteiDetail)
            ' MyBase.Clone used MemberwiseClone on this object, so the result is already a
            ' RecuperationEmergencySyoteiDetail and the cast succeeds; without these two lines the
            ' copy would share the Syotei arrays with the source.
            copy.SyoteiWoundName = CType(Me.SyoteiWoundName.Clone, String())
            copy.SyoteistartDate = CType(Me.SyoteistartDate.Clone, String())
            Return copy
        End Function

    End Class

End Namespace
