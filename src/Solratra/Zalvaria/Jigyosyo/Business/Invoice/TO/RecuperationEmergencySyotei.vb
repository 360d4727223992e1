' Extends RecuperationEmergency with a second set of emergency treatment figures, marked 査定減, and
' a record kind code of its own. GetCSVData writes the same leading fields as the base row,
' reading the inherited values through their getters because the base fields are private. It then
' appends the Syotei wound names and start dates from a RecuperationEmergencySyoteiDetail,
' followed by the three Syotei figures. GetRecordKindCode and Clone hide the base methods and
' GetCSVData adds an overload, none of them overriding. The version chosen therefore depends on
' the declared types of the variable and the argument.
Option Strict On
Option Explicit On

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 療養費請求用領収証（応急）情報(査定減)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RecuperationEmergencySyotei
        Inherits RecuperationEmergency

        ''' <summary>レコード種別コード(定数設定)</summary>
        Private ReadOnly recordKindCode As String = "13"
        ''' <summary>施術応急_単位(査定減)</summary>
        Private treatmentEmergencySyoteiUnits As Long = 0
        ''' <summary>施術応急_日数(査定減)</summary>
        Private treatmentEmergencySyoteiDays As Short = 0
        ''' <summary>施術応急_小計金額(査定減)</summary>
        Private treatmentEmergencySyoteiSubTotal As Long = 0

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            ' The base constructor sets up the four public expense slots before the Syotei fields
            ' take their initializer values.
            MyBase.New()
        End Sub
        ''' <summary>
        ''' レコード種別コードを取得する
        ''' </summary>
        ''' <returns>レコード種別コード</returns>
        ''' <remarks></remarks>
        Public Overloads Function GetRecordKindCode() As String
            ' Returns "13" from this class's own field. The base field of the same name still
            ' holds "03", and the base method returns that.
            Return Me.recordKindCode
        End Function

        ''' <summary>
        ''' 施術応急_単位(査定減)を取得する
        ''' </summary>
        Public Function GetTreatMentEmergencySyoteiUnits() As Long
            Return treatmentEmergencySyoteiUnits
        End Function

        ''' <summary>
        ''' 施術応急_日数(査定減)を取得する
        ''' </summary>
        Public Function GetTreatmentEmergencySyoteiDays() As Short
            Return treatmentEmergencySyoteiDays
        End Function

        ''' <summary>
        ''' 施術応急_小計金額(査定減)を取得する
        ''' </summary>
        Public Function GetTreatmentEmergencySyoteiSubTotal() As Long
            Return treatmentEmergencySyoteiSubTotal
        End Function

        ''' <summary>
        ''' 施術応急_単位を設定する(査定減)
        ''' </summary>
        ''' <param name="treatmentEmergencySyoteiUnits">施術応急_単位</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencySyoteiUnits(ByVal treatmentEmergencySyoteiUnits As Long)
            Me.treatmentEmergencySyoteiUnits = treatmentEmergencySyoteiUnits
        End Sub

        ''' <summary>
        ''' 施術応急_日数(査定減)を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencySyoteiDays">施術応急_日数</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencySyoteiDays(ByVal treatmentEmergencySyoteiDays As Short)
            Me.treatmentEmergencySyoteiDays = treatmentEmergencySyoteiDays
        End Sub

        ''' <summary>
        ''' 施術応急_小計金額(査定減)を設定する
        ''' </summary>
        ''' <param name="treatmentEmergencySyoteiSubTotal">施術応急_小計金額</param>
        ''' <remarks></remarks>
        Public Sub SetTreatmentEmergencySyoteiSubTotal(ByVal treatmentEmergencySyoteiSubTotal As Long)
            Me.treatmentEmergencySyoteiSubTotal = treatmentEmergencySyoteiSubTotal
        End Sub

        ''' <summary>
        ''' CSV出力用データを取得する
        ''' </summary>
        ''' <returns>CSV出力用データ</returns>
        ''' <remarks></remarks>
        Public Overloads Function GetCSVData(ByVal detail As RecuperationEmergencySyoteiDetail, ByVal houseCallDays As Integer, ByVal hospitalDays As Integer) As String
            ' Fields 1 to 39 match RecuperationEmergency.GetCSVData in order. The difference
            ' starts at the total, field 40, which is written with ToCSVZero here because nine
            ' more fields follow: three Syotei wound names, three Syotei start dates and the three
            ' Syotei figures. That gives 49 fields, the same count as
            ' RecuperationEmergencySyoteiDetail.GetCSVData.
            Dim buf As New Text.StringBuilder
            Dim i As Short
            'データ種別コード'
            buf.Append(Util.CSVUtil.ToCSVZero(99))
            '負傷名5-1～5-3'
            For i = 1 To 3
                ' The detail parameter is typed as the Syotei detail, so this overload is picked
                ' only when the argument is declared as RecuperationEmergencySyoteiDetail.
                buf.Append(Util.CSVUtil.ToCSV(detail.GetWoundName(i)))
            Next
            '開始年月日5-1～5-3'
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(detail.GetStartDate(i)))
            Next
            '往療日数'
            buf.Append(Util.CSVUtil.ToCSVZero(houseCallDays))
            '往療医療機関名称'
            buf.Append(Util.CSVUtil.ToCSV(detail.GetHouseCallMedicalInstitutionName()))
            '入院日数'
            buf.Append(Util.CSVUtil.ToCSVZero(hospitalDays))
            '入院医療機関名称'
            buf.Append(Util.CSVUtil.ToCSV(detail.GetMedicalInstitutionHospitalName()))

            '施術応急_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetTreatMentEmergencyUnits()))
            '施術応急_日数'
            buf.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencyDays()))
            '施術応急_小計金額'
            buf.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencySubTotal()))

            '整復料_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetRehabilitationUnits()))
            '手術料_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetTreatmentUnits()))
            '固定料_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetOperationUnits()))
            '冷罨法_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetAnesthetizingUnits()))
            '温罨法_単位'
            buf.Append(Util.CSVUtil.ToCSVZero(GetRadiationTherapyUnits()))
            '摘要７'
            For i = 1 To 20
                buf.Append(Util.CSVUtil.ToCSV(detail.GetRecapitulation(i)))
            Next
            '救急手当_合計金額'
            buf.Append(Util.CSVUtil.ToCSVZero(GetTreatmentEmergencyTotal()))

            '負傷名5-1～5-3(査定減)'
            For i = 1 To 3
                ' The Syotei names come from the detail's separate arrays at indexes 1 to 3, not
                ' from the base wound names written above.
                buf.Append(Util.CSVUtil.ToCSV(detail.GetSyoteiWoundName(i)))
            Next
            '開始年月日5-1～5-3(査定減)'
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(detail.GetSyoteiStartDate(i)))
            Next

            '施術応急_単位(査定減)'
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySyoteiUnits))
            '施術応急_日数(査定減)'
            buf.Append(Util.CSVUtil.ToCSVZero(treatmentEmergencySyoteiDays))
            '施術応急_小計金額(査定減)'
            buf.Append(Util.CSVUtil.ToEndCSVZero(treatmentEmergencySyoteiSubTotal))

            ' Only the last Syotei figure, the subtotal, is written with the End variant, so it
            ' closes the row.
            Return buf.ToString
        End Function

        ''' <summary>
        ''' クローンを作成する
        ''' </summary>
        ''' <returns>クローン</returns>
        ''' <remarks></remarks>
        Public Overloads Function Clone() As Object
            ' MemberwiseClone gives a new RecuperationEmergencySyotei carrying the inherited and
            ' Syotei values as they stand. Because this method hides rather than overrides, a call
            ' through a RecuperationEmergency variable runs the base Clone instead.
            Return MyBase.MemberwiseClone
        End Function

    End Class

End Namespace
