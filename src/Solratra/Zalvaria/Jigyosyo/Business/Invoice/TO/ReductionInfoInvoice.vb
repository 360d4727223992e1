' Keeps reduction rows in a Hashtable keyed by service kind code, with at most one row per code.
' Rows are cloned when added, updated or read, so an edit to a returned row takes effect only
' through UpdateReduction. A duplicate code is reported as BSN027 and a missing code as BSN028.
' GetReductionList and GetReductionServiceList return rows and codes in sorted code order,
' whatever the order they were added.
Imports Solratra.Zalvaria.Jigyosyo.Util.Resource

Namespace Solratra.Zalvaria.Jigyosyo.Business.Invoice.TO
    Public Class ReductionInfoInvoice
        Implements IReductionInfoInvoice

        ''' <summary>
        ''' The key is the service kind code as a String, and the value is a ReductionInfo clone.
        ''' </summary>
        Private reductionList As New Hashtable()

        Public Sub AddReduction(ByVal reduction As ReductionInfo) Implements IReductionInfoInvoice.AddReduction
            Try

                ' A Nothing code makes the Hashtable raise ArgumentNullException here, outside the
                ' BusinessException handling.
                If ((reductionList.ContainsKey(reduction.GetServiceKindCode()))) Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN027"), New Exception)
                Else
                    reductionList.Add(reduction.GetServiceKindCode(), reduction.Clone())
                End If
            Catch e As BusinessException
                Throw e
            End Try
        End Sub

        Public Sub RemoveReduction(ByVal serviceKindCode As String) Implements IReductionInfoInvoice.RemoveReduction
            Try
                If ((reductionList.ContainsKey(serviceKindCode) = False)) Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN028"), New Exception)
                Else
                    reductionList.Remove(serviceKindCode)
                End If
            Catch e As BusinessException
                Throw e
            End Try
        End Sub

        Public Sub RemoveAllReduction() Implements IReductionInfoInvoice.RemoveAllReduction
            reductionList.Clear()
        End Sub

        Public Sub UpdateReduction(ByVal reduction As ReductionInfo) Implements IReductionInfoInvoice.UpdateReduction
            Try
                If ((reductionList.ContainsKey(reduction.GetServiceKindCode()) = False)) Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN028"), New Exception)
                Else
                    ' Replaces the value under the same key, so an update cannot change a row's
                    ' code.
                    reductionList.Item(reduction.GetServiceKindCode()) = reduction.Clone()
                End If
            Catch e As BusinessException
                Throw e
            End Try
        End Sub

        Public Function GetReduction(ByVal serviceKindCode As String) As ReductionInfo Implements IReductionInfoInvoice.GetReduction
            Try
                If ((reductionList.ContainsKey(serviceKindCode) = False)) Then
                    Throw New BusinessException(ErrorMessageResource.GetInstance().GetMessage("BSN028"), New Exception)
                Else
                    ' Returns a clone, so the caller must pass any change back through
                    ' UpdateReduction.
                    Return CType(reductionList(serviceKindCode), ReductionInfo).Clone()
                End If
            Catch e As BusinessException
                Throw e
            End Try
        End Function

        Public Function GetReductionList() As IList Implements IReductionInfoInvoice.GetReductionList
            Dim getList As IList = New ArrayList()
            Dim sortedList As IList
            sortedList = GetReductionServiceList()

            ' Row order follows GetReductionServiceList, not the Hashtable's own order.
            For Each key As String In sortedList
                Dim getObj As ReductionInfo
                getObj = CType(reductionList.Item(key), ReductionInfo).Clone()
                getList.Add(getObj)
            Next

            Return getList
        End Function

        Public Function GetReductionServiceList() As IList Implements IReductionInfoInvoice.GetReductionServiceList
            ' Sorts with the default String comparison. Example: codes added as "22", "11", "21"
            ' come back as "11", "21", "22".
            Dim sortedList As New ArrayList
            For Each key As String In reductionList.Keys
                sortedList.Add(key.ToString)
            Next
            sortedList.Sort()

            Return sortedList
        End Function

    End Class
End Namespace
