' Holds the unit counts, day count and amounts of one emergency treatment record and turns them,
' together with a RecuperationEmergencyDetail, into one CSV row. Values go in through the Set
' methods and come out through the Get methods. GetCSVData reads this class's fields directly and
' takes the wound names, start dates, institution names and summary lines from the detail, while
' the two day counts come in as separate arguments. Clone builds a fresh instance through the
' setters, which is how RecuperationEmergencyInvoice keeps its stored record apart from the
' caller's. The public expense units live in a four-slot array addressed by a slot number.
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 療養費請求用領収証（応急）情報
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RecuperationEmergency
        Implements ICloneable

        ''' <summary>レコード種別コード(定数設定)</summary>
        Private ReadOnly recordKindCode As String = "03"
        ''' <summary>施術応急_単位</summary>
        Private treatmentEmergencyUnits As Long = 0
        ''' <summary>施術応急_日数</summary>
        Private treatmentEmergencyDays As Short = 0
        ''' <summary>施術応急_小計金額</summary>
        Private treatmentEmergencySubTotal As Long = 0
        ''' <summary>整復料_単位</summary>
        Private rehabilitationUnits As Long = 0
        ''' <summary>手術料_単位</summary>
        Private treatmentUnits As Long = 0
        ''' <summary>固定料_単位</summary>
        Private operationUnits As Long = 0
        ''' <summary>冷罨法_単位</summary>
        Private anesthetizingUnits As Long = 0
        ''' <summary>温罨法_単位</summary>
        Private radiationTherapyUnits As Long = 0
        ''' <summary>救急手当_合計金額</summary>
        Private treatmentEmergencyTotal As Long = 0
        ''' <summary>
        ''' 公費サービス_単位
        ''' </summary>
        Private publicExpenseServiceUnits(3) As Long

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Sub New()
            ' The array is declared with upper bound 3, so it has four slots, 0 to 3. This loop
            ' zeroes all of them, although Long elements already start at 0.
            For i As Integer = 0 To publicExpenseServiceUnits.Length - 1
                publicExpenseServiceUnits(i) = 0
            Next
        End Sub

        ''' <summary>
        ''' レコード種別コードを取得する
        ''' </summary>
        ''' <returns>レコード種別コード</returns>
        ''' <remarks></remarks>
        Public Function GetRecordKindCode() As String
            ' Returns the "03" set by the field initializer. RecuperationEmergencySyotei hides
            ' this method with its own, so a call through a variable typed as
            ' RecuperationEmergency still gets "03" even when the object is a
            ' RecuperationEmergencySyotei.
            Return Me.recordKindCode
        End Function

        ''' <summary>
        ''' 施術応急_単位を取得する
        ''' </summary>
        Public Function GetTreatMentEmergencyUnits() As Long
            Return treatmentEmergencyUnits
        End Function

        ''' <summary>
        ''' 施術応急_日数を取得する
        ''' </summary>
        Public Function GetTreatmentEmergencyDays() As Short
            Return treatmentEmergencyDays
        End Function

        ''' <summary>
        ''' 施術応急_小計金額を取得する
        ''' </summary>
        Public Function GetTreatmentEmergencySubTotal() As Long
            Return treatmentEmergencySubTotal
        End Function

        ''' <summary>
        ''' 整復料_単位を取得する
        ''' </summary>
        Public Function GetRehabilitationUnits() As Long
            Return rehabilitationUnits
        End Function

        ''' <summary>
        ''' 手術料_単位を取得する
        ''' </summary>
        Public Function GetTreatmentUnits() As Long
            Return treatmentUnits
        End Function

        ''' <summary>
        ''' 固定料_単位を取得する
        ''' </summary>
        Public Function GetOperationUnits() As Long
            Return operationUnits
        End Function

        ''' <summary>
        ''' 冷罨法_単位を取得する
        ''' </summary>
        Public Function GetAnesthetizingUnits() As Long
            Return anesthetizingUnits
        End Function

        ''' <summary>
        ''' 温罨法_単位を取得する
        ''' </summary>
        Public Function GetRadiationTherapyUnits() As Long
            Return radiationTherapyUnits
        End Function

        ''' <summary>
        ''' 救急手当_合計金額を取得する
        ''' </summary>
        Public Function GetTreatmentEmergencyTotal() As Long
            Return treatmentEmergencyTotal
        End Function

        ''' <summary>
        ''' 公費サービス_単位を取得する
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>公費サービス_単位</returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseServiceUnits(ByVal no As Short) As Long
            ' no is used directly as the array index, so 0 to 3 are valid and anything else raises
            ' IndexOutOfRangeException. RecuperationEmergencyInvoice.SetRecuperationToTotalInfo
            ' reads the slots from 1 upward.
            Return publicExpenseServiceUnits(no)
        End Function

        ''' <summary>
        ''' 施術応急_単位を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencyUnits">施術応急_単位</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencyUnits(ByVal treatmentEmergencyUnits As Long)
            Me.treatmentEmergencyUnits = treatmentEmergencyUnits
        End Sub

        ''' <summary>
        ''' 施術応急_日数を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencyDays">施術応急_日数</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencyDays(ByVal treatmentEmergencyDays As Short)
            Me.treatmentEmergencyDays = treatmentEmergencyDays
        End Sub

        ''' <summary>
        ''' 施術応急_小計金額を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencySubTotal">施術応急_小計金額</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencySubTotal(ByVal treatmentEmergencySubTotal As Long)
            Me.treatmentEmergencySubTotal = treatmentEmergencySubTotal
        End Sub

        ''' <summary>
        ''' 整復料_単位を設定する
        ''' </summary>
        ''' <param name="rehabilitationUnits">整復料_単位</param>
        ''' <remarks></remarks>
        Public Sub SetRehabilitationUnits(ByVal rehabilitationUnits As Long)
            Me.rehabilitationUnits = rehabilitationUnits
        End Sub

        ''' <summary>
        ''' 手術料_単位を設定する
        ''' </summary>
        ''' <param name="treatmentUnits">手術料_単位</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentUnits(ByVal treatmentUnits As Long)
            Me.treatmentUnits = treatmentUnits
        End Sub

        ''' <summary>
        ''' 固定料_単位を設定する
        ''' </summary>
        ''' <param name="operationUnits">固定料_単位</param>
        ''' <remarks></remarks>
        Public Sub SetOperationUnits(ByVal operationUnits As Long)
            Me.operationUnits = operationUnits
        End Sub

        ''' <summary>
        ''' 冷罨法_単位を設定する
        ''' </summary>
        ''' <param name="anesthetizingUnits">冷罨法_単位</param>
        ''' <remarks></remarks>
        Public Sub SetAnesthetizingUnits(ByVal anesthetizingUnits As Long)
            Me.anesthetizingUnits = anesthetizingUnits
        End Sub

        ''' <summary>
        ''' 温罨法_単位を設定する
        ''' </summary>
        ''' <param name="radiationTherapyUnits">温罨法_単位</param>
        ''' <remarks></remarks>
        Public Sub SetRadiationTherapyUnits(ByVal radiationTherapyUnits As Long)
            Me.radiationTherapyUnits = radiationTherapyUnits
        End Sub

        ''' <summary>
        ''' 救急手当_合計金額を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencyTotal">救急手当_合計金額</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencyTotal(ByVal treatmentEmergencyTotal As Long)
            Me.treatmentEmergencyTotal = treatmentEmergencyTotal
        End Sub

        ''' <summary>
        ''' 公費サービス_単位を設定する
        ''' </summary>
        ''' <param name="publicExpenseServiceUnits">公費サービス_単位</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseServiceUnits(ByVal publicExpenseServiceUnits As Long, ByVal no As Short)
            ' The same 0 to 3 range applies here. The value comes first and the slot number
            ' second.
            Me.publicExpenseServiceUnits(no) = publicExpenseServiceUnits
        End Sub


        ''' <summary>
        ''' CSV出力用データを取得する
        ''' </summary>
        ''' <returns>CSV出力用データ</returns>
        ''' <remarks></remarks>
        Public Function GetCSVData(ByVal detail As RecuperationEmergencyDetail, ByVal houseCallDays As Integer, ByVal hospitalDays As Integer) As String
            ' Builds the row in a fixed column order: a constant 99, three wound names, three
            ' start dates, the house-call day count and its institution name, the hospital day
            ' count and its institution name, three treatment figures, five unit counts, twenty
            ' summary lines and the total, 40 fields in all, the same count as
            ' RecuperationEmergencyDetail.GetCSVData. The day counts come from the arguments, so
            ' the detail's own day counts are not read here. A detail of Nothing fails at the
            ' first detail call.
            Dim buf As New Text.StringBuilder
            Dim i As Short

            ' The leading 99 is a literal, not a field of this class. RecuperationEmergencySyotei
            ' writes the same value first.
            buf.Append(Util.CSVUtil.ToCSVZero(99))
            '負傷名5-1～5-3
            For i = 1 To 3
                ' Reads indexes 1 to 3 of the detail's four-slot arrays. Slot 0 is not written to
                ' the row.
                buf.Append(Util.CSVUtil.ToCSV(detail.GetWoundName(i)))
            Next
            '開始年月日5-1～5-3
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(detail.GetStartDate(i)))
            Next
            '往療日数
            buf.Append(Util.CSVUtil.ToCSVZero(houseCallDays))
            '往療医療機関名称
            buf.Append(Util.CSVUtil.ToCSV(detail.GetHouseCallMedicalInstitutionName()))
            '入院日数
            buf.Append(Util.CSVUtil.ToCSVZero(hospitalDays))
            '入院医療機関名称
            buf.Append(Util.CSVUtil.ToCSV(detail.GetMedicalInstitutionHospitalName()))

            '施術応急_単位
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencyUnits))
            '施術応急_日数
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencyDays))
            '施術応急_小計金額
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySubTotal))
            '整復料_単位
            buf.Append(Util.CSVUtil.ToCSVZero(rehabilitationUnits))
            '手術料_単位
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentUnits))
            '固定料_単位
            buf.Append(Util.CSVUtil.ToCSVZero(operationUnits))
            '冷罨法_単位
            buf.Append(Util.CSVUtil.ToCSVZero(anesthetizingUnits))
            '温罨法_単位
            buf.Append(Util.CSVUtil.ToCSVZero(radiationTherapyUnits))
            '摘要
            For i = 1 To 20
                ' Writes twenty summary lines, indexes 1 to 20 of the detail's 21-slot array.
                buf.Append(Util.CSVUtil.ToCSV(detail.GetRecapitulation(i)))
            Next

            '救急手当_合計金額
            buf.Append(Util.CSVUtil.ToEndCSVZero(treatmentEmergencyTotal))


            ' The total is the only field written with the End variant, which keeps it as the
            ' final column. A column added after it has to take over that End call.
            Return buf.ToString
        End Function

        ''' <summary>
        ''' クローンを作成する
        ''' </summary>
        ''' <returns>クローン</returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Builds the copy through a new instance and the public setters rather than
            ' MemberwiseClone. The copy therefore gets its own publicExpenseServiceUnits array
            ' from its constructor. recordKindCode needs no copying because its initializer sets
            ' it.
            Dim recuperationEmergency As New RecuperationEmergency()
            recuperationEmergency.SetTreatmentEmergencyUnits(Me.treatmentEmergencyUnits)
            recuperationEmergency.SetTreatmentEmergencyDays(Me.treatmentEmergencyDays)
            recuperationEmergency.SetTreatmentEmergencySubTotal(Me.treatmentEmergencySubTotal)
            recuperationEmergency.SetRehabilitationUnits(Me.rehabilitationUnits)
            recuperationEmergency.SetTreatmentUnits(Me.treatmentUnits)
            recuperationEmergency.SetOperationUnits(Me.operationUnits)
            recuperationEmergency.SetAnesthetizingUnits(Me.anesthetizingUnits)
            recuperationEmergency.SetRadiationTherapyUnits(Me.radiationTherapyUnits)
            recuperationEmergency.SetTreatmentEmergencyTotal(Me.treatmentEmergencyTotal)
            ' Slots 1 to 3 are copied one at a time into the new object's separate array. Later
            ' SetPublicExpenseServiceUnits calls on either object are not seen by the other.
            recuperationEmergency.SetPublicExpenseServiceUnits(Me.publicExpenseServiceUnits(1), 1)
            recuperationEmergency.SetPublicExpenseServiceUnits(Me.publicExpenseServiceUnits(2), 2)
            recuperationEmergency.SetPublicExpenseServiceUnits(Me.publicExpenseServiceUnits(3), 3)
            Return recuperationEmergency
        End Function
    End Class
End Namespace
