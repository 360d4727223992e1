' Keeps SpecificImprisonedPersonDetail rows addressed by a Short recordSeqNo, next to one
' SpecificImprisonedPerson record that can be read or replaced directly. CalcImprisonedPerson
' takes no arguments, so it can only work from state the implementation already holds.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
  Public Interface ISpecificImprisonedPersonInvoice
    ''' <summary>
    ''' The checked add and update take a limitDays Short, while AddNoCheckImprisonedPersonDetail
    ''' takes none. CheckImprisonedPersonDetail is a separate call against foodDays and roomDays.
    ''' </summary>
    Sub AddImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short)
    Sub AddNoCheckImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail)
    Sub RemoveImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail)
    Sub UpdateImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short)
    Function GetImprisonedPersonDetail(ByVal recordSeqNo As Short) As SpecificImprisonedPersonDetail
    Function GetImprisonedPersonDetailList() As IList
    Sub RemoveAllImprisonedPerson()
    Function CalcImprisonedPerson() As SpecificImprisonedPerson
    Sub CheckImprisonedPersonDetail(ByVal foodDays As Short, ByVal roomDays As Short)

    Function GetImprisonedPerson() As SpecificImprisonedPerson
    Sub SetImprisonedPerson(ByVal specific As SpecificImprisonedPerson)
  End Interface
End Namespace
