Option Strict On
Option Explicit On

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 療養費請求用領収証（応急）明細情報
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RecuperationEmergencyDetail
        Implements ICloneable

        ''' <summary>連番</summary>
        Private seqNo As Short = 0
        ''' <summary>負傷名5-1～5-3</summary>
        Private woundName(3) As String
        ''' <summary>開始年月日5-1～5-3</summary>
        Private startDate(3) As String
        ''' <summary>往療日数</summary>
        Private houseCallDays As Short = 0
        ''' <summary>往療医療機関名称</summary>
        Private houseCallMedicalInstitutionName As String = ""
        ''' <summary>入院日数</summary>
        Private hospitalDays As Short = 0
        ''' <summary>入院医療機関名称</summary>
        Private medicalInstitutionHospitalName As String = ""
        ''' <summary>摘要</summary>
        Private recapitulation(20) As String

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Sub New()
            ' woundName and startDate are both declared (3), so one loop fills both. Every slot
            ' starts as "", so getters and the CSV output give empty fields rather than Nothing
            ' for unset entries.
            For i As Integer = 0 To woundName.Length - 1
                woundName(i) = ""
                startDate(i) = ""
            Next
            ' recapitulation has 21 slots, 0 to 20. The CSV loops read only 1 to 20.
            For i As Integer = 0 To recapitulation.Length - 1
                recapitulation(i) = ""
            Next
        End Sub

        ''' <summary>
        ''' 連番を取得する
        ''' </summary>
        ''' <returns>連番</returns>
        ''' <remarks></remarks>
        Public Function GetSeqNo() As Short
            Return Me.seqNo
        End Function

        ''' <summary>
        ''' 負傷名5を取得する
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>負傷名</returns>
        ''' <remarks></remarks>
        Public Function GetWoundName(ByVal no As Short) As String
            ' no is the array index as given. Slots 1 to 3 reach the CSV record, and values above
            ' 3 throw IndexOutOfRangeException.
            Return Me.woundName(no)
        End Function

        ''' <summary>
        ''' 開始年月日5を取得する
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>開始年月日5</returns>
        ''' <remarks></remarks>
        Public Function GetStartDate(ByVal no As Short) As String
            Return Me.startDate(no)
        End Function

        ''' <summary>
        ''' 往療日数を取得する
        ''' </summary>
        ''' <returns>往療日数</returns>
        ''' <remarks></remarks>
        Public Function GetHouseCallDays() As Short
            Return Me.houseCallDays
        End Function

        ''' <summary>
        ''' 往療医療機関名称を取得する
        ''' </summary>
        ''' <returns>往療医療機関名称</returns>
        ''' <remarks></remarks>
        Public Function GetHouseCallMedicalInstitutionName() As String
            Return Me.houseCallMedicalInstitutionName
        End Function

        ''' <summary>
        ''' 入院日数を取得する
        ''' </summary>
        ''' <returns>入院日数</returns>
        ''' <remarks></remarks>
        Public Function GetHospitalDays() As Short
            Return Me.hospitalDays
        End Function

        ''' <summary>
        ''' 入院医療機関名称を取得する
        ''' </summary>
        ''' <returns>入院医療機関名称</returns>
        ''' <remarks></remarks>
        Public Function GetMedicalInstitutionHospitalName() As String
            Return Me.medicalInstitutionHospitalName
        End Function

        ''' <summary>
        ''' 摘要を取得する
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>摘要</returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulation(ByVal no As Short) As String
            ' no runs from 1 to 20 for the slots written to the CSV record.
            Return Me.recapitulation(no)
        End Function

        ''' <summary>
        ''' 連番を設定する
        ''' </summary>
        ''' <param name="seqNo">連番</param>
        ''' <remarks></remarks>
        Public Sub SetSeqNo(ByVal seqNo As Short)
            ' AddDetail and the renumbering in RecuperationEmergencyInvoice overwrite this value.
            ' The invoice finds a detail at position seqNo - 1, so seqNo must equal the 1-based
            ' list position.
            Me.seqNo = seqNo
        End Sub

        ''' <summary>
        ''' 負傷名5-1～5-3を設定する
        ''' </summary>
        ''' <param name="woundName">負傷名</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetWoundName(ByVal woundName As String, ByVal no As Short)
            Me.woundName(no) = woundName
        End Sub

        ''' <summary>
        ''' 開始年月日5-1～5-3を設定する
        ''' </summary>
        ''' <param name="startDate">開始年月日</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetStartDate(ByVal startDate As String, ByVal no As Short)
            Me.startDate(no) = startDate
        End Sub

        ''' <summary>
        ''' 往療日数を設定する
        ''' </summary>
        ''' <param name="houseCallDays">往療日数</param>
        ''' <remarks></remarks>
        Public Sub SetHouseCallDays(ByVal houseCallDays As Short)
            Me.houseCallDays = houseCallDays
        End Sub

        ''' <summary>
        ''' 往療医療機関名称を設定する
        ''' </summary>
        ''' <param name="houseCallMedicalInstitutionName">往療医療機関名称</param>
        ''' <remarks></remarks>
        Public Sub SetHouseCallMedicalInstitutionName(ByVal houseCallMedicalInstitutionName As String)
            Me.houseCallMedicalInstitutionName = houseCallMedicalInstitutionName
        End Sub

        ''' <summary>
        ''' 入院日数を設定する
        ''' </summary>
        ''' <param name="hospitalDays">入院日数</param>
        ''' <remarks></remarks>
        Public Sub SetHospitalDays(ByVal hospitalDays As Short)
            Me.hospitalDays = hospitalDays
        End Sub

        ''' <summary>
        ''' 入院医療機関名称を設定する
        ''' </summary>
        ''' <param name="medicalInstitutionHospitalName">入院医療機関名称</param>
        ''' <remarks></remarks>
        Public Sub SetMedicalInstitutionHospitalName(ByVal medicalInstitutionHospitalName As String)
            Me.medicalInstitutionHospitalName = medicalInstitutionHospitalName
        End Sub

        ''' <summary>
        ''' 摘要を設定する
        ''' </summary>
        ''' <param name="recapitulation">摘要</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulation(ByVal recapitulation As String, ByVal no As Short)
            Me.recapitulation(no) = recapitulation
        End Sub

        ''' <summary>
        ''' CSV出力用データを取得する
        ''' </summary>
        ''' <returns>CSV出力用データ</returns>
        ''' <remarks></remarks>
        Public Function GetCSVData() As String
            Dim buf As New Text.StringBuilder
            Dim i As Short
            ' The sequence number is zero-padded to two digits: 3 becomes "03" and 12 stays "12".
            ' Values of 100 and above print in full, which widens the field.
            buf.Append(Util.CSVUtil.ToCSV(seqNo.ToString("00")))
            '負傷５-１～５-３
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(woundName(i)))
            Next
            '開始年月日５-１～５-３
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(startDate(i)))
            Next
            '往療日数
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            ' The day-count columns are left blank in this record. The numbers appear only in the
            ' RecuperationEmergency record, which receives them as parameters.
            buf.Append(Util.CSVUtil.ToCSV(houseCallMedicalInstitutionName))
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            buf.Append(Util.CSVUtil.ToCSV(medicalInstitutionHospitalName))
            '避妊具装着合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '運動機能向上合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '栄養改善合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '口腔機能向上合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '振幅連続回数合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '容量連続回数合計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '時間計（施術報告書では必要な項目）
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            ' The blank columns keep the layout's column count. Each one must stay in place so the
            ' remarks and the final field land in the right columns.
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '施術報告書摘要
            For i = 1 To 20
                buf.Append(Util.CSVUtil.ToCSV(recapitulation(i)))
            Next
            ' 請求合計(最終項目）
            buf.Append(Util.CSVUtil.ToEndCSV(String.Empty))

            ' The closing field is written empty with ToEndCSV and must remain the last one
            ' appended.
            Return buf.ToString
        End Function

        ''' <summary>
        ''' クローンを作成する
        ''' </summary>
        ''' <returns>クローン</returns>
        ''' <remarks></remarks>
        Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone gives a new object, and the woundName, startDate and recapitulation
            ' arrays are then copied, so a Set call that writes one of those arrays on either
            ' object is not seen by the other. seqNo and the scalar fields are independent too.
            Dim copy As RecuperationEmergencyDetail = CType(MemberwiseClone(), RecuperationEmergencyDetail)
            copy.woundName = CType(Me.woundName.Clone(), String())
            copy.startDate = CType(Me.startDate.Clone(), String())
            copy.recapitulation = CType(Me.recapitulation.Clone(), String())
            Return copy
        End Function

    End Class
End Namespace
