Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    ''' <summary>
    ''' Contract for an invoice holding SpecificImprisonedPersonDetail entries. Adds and updates
    ''' take a day limit. CalcImprisonedPerson builds a SpecificImprisonedPerson, and a separate
    ''' check takes food-day and room-day counts.
    ''' </summary>
    Public Interface ISpecificImprisonedPersonInvoice

        'Imprisoned
        Sub AddImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short)
        ''' <summary>
        ''' Unlike AddImprisonedPersonDetail, this takes no limitDays argument.
        ''' </summary>
        Sub AddNoCheckImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail)
        Sub RemoveImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail)
        ''' <summary>
        ''' Takes a limitDays argument, as AddImprisonedPersonDetail does.
        ''' </summary>
        Sub UpdateImprisonedPersonDetail(ByVal detail As SpecificImprisonedPersonDetail, ByVal limitDays As Short)
        ''' <summary>
        ''' Entries are keyed by a Short record sequence number.
        ''' </summary>
        Function GetImprisonedPersonDetail(ByVal recordSeqNo As Short) As SpecificImprisonedPersonDetail
        ''' <summary>
        ''' The list is non-generic, so each item comes back as Object.
        ''' </summary>
        Function GetImprisonedPersonDetailList() As IList
        Sub RemoveAllImprisonedPerson()

        'ImprisonedPerson calc
        Function CalcImprisonedPerson() As SpecificImprisonedPerson

        'check ImprisonedPersonDetail
        Sub CheckImprisonedPersonDetail(ByVal foodDays As Short, ByVal roomDays As Short)


        '-----設定用(申請中)↓↓------
        Function GetImprisonedPerson() As SpecificImprisonedPerson
        ''' <summary>
        ''' Pairs with GetImprisonedPerson. The bracketing comments set these two apart from
        ''' CalcImprisonedPerson, which also returns SpecificImprisonedPerson.
        ''' </summary>
        Sub SetImprisonedPerson(ByVal specific As SpecificImprisonedPerson)
        '-----設定用(申請中)↑↑------

    End Interface
End Namespace
