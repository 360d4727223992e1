' Extends the 療養費 summary with a second set of unit, day and subtotal fields for 来療（施設） and writes
' a longer CSV row that adds those fields and a detail's Syotei wound names and periods. The base
' fields are private, so the inherited values are read through the base getters.
' GetRecordKindCode, GetCSVData and Clone are declared Overloads, so which body runs depends on
' the declared type of the reference or argument, not on the object's runtime type.
Namespace Business.Invoice.TO
    ''' <summary>
    ''' 療養費明細情報
    ''' </summary>
    Public Class RecuperationEmergencySyotei
        Inherits RecuperationEmergency

        ''' <summary>レコード種別コード</summary>
        Private ReadOnly recordKindCode As String = "13"

        '' ================== 
        '' ２−１２．来療（施設）情報 
        '' ================== 
        ''' <summary>療養費単位数計</summary>
        Private treatmentEmergencySyoteiUnits As Long = 0
        ''' <summary>療養費日数計</summary>
        Private treatmentEmergencySyoteiDays As Short = 0
        ''' <summary>療養費小計算項目金額</summary>
        Private treatmentEmergencySyoteiSubTotal As Long = 0

        '------------

        ''' <summary>レコード種別コードを取得します。</summary>
        ''' <returns>レコード種別コード</returns>
        Public Overloads Function GetRecordKindCode() As String
            ' Returns "13"; the base class keeps its own private "03", and a
            ' RecuperationEmergency-typed reference gets that one, because this method only
            ' shadows the base method.
            Return recordKindCode
        End Function

        ''' <summary>療養費単位数計を取得します。</summary>
        ''' <returns>療養費単位数計</returns>
        Public Function GetTreatMentEmergencySyoteiUnits() As Long
            ' Separate from the inherited GetTreatMentEmergencyUnits; these Syotei fields go only
            ' into the last three CSV columns.
            Return treatmentEmergencySyoteiUnits
        End Function

        ''' <summary>療養費日数計を取得します。</summary>
        ''' <returns>療養費日数計</returns>
        Public Function GetTreatmentEmergencySyoteiDays() As Short
            Return treatmentEmergencySyoteiDays
        End Function

        ''' <summary>療養費小計算項目金額</summary>
        ''' <returns>療養費小計算項目金額</returns>
        Public Function GetTreatmentEmergencySyoteiSubTotal() As Long
            Return treatmentEmergencySyoteiSubTotal
        End Function

        ''' <summary>療養費単位数計を設定します。</summary>
        ''' <param name="treatmentEmergencySyoteiUnits">療養費単位数計</param>
        Public Sub SetTreatmentEmergencySyoteiUnits(ByVal treatmentEmergencySyoteiUnits As Long)
            ' Like the base setters, these store values as given with no range check.
            Me.treatmentEmergencySyoteiUnits = treatmentEmergencySyoteiUnits
        End Sub

        ''' <summary>療養費日数計を設定します。</summary>
        ''' <param name="treatmentEmergencySyoteiDays">療養費日数計</param>
        Public Sub SetTreatmentEmergencySyoteiDays(ByVal treatmentEmergencySyoteiDays As Short)
            Me.treatmentEmergencySyoteiDays = treatmentEmergencySyoteiDays
        End Sub

        ''' <summary>療養費小計算項目金額</summary>
        ''' <param name="treatmentEmergencySyoteiSubTotal">療養費小計算項目金額</param>
        Public Sub SetTreatmentEmergencySyoteiSubTotal(ByVal treatmentEmergencySyoteiSubTotal As Long)
            Me.treatmentEmergencySyoteiSubTotal = treatmentEmergencySyoteiSubTotal
        End Sub

        ''' <summary>
        ''' CSV出力行データを返します
        ''' </summary>
        ''' <param name="detail">療養費明細</param>
        ''' <param name="houseCallDays">往診日数計</param>
        ''' <param name="hospitalDays">傷病院日数計</param>
        ''' <returns>CSV出力行データ</returns>
        Public Overloads Function GetCSVData(detail As RecuperationEmergencySyoteiDetail,
                                   houseCallDays As Integer,
                                   hospitalDays As Integer) As String

            ' This overload is chosen over the base GetCSVData only when the first argument is
            ' declared as RecuperationEmergencySyoteiDetail; with a
            ' RecuperationEmergencyDetail-typed argument the base method runs and writes the
            ' shorter row.
            Dim csvStringBuilder As New System.Text.StringBuilder

            '' 339.    0A 未定義 [先頭０詰２バイト] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(99))

            '' 340.   療養費明細行負傷名 [b-1][b-2][b-3]
            For i As Short = 1 To 3
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetWoundName(i)))
            Next

            '' 341.   療養費療養期間 [b-1][b-2][b-3]
            For i As Short = 1 To 3
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetStartDate(i)))
            Next

            '' 342.   療養費明細往診日数計 [a-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(houseCallDays))
            '' 343.   療養費明細往診傷病院名 [b-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetHouseCallMedicalInstitutionName()))
            '' 344.   療養費明細傷病院日数計 [a-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(hospitalDays))
            '' 345.   療養費明細傷病院名 [b-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetMedicalInstitutionHospitalName()))
            '' 348.   療養費単位数計 [z-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetTreatMentEmergencyUnits))
            '' 349.   療養費日数計 [z-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencyDays))
            '' 350.   療養費小計算項目金額 [z-3]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencySubTotal))
            '' 321.   リハビリテーション単位数計 [r-1] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetRehabilitationUnits))
            '' 322.   処置単位数計 [r-2]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetTreatmentUnits))
            '' 323.   手術単位数計 [r-3] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetOperationUnits))
            '' 324.   麻酔単位数計 [r-4] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetAnesthetizingUnits))
            '' 325.   放射線治療単位数計 [r-5] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetRadiationTherapyUnits))
            '' 326.   療養費明細摘要欄 [append] [p-1][p-2][p-3]・・・[p-13][p-14][p-15][p-16][p-17][p-18][p-19][p-20]
            For i As Short = 1 To 20
                ' The columns up to and including 摘要 match the base row one for one; the base
                ' total that follows is written with ToCSVZero here, not ToEndCSVZero, and the row
                ' continues after it.
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetRecapitulation(i)))
            Next
            '' 327.   療養費合計算項目金額 [z-4]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencyTotal))
            '' 328:   他施設 [append] [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                ' Slots 1 to 3 of the detail's Syotei arrays; slot 0 is never written.
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetSyoteiWoundName(i)))
            Next
            '' 329:   療養期間 [append] [b-1][b-2][b-3]
            For i As Short = 1 To 3
                csvStringBuilder.Append(Util.CSVUtil.ToCSV(detail.GetSyoteiStartDate(i)))
            Next
            '' 330:   療養費単位数計 [z-1]
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySyoteiUnits))
            '' 331:   療養費日数計 [z-2] 
            csvStringBuilder.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySyoteiDays))
            '' 332:   療養費小計金額 [z-3] 
            csvStringBuilder.Append(Util.CSVUtil.ToEndCSVZero(treatmentEmergencySyoteiSubTotal))

            ' Only the Syotei subtotal goes through ToEndCSVZero, so any new column must be
            ' appended before it.
            Return csvStringBuilder.ToString()

        End Function

        ''' <summary>コピーを作成する</summary>
        Public Overloads Function Clone() As Object

            ' MemberwiseClone copies fields one level deep: the scalar fields are copied, but the
            ' inherited publicExpenseServiceUnits array is shared with the source, so
            ' SetPublicExpenseServiceUnits on either object shows in both. This body runs only
            ' when called through a RecuperationEmergencySyotei reference.
            Return Me.MemberwiseClone
        End Function

    End Class

End Namespace
