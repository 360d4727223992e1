Imports System.Text
Imports Business.Util

Namespace Business.Invoice.TO
    ''' <summary>
    ''' One specific-treatment line. In the per-programme arrays, slot 0 is the insurance benefit
    ''' and slots 1-3 are the public programmes. Each array has four slots, so an index outside 0-3
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Class SpecificConsultation
        Implements System.ICloneable

        '連番
        Private seqNo As Short = 0
        '名称
        Private woundName As String = ""
        '識別番号
        Private identificationNo As String = ""
        '月齢
        Private unitage As Integer = 0
        '件数
        Private serviceCount As Short = 0
        '請求額
        Private serviceUnitage As Long = 0
        '請求額内訳(各公費ごと)
        Private publicExpenseCount() As Short = New Short(3) {}
        Private publicExpenseServiceUnitage() As Long = New Long(3) {}
        '摘要
        Private recapitulation As String = ""
        ''' <summary>
        ''' The count-limit and required-remarks checks in SpecificConsultationInvoice read this
        ''' master. It stays Nothing until SetMedicalCare is called.
        ''' </summary>
        Private medicalCare As Business.Master.TO.MedicalCare = Nothing

        ''' <summary>
        ''' インスタンスの生成を行います
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            Dim i As Integer
            For i = 0 To 3
                publicExpenseCount(i) = 0
                publicExpenseServiceUnitage(i) = 0
            Next
        End Sub

        ''' <summary>
        ''' 連番を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSeqNo() As Short
            Return Me.seqNo
        End Function
        ''' <summary>
        ''' 名称を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetWoundName() As String
            Return Me.woundName
        End Function
        ''' <summary>
        ''' 識別番号を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetIdentificationNo() As String
            Return Me.identificationNo
        End Function
        ''' <summary>
        ''' 月齢を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetUnitage() As Integer
            Return Me.unitage
        End Function
        ''' <summary>
        ''' 件数を取得します
        ''' </summary>
        ''' <returns>件数</returns>
        ''' <remarks></remarks>
        Public Function GetServiceCount() As Short
            Return Me.serviceCount
        End Function
        ''' <summary>
        ''' 費用額を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetServiceUnitage() As Long
            Return Me.serviceUnitage
        End Function
        ''' <summary>
        ''' 公費負担医療ごとの件数を取得します。0:保険給付 1-3:公費負担医療の順に取得します。
        ''' </summary>
        ''' <param name="no">0:保険給付 1-N:公費負担医療の順に指定します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseCount(ByVal no As Short) As Short
            Return Me.publicExpenseCount(no)
        End Function
        ''' <summary>
        ''' 公費負担医療ごとの請求額を取得します。0:保険給付 1-3:公費負担医療の順に取得します。
        ''' </summary>
        ''' <param name="no">0:保険給付 1-N:公費負担医療の順に指定します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPublicExpenseServiceUnitage(ByVal no As Short) As Long
            Return Me.publicExpenseServiceUnitage(no)
        End Function
        ''' <summary>
        ''' 摘要を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetRecapitulation() As String
            Return Me.recapitulation
        End Function
        ''' <summary>
        ''' 医療行為マスタ(医療行為名、単価、摘要欄の記載内容等)を取得します
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMedicalCare() As Business.Master.TO.MedicalCare
            Return Me.medicalCare
        End Function

        ''' <summary>
        ''' 連番を設定します
        ''' </summary>
        ''' <param name="seqNo">連番</param>
        ''' <remarks></remarks>
        Public Sub SetSeqNo(ByVal seqNo As Short)
            Me.seqNo = seqNo
        End Sub
        ''' <summary>
        ''' 名称を設定します
        ''' </summary>
        ''' <param name="woundName">名称</param>
        ''' <remarks></remarks>
        Public Sub SetWoundName(ByVal woundName As String)
            Me.woundName = woundName
        End Sub
        ''' <summary>
        ''' 識別番号を設定します
        ''' </summary>
        ''' <param name="identificationNo">識別番号</param>
        ''' <remarks></remarks>
        Public Sub SetIdentificationNo(ByVal identificationNo As String)
            Me.identificationNo = identificationNo
        End Sub
        ''' <summary>
        ''' 月齢を設定します
        ''' </summary>
        ''' <param name="unitage">月齢</param>
        ''' <remarks></remarks>
        Public Sub SetUnitage(ByVal unitage As Integer)
            Me.unitage = unitage
        End Sub
        ''' <summary>
        ''' 件数を設定します
        ''' </summary>
        ''' <param name="serviceCount">件数</param>
        ''' <remarks></remarks>
        Public Sub SetServiceCount(ByVal serviceCount As Short)
            Me.serviceCount = serviceCount
        End Sub
        ''' <summary>
        ''' 費用額を設定します
        ''' </summary>
        ''' <param name="serviceunitage">費用額</param>
        ''' <remarks></remarks>
        Public Sub SetServiceUnitage(ByVal serviceunitage As Long)
            Me.serviceUnitage = serviceunitage
        End Sub
        ''' <summary>
        '''   公費負担医療ごとの件数を設定します。0:保険給付 1-3:公費負担医療の順に取得します。
        ''' </summary>
        ''' <param name="peCount">件数</param>
        ''' <param name="no">0:保険給付 1-N:公費負担医療の順に指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseCount(ByVal peCount As Short, ByVal no As Short)
            Me.publicExpenseCount(no) = peCount
        End Sub
        ''' <summary>
        ''' 公費負担医療ごとの請求額を設定します。0:保険給付 1-3:公費負担医療の順に取得します。
        ''' </summary>
        ''' <param name="peServiceUnitage">請求額</param>
        ''' <param name="no">0:保険給付 1-N:公費負担医療の順に指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPublicExpenseServiceUnitage(ByVal peServiceUnitage As Long, ByVal no As Short)
            Me.publicExpenseServiceUnitage(no) = peServiceUnitage
        End Sub
        ''' <summary>
        ''' 摘要を設定します
        ''' </summary>
        ''' <param name="recapitulation">摘要</param>
        ''' <remarks></remarks>
        Public Sub SetRecapitulation(ByVal recapitulation As String)
            Me.recapitulation = recapitulation
        End Sub
        ''' <summary>
        ''' 医療行為マスタ(医療行為名、単価、摘要欄の記載内容等)を設定します
        ''' </summary>
        ''' <param name="medicalCare">医療行為マスタ</param>
        ''' <remarks></remarks>
        Public Sub SetMedicalCare(ByVal medicalCare As Business.Master.TO.MedicalCare)
            Me.medicalCare = medicalCare
        End Sub

        ''' <summary>
        ''' この特定診療の請求内容情報(詳細)をCSV形式のデータに変換します
        ''' </summary>
        ''' <returns>特定診療の請求内容情報(詳細)のCSV形式のデータ</returns>
        ''' <remarks></remarks>
        Public Function GetCSVData() As String

            ' Detail form of the line. The sequence is written as two digits, so 3 becomes "03"
            ' and values of 100 or more keep every digit. Slot 0 (the insurance benefit) is not
            ' written, and every partial-payment field is left empty; the overload taking totals
            ' fills them.
            Dim sb As New StringBuilder

            '連番
            sb.Append(CSVUtil.ToCSV(Me.seqNo.ToString("00")))
            '品名・対象者・診療内容名
            sb.Append(CSVUtil.ToCSV(Me.woundName))
            '基準額等の区分
            Dim len As Integer = Me.identificationNo.Length
            ' Only a four-character identification number yields a value, namely its last two
            ' characters, so "ABCD" gives "CD". Any other length, including empty, leaves the
            ' field empty.
            If len.Equals(4) Then
                sb.Append(CSVUtil.ToCSV(Me.identificationNo.Substring(2, 2)))
            Else
                sb.Append(CSVUtil.ToCSV(String.Empty))
            End If
            '入院時の月齢
            sb.Append(CSVUtil.ToCSVZero(Me.unitage))
            '件数（保険給付合計）
            sb.Append(CSVUtil.ToCSVZero(Me.serviceCount))
            '費用額（保険給付合計）
            sb.Append(CSVUtil.ToCSVZero(Me.serviceUnitage))
            '一部負担金等合計
            sb.Append(CSVUtil.ToCSV(String.Empty))
            '公費負担医療の内訳
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '件数
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseCount(i)))
                '費用額
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseServiceUnitage(i)))
                '一部負担金
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Next
            '摘要
            sb.Append(CSVUtil.ToEndCSV(Me.recapitulation))

            Return sb.ToString

        End Function

        ''' <summary>
        ''' Summary form of the line. The partial-payment total and the per-programme partial
        ''' payments come from the arguments. publicExpenseTotal needs at least four elements
        ''' because indexes 1-3 are read; element 0 is ignored.
        ''' </summary>
        Public Function GetCSVData(ByVal total As Long, ByVal publicExpenseTotal() As Long) As String

            ' The sequence field is the number 99 written through ToCSVZero instead of seqNo. The
            ' detail form writes a formatted string there.
            Dim sb As New StringBuilder

            '連番
            '特定療養費が一つの明細から構成されることを示すコード
            sb.Append(CSVUtil.ToCSVZero(99))
            '品名・対象者・診療内容名
            sb.Append(CSVUtil.ToCSV(Me.woundName))
            '基準額等の区分
            Dim len As Integer = Me.identificationNo.Length
            ' Same rule as the detail form: only a four-character identification number gives its
            ' last two characters.
            If len.Equals(4) Then
                sb.Append(CSVUtil.ToCSV(Me.identificationNo.Substring(2, 2)))
            Else
                sb.Append(CSVUtil.ToCSV(String.Empty))
            End If
            '入院時の月齢
            sb.Append(CSVUtil.ToCSVZero(Me.unitage))
            '件数（保険給付合計）
            sb.Append(CSVUtil.ToCSVZero(Me.serviceCount))
            '費用額（保険給付合計）
            sb.Append(CSVUtil.ToCSVZero(Me.serviceUnitage))
            '一部負担金等合計
            sb.Append(CSVUtil.ToCSVZero(total))
            '公費負担医療の内訳
            For i As Short = 1 To DetailInfo.PublicExpenseMaxCount
                '件数
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseCount(i)))
                '費用額
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseServiceUnitage(i)))
                '一部負担金
                sb.Append(CSVUtil.ToCSVZero(publicExpenseTotal(i)))
            Next
            '摘要
            sb.Append(CSVUtil.ToEndCSV(Me.recapitulation))

            Return sb.ToString

        End Function

        ''' <summary>
        ''' オブジェクトの複製を作成します
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies references. The clone gets its own copies of both
            ' per-programme arrays and shares the MedicalCare object with the source.
            Dim copy As SpecificConsultation = CType(Me.MemberwiseClone(), SpecificConsultation)
            copy.publicExpenseCount = CType(Me.publicExpenseCount.Clone(), Short())
            copy.publicExpenseServiceUnitage = CType(Me.publicExpenseServiceUnitage.Clone(), Long())
            Return copy
        End Function

    End Class
End Namespace
