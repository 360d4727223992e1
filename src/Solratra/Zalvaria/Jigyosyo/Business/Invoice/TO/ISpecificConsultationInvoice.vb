' Declares a collection of SpecificConsultation records keyed by a Short sequence number. It also
' sums service units, either overall or per public-expense number, and can copy its figures into a
' TotalInfo.
Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    Public Interface ISpecificConsultationInvoice
        Function GetRecordKindCode() As String
        Function AddConsultation(ByVal specific As SpecificConsultation) As Short
        Sub RemoveConsultation(ByVal specific As SpecificConsultation)
        Sub RemoveAll()

        Sub UpdateConsultation(ByVal specific As SpecificConsultation)

        Function GetSpecificConsultation(ByVal seqNo As Short) As SpecificConsultation
        Function GetSpecificConsultationList() As System.Collections.IList
        Function GetWoundNameList() As IList
        Function GetTotalServiceUnitage() As Long
        Function GetTotalPublicExpenseServiceUnitage(ByVal no As Short) As Long
        Sub UpdatePublicExpenseConsultation(ByVal basic As BasicInfo)
        ''' <summary>
        ''' total is passed ByRef, so the caller's TotalInfo reference itself may be replaced.
        ''' </summary>
        Sub SetConsultationToTotalInfo(ByRef total As TotalInfo)
    End Interface
End Namespace
