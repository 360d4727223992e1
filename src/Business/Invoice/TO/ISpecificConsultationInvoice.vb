' Holds SpecificConsultation rows addressed by a Short seqNo and sums their unitage as a Long,
' either in total or for one public expense number no. UpdatePublicExpenseConsultation needs the
' BasicInfo. SetConsultationToTotalInfo takes a TotalInfo ByRef, the same type CalcTotal returns.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
  Public Interface ISpecificConsultationInvoice
    Function GetRecordKindCode() As String
    Function AddConsultation(ByVal specific As SpecificConsultation) As Short
    Sub RemoveConsultation(ByVal specific As SpecificConsultation)
    Sub RemoveAll()
    Sub UpdateConsultation(ByVal specific As SpecificConsultation)
    Function GetSpecificConsultation(ByVal seqNo As Short) As SpecificConsultation
    Function GetSpecificConsultationList() As IList
    Function GetWoundNameList() As IList
    Function GetTotalServiceUnitage() As Long
    Function GetTotalPublicExpenseServiceUnitage(ByVal no As Short) As Long
    Sub UpdatePublicExpenseConsultation(ByVal basic As BasicInfo)
    Sub SetConsultationToTotalInfo(ByRef total As TotalInfo)
  End Interface
End Namespace
