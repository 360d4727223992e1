Namespace Business.Invoice.TO
    ''' <summary>
    ''' Holds one care user plus two transfer flags for a billing run. Name, numbers and kana are
    ''' read and written through the held user object, not kept in fields of their own.
    ''' </summary>
    Public Class CreationUser

        ''' <summary>
        ''' 対象介護サービス等の利用者情報確認用
        ''' </summary>
        ''' <remarks></remarks>
        Private user As New Ledger.MUser.TO.User() ' 利用者

        ''' <summary>
        ''' 未転送データが含まれるか
        ''' </summary>
        ''' <remarks></remarks>
        Private untransmissionData As Boolean = False '未転送データが含まれるか

        ''' <summary>
        ''' 今回転送したデータが含まれるか
        ''' </summary>
        ''' <remarks></remarks>
        Private transmittedData As Boolean = False '今回転送したデータが含まれるか

        ''' <summary>
        ''' 被保険者番号のゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInsuredNo() As String
            ' user is created with the instance, so these getters work before setUser is ever
            ' called.
            Return user.GetInsuredNo()
        End Function

        ''' <summary>
        ''' 保険者番号のゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInsuranceNo() As String
            Return user.GetInsuranceNo()
        End Function

        ''' <summary>
        ''' 氏名のゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetName() As String
            Return user.GetName()
        End Function

        ''' <summary>
        ''' ふりがなのゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetHurigana() As String
            Return user.GetHurigana()
        End Function

        ''' <summary>
        ''' 未転送が含まれるかのゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetUntransmissionData() As Boolean
            ' Both flags start False and are set independently. Nothing here keeps them exclusive
            ' or consistent with each other.
            Return untransmissionData
        End Function

        ''' <summary>
        ''' 今回転送が含まれるかのゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetTransmittedData() As Boolean
            Return transmittedData
        End Function

        ''' <summary>
        ''' ユーザのゲッター
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetUser() As Ledger.MUser.TO.User
            Return user
        End Function

        ''' <summary>
        ''' userのセッター
        ''' </summary>
        ''' <param name="user"></param>
        ''' <remarks></remarks>
        Public Sub setUser(ByVal user As Ledger.MUser.TO.User)
            ' Keeps the object returned by Clone, not the caller's reference. Passing Nothing
            ' throws NullReferenceException. Later SetInsuredNo and similar calls act on this
            ' stored object.
            Me.user = user.Clone()
        End Sub

        ''' <summary>
        ''' 被保険者番号のセッター
        ''' </summary>
        ''' <param name="insuredNo"></param>
        ''' <remarks></remarks>
        Public Sub SetInsuredNo(ByVal insuredNo As String)
            ' Writes into the held user object. Replacing it through setUser discards values set
            ' this way.
            user.SetInsuredNo(insuredNo)
        End Sub

        ''' <summary>
        ''' 保険者番号のセッター
        ''' </summary>
        ''' <param name="insuranceNo"></param>
        ''' <remarks></remarks>
        Public Sub SetInsuranceNo(ByVal insuranceNo As String)
            user.SetInsuranceNo(insuranceNo)
        End Sub

        ''' <summary>
        ''' 氏名のセッター
        ''' </summary>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Public Sub SetName(ByVal name As String)
            user.SetName(name)
        End Sub

        ''' <summary>
        ''' ふりがなのセッター
        ''' </summary>
        ''' <param name="hurigana"></param>
        ''' <remarks></remarks>
        Public Sub SetHurigana(ByVal hurigana As String)
            user.SetHurigana(hurigana)
        End Sub

        ''' <summary>
        ''' 未転送が含まれるかのセッター
        ''' </summary>
        ''' <param name="untransmissionData"></param>
        ''' <remarks></remarks>
        Public Sub SetUntransmissionData(ByVal untransmissionData As Boolean)
            Me.untransmissionData = untransmissionData
        End Sub

        ''' <summary>
        ''' 今回転送が含まれるかのセッター
        ''' </summary>
        ''' <param name="transmittedData"></param>
        ''' <remarks></remarks>
        Public Sub SetTransmittedData(ByVal transmittedData As Boolean)
            Me.transmittedData = transmittedData
        End Sub


    End Class

End Namespace
