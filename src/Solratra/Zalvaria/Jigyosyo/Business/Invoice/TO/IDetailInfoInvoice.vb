' Declares the contract for an invoice object that keeps a set of DetailInfo lines and a set of
' TotalInfo summaries. It also hands out separate total and reduction sub-invoices through
' GetTotalInfoInvoice and GetReductionInfoInvoice. Detail lines are looked up by sequence number,
' while totals are keyed by service kind code. Most add, check and calculation members take a
' BasicInfo, which callers must supply together with the line or total being worked on.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    Public Interface IDetailInfoInvoice

#Region "Detailメソッド"

        ''' <summary>
        ''' Unlike AddDetailNoCheck, AddDetail and UpdateDetail receive a BasicInfo with the line,
        ''' so an implementation can validate the line against that basic record; CheckBeforeAdd
        ''' works from a CareService before any DetailInfo exists.
        ''' </summary>
        Sub AddDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Sub AddDetailNoCheck(ByVal detail As DetailInfo)
        Sub CheckBeforeAdd(ByVal careService As CareService, ByVal basic As BasicInfo)
        Sub RemoveDetail(ByVal detail As DetailInfo)
        Sub RemoveAllDetail()
        ''' <summary>
        ''' The ForSyoguksn members form a group separate from RemoveAllDetail and GetDetailList,
        ''' and their single-line lookups key on service kind code rather than on seqNo.
        ''' </summary>
        Sub RemoveAllDetailForSyoguksn()
        Sub UpdateDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
        Function GetDetail(ByVal seqNo As Integer) As DetailInfo
        Function GetDetailForSyoguksn(ByVal serviceKindCode As String) As DetailInfo
        ''' <summary>
        ''' This overload adds an Integer no, the same parameter that GetDetailListForSyoguksn
        ''' takes, to narrow the lookup beyond service kind code alone.
        ''' </summary>
        Function GetDetailForSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo
        Function GetDetailList() As IList
        Function GetDetailListForSyoguksn() As IList
        Function GetDetailListForSyoguksn(ByVal no As Integer) As IList
        Function GetEmergencyTreatmentDetail() As IList
        Function GetEmergencyTreatmentDetailSyotei() As IList
        Function GetImprisonedPersonDetail() As IList
        ''' <summary>
        ''' CalcDetail returns a whole IList rather than one line. The CalcDetailInfoForSyoguksn
        ''' family takes a TotalInfo, the BasicInfo and the Syoguksn DetailInfo, and returns a
        ''' DetailInfo. The three Ptn variants share that exact signature, so a caller can pick any
        ''' one of them without changing its arguments.
        ''' </summary>
        Function CalcDetail(ByVal basic As BasicInfo) As IList
        Function CalcDetailInfoForSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
        Function CalcDetailInfoForSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
        Function CalcDetailInfoForSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
        Function CalcDetailInfoForSyoguksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo

        Function GetSyntheticUnit(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer
        Function GetLimitCount(ByVal careService As CareService, ByVal basic As BasicInfo) As Integer
        Sub CheckDetailList(ByVal basic As BasicInfo)
        Sub UpdatePublicExpenseDetailInfo(ByVal basic As BasicInfo)
        Function ExistsEmergencyDetail() As Boolean
        Function ExistsExternalServiceDetail(ByVal basic As BasicInfo) As Boolean
        Function ExistsSupplyLimitOffDetail() As Boolean
        Function ExistsFacilityTypeSyoguksnDetail() As Boolean
        Function GetPublicExpenseService(ByVal basicPublic As BasicPublicExpense, ByVal basic As BasicInfo, ByVal serviceKindCode As String) As PublicExpenseService
        ''' <summary>
        ''' detail is passed ByRef, so an implementation may replace the caller's DetailInfo
        ''' reference itself and not only change its fields.
        ''' </summary>
        Sub ModifyCopyRecapitulation(ByVal basic As BasicInfo, ByRef detail As DetailInfo)
        Function GetResidenceList() As IList
        ''' <summary>
        ''' Residence lines are fetched by seqNo, the same key as GetDetail, but through their own
        ''' list.
        ''' </summary>
        Function GetResidenceDetail(ByVal seqNo As Integer) As DetailInfo

#End Region

#Region "Totalメソッド"
        Sub AddTotal(ByVal total As TotalInfo)
        Sub RemoveTotal(ByVal serviceKindCode As String)
        Sub RemoveAllTotal()
        Sub UpdateTotal(ByVal total As TotalInfo)
        Function GetTotal(ByVal serviceKindCode As String) As TotalInfo
        Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo
        ''' <summary>
        ''' GetNewSOTotal also takes the Syoguksn DetailInfo, and UpdateNewSOTotal takes the full
        ''' totals list along with the single total, which sets them apart from the plain GetSOTotal
        ''' and UpdateSOTotal pair.
        ''' </summary>
        Function GetNewSOTotal(ByVal serviceKindCode As String, _
                               ByVal syoguKsn As DetailInfo) As TotalInfo
        Sub UpdateSOTotal(ByVal total As TotalInfo)
        Sub UpdateNewSOTotal(ByVal total As TotalInfo, _
                             ByVal totalList As IList)
        Function GetTotalList() As IList
        ''' <summary>
        ''' CalcTotal receives the recuperation emergency, specific consultation and Syotei invoice
        ''' objects along with the Syoguksn line, so one total can draw on those separate invoice
        ''' parts in a single call.
        ''' </summary>
        Function CalcTotal(ByVal total As TotalInfo _
                         , ByVal basic As BasicInfo _
                         , ByVal calcMode As Short _
                         , ByVal recuperationEmergency As IRecuperationEmergencyInvoice _
                         , ByVal consulation As ISpecificConsultationInvoice _
                         , ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice _
                         , ByVal syoguksan As DetailInfo) As TotalInfo

        Function GetTotalServiceList() As IList
        Function CountTotalInfo() As Integer
        ''' <summary>
        ''' These return the sub-invoices that hold totals and reductions. ITotalInfoInvoice also
        ''' exposes GetReductionInfoInvoice, which gives a second route to the same kind of object.
        ''' </summary>
        Function GetTotalInfoInvoice() As ITotalInfoInvoice
        Function GetReductionInfoInvoice() As IReductionInfoInvoice
        Sub CheckTotalServiceUnitage(ByVal basic As BasicInfo)
#End Region

#Region "印刷データ"
        ''' <summary>
        ''' Print data comes back as an untyped IList, so callers must know the element type they
        ''' cast to.
        ''' </summary>
        Function GetPrintDetailInfoList() As IList
#End Region

    End Interface
End Namespace
