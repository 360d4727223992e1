' Holds one special-consultation line and writes it as a CSV fragment. Besides seqNo, name,
' identification number, unit, count and total units, it keeps a count and a unit total for each
' public expense. These sit in two four-slot arrays indexed 0 to 3, and only slots 1 to 3 appear
' in the CSV. The parameterless GetCSVData writes a detail line with its own seqNo and blank total
' columns. The overload writes seqNo 99 and fills the total columns from its arguments. Clone
' copies both arrays, so a clone can be edited on its own.
Imports Solratra.Zalvaria.Jigyosyo.Util.CSVUtil
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' 特定診療費情報を格納するクラス
    ''' </summary>
    Public Class SpecificConsultation
        Implements ICloneable

        Private seqNo As Short = 0 '26-28,390-392 連番
        Private woundName As String = "" '33,397 診療名
        Private identificationNo As String = "" '34,398 識別番号(マスタより取得)
        Private unitage As Integer = 0 '35,399 単位
        Private serviceCount As Short = 0 '36,400 回数
        Private serviceUnitage As Long = 0 '37,401 単位数(36*35)
        ''' <summary>
        ''' Four slots, 0..3. Callers index them directly through the no argument of the get and set
        ''' methods.
        ''' </summary>
        Private publicExpenseCount() As Short = New Short(3) {} '38-40,42-44,46-48,402-414,416-418,420-422,48-50,52-54,56-58,420-422,424-426,428-430 公１
        Private publicExpenseServiceUnitage() As Long = New Long(3) {} '41,45,49,423,427,431 単位数合計(数値の単位数(38/42/46/50)×回数)
        Private recapitulation As String = "" '59,439 摘要
        ''' <summary>
        ''' Clone shares this object rather than copying it. SpecificConsultationInvoice's checks
        ''' cast it to Master.TO.Service.
        ''' </summary>
        Private medicalCare As Master.TO.MedicalCare = Nothing

        Sub New()
            Dim i As Integer = 0
            ' The Do…Loop Until runs for i = 0 through 3, covering every slot of both arrays.
            Do

                publicExpenseCount(i) = 0
                publicExpenseServiceUnitage(i) = 0
                i += 1
            Loop Until i > 3
        End Sub


        Public Function GetSeqNo() As Short
            Return seqNo
        End Function

        Public Function GetWoundName() As String
            Return woundName
        End Function

        Public Function GetIdentificationNo() As String
            Return identificationNo
        End Function

        Public Function GetUnitage() As Integer
            Return unitage
        End Function

        Public Function GetServiceCount() As Short
            Return serviceCount
        End Function

        Public Function GetServiceUnitage() As Long
            Return serviceUnitage
        End Function

        Public Function GetPublicExpenseCount(ByVal no As Short) As Short
            ' no is the array index itself, so valid values are 0 to 3. Any other value raises
            ' IndexOutOfRangeException.
            Return publicExpenseCount(no)
        End Function

        Public Function GetPublicExpenseServiceUnitage(ByVal no As Short) As Long
            ' Uses the same 0 to 3 index range as GetPublicExpenseCount.
            Return publicExpenseServiceUnitage(no)
        End Function

        Public Function GetRecapitulation() As String
            Return recapitulation
        End Function

        Public Function GetMedicalCare() As Master.TO.MedicalCare
            Return medicalCare
        End Function

        '銀Setメソッド
        Public Sub SetSeqNo(ByVal seqNo As Short)
            Me.seqNo = seqNo
        End Sub

        Public Sub SetWoundName(ByVal woundName As String)
            Me.woundName = woundName
        End Sub

        Public Sub SetIdentificationNo(ByVal identificationNo As String)
            Me.identificationNo = identificationNo
        End Sub

        Public Sub SetUnitage(ByVal unitage As Integer)
            Me.unitage = unitage
        End Sub

        Public Sub SetServiceCount(ByVal serviceCount As Short)
            Me.serviceCount = serviceCount
        End Sub

        Public Sub SetServiceUnitage(ByVal serviceunitage As Long)
            Me.serviceUnitage = serviceunitage
        End Sub

        Public Sub SetPublicExpenseCount(ByVal peCount As Short, ByVal no As Short)
            ' no is the slot index, so the same 0 to 3 range applies when writing.
            publicExpenseCount(no) = peCount
        End Sub

        Public Sub SetPublicExpenseServiceUnitage(ByVal peServiceUnitage As Long, ByVal no As Short)
            publicExpenseServiceUnitage(no) = peServiceUnitage
        End Sub

        Public Sub SetRecapitulation(ByVal recapitulation As String)
            Me.recapitulation = recapitulation
        End Sub

        Public Sub SetMedicalCare(ByVal medicalCare As Master.TO.MedicalCare)
            Me.medicalCare = medicalCare
        End Sub

        '★★★set,getの間の機能に影響を及ぼす場合は要注意★★★
        Public Function GetCSVData() As String

            ' SeqNo is padded to two digits: 3 becomes "03" and 12 stays "12". Values of 100 or
            ' more keep all their digits.
            Dim value As New System.Text.StringBuilder

            '26-28, 390-392	連番
            value.Append(ToCSV(seqNo.ToString("00")))

            '33, 397	診療名
            value.Append(ToCSV(woundName))

            '34, 398	識別番号(マスタより取得)
            If identificationNo.Length.Equals(4) Then
                ' Only a four-character identification number is written, and only its last two
                ' characters: "1234" gives "34". Any other length gives an empty field.
                value.Append(ToCSV(identificationNo.Substring(2, 2)))
            Else
                value.Append(ToCSV(String.Empty))
            End If

            '35, 399	単位
            value.Append(ToCSVZero(unitage))

            '36, 400	回数
            value.Append(ToCSVZero(serviceCount))

            '37, 401	単位数(36*35)
            value.Append(ToCSVZero(serviceUnitage))

            '合計の単位なので配列に保持していない
            '41, 421	合計
            value.Append(ToCSV(String.Empty))

            ' Slots 1 to 3 each add three fields (count, unit total and an empty total), nine
            ' fields in all. Slot 0 is never written.
            Dim i As Short = 1
            Do
                '[i], 402,406,410,414, 422,426,430 単位数(摘要を入力) 
                value.Append(ToCSVZero(publicExpenseCount(i)))

                '[i], 403,407,411,415, 423,427,431	単位数合計(数値の単位数(38/42/46/50)×回数)
                value.Append(ToCSVZero(publicExpenseServiceUnitage(i)))

                '合計の単位なので配列に保持していない
                '[i+1], 405,409,413,417, 425,429,433	合計
                value.Append(ToCSV(String.Empty))

                i += 1
            Loop While i <= 3

            '59, 439	摘要
            value.Append(ToEndCSV(recapitulation))

            Return value.ToString
        End Function

        '2012/08/28 ADD START
        '★★★set,getの間の機能に影響を及ぼす場合は要注意★★★
        Public Function GetCSVData(ByVal total As Long, ByVal publicExpenseTotal() As Long) As String

            ' Same column layout as GetCSVData(), but the seqNo column is the fixed value 99 and
            ' the total columns carry the arguments.
            Dim value As New System.Text.StringBuilder

            '26-28, 390-392	連番
            value.Append(ToCSVZero(99))

            '33, 397	診療名
            value.Append(ToCSV(woundName))

            '34, 398	識別番号(マスタより取得)
            If identificationNo.Length.Equals(4) Then
                value.Append(ToCSV(identificationNo.Substring(2, 2)))
            Else
                value.Append(ToCSV(String.Empty))
            End If

            '35, 399	単位
            value.Append(ToCSVZero(unitage))

            '36, 400	回数
            value.Append(ToCSVZero(serviceCount))

            '37, 401	単位数(36*35)
            value.Append(ToCSVZero(serviceUnitage))

            '41, 421	合計
            value.Append(ToCSVZero(total))

            ' publicExpenseTotal is read at indices 1 to 3, so the caller's array needs at least
            ' four elements.
            Dim i As Short = 1
            Do
                '[i], 402,406,410,414, 422,426,430 単位数(摘要を入力) 
                value.Append(ToCSVZero(publicExpenseCount(i)))

                '[i], 403,407,411,415, 423,427,431	単位数合計(数値の単位数(38/42/46/50)×回数)
                value.Append(ToCSVZero(publicExpenseServiceUnitage(i)))

                '[i+1], 405,409,413,417, 425,429,433	合計
                value.Append(ToCSVZero(publicExpenseTotal(i)))

                i += 1
            Loop While i <= 3

            '59, 439	摘要
            value.Append(ToEndCSV(recapitulation))

            Return value.ToString
        End Function
        '2012/08/28 ADD END

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Shallow copy, except that the two public-expense arrays are copied; medicalCare is shared.
            ' SetPublicExpenseCount or SetPublicExpenseServiceUnitage on a clone therefore does not
            ' change the object it came from.
            Dim copy As SpecificConsultation = CType(Me.MemberwiseClone(), SpecificConsultation)
            copy.publicExpenseCount = CType(publicExpenseCount.Clone(), Short())
            copy.publicExpenseServiceUnitage = CType(publicExpenseServiceUnitage.Clone(), Long())
            Return copy
        End Function
    End Class
End Namespace
