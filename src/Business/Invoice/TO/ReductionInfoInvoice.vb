' Keeps at most one ReductionInfo per service kind code for an invoice, in a Hashtable keyed by
' that code. Add fails on a code already present, and Remove, Update and Get fail on a code not
' present, each with a BusinessException carrying a resource message. Entries go in and come out
' as clones, so callers never hold a reference to a stored object. Both list methods return
' results ordered by the sorted codes.
Imports Business.Util.Resource
Namespace Business.Invoice.TO
    ''' <summary>
    ''' 請求単位の減免請求のインターフェイスを実装するクラスです。SpecificConsultationとFoodServed
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReductionInfoInvoice
        Implements IReductionInfoInvoice

        '減免情報リスト
        Dim reductionList As Hashtable

        Public Sub New()
            reductionList = New Hashtable
        End Sub

        Public Sub AddReduction(ByVal reduction As ReductionInfo) Implements IReductionInfoInvoice.AddReduction
            Try
                ' Checking first turns a duplicate code into the WKB027 message instead of the
                ' ArgumentException that Hashtable.Add would raise.
                If reductionList.ContainsKey(reduction.GetServiceKindCode) Then
                    Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB027").GetMessage, New Exception)
                End If
                Me.reductionList.Add(reduction.GetServiceKindCode, reduction.Clone)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        Public Sub RemoveReduction(ByVal serviceKindCode As String) Implements IReductionInfoInvoice.RemoveReduction
            Try
                If Not reductionList.ContainsKey(serviceKindCode) Then
                    Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB028").GetMessage, New Exception)
                End If
                Me.reductionList.Remove(serviceKindCode)
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Clearing needs no existence check and succeeds on an empty collection.
        ''' </summary>
        Public Sub RemoveAllReduction() Implements IReductionInfoInvoice.RemoveAllReduction
            Me.reductionList.Clear()
        End Sub

        Public Sub UpdateReduction(ByVal reduction As ReductionInfo) Implements IReductionInfoInvoice.UpdateReduction
            Try
                If Not reductionList.ContainsKey(reduction.GetServiceKindCode) Then
                    Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB028").GetMessage, New Exception)
                End If
                ' The Item setter would add a missing key without complaint; the ContainsKey check
                ' above limits Update to codes already added.
                Me.reductionList.Item(reduction.GetServiceKindCode) = reduction.Clone
            Catch ex As BusinessException
                Throw ex
            End Try
        End Sub

        Public Function GetReduction(ByVal serviceKindCode As String) As ReductionInfo Implements IReductionInfoInvoice.GetReduction
            Try
                If Not reductionList.ContainsKey(serviceKindCode) Then
                    Throw New BusinessException(UIMessageResource.GetInstance().GetUIMessage("WKB028").GetMessage, New Exception)
                End If
                Return DirectCast(reductionList.Item(serviceKindCode), ReductionInfo).Clone
            Catch ex As BusinessException
                Throw ex
            End Try
        End Function

        Public Function GetReductionList() As IList Implements IReductionInfoInvoice.GetReductionList
            Dim list As IList = New ArrayList
            ' Walking the sorted key list, not the Hashtable itself, fixes the output order, since
            ' Hashtable enumeration order is unspecified.
            For Each key As String In GetReductionServiceList()
                Dim reduction As ReductionInfo = DirectCast(reductionList.Item(key), ReductionInfo).Clone
                list.Add(reduction)
            Next
            Return list
        End Function

        Public Function GetReductionServiceList() As IList Implements IReductionInfoInvoice.GetReductionServiceList
            Dim list As New ArrayList
            For Each key As String In Me.reductionList.Keys
                list.Add(key)
            Next
            ' Sort uses the default string comparer, so codes "21" and "13" come back as "13",
            ' "21".
            list.Sort()
            Return list
        End Function

    End Class
End Namespace
