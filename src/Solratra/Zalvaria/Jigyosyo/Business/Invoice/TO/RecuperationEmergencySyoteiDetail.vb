' Extends RecuperationEmergencyDetail with a second set of three wound names and three start
' dates, marked 査定減, kept in their own four-slot arrays. GetCSVData rebuilds the base detail row
' through the base getters and adds one blank field. It then writes the Syotei names and dates and
' three closing blank fields, 49 fields in all, matching RecuperationEmergencySyotei.GetCSVData.
' Clone overrides the base Clone, so a copy made through a variable of either type keeps separate
' Syotei arrays.
Option Strict On
Option Explicit On

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    ''' <summary>
    ''' 療養費請求用領収証（応急）明細情報(査定減)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RecuperationEmergencySyoteiDetail

        Inherits RecuperationEmergencyDetail

        ''' <summary>負傷名5-1～5-3(査定減)</summary>
        Private SyoteiWoundName(3) As String
        ''' <summary>開始年月日5-1～5-3(査定減)</summary>
        Private SyoteistartDate(3) As String

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            ' The base constructor fills the base arrays first. This loop then sets the four
            ' Syotei slots, 0 to 3, so an unset slot holds "" rather than Nothing.
            MyBase.New()
            For i As Integer = 0 To SyoteiWoundName.Length - 1
                SyoteiWoundName(i) = ""
                SyoteistartDate(i) = ""
            Next

        End Sub
        ''' <summary>
        ''' 負傷名5を取得する(査定減)
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>負傷名</returns>
        ''' <remarks></remarks>
        Public Function GetSyoteiWoundName(ByVal no As Short) As String
            ' no indexes the array directly, so 0 to 3 are valid. GetCSVData reads 1 to 3.
            Return Me.SyoteiWoundName(no)
        End Function

        ''' <summary>
        ''' 開始年月日5を取得する(査定減)
        ''' </summary>
        ''' <param name="no">No</param>
        ''' <returns>開始年月日5</returns>
        ''' <remarks></remarks>
        Public Function GetSyoteiStartDate(ByVal no As Short) As String
            Return Me.SyoteistartDate(no)
        End Function

        ''' <summary>
        ''' 負傷名5-1～5-3を設定する(査定減用)
        ''' </summary>
        ''' <param name="SyoteiWoundName">負傷名</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetSyoteiWoundName(ByVal SyoteiWoundName As String, ByVal no As Short)
            ' The value comes first and the slot second, the same order as the base SetWoundName.
            Me.SyoteiWoundName(no) = SyoteiWoundName
        End Sub

        ''' <summary>
        ''' 開始年月日5-1～5-3を設定する(査定減)
        ''' </summary>
        ''' <param name="SyoteiStartDate">開始年月日</param>
        ''' <param name="no">No</param>
        ''' <remarks></remarks>
        Public Sub SetSyoteiStartDate(ByVal SyoteiStartDate As String, ByVal no As Short)
            Me.SyoteistartDate(no) = SyoteiStartDate
        End Sub

        ''' <summary>
        ''' 査定減項目を含むCSV出力用データを取得する
        ''' </summary>
        ''' <returns>CSV出力用データ</returns>
        ''' <remarks></remarks>
        Public Overloads Function GetCSVData() As String
            ' This hides the base GetCSVData by name and signature, so it runs only through a
            ' variable typed as RecuperationEmergencySyoteiDetail. Through a base-typed variable
            ' the 40-field base row is produced.
            Dim buf As New Text.StringBuilder
            Dim i As Short
            ' The "00" format pads the sequence number to two digits, so seqNo 3 becomes "03".
            buf.Append(Util.CSVUtil.ToCSV(MyBase.GetSeqNo.ToString("00")))
            '負傷５-１～５-３
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(MyBase.GetWoundName(i)))
            Next
            '開始年月日５-１～５-３
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(MyBase.GetStartDate(i)))
            Next

            '往療日数
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            ' The day-count positions stay blank in the detail row.
            ' RecuperationEmergencySyotei.GetCSVData writes the day counts from its arguments.
            buf.Append(Util.CSVUtil.ToCSV(MyBase.GetHouseCallMedicalInstitutionName))
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            buf.Append(Util.CSVUtil.ToCSV(MyBase.GetMedicalInstitutionHospitalName))
            '避妊具装着合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '運動機能向上合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '栄養改善合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '口腔機能向上合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '振幅連続回数合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '容量連続回数合計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '時間計
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '摘要
            For i = 1 To 20
                buf.Append(Util.CSVUtil.ToCSV(MyBase.GetRecapitulation(i)))
            Next

            ' This blank falls at field 40, where the total sits in RecuperationEmergencySyotei's
            ' row. The Syotei names and dates that follow therefore occupy fields 41 to 46 in both
            ' rows.
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '負傷名５-１～５-３(査定減)
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(GetSyoteiWoundName(i)))
            Next
            '開始年月日５-１～５-３(査定減)
            For i = 1 To 3
                buf.Append(Util.CSVUtil.ToCSV(GetSyoteiStartDate(i)))
            Next
            '明細数量
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            '保険請求内金額
            buf.Append(Util.CSVUtil.ToCSV(String.Empty))
            ' 請求合計(最終項目）
            buf.Append(Util.CSVUtil.ToEndCSV(String.Empty))

            Return buf.ToString

        End Function

        ''' <summary>コピーを作成する</summary>
        Public Overrides Function Clone() As Object
            ' The base copy, with its own copies of the two Syotei arrays.
            Dim copy As RecuperationEmergencySyoteiDetail = CType(MyBase.Clone(), RecuperationEmergencySyoteiDetail)
            ' The CType above succeeds because the base MemberwiseClone creates an object of the
            ' runtime type. MemberwiseClone copies only array references, so these two lines give
            ' the copy arrays of its own.
            copy.SyoteiWoundName = CType(Me.SyoteiWoundName.Clone(), String())
            copy.SyoteistartDate = CType(Me.SyoteistartDate.Clone(), String())
            Return copy
        End Function

    End Class

End Namespace
