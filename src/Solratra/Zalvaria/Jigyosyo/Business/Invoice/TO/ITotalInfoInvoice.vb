' Declares the contract for a TotalInfo store and its calculations. Totals are looked up by
' service kind code and are also exposed as a Hashtable through GetHashTotalList. CalcTotal takes
' the same arguments as the matching member of IDetailInfoInvoice, while CalcTotalFixed and
' CalcTotalUnitage expose narrower steps. CreateReduction builds a list from the BasicInfo and an
' imprisoned list, and GetReductionInfoInvoice returns a reduction store.
Imports Solratra.Zalvaria.Jigyosyo.Business.Master.TO

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    Public Interface ITotalInfoInvoice

        Sub AddTotal(ByVal total As TotalInfo)
        ''' <summary>
        ''' AddSOTotal has no counterpart in IDetailInfoInvoice, which offers only Get and Update
        ''' members for SO totals.
        ''' </summary>
        Sub AddSOTotal(ByVal total As TotalInfo)
        Sub UpdateSOTotal(ByVal total As TotalInfo)
        Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo
        Function GetNewSOTotal(ByVal serviceKindCode As String, _
                               ByVal syoguKsnDetailInfo As DetailInfo) As TotalInfo
        Sub UpdateNewSOTotal(ByVal total As TotalInfo, _
                             ByVal totalList As IList)
        Sub UpdateCountTotal(ByVal total As TotalInfo)
        Function GetHashTotalList() As Hashtable
        Sub RemoveTotal(ByVal serviceKindCode As String)
        Sub RemoveAllTotal()
        Sub UpdateTotal(ByVal total As TotalInfo)
        Function GetTotal(ByVal serviceKindCode As String) As TotalInfo
        Function GetTotalList() As IList
        Function CalcTotal(ByVal total As TotalInfo _
                         , ByVal basic As BasicInfo _
                         , ByVal calcMode As Short _
                         , ByVal recuperationEmergency As IRecuperationEmergencyInvoice _
                         , ByVal consulation As ISpecificConsultationInvoice _
                         , ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice _
                         , ByVal syoguksan As DetailInfo) As TotalInfo


        Sub SetPublicExpenseLimitBenefitRate(ByVal basic As BasicInfo)
        Sub ModifyServiceDays(ByVal basic As BasicInfo)
        Function GetTotalServiceList() As IList
        Function CountTotalInfo() As Integer
        Function CreateReduction(ByVal basic As BasicInfo, ByVal imprisonedList As IList) As IList
        Function GetReductionInfoInvoice() As IReductionInfoInvoice
        ''' <summary>
        ''' The unit figures arrive as separate Long arguments, one overall figure and one for each
        ''' of three pe slots, together with calcMode, so the check receives its figures directly
        ''' from the caller.
        ''' </summary>
        Sub CheckPublicExpenseCombination(ByVal basic As BasicInfo, _
                                          ByVal totalUnitage As Long, _
                                          ByVal pe1Unitage As Long, _
                                          ByVal pe2Unitage As Long, _
                                          ByVal pe3Unitage As Long, _
                                          ByVal calcMode As Short)
        ''' <summary>
        ''' Returns a Long from a running totalUnitage and two limit-amount-management unit figures,
        ''' one plain and one Off, given the total and the BasicInfo.
        ''' </summary>
        Function CalcTotalUnitage(ByVal total As TotalInfo, _
                                  ByVal basic As BasicInfo, _
                                  ByVal totalUnitage As Long, _
                                  ByVal unitsLimitAmountManagement As Long, _
                                  ByVal unitsLimitAmountManagementOff As Long) As Long
        ''' <summary>
        ''' CalcTotalFixed takes the service kind code as a separate argument from the total and
        ''' returns a TotalInfo.
        ''' </summary>
        Function CalcTotalFixed(ByVal total As TotalInfo, _
                                ByVal basic As BasicInfo, _
                                ByVal calcMode As Short, _
                                ByVal syoguksn As DetailInfo, _
                                ByVal serviceKindCode As String) As TotalInfo


    End Interface
End Namespace
