' Holds one breakdown record (内訳) of a 療養費 invoice: a sequence number, three wound names and
' periods, visit and hospital day counts and names, and twenty 摘要 lines. An invoice assigns the
' sequence number through SetSeqNo when the record is added and renumbers it after removals.
' GetCSVData writes the record as one CSV row in which the day and unit columns are left blank.
' Clone gives each holder its own arrays, so a copy kept by an invoice does not change with the
' caller's object.
Imports System.Text

Namespace Business.Invoice.TO
    ''' <summary>
    ''' 療養費明細内訳情報
    ''' </summary>
    Public Class RecuperationEmergencyDetail
        Implements ICloneable

        ''' <summary>内訳情報通番</summary>
        Private seqNo As Short = 0
        ''' <summary>負傷名</summary>
        Private woundName(3) As String
        ''' <summary>療養期間</summary>
        Private startDate(3) As String
        ''' <summary>往診日数</summary>
        Private houseCallDays As Short = 0
        ''' <summary>往診傷病院名</summary>
        Private houseCallMedicalInstitutionName As String = ""
        ''' <summary>傷病院日数</summary>
        Private hospitalDays As Short = 0
        ''' <summary>傷病院名</summary>
        Private medicalInstitutionHospitalName As String = ""

        ''' <summary>摘要</summary>
        Private recapitulation(20) As String


        '------------

        ''' <summary>
        ''' コンストラクタです。
        ''' </summary>
        Public Sub New()
            ' The arrays were declared with upper bound 3 or 20, so they have 4 or 21 slots
            ' starting at 0; each slot is filled with an empty string so that a getter never
            ' returns Nothing for an unset slot.
            For index As Integer = 0 To 3
                woundName(index) = ""
                startDate(index) = ""
            Next
            ' The 摘要 array has slots 0 to 20; the CSV loop reads 1 to 20, so slot 0 is kept but
            ' never written out.
            For index As Integer = 0 To 20
                recapitulation(index) = ""
            Next
        End Sub

        ''' <summary>内訳情報通番を取得します。</summary>
        ''' <returns>内訳情報通番</returns>
        Public Function GetSeqNo() As Short
            ' Zero until an invoice's AddDetail or renumbering sets it; the invoice treats seqNo
            ' minus 1 as the record's position in its list.
            Return seqNo
        End Function

        ''' <summary>負傷名を取得します。</summary>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        ''' <returns>負傷名</returns>
        Public Function GetWoundName(ByVal no As Short) As String
            ' no is the raw array index, valid from 0 to 3; any other value throws
            ' IndexOutOfRangeException.
            Return woundName(no)
        End Function

        ''' <summary>療養期間を取得します。</summary>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        ''' <returns>療養期間</returns>
        Public Function GetStartDate(ByVal no As Short) As String
            Return startDate(no)
        End Function

        ''' <summary>
        ''' 往診日数計を取得します。
        ''' </summary>
        ''' <returns>往診日数計</returns>
        Public Function GetHouseCallDays() As Short
            Return houseCallDays
        End Function

        ''' <summary>
        ''' 傷病院日数計を取得します。
        ''' </summary>
        ''' <returns>傷病院日数計</returns>
        Public Function GetHospitalDays() As Short
            ' GetCSVData does not write the day counts; the invoice classes read them and add them
            ' up across all records.
            Return hospitalDays
        End Function

        ''' <summary>往診傷病院名を取得します。</summary>
        ''' <returns>往診傷病院名</returns>
        Public Function GetHouseCallMedicalInstitutionName() As String
            Return houseCallMedicalInstitutionName
        End Function

        ''' <summary>傷病院名を取得します。</summary>
        ''' <returns>傷病院名</returns>
        Public Function GetMedicalInstitutionHospitalName() As String
            Return medicalInstitutionHospitalName
        End Function

        ''' <summary>摘要欄を取得します。</summary>
        ''' <returns>摘要欄</returns>
        Public Function GetRecapitulation(ByVal no As Short) As String
            Return recapitulation(no)
        End Function

        ''' <summary>内訳情報通番を設定します。</summary>
        ''' <param name="seqNo">内訳情報通番</param>
        Public Sub SetSeqNo(ByVal seqNo As Short)
            ' Changing seqNo by hand changes which list position the invoice's UpdateDetail and
            ' RemoveDetail act on, because they use seqNo minus 1 as the index.
            Me.seqNo = seqNo
        End Sub

        ''' <summary>負傷名を設定します。</summary>
        ''' <param name="woundName">負傷名</param>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        Public Sub SetWoundName(ByVal woundName As String, ByVal no As Short)
            ' Stores into slot no, 0 to 3; a Nothing argument is stored as given and replaces the
            ' empty-string default.
            Me.woundName(no) = woundName
        End Sub

        ''' <summary>負傷開始日付を設定します。</summary>
        ''' <param name="startDate">療養期間</param>
        ''' <param name="no"><c>DetailInfo</c>で定義されている</param>
        Public Sub SetStartDate(ByVal startDate As String, ByVal no As Short)
            Me.startDate(no) = startDate
        End Sub

        ''' <summary>
        ''' 往診日数計を設定します。
        ''' </summary>
        ''' <param name="houseCallDays">往診日数計</param>
        Public Sub SetHouseCallDays(ByVal houseCallDays As Short)
            Me.houseCallDays = houseCallDays
        End Sub

        ''' <summary>
        ''' 傷病院日数計を設定します。
        ''' </summary>
        ''' <param name="hospitalDays">傷病院日数計</param>
        Public Sub SetHospitalDays(ByVal hospitalDays As Short)
            Me.hospitalDays = hospitalDays
        End Sub

        ''' <summary>往診傷病院名を設定します。</summary>
        ''' <param name="houseCallMedicalInstitutionName">往診傷病院名</param>
        Public Sub SetHouseCallMedicalInstitutionName(ByVal houseCallMedicalInstitutionName As String)
            Me.houseCallMedicalInstitutionName = houseCallMedicalInstitutionName
        End Sub

        ''' <summary>傷病院名を設定します。</summary>
        ''' <param name="medicalInstitutionHospitalName">傷病院名</param>
        Public Sub SetMedicalInstitutionHospitalName(ByVal medicalInstitutionHospitalName As String)
            Me.medicalInstitutionHospitalName = medicalInstitutionHospitalName
        End Sub

        ''' <summary>摘要欄を設定します。</summary>
        ''' <param name="recapitulation">摘要欄</param>
        Public Sub SetRecapitulation(ByVal recapitulation As String, ByVal no As Short)
            ' no may be 0 to 20; any other value throws IndexOutOfRangeException.
            Me.recapitulation(no) = recapitulation
        End Sub
        ''' <summary>
        ''' CSV出力行データを返します
        ''' </summary>
        ''' <returns>CSV出力行データ</returns>
        Public Function GetCSVData() As String
            ' Columns are appended in a fixed order through Util.CSVUtil; the sequence number is
            ' printed with at least two digits, so 3 becomes "03", 12 stays "12" and 123 prints as
            ' "123".
            Dim recuperationEmergencyDetailString As New System.Text.StringBuilder

            '' 1.    内訳情報通番 [a-1] [a-2]
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(seqNo.ToString("00")))

            ''2.    療養費明細内訳負傷名 [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                ' Slots 1 to 3 only, in the same order as the start-date loop that follows.
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(woundName(i)))
            Next

            '' 3.    療養費明細内訳療養期間 [b-1][b-2][b-3] 
            For i As Short = 1 To 3
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(startDate(i)))
            Next

            '' 4.     11 往診日数 [h-1] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 5.    往診傷病院名 [g-1] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(houseCallMedicalInstitutionName))

            '' 6.     12 傷病院日数 [h-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(String.Empty))

            '' 7.    傷病院名 [g-2] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(medicalInstitutionHospitalName))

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
                ' The unit and day columns before this loop are empty strings, not the stored day
                ' counts, so this row carries only text fields and 摘要; the day totals are written
                ' by RecuperationEmergency.GetCSVData from its parameters.
                recuperationEmergencyDetailString.Append(Util.CSVUtil.ToCSV(recapitulation(i)))
            Next

            '' 17.     22 療養費合計算項目金額 [z-4] 
            recuperationEmergencyDetailString.Append(Util.CSVUtil.ToEndCSV(String.Empty))

            ' Only the final blank column goes through ToEndCSV, so any new column belongs before
            ' it.
            Return recuperationEmergencyDetailString.ToString()
        End Function

        ''' <summary>コピーを作成する</summary>
        Public Overridable Function Clone() As Object Implements System.ICloneable.Clone

            ' MemberwiseClone copies the array references, so woundName, startDate and
            ' recapitulation are then copied, and a Set call on either object is not seen by the
            ' other. The runtime type is kept, so a RecuperationEmergencySyoteiDetail clones as one.
            Dim copy As RecuperationEmergencyDetail = CType(Me.MemberwiseClone, RecuperationEmergencyDetail)
            ' Clone is Overridable so that RecuperationEmergencySyoteiDetail can call it through
            ' MyBase.Clone and then copy its own two arrays onto the same new object.
            copy.woundName = CType(Me.woundName.Clone, String())
            copy.startDate = CType(Me.startDate.Clone, String())
            copy.recapitulation = CType(Me.recapitulation.Clone, String())
            ' The string elements inside the copied arrays are shared, which does no harm because
            ' .NET strings are immutable and the Set methods replace elements instead of changing
            ' them.
            Return copy
        End Function

    End Class

End Namespace
