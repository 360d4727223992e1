' Covers the TotalInfo records of an invoice, stored and looked up by service kind code. SO totals
' are kept separately, and a Hashtable view sits beside the plain list. CalcTotal combines one
' total with the BasicInfo, a calcMode, the recuperation and consultation sub-invoices and three
' DetailInfo rows. Reductions are created from the BasicInfo and an imprisoned-person list and are
' reached through GetReductionInfoInvoice.
Imports Business.Ledger.Office.TO
Namespace Business.Invoice.TO
  Public Interface ITotalInfoInvoice
    ' 介護保険分レコード前期履歴対応 Total追加(後期)
    Sub AddTotal(ByVal total As TotalInfo)
    ' 介護保険分レコード前期履歴対応 SOTotal追加
    Sub AddSOTotal(ByVal total As TotalInfo)
    ' 介護保険分レコード前期履歴対応 SOTotal更新
    Sub UpdateSOTotal(ByVal total As TotalInfo)
    ' 介護保険分レコード前期履歴対応 SOTotal取得
    Function GetSOTotal(ByVal serviceKindCode As String) As TotalInfo
    ' 新SOTotal取得
    Function GetNewSOTotal(ByVal serviceKindCode As String, ByVal syoguKsnDetailInfo As DetailInfo) As TotalInfo
    ' 新SOTotal更新
    Sub UpdateNewSOTotal(ByVal total As TotalInfo, ByVal totalList As IList)

    ' レコード追加・改
    Sub UpdateCountTotal(ByVal total As TotalInfo)
    ' レコード取得・改
    Function GetHashTotalList() As Hashtable

    ''' <summary>
    ''' Removal works by service kind code alone, while update takes the whole TotalInfo.
    ''' </summary>
    Sub RemoveTotal(ByVal serviceKindCode As String)
    Sub RemoveAllTotal()
    Sub UpdateTotal(ByVal total As TotalInfo)
    ' レコード取得・改
    ' 介護保険分レコード前期履歴対応
    Function GetTotal(ByVal serviceKindCode As String) As TotalInfo
    Function GetTotalList() As IList

    Function CalcTotal(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, _
            ByVal recuperationEmergency As IRecuperationEmergencyInvoice, ByVal consulation As ISpecificConsultationInvoice, _
            ByVal recuperationEmergencySyotei As IRecuperationEmergencySyoteiInvoice, _
            ByVal syoguksan As DetailInfo, ByVal tktSyoguksan As DetailInfo, ByVal baseUpksn As DetailInfo) As TotalInfo

    Sub SetPublicExpenseLimitBenefitRate(ByVal basic As BasicInfo)
    Sub ModifyServiceDays(ByVal basic As BasicInfo)
    Function GetTotalServiceList() As IList
    Function CountTotalInfo() As Integer
    ''' <summary>
    ''' imprisonedList is an untyped IList, the same type that the imprisoned-person getters of
    ''' IDetailInfoInvoice return.
    ''' </summary>
    Function CreateReduction(ByVal basic As BasicInfo, ByVal imprisonedList As IList) As IList
    Function GetReductionInfoInvoice() As IReductionInfoInvoice

    ''' <summary>
    ''' The total unitage and each of the three public expense unitages arrive as separate Long
    ''' values, so the caller must sum them before calling.
    ''' </summary>
    Sub CheckPublicExpenseCombination(ByVal basic As BasicInfo, ByVal totalUnitage As Long, _
        ByVal pe1Unitage As Long, ByVal pe2Unitage As Long, ByVal pe3Unitage As Long, ByVal calcMode As Short)
    ''' <summary>
    ''' Receives the managed and off-management limit unitages separately with the running
    ''' totalUnitage, and returns the result as a Long.
    ''' </summary>
    Function CalcTotalUnitage(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal totalUnitage As Long, _
            ByVal unitsLimitAmountManagement As Long, ByVal unitsLimitAmountManagementOff As Long) As Long
    ''' <summary>
    ''' Unlike CalcTotal, it takes a single DetailInfo and an explicit serviceKindCode, and no
    ''' sub-invoice interfaces.
    ''' </summary>
    Function CalcTotalFixed(ByVal total As TotalInfo, ByVal basic As BasicInfo, ByVal calcMode As Short, _
            ByVal syoguksn As DetailInfo, ByVal serviceKindCode As String) As TotalInfo

  End Interface
End Namespace
