' Formats one detail line of a summary sheet as a CSV row. The class extends the shared invoice
' detail with a recapitulation symbol, which is written as the last field. GetCSVData reads the
' inherited service, count and unitage values in a fixed column order. The style number decides
' whether the second and third public expense columns carry values or stay blank.
Imports Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO
Imports Solratra.Zalvaria.Jigyosyo.Business.Master
Imports Solratra.Zalvaria.Jigyosyo.Util

Namespace Solratra.Zalvaria.Jigyosyo.Business.Benefit.TO

    ''' <summary>
    ''' 総括票に含まれる明細情報
    ''' </summary>
    ''' <remarks></remarks>
    Public Class InvoiceSevenDetailInfoSOConsult
        Inherits Invoice.TO.DetailInfo

#Region "プロパティ"

        ''' <summary>
        ''' 要約記号(K/I/T/空白)
        ''' </summary>
        ''' <remarks></remarks>
        Private recapitulation As String

#End Region

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Starts empty, so GetCSVData writes an empty final field when SetRecapitulation is
            ' never called.
            Me.recapitulation = String.Empty
        End Sub

        ''' <summary>
        ''' 要約記号を返す
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetRecapitulation() As String
            Return recapitulation
        End Function

        ''' <summary>
        ''' 要約記号を設定する
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetRecapitulation(ByVal recapitulation As String)
            Me.recapitulation = recapitulation
        End Sub

        ''' <summary>
        ''' CSVデータを作成する
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetCSVData(ByVal yyyymm As String, Optional ByVal styleNo As String = "7111") As String
            ' Columns are written in this order: kind code, item code, unit, count, public counts
            ' 1 to 3, service unitage, public unitages 1 to 3, optional address, recapitulation.
            ' Reordering the appends changes the file layout that readers of the row depend on.
            Dim csvData As New System.Text.StringBuilder

            '　サービス種類コード
            csvData.Append(CSVUtil.ToCSV(Me.GetServiceKindCode()))
            '　サービス項目コード
            csvData.Append(CSVUtil.ToCSV(Me.GetServiceItemCode()))
            '　サービス種類取得
            Dim serviceKindObj As ServiceKind = ServiceKindMaster.GetInstance().GetServiceKind(Me.GetServiceKindCode(), yyyymm)
            '　単位
            csvData.Append(CSVUtil.ToCSV(Me.GetCSVUnitage))
            '　回数
            csvData.Append(CSVUtil.ToCSVZero(Me.GetServiceCount))
            '　公費回数1
            csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseCount(1)))
            '　公費回数2
            If BasicInfo.isSo(styleNo) Then  ' 所内総括票
                ' When BasicInfo.isSo is true for styleNo (the default is "7111"), slots 2 and 3
                ' are still written, but as empty fields. The row keeps the same column count as
                ' the other style.
                csvData.Append(CSVUtil.ToCSV(String.Empty))
                '　公費回数3
                csvData.Append(CSVUtil.ToCSV(String.Empty))
            Else
                csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseCount(2)))
                '　公費回数3
                csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseCount(3)))
            End If
            '　サービス単位数
            csvData.Append(CSVUtil.ToCSVZero(Me.GetServiceUnitage()))
            '　公費対象単位数1
            csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseServiceUnitage(1)))
            '　公費対象単位数2
            If BasicInfo.isSo(styleNo) Then ' 所内総括票
                ' Same style switch as for the counts, so both public expense groups stay blank
                ' together on the summary style.
                csvData.Append(CSVUtil.ToCSV(String.Empty))
                '　公費対象単位数3
                csvData.Append(CSVUtil.ToCSV(String.Empty))
            Else
                csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseServiceUnitage(2)))
                '　公費対象単位数3
                csvData.Append(CSVUtil.ToCSVZero(Me.GetPublicExpenseServiceUnitage(3)))
            End If
            ' 　介護予防サービス給付発生地
            If Me.GetUserAddress.Equals("000000") = False AndAlso Me.GetUserAddress.Equals(String.Empty) = False Then
                csvData.Append(CSVUtil.ToCSV(Me.GetUserAddress))
            End If
            '　要約記号
            csvData.Append(CSVUtil.ToEndCSV(Me.GetRecapitulation()))

            Return csvData.ToString
        End Function

    End Class

End Namespace
