' Covers the RecuperationEmergency part of an invoice: one record that is set, read or removed as
' a whole, plus detail rows addressed by a Short pageNo. AddDetail also returns a Short.
' SetRecuperationToTotalInfo takes the TotalInfo ByRef, so the implementation may replace the
' caller's reference.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
  Public Interface IRecuperationEmergencyInvoice
    Sub SetRecuperationEmergency(ByVal recuperationEmergency As RecuperationEmergency)
    Function GetRecuperationEmergency() As RecuperationEmergency
    Sub RemoveRecuperationEmergency()
    Function GetTotalHouseCallDays() As Integer
    Function GetTotalHospitalDays() As Integer

    Sub Remove()
    Function AddDetail(ByVal detail As RecuperationEmergencyDetail) As Short
    Sub UpdateDetail(ByVal detail As RecuperationEmergencyDetail)
    Sub RemoveDetail(ByVal detail As RecuperationEmergencyDetail)
    Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencyDetail
    Function GetDetailList() As IList
    Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo)
  End Interface
End Namespace
