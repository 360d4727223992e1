Imports Business.ControlMaster.TO
Imports Business.Util

Namespace Business.ControlMaster
''' <summary>
''' コード名称マスタ。Data/ServicePlanCreationType.csv を初回に読み込む。
''' </summary>
Public Class CodeNameMaster

    ''' <summary>
    ''' Created on the first GetInstance call and then reused, so the CSV file is read only once.
    ''' </summary>
    Private Shared instance As CodeNameMaster

    ''' <summary>
    ''' GetServicePlanCreationTypes returns this same list, so any change a caller makes to it is
    ''' seen by every later caller.
    ''' </summary>
    Private ReadOnly servicePlanCreationTypes As IList = New ArrayList

    Private Sub New()
        ' Each row needs Code and Name columns; a missing key makes the Dictionary indexer throw
        ' KeyNotFoundException, and no instance is kept.
        For Each row As Dictionary(Of String, String) In CSVUtil.ReadDataFile("ServicePlanCreationType.csv")
            Dim codeName As New CodeName
            codeName.SetCode(row("Code"))
            codeName.SetName(row("Name"))
            servicePlanCreationTypes.Add(codeName)
        Next
    End Sub

    ''' <summary>
    ''' インスタンスを返す。
    ''' </summary>
    Public Shared Function GetInstance() As CodeNameMaster
        If instance Is Nothing Then instance = New CodeNameMaster()
        Return instance
    End Function

    ''' <summary>
    ''' 居宅サービス計画の作成区分(CodeName)の一覧を返す。
    ''' </summary>
    Public Function GetServicePlanCreationTypes() As IList
        Return servicePlanCreationTypes
    End Function

End Class
End Namespace
