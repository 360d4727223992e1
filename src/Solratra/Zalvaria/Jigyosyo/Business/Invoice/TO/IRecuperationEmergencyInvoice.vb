Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' Contract for an invoice that holds one RecuperationEmergency record and its
    ''' RecuperationEmergencyDetail entries, and feeds both into a TotalInfo.
    ''' </summary>
    Public Interface IRecuperationEmergencyInvoice
        'この傷病　メイン
        Sub SetRecuperationEmergency(ByVal recuperationEmergency As RecuperationEmergency)
        ''' <summary>
        ''' Getter paired with SetRecuperationEmergency, using the same RecuperationEmergency type.
        ''' </summary>
        Function GetRecuperationEmergency() As RecuperationEmergency
        Sub RemoveRecuperationEmergency()
        ''' <summary>
        ''' The day totals are Integer, while detail keys are Short.
        ''' </summary>
        Function GetTotalHouseCallDays() As Integer
        Function GetTotalHospitalDays() As Integer
        Sub Remove()
        'Detail
        Function AddDetail(ByVal detail As RecuperationEmergencyDetail) As Short
        Sub UpdateDetail(ByVal detail As RecuperationEmergencyDetail)
        Sub RemoveDetail(ByVal detail As RecuperationEmergencyDetail)
        ''' <summary>
        ''' Finds a detail by a Short page number, the same type AddDetail returns.
        ''' </summary>
        Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencyDetail
        ''' <summary>
        ''' The list is non-generic, so each item comes back as Object and callers must cast it.
        ''' </summary>
        Function GetDetailList() As IList

        ''' <summary>
        ''' total is ByRef, so the implementation may replace the caller's TotalInfo reference.
        ''' </summary>
        Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo)
    End Interface
End Namespace
