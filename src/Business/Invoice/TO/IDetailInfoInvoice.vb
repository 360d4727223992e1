' Declares what one invoice offers for its DetailInfo rows and for the totals and reductions built
' from them. Rows are added, updated, looked up by sequence number or service kind code, and
' passed to CalcDetail and the CalcDetailInfoFor families. Most of these members need the
' invoice's BasicInfo, so callers must load it before adding, checking or calculating. TotalInfo
' records are reached through the total members here or through the ITotalInfoInvoice and
' IReductionInfoInvoice this interface hands out. Every list comes back as an untyped IList, so
' callers must cast the elements.
Imports Business.Ledger.Office.TO

Namespace Business.Invoice.TO
  Public Interface IDetailInfoInvoice
    ''' <summary>
    ''' Takes a BasicInfo and a checkFlag, and AddDetailNoCheck receives neither, so only this entry
    ''' point has the basic record to check a row against.
    ''' </summary>
    Sub AddDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo, ByVal checkFlag As Boolean)
    Sub AddDetailNoCheck(ByVal detail As DetailInfo)
    ''' <summary>
    ''' Takes a master CareService rather than a DetailInfo, so it can be called before any detail
    ''' row exists.
    ''' </summary>
    Sub CheckBeforeAdd(ByVal careService As Business.Master.TO.CareService, ByVal basic As BasicInfo)
    Sub RemoveDetail(ByVal detail As DetailInfo)
    Sub RemoveAllDetail()
    Sub RemoveAllDetailForSyoguksn()
    Sub RemoveAllDetailForTktSyoguksn()
    Sub RemoveAllDetailInfoForBaseUpksn()
    Sub UpdateDetail(ByVal detail As DetailInfo, ByVal basic As BasicInfo)
    Sub UpdateSpreadDetailInfo(ByVal detail As DetailInfo)
    ''' <summary>
    ''' GetDetailForSyoguksn is overloaded with and without the Integer no argument, so the argument
    ''' count picks the lookup.
    ''' </summary>
    Function GetDetail(ByVal seqNo As Integer) As DetailInfo
    Function GetDetailForSyoguksn(ByVal serviceKindCode As String) As DetailInfo
    Function GetDetailForTokuteiSyoguksn(ByVal serviceKindCode As String) As DetailInfo
    Function GetDetailForTktSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo
    Function GetDetailForBaseUpksn(ByVal serviceKindCode As String) As DetailInfo
    Function GetDetailForSisetuBaseUpksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo
    Function GetDetailForSyoguksn(ByVal serviceKindCode As String, ByVal no As Integer) As DetailInfo
    Function GetDetailList() As IList
    Function GetDetailListForSyoguksn() As IList
    Function GetDetailListForTokuteiSyoguksn() As IList
    Function GetDetailListForBaseUpksn() As IList
    Function GetDetailListForSyoguksn(ByVal no As Integer) As IList
    Function GetDetailListForTktSyoguksn(ByVal no As Integer) As IList
    Function GetDetailListForSisetuBaseUpksn(ByVal no As Integer) As IList
    ''' <summary>
    ''' CalcDetail needs only the BasicInfo. Each CalcDetailInfoFor member also needs a TotalInfo
    ''' and one DetailInfo, so a total for the service kind must exist first.
    ''' </summary>
    Function CalcDetail(ByVal basic As BasicInfo) As IList
    ''' <summary>
    ''' The Syoguksn, TktSyoguksn and BaseUpksn families each have a general method and Ptn1 to Ptn3
    ''' variants with the same signature, so a call site can switch variants without changing its
    ''' arguments.
    ''' </summary>
    Function CalcDetailInfoForSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForSyoguksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal syoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForTktSyoguksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForTktSyoguksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForTktSyoguksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForTktSyoguksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal tktSyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForBaseUpksn(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForBaseUpksnPtn1(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForBaseUpksnPtn2(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo
    Function CalcDetailInfoForBaseUpksnPtn3(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal baseUpsyoguksn As DetailInfo) As DetailInfo
    Sub CheckDetailList(ByVal basic As BasicInfo)
    ''' <summary>
    ''' The Creation flag comes with an untyped Hashtable of public expense entries, so one member
    ''' serves more than one calling mode and callers must use the key and value types the
    ''' implementation expects.
    ''' </summary>
    Sub UpdatePublicExpenseDetailInfo(ByVal basic As BasicInfo, ByVal publicExpenseHT As Hashtable, ByVal Creation As Boolean)
    Function GetEmergencyTreatmentDetail() As IList
    Function GetEmergencyTreatmentDetailSyotei() As IList
    Function GetImprisonedPersonDetail() As IList
    ''' <summary>
    ''' GetSyntheticUnit and GetLimitCount take the same CareService and BasicInfo pair and return
    ''' an Integer.
    ''' </summary>
    Function GetSyntheticUnit(ByVal careService As Business.Master.TO.CareService, ByVal basic As BasicInfo) As Integer
    Function GetLimitCount(ByVal careService As Business.Master.TO.CareService, ByVal basic As BasicInfo) As Integer

    ' --- DetailInfo関連のチェック組み込み関数 ---
    Function ExistsEmergencyDetail() As Boolean
    ''' <summary>
    ''' ExistsExternalServiceDetail is the only check that needs a BasicInfo, and
    ''' ExistsSupplyLimitOffDetail is the only one that takes a yyyymm string. The other checks take
    ''' no arguments.
    ''' </summary>
    Function ExistsExternalServiceDetail(ByVal basic As BasicInfo) As Boolean
    Function ExistsSupplyLimitOffDetail(ByVal yyyymm As String) As Boolean
    Function ExistsFacilityTypeSyoguksnDetail() As Boolean
    Function ExistsFacilityTypeTktSyoguksnDetail() As Boolean
    Function ExistsFacilityTypeBaseUpksnDetail() As Boolean
    ' ------------------------------------------
    Sub ModifyCopyRecapitulation(ByVal basic As BasicInfo, ByRef detail As DetailInfo)

    Function GetPublicExpenseService(ByVal basicPublic As BasicPublicExpense, ByVal basic As BasicInfo, ByVal serviceKindCode As String) As Business.Master.TO.PublicExpenseService

    ''' <summary>
    ''' These total members have the same signatures as members of ITotalInfoInvoice, so an
    ''' implementation can forward them to the object that GetTotalInfoInvoice returns.
    ''' </summary>
    Sub AddTotal(ByVal total As TotalInfo)
    Sub RemoveTotal(ByVal serviceKindCode As String)
    Sub RemoveAllTotal()
    Sub UpdateTotal(ByVal total As TotalInfo)
    Function GetTotal(ByVal serviceKindCode As String) As TotalInfo
    Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo
    Function GetNewSOTotal(ByVal serviceKindCode As String, ByVal syoguKsn As DetailInfo) As TotalInfo
    Sub UpdateSOTotal(ByVal total As TotalInfo)
    Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As IList)
    Function GetTotalList() As IList
    ''' <summary>
    ''' Besides the three sub-invoice interfaces, it takes syoguksan, tktSyoguksan and baseUpksn
    ''' rows. These are the three DetailInfo kinds that the CalcDetailInfoFor families return.
    ''' </summary>
    Function CalcTotal(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, _
            ByVal recuperationEmergency As IRecuperationEmergencyInvoice, ByVal consulation As ISpecificConsultationInvoice, _
            ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, _
            ByVal syoguksan As DetailInfo, ByVal tktSyoguksan As DetailInfo, ByVal baseUpksn As DetailInfo) As TotalInfo
    Function GetTotalServiceList() As IList
    Function CountTotalInfo() As Integer
    ''' <summary>
    ''' These two getters give access to the total and reduction sub-invoices that sit behind this
    ''' one.
    ''' </summary>
    Function GetTotalInfoInvoice() As ITotalInfoInvoice
    Function GetReductionInfoInvoice() As IReductionInfoInvoice
    Sub CheckTotalServiceUnitage(ByVal basic As BasicInfo)
    Function GetPrintDetailInfoList() As IList
    Function GetResidenceList() As IList
    Function GetResidenceDetail(ByVal seqNo As Integer) As DetailInfo
  End Interface
End Namespace
