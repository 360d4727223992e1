' Declares a store of ReductionInfo records, each added, updated, fetched or removed by its
' service kind code, together with the full list and the list of service kinds.
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO

    Public Interface IReductionInfoInvoice

        Sub AddReduction(ByVal reduction As ReductionInfo)
        Sub RemoveReduction(ByVal serviceKindCode As String)
        Sub RemoveAllReduction()
        Sub UpdateReduction(ByVal reduction As ReductionInfo)
        Function GetReduction(ByVal serviceKindCode As String) As ReductionInfo
        Function GetReductionList() As IList
        Function GetReductionServiceList() As IList

    End Interface
End Namespace
