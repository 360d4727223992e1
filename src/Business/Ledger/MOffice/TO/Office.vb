Namespace Business.Ledger.MOffice.TO
''' <summary>
''' 事業所情報クラス
''' </summary>
Public Class Office

    '事業所番号
    Private officeNo As String = ""

    '事業所名
    Private officeName As String = ""

    '事業所区分(2:基準該当)
    Private businessOfficeType As String = ""

    '事業所サービス
    Private ReadOnly officeServices As New List(Of OfficeService)

    ''' <summary>
    ''' 事業所番号を返す。
    ''' </summary>
    Public Function GetOfficeNo() As String
        Return officeNo
    End Function

    ''' <summary>
    ''' 事業所番号を設定する。
    ''' </summary>
    Public Sub SetOfficeNo(ByVal officeNo As String)
        Me.officeNo = officeNo
    End Sub

    ''' <summary>
    ''' 事業所名を返す。
    ''' </summary>
    Public Function GetOfficeName() As String
        Return officeName
    End Function

    ''' <summary>
    ''' 事業所名を設定する。
    ''' </summary>
    Public Sub SetOfficeName(ByVal officeName As String)
        Me.officeName = officeName
    End Sub

    ''' <summary>
    ''' 事業所区分を返す。
    ''' </summary>
    Public Function GetBusinessOfficeType() As String
        Return businessOfficeType
    End Function

    ''' <summary>
    ''' 事業所区分を設定する。
    ''' </summary>
    Public Sub SetBusinessOfficeType(ByVal businessOfficeType As String)
        Me.businessOfficeType = businessOfficeType
    End Sub

    ''' <summary>
    ''' 事業所サービスを追加する。
    ''' </summary>
    Public Sub AddOfficeService(ByVal officeService As OfficeService)
        ' Services are kept in call order, which is the OfficeService.csv row order when
        ' OfficeLedger fills them; that order decides which one GetOfficeService returns when
        ' kinds repeat.
        officeServices.Add(officeService)
    End Sub

    ''' <summary>
    ''' 年月に有効で、サービス種類がその様式で請求できる事業所サービスの一覧を返す。
    ''' </summary>
    Public Function GetOfficeServices(ByVal yyyymm As String, ByVal styleNo As String) As IList
        ' Months are compared as ordinal text, which orders YYYYMM correctly only when both have
        ' six digits; e.g. StartYm 202304 and EndYm 202503 keep 202404. An empty EndYm sorts below
        ' any month, so such a service never passes here. The service is also dropped when
        ' ServiceKindMaster has no kind for the code, month and style.
        Return New ArrayList(officeServices.FindAll(Function(service) _
            String.CompareOrdinal(service.GetStartYm(), yyyymm) <= 0 AndAlso String.CompareOrdinal(yyyymm, service.GetEndYm()) <= 0 AndAlso _
            Master.ServiceKindMaster.GetInstance().GetServiceKind(service.GetServiceKindCode(), yyyymm, styleNo) IsNot Nothing))
    End Function

    ''' <summary>
    ''' 年月に有効なサービス種類の事業所サービスを返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetOfficeService(ByVal serviceKindCode As String, ByVal yyyymm As String) As OfficeService
        ' Passes Nothing as the style; ServiceKindMaster.GetServiceKind decides what a Nothing
        ' style matches.
        Return GetOfficeService(serviceKindCode, yyyymm, Nothing)
    End Function

    ''' <summary>
    ''' 年月と様式に有効なサービス種類の事業所サービスを返す。ない場合はNothingを返す。
    ''' </summary>
    Public Function GetOfficeService(ByVal serviceKindCode As String, ByVal yyyymm As String, ByVal styleNo As String) As OfficeService
        ' The filtered list is rebuilt on each call, so every lookup reruns the month test and a
        ' ServiceKindMaster query for each service.
        For Each service As OfficeService In GetOfficeServices(yyyymm, styleNo)
            ' When several services of the kind are in force, the one added first is returned.
            If service.GetServiceKindCode() = serviceKindCode Then Return service
        Next
        Return Nothing
    End Function

End Class
End Namespace
