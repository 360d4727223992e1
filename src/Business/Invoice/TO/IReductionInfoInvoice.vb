' Keys ReductionInfo records by service kind code. Add and update take the whole record, while
' lookup and removal take only the code.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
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
