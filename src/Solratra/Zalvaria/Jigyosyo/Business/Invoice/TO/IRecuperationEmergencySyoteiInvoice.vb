Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' Same shape as the plain recuperation emergency invoice contract, but for
    ''' RecuperationEmergencySyotei and RecuperationEmergencySyoteiDetail, ending in the same ByRef
    ''' TotalInfo hand-off.
    ''' </summary>
    Public Interface IRecuperationEmergencySyoteiInvoice
        'RecuperationEmergencySyotei
        Sub SetRecuperationSyoteiEmergency(ByVal recuperationEmergencySyotei As RecuperationEmergencySyotei)
        ''' <summary>
        ''' Getter paired with SetRecuperationSyoteiEmergency, whose name orders the words
        ''' differently.
        ''' </summary>
        Function GetRecuperationEmergencySyotei() As RecuperationEmergencySyotei
        Sub RemoveRecuperationEmergencySyotei()
        ''' <summary>
        ''' Totals are Integer, while detail keys are Short.
        ''' </summary>
        Function GetTotalHouseCallDays() As Integer
        Function GetTotalHospitalDays() As Integer
        Sub Remove()

        'RecuperationEmergencySyotei.Detail
        Function AddDetail(ByVal detail As RecuperationEmergencySyoteiDetail) As Short
        Sub UpdateDetail(ByVal detail As RecuperationEmergencySyoteiDetail)
        Sub RemoveDetail(ByVal detail As RecuperationEmergencySyoteiDetail)
        ''' <summary>
        ''' Finds a detail by a Short page number, the same type AddDetail returns.
        ''' </summary>
        Function GetDetail(ByVal pageNo As Short) As RecuperationEmergencySyoteiDetail
        ''' <summary>
        ''' The list is non-generic, so each item comes back as Object and callers must cast it.
        ''' </summary>
        Function GetDetailList() As IList

        ''' <summary>
        ''' total is ByRef, so the implementation may assign a new TotalInfo to the caller's
        ''' variable.
        ''' </summary>
        Sub SetRecuperationToTotalInfo(ByRef total As TotalInfo)

    End Interface
End Namespace
