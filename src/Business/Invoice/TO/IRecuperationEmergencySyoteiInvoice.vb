' Has the same shape as IRecuperationEmergencyInvoice, but for RecuperationEmergencySyotei records
' and their details. CalcTotal receives both interfaces as separate arguments. Details are fetched
' by a Short pageNo, and SetRecuperationToTotalInfo takes TotalInfo ByRef, so the caller's
' variable may be reassigned.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
  Public Interface IRecuperationEmergencySyoteiInvoice
    Sub SetRecuperationSyoteiEmergency(ByVal recuperationEmergencySyotei As RecuperationEmergencySyotei)
    Function GetRecuperationEmergencySyotei() As RecuperationEmergencySyotei
    Sub RemoveRecuperationEmergencySyotei()
    Function GetTotalHouseCallDays() As Integer
    Function GetTotalHospitalDays() As Integer

    Sub Remove()
    Function AddDetail(ByVal detail As RecuperationEmergencySyoteiDetail) As Short
    Sub UpdateDetail(ByVal detail As RecuperationEmergencySyoteiDetail)
    Sub RemoveDetail(ByVal detail As RecuperationEmergencySyoteiDetail)
    Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencySyoteiDetail
    Function GetDetailList() As IList
    Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo)
  End Interface
End Namespace
