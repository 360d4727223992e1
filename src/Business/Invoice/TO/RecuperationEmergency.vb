' Holds the summary totals of a 療養費 record and writes them, with one breakdown record's text
' fields, as a single CSV row. Callers fill the unit, day and amount fields through the setters,
' then call GetCSVData with a RecuperationEmergencyDetail and two day totals supplied from outside
' the object. The public-expense unit array is read by index and copied by Clone, but it is not
' written to the CSV row. Clone builds a new instance through the setters, so an invoice can keep
' a copy that the caller cannot change.
Imports System.Text

Namespace Business.Invoice.TO
    ''' <summary>
    ''' 療養費明細情報
    ''' </summary>
    Public Class RecuperationEmergency
        Implements ICloneable

        ''' <summary>レコード種別コード</summary>
        Private ReadOnly recordKindCode As String = "03"

        '' ================== 
        '' ２−１２．療養費合計情報 
        '' ================== 
        ''' <summary>療養費単位数計</summary>
        Private treatmentEmergencyUnits As Long = 0
        ''' <summary>療養費日数計</summary>
        Private treatmentEmergencyDays As Short = 0
        ''' <summary>療養費小計算項目金額</summary>
        Private treatmentEmergencySubTotal As Long = 0
        ''' <summary>リハビリテーション単位数計</summary>
        Private rehabilitationUnits As Long = 0
        ''' <summary>処置単位数計</summary>
        Private treatmentUnits As Long = 0
        ''' <summary>手術単位数計</summary>
        Private operationUnits As Long = 0
        ''' <summary>麻酔単位数計</summary>
        Private anesthetizingUnits As Long = 0
        ''' <summary>放射線治療単位数計</summary>
        Private radiationTherapyUnits As Long = 0
        ''' <summary>療養費合計算項目金額</summary>
        Private treatmentEmergencyTotal As Long = 0

        ''' <summary>公費別負担単位数計</summary>
        Private publicExpenseServiceUnits(3) As Long

        '------------

        ''' <summary>
        ''' コンストラクタです。
        ''' </summary>
        Public Sub New()
            ' The array was declared with upper bound 3, so it has four slots, 0 to 3, and each
            ' starts at zero; Clone copies only slots 1 to 3.
            For index As Integer = 0 To 3
                publicExpenseServiceUnits(index) = 0
            Next
        End Sub

        ''' <summary>レコード種別コードを取得します。</summary>
        ''' <returns>レコード種別コード</returns>
        Public Function GetRecordKindCode() As String
            ' Always "03" for this class; RecuperationEmergencySyotei declares its own code, but a
            ' call through a RecuperationEmergency reference still returns "03", because the
            ' derived GetRecordKindCode only shadows this one.
            Return recordKindCode
        End Function

        ''' <summary>療養費単位数計を取得します。</summary>
        ''' <returns>療養費単位数計</returns>
        Public Function GetTreatMentEmergencyUnits() As Long
            ' The capital M in this name is used as written by
            ' RecuperationEmergencySyotei.GetCSVData, so a rename has to be carried there too.
            Return treatmentEmergencyUnits
        End Function

        ''' <summary>療養費日数計を取得します。</summary>
        ''' <returns>療養費日数計</returns>
        Public Function GetTreatmentEmergencyDays() As Short
            Return treatmentEmergencyDays
        End Function

        ''' <summary>療養費小計算項目金額</summary>
        ''' <returns>療養費小計算項目金額</returns>
        Public Function GetTreatmentEmergencySubTotal() As Long
            Return treatmentEmergencySubTotal
        End Function

        ''' <summary>リハビリテーション単位数計を取得します。</summary>
        ''' <returns>リハビリテーション単位数計</returns>
        Public Function GetRehabilitationUnits() As Long
            Return rehabilitationUnits
        End Function

        ''' <summary>処置単位数計を取得します。</summary>
        ''' <returns>処置単位数計</returns>
        Public Function GetTreatmentUnits() As Long
            Return treatmentUnits
        End Function

        ''' <summary>手術単位数計を取得します。</summary>
        ''' <returns>手術単位数計</returns>
        Public Function GetOperationUnits() As Long
            Return operationUnits
        End Function

        ''' <summary>麻酔単位数計を取得します。</summary>
        ''' <returns>麻酔単位数計</returns>
        Public Function GetAnesthetizingUnits() As Long
            Return anesthetizingUnits
        End Function

        ''' <summary>放射線治療単位数計を取得します。</summary>
        ''' <returns>放射線治療単位数計</returns>
        Public Function GetRadiationTherapyUnits() As Long
            Return radiationTherapyUnits
        End Function

        ''' <summary>療養費合計算項目金額を取得します。</summary>
        ''' <returns>療養費合計算項目金額</returns>
        Public Function GetTreatmentEmergencyTotal() As Long
            Return treatmentEmergencyTotal
        End Function

        ''' <summary>公費別負担単位数計を取得します。</summary>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        ''' <returns>公費別負担単位数計</returns>
        Public Function GetPublicExpenseServiceUnits(ByVal no As Short) As Long
            ' no is used directly as the array index, so valid values are 0 to 3 and anything else
            ' throws IndexOutOfRangeException; no range check or conversion happens here.
            Return publicExpenseServiceUnits(no)
        End Function

        ''' <summary>療養費単位数計を設定します。</summary>
        ''' <param name="treatmentEmergencyUnits">療養費単位数計</param>
        Public Sub SetTreatmentEmergencyUnits(ByVal treatmentEmergencyUnits As Long)
            ' Setters store the value as given with no range check, so a negative or zero value
            ' goes straight into the CSV row through ToCSVZero.
            Me.treatmentEmergencyUnits = treatmentEmergencyUnits
        End Sub

        ''' <summary>療養費日数計を設定します。</summary>
        ''' <param name="treatmentEmergencyDays">療養費日数計</param>
        Public Sub SetTreatmentEmergencyDays(ByVal treatmentEmergencyDays As Short)
            Me.treatmentEmergencyDays = treatmentEmergencyDays
        End Sub

        ''' <summary>療養費小計算項目金額</summary>
        ''' <param name="treatmentEmergencySubTotal">療養費小計算項目金額</param>
        Public Sub SetTreatmentEmergencySubTotal(ByVal treatmentEmergencySubTotal As Long)
            Me.treatmentEmergencySubTotal = treatmentEmergencySubTotal
        End Sub

        ''' <summary>リハビリテーション単位数計を設定します。</summary>
        ''' <param name="rehabilitationUnits">リハビリテーション単位数計</param>
        Public Sub SetRehabilitationUnits(ByVal rehabilitationUnits As Long)
            Me.rehabilitationUnits = rehabilitationUnits
        End Sub

        ''' <summary>処置単位数計を設定します。</summary>
        ''' <param name="treatmentUnits">処置単位数計</param>
        Public Sub SetTreatmentUnits(ByVal treatmentUnits As Long)
            Me.treatmentUnits = treatmentUnits
        End Sub

        ''' <summary>手術単位数計を設定します。</summary>
        ''' <param name="operationUnits">手術単位数計</param>
        Public Sub SetOperationUnits(ByVal operationUnits As Long)
            Me.operationUnits = operationUnits
        End Sub

        ''' <summary>麻酔単位数計を設定します。</summary>
        ''' <param name="anesthetizingUnits">麻酔単位数計</param>
        Public Sub SetAnesthetizingUnits(ByVal anesthetizingUnits As Long)
            Me.anesthetizingUnits = anesthetizingUnits
        End Sub

        ''' <summary>放射線治療単位数計を設定します。</summary>
        ''' <param name="radiationTherapyUnits">放射線治療単位数計</param>
        Public Sub SetRadiationTherapyUnits(ByVal radiationTherapyUnits As Long)
            Me.radiationTherapyUnits = radiationTherapyUnits
        End Sub

        ''' <summary>療養費合計算項目金額を設定します。</summary>
        ''' <param name="treatmentEmergencyTotal">療養費合計算項目金額</param>
        Public Sub SetTreatmentEmergencyTotal(ByVal treatmentEmergencyTotal As Long)
            ' This total is the last CSV column and is also what
            ' RecuperationEmergencyInvoice.SetRecuperationToTotalInfo passes to TotalInfo as the
            ' insurance unit price.
            Me.treatmentEmergencyTotal = treatmentEmergencyTotal
        End Sub

        ''' <summary>公費別負担単位数計を設定します。</summary>
        ''' <param name="publicExpenseServiceUnits">公費別負担単位数計</param>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        Public Sub SetPublicExpenseServiceUnits(ByVal publicExpenseServiceUnits As Long, ByVal no As Short)
            ' Same index rule as the getter: no must be 0 to 3, otherwise IndexOutOfRangeException
            ' is thrown and nothing is stored.
            Me.publicExpenseServiceUnits(no) = publicExpenseServiceUnits
        End Sub

        ''' <summary>
        ''' CSV出力行データを返します
        ''' </summary>
        ''' <param name="detail">療養費明細</param>
        ''' <param name="houseCallDays">往診日数計</param>
        ''' <param name="hospitalDays">傷病院日数計</param>
        ''' <returns>CSV出力行データ</returns>
        Public Function GetCSVData(detail As RecuperationEmergencyDetail,
                                   houseCallDays As Integer,
                                   hospitalDays As Integer) As String

            ' Each value is appended through Util.CSVUtil in a fixed column order, so inserting or
            ' moving one append shifts every later column; column 9 is always the constant 99,
            ' whatever the record holds.
            Dim csvStringBuilder As New System.Text.StringBuilder

            '' 9.    0A 未定義 [先頭０詰２バイト] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(99))

            '' 10.   療養費明細行負傷名 [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                ' Only slots 1 to 3 of the detail's wound names are written; slot 0 of its arrays
                ' never reaches the row.
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetWoundName(i)))
            Next

            '' 11.   療養費療養期間 [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                ' Start dates follow the three wound names in the same slot order, 1 to 3.
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetStartDate(i)))
            Next

            '' 12.   療養費明細往診日数計 [a-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(houseCallDays))
            '' 13.   療養費明細往診傷病院名 [b-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetHouseCallMedicalInstitutionName()))
            '' 14.   療養費明細傷病院日数計 [a-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(hospitalDays))
            '' 15.   療養費明細傷病院名 [b-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetMedicalInstitutionHospitalName()))
            '' 19.   療養費単位数計 [z-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencyUnits))
            '' 20.   療養費日数計 [z-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencyDays))
            '' 21.   療養費小計算項目金額 [z-3]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySubTotal))
            '' 22.   リハビリテーション単位数計 [r-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(rehabilitationUnits))
            '' 23.   処置単位数計 [r-2]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentUnits))
            '' 24.   手術単位数計 [r-3] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(operationUnits))
            '' 25.   麻酔単位数計 [r-4] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(anesthetizingUnits))
            '' 26.   放射線治療単位数計 [r-5] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(radiationTherapyUnits))
            '' 27.   療養費明細摘要欄 [append] [p-1][p-2][p-3]・・・[p-13][p-14][p-15][p-16][p-17][p-18][p-19][p-20]
            For i As Short = 1 To 20
                ' Twenty 摘要 columns, slots 1 to 20 of the detail. The day columns written before
                ' this loop come from the houseCallDays and hospitalDays parameters, not from the
                ' detail's own day fields, which this method does not read.
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetRecapitulation(i)))
            Next
            '' 28.   療養費合計算項目金額 [z-4]
            csvStringBuilder.Append(Util.CSVUtil.ToEndCSVZero(treatmentEmergencyTotal))

            ' Only the final column goes through ToEndCSVZero, so any new column must be appended
            ' before it; the public-expense units are not among the columns.
            Return csvStringBuilder.ToString()
        End Function

        ''' <summary>コピーを作成する</summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            ' This Clone is not Overridable, so a call through a RecuperationEmergency reference
            ' runs this body even on a RecuperationEmergencySyotei and returns a plain
            ' RecuperationEmergency without the derived fields.
            Dim retRecuperationEmergency As New RecuperationEmergency

            retRecuperationEmergency.SetTreatmentEmergencyUnits(treatmentEmergencyUnits)
            retRecuperationEmergency.SetTreatmentEmergencyDays(treatmentEmergencyDays)
            retRecuperationEmergency.SetTreatmentEmergencySubTotal(treatmentEmergencySubTotal)
            retRecuperationEmergency.SetRehabilitationUnits(rehabilitationUnits)
            retRecuperationEmergency.SetTreatmentUnits(treatmentUnits)
            retRecuperationEmergency.SetOperationUnits(operationUnits)
            retRecuperationEmergency.SetAnesthetizingUnits(anesthetizingUnits)
            retRecuperationEmergency.SetRadiationTherapyUnits(radiationTherapyUnits)
            retRecuperationEmergency.SetTreatmentEmergencyTotal(treatmentEmergencyTotal)
            ' Only slots 1 to 3 are copied; a value stored at slot 0 reads back as 0 from the
            ' copy, because the new instance's constructor set it to zero.
            retRecuperationEmergency.SetPublicExpenseServiceUnits(publicExpenseServiceUnits(1), 1)
            retRecuperationEmergency.SetPublicExpenseServiceUnits(publicExpenseServiceUnits(2), 2)
            retRecuperationEmergency.SetPublicExpenseServiceUnits(publicExpenseServiceUnits(3), 3)
            ' The copy shares no array with the source, since the new instance allocated its own
            ' publicExpenseServiceUnits and the values were copied one at a time.
            Return retRecuperationEmergency

        End Function

    End Class

End Namespace
