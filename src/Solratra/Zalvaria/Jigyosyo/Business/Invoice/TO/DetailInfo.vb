' Holds one detail row of an invoice: the service codes, the main service's count and unitage, up
' to three public-expense slots, remark values, and copies of the care service and enterprise
' service records. Callers fill it through the setters, then call GetCSVData for a month to turn
' it into one CSV line in a fixed column order. GetCSVUnitage, GetRecapitulation and the
' IsSyoguKsn-style checks all read the care service, so SetCareService must be called before any
' of them. The user address decides the record's form. Empty or "000000" gives record kind "02"
' and no address column; any other value gives "14" and writes the address.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.[TO]
Imports Solratra.Zalvaria.Jigyosyo.Business.Master
Imports Solratra.Zalvaria.Jigyosyo.Util

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.[TO]


    Public Class DetailInfo
        Implements ICloneable
        ''' <summary>
        ''' 基本情報部
        ''' </summary>


        '' 明細連番
        Private detailSeq As Integer = 0
        '' サービス種類コード
        Private serviceKindCode As String = ""
        '' サービス項目コード
        Private serviceItemCode As String = ""

        ''レコード種類コード
        Private ReadOnly recordKindCode As String = "02"
        ' 単位数（アフター時に使用）
        Private unitage As Integer = 0


        ''@' ■ 明細情報部 ■
        '@' 利用回数
        Private serviceCount As Short = 0
        '@' 単位数
        Private serviceUnitage As Integer = 0
        '@' 公費利用回数
        Private publicExpenseCount() As Short = New Short(3) {}
        '@' 公費単位数
        Private publicExpenseServiceUnitage() As Integer = New Integer(3) {}
        '@' 日常生活継続加算
        Private recapitulationTime As String = ""
        '' 日付
        Private recapitulationDate As String = ""
        ''' <summary>
        ''' The public-expense arrays are declared with upper bound 3, so they have indices 0 to 3.
        ''' The CSV output reads only slots 1 to 3, which matches this count of 3.
        ''' </summary>
        Public Shared PublicExpenseMaxCount As Short = 3
        '@' 機材加算
        Private recapitulationWelfareTools As String = ""
        '@' 事業所サテライト加算
        Private recapitulationSatellite As String = ""
        '@' 割引率
        Private recapitulationDiscountRate As String = ""
        '@'移動
        Private recapitulationMultiFloorRoom As String = ""


        ''  集計情報部
        Private careService As CareService = Nothing
        '' 利用者負担額
        Private userCost As Integer = 0
        '' 利用者負担単価
        Private unitPrice As Integer = 0
        ''' <summary>
        ''' Drives both GetRecordKindCode and whether GetCSVData writes an address column, with
        ''' "000000" treated the same as empty.
        ''' </summary>
        Private userAddress As String = ""
        Private benefitRate As Integer = 0

        '自己依頼情報
        ''事業所サービス
        Private enterpriseService As EnterpriseService = Nothing


        '平均利用者負担額
        Private averageUserPrice As Double = 0
        'マイナス単位数（食事の利用単位数-講堂事等控除金額）
        Private minusUnitage As Long = 0

        Public Function GetDetailSeq() As Integer
            Return detailSeq
        End Function
        Public Function GetServiceKindCode() As String
            Return serviceKindCode
        End Function
        Public Function GetServiceItemCode() As String
            Return serviceItemCode
        End Function
        Public Function GetServiceCode() As String
            ' Concatenates the kind code and the item code with no separator. For example, kind
            ' "11" and item "2222" give "112222".
            Return Me.serviceKindCode & Me.serviceItemCode
        End Function

        ' レコード種類によって取得
        Public Function GetRecordKindCode() As String
            ' 自己作成の場合
            If Me.GetUserAddress.Equals("000000") OrElse Me.GetUserAddress.Equals(String.Empty) Then
                Return Me.recordKindCode
            End If
            ' Reached only for an address that is neither empty nor "000000". Such a record is
            ' written with kind "14" and carries the address column in GetCSVData.
            Return "14"

        End Function


        ' 単位数によって取得
        Public Function GetUnitage() As Integer
            ' This unitage is the value GetCSVUnitage prints and the divisor in the average-price
            ' calculation. serviceUnitage is the separate value written in the unitage columns.
            Return unitage
        End Function

        '回数によって取得
        Public Function GetServiceCount() As Short
            Return Me.serviceCount
        End Function
        ' 単位数によって取得
        Public Function GetServiceUnitage() As Integer
            Return Me.serviceUnitage
        End Function

        ''' <summary>
        ''' The slot number is an array index, so values outside 0 to 3 raise
        ''' IndexOutOfRangeException. The same applies to the matching getters and setters below.
        ''' </summary>
        Public Function GetPublicExpenseCount(ByVal no As Short) As Short
            Return Me.publicExpenseCount(no)
        End Function
        ' 単位数によって取得
        Public Function GetPublicExpenseServiceUnitage(ByVal no As Short) As Long
            ' The array holds Integer values, which are widened to the Long return type without
            ' loss.
            Return Me.publicExpenseServiceUnitage(no)
        End Function

        ' 緊急加算によって取得
        Public Function GetRecapitulationTime() As String
            Return recapitulationTime
        End Function
        Public Function GetRecapitulationDate() As String
            Return recapitulationDate
        End Function

        ' 福祉用具貸与加算によって取得
        Public Function GetRecapitulationWelfareTools() As String
            Return recapitulationWelfareTools
        End Function

        ' 割引率によって取得
        Public Function GetRecapitulationDiscountRate() As String
            Return recapitulationDiscountRate
        End Function

        Public Function GetRecapitulationMultiFloorRoom() As String
            Return recapitulationMultiFloorRoom
        End Function

        Public Function GetRecapitulationSatellite() As String
            Return recapitulationSatellite
        End Function

        ''' <summary>
        ''' Builds the remarks field by joining each non-empty remark value with "/" in a fixed
        ''' order. That order is: date (only when the remarks condition is "19"), multi-floor room,
        ''' satellite, time, date (for any other condition), welfare tools, then discount rate. For
        ''' example, condition "00", satellite "1", time "A" and discount "10" give "ST/A/10%".
        ''' </summary>
        Public Function GetRecapitulation() As String

            Dim ks As String = ""
            ' With remarks condition "19" the date moves to the front. The check at the end of the
            ' chain is its negation, so the date appears at most once.
            If "19".Equals(Me.careService.GetRemarksCondition()) Then
                If Not Me.recapitulationDate.Equals(String.Empty) Then
                    ks = Me.recapitulationDate
                End If
            End If
            If Not Me.recapitulationMultiFloorRoom.Equals(String.Empty) Then
                If ks.Equals(String.Empty) Then
                    ks = Me.recapitulationMultiFloorRoom
                Else
                    ks = ks & "/" & Me.recapitulationMultiFloorRoom
                End If
            End If
            If Not Me.recapitulationSatellite.Equals(String.Empty) Then
                If ks.Equals(String.Empty) Then
                    ' Any non-empty satellite value is written as the literal "ST", not as its own
                    ' text.
                    ks = "ST"
                Else
                    ks = ks & "/" & "ST"
                End If
            End If
            If Not Me.recapitulationTime.Equals(String.Empty) Then
                If ks.Equals(String.Empty) Then
                    ks = Me.recapitulationTime
                Else
                    ks = ks & "/" & Me.recapitulationTime
                End If
            End If
            ' Here the date is placed after the time instead of first.
            If Not "19".Equals(Me.careService.GetRemarksCondition()) Then
                If Not Me.recapitulationDate.Equals(String.Empty) Then
                    If ks.Equals(String.Empty) Then
                        ks = Me.recapitulationDate
                    Else
                        ks = ks & "/" & Me.recapitulationDate
                    End If
                End If
            End If
            If Not Me.recapitulationWelfareTools.Equals(String.Empty) Then
                If ks.Equals(String.Empty) Then
                    ks = Me.recapitulationWelfareTools
                Else
                    ks = ks & "/" & Me.recapitulationWelfareTools
                End If
            End If
            If Not Me.recapitulationDiscountRate.Equals(String.Empty) Then
                If ks.Equals(String.Empty) Then
                    ' A percent sign is appended to the discount rate, so "10" is written as
                    ' "10%".
                    ks = Me.recapitulationDiscountRate & "%"
                Else
                    ks = ks & "/" & Me.recapitulationDiscountRate & "%"
                End If
            End If

            Return ks
        End Function

        Public Function GetCareService() As CareService
            Return Me.careService
        End Function

        Public Function GetUserAddress() As String
            Return Me.userAddress
        End Function
        Public Function GetBenefitRate() As Integer
            Return Me.benefitRate
        End Function
        Public Function GetUnitPrice() As Integer
            Return unitPrice
        End Function
        Public Function GetUserCost() As Integer
            Return userCost
        End Function
        Public Function GetEnterpriseService() As EnterpriseService
            Return Me.enterpriseService
        End Function
        ' 明細連番Set
        Public Sub SetDetailSeq(ByVal detailSeq As Integer)
            Me.detailSeq = detailSeq
        End Sub

        ' サービス種類コードSet
        Public Sub SetServiceKindCode(ByVal servicekindcode As String)
            Me.serviceKindCode = servicekindcode
        End Sub

        ' サービス項目コードSet
        Public Sub SetServiceItemCode(ByVal serviceitemcode As String)
            Me.serviceItemCode = serviceitemcode
        End Sub
        ' 単位数によってSet
        Public Sub SetUnitage(ByVal unitage As Integer)
            Me.unitage = unitage
        End Sub
        Public Sub SetServiceCount(ByVal serviceCount As Short)
            Me.serviceCount = serviceCount
        End Sub
        ' 単位数によってSet
        Public Sub SetServiceUnitage(ByVal serviceunitage As Integer)
            Me.serviceUnitage = serviceunitage
        End Sub

        Public Sub SetPublicExpenseCount(ByVal peCount As Short, ByVal no As Short)
            Me.publicExpenseCount(no) = peCount
        End Sub
        ' 単位数によってSet
        Public Sub SetPublicExpenseServiceUnitage(ByVal peServiceUnitage As Integer, ByVal no As Short)
            Me.publicExpenseServiceUnitage(no) = peServiceUnitage
        End Sub

        ' 日中加算によってSet
        Public Sub SetRecapitulationTime(ByVal recapitulationtime As String)
            Me.recapitulationTime = recapitulationtime
        End Sub

        ' 夜間加算加算によってSet
        Public Sub SetRecapitulationDate(ByVal recapitulationDate As String)
            Me.recapitulationDate = recapitulationDate
        End Sub

        ' 機材加算によってSet
        Public Sub SetRecapitulationWelfareTools(ByVal recapitulationWelfareTools As String)
            Me.recapitulationWelfareTools = recapitulationWelfareTools
        End Sub

        ' 事業所サテライト加算によってSet
        Public Sub SetRecapitulationSatellite(ByVal recapitulationSatellite As String)
            Me.recapitulationSatellite = recapitulationSatellite
        End Sub


        ' 割引率によってSet
        Public Sub SetRecapitulationDiscountRate(ByVal recapitulationDiscountRate As String)
            Me.recapitulationDiscountRate = recapitulationDiscountRate
        End Sub
        Public Sub SetrecapitulationMultiFloorRoom(ByVal recapitulationMultiFloorRoom As String)
            Me.recapitulationMultiFloorRoom = recapitulationMultiFloorRoom
        End Sub

        ' サービスSet
        Public Sub SetCareService(ByVal careService As CareService)
            ' Stores a clone, so later changes to the caller's object do not reach this detail.
            ' Passing Nothing raises a NullReferenceException on the Clone call.
            Me.careService = DirectCast(careService.Clone(), CareService)
        End Sub
        Public Sub SetUserAddress(ByVal userAddress As String)
            Me.userAddress = userAddress
        End Sub

        Public Sub SetBenefitRate(ByVal benefitRate As Integer)
            Me.benefitRate = benefitRate
        End Sub
        ' 利用者負担単価によってSet
        Public Sub SetUnitPrice(ByVal unitPrice As Integer)
            Me.unitPrice = unitPrice
        End Sub
        ' 利用者負担額によってSet
        Public Sub SetUserCost(ByVal userCost As Integer)
            Me.userCost = userCost
        End Sub

        '事業所サービスのset/get
        Public Sub SetEnterpriseService(ByVal EnterpriseService As EnterpriseService)
            ' Keeps its own copy in the same way as SetCareService. A Nothing argument fails on
            ' Clone.
            Me.enterpriseService = DirectCast(EnterpriseService.Clone(), EnterpriseService)
        End Sub

        ''' <summary>
        ''' Writes, in order: kind code, item code, and unitage (possibly blank). Then the service
        ''' count and three public-expense counts, then the service unitage and three public-expense
        ''' unitages. Then the address (only for records that are not self-made), and finally the
        ''' remarks field through ToEndCSV. The style number defaults to "7111".
        ''' </summary>
        Public Function GetCSVData(ByVal yyyymm As String, Optional ByVal styleNo As String = "7111") As String
            Dim sb As New System.Text.StringBuilder

            sb.Append(CSVUtil.ToCSV(Me.serviceKindCode))
            sb.Append(CSVUtil.ToCSV(Me.serviceItemCode))

            Dim serviceKind As ServiceKind = ServiceKindMaster.GetInstance().GetServiceKind(Me.serviceKindCode, yyyymm)


            ' 単位数の出力
            sb.Append(CSVUtil.ToCSV(Me.GetCSVUnitage))

            '回数
            sb.Append(CSVUtil.ToCSVZero(Me.serviceCount))
            sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseCount(1)))
            ' When isSo is true for the style, slots 2 and 3 are written as empty fields instead
            ' of zeros, so the column count stays the same.
            If BasicInfo.isSo(styleNo) Then
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseCount(2)))
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseCount(3)))
            End If
            '単位数
            sb.Append(CSVUtil.ToCSVZero(Me.serviceUnitage))
            sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseServiceUnitage(1)))
            If BasicInfo.isSo(styleNo) Then
                sb.Append(CSVUtil.ToCSV(String.Empty))
                sb.Append(CSVUtil.ToCSV(String.Empty))
            Else
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseServiceUnitage(2)))
                sb.Append(CSVUtil.ToCSVZero(Me.publicExpenseServiceUnitage(3)))
            End If

            ' 自己作成以外の場合
            If Not Me.GetUserAddress.Equals("000000") AndAlso
               Not Me.GetUserAddress.Equals(String.Empty) Then
                ' Because this column is conditional, kind "14" rows have one more field than kind
                ' "02" rows, and the remarks field shifts right by one.
                sb.Append(CSVUtil.ToCSV(Me.GetUserAddress()))
            End If
            ' ToEndCSV is used for the final field only, presumably to close the line differently
            ' from the ToCSV fields before it.
            sb.Append(CSVUtil.ToEndCSV(Me.GetRecapitulation()))
            Return sb.ToString()
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone copies field values only. The clone therefore shares the four-slot
            ' arrays and the careService and enterpriseService objects with the original. A
            ' SetPublicExpenseCount on either copy changes both.
            Return Me.MemberwiseClone()
        End Function


        ''' <summary>
        ''' Returns blank when the care service's kind code is not "AF" and its unitage type is 05,
        ''' 06, 07, 09 or 13. Otherwise it returns the unitage as text. For example, kind "AF" with
        ''' type "05" still prints the unitage, while kind "11" with type "05" prints nothing.
        ''' </summary>
        Public Function GetCSVUnitage() As String

            If Not Me.careService.GetServiceKindCode().Equals("AF") Then
                Select Case Me.careService.GetUnitageType()
                    Case "05", "06", "07", "13", "09"
                        Return String.Empty
                End Select
            End If

            Return Me.unitage.ToString()

        End Function

        ''' <summary>
        ''' 障害者支援施設の利用者であるか
        ''' </summary>
        ''' <returns>True 利用者である</returns>
        Public Function IsSyoguKsn() As Boolean
            ' This and the two checks below return the care service's own flags, so they require
            ' SetCareService to have been called first.
            Return careService.IsSyoguksn
        End Function
        ''' <summary>
        ''' サービス種類コードから判断して食費の利用者であるか
        ''' </summary>
        ''' <returns>True 食費である</returns>
        Public Function IsFacilityTypeSyoguksnByServiceKindCode() As Boolean
            Return careService.IsFacilityTypeSyoguksnByServiceKindCode
        End Function
        ''' <summary>
        ''' 施設サービスコードコードから判断して食費の利用者であるか
        ''' </summary>
        ''' <returns>True 食費である</returns>
        Public Function IsFacilityTypeSyoguksnByFacilityType() As Boolean
            Return careService.IsFacilityTypeSyoguksnByFacilityType
        End Function
        ''' <summary>
        '''平均利用者負担額set
        ''' </summary>
        Public Sub SetaverageUserPrice(ByVal averageUserPrice As Double)
            ' A value stored here is replaced on the next GetaverageUserPriceDouble call whenever
            ' unitage is non-zero. When unitage is zero, that getter returns 0 and ignores this
            ' value.
            Me.averageUserPrice = averageUserPrice
        End Sub
        ''' <summary>
        '''平均利用者負担額使う時
        ''' </summary>
        Public Function GetaverageUserPriceDouble() As Double

            ' Recomputes the average on each call instead of returning the stored field.
            Return CalcAverageUserPriceDouble()

        End Function
        ''' <summary>
        ''' 平均利用者負担額の計算
        ''' </summary>
        ''' <returns>利用者負担単位[計算する]/0[計算できない]</returns>
        Private Function CalcAverageUserPriceDouble() As Double

            '単位数が正常
            If Me.unitage <> 0 Then
                ' In Visual Basic, "/" on two Integers performs floating-point division, so the
                ' fraction is kept. For example, a userCost of 1000 and a unitage of 3 give
                ' 333.333…, which is also cached in the field.
                Me.averageUserPrice = Me.userCost / Me.unitage
                Return Me.averageUserPrice
            End If
            ' A zero unitage returns 0 and leaves the field unchanged, avoiding an Infinity or NaN
            ' result from dividing by zero.
            Return 0

        End Function
        ''' <summary>
        '''マイナス単位数のget
        ''' </summary>
        Public Function GetMinusUnitage() As Long
            Return Me.minusUnitage
        End Function
        ''' <summary>
        '''マイナス単位数のset
        ''' </summary>
        Public Sub SetMinusUnitage(ByVal minusUnitage As Long)
            Me.minusUnitage = minusUnitage
        End Sub

    End Class
End Namespace
