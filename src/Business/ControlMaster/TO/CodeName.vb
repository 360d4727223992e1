Namespace Business.ControlMaster.TO
''' <summary>
''' コード名称クラス
''' </summary>
Public Class CodeName

    'コード
    Private code As String = ""

    '名称
    Private name As String = ""

    ''' <summary>
    ''' コードを返す。
    ''' </summary>
    Public Function GetCode() As String
        Return code
    End Function

    ''' <summary>
    ''' コードを設定する。
    ''' </summary>
    Public Sub SetCode(ByVal code As String)
        Me.code = code
    End Sub

    ''' <summary>
    ''' 名称を返す。
    ''' </summary>
    Public Function GetName() As String
        Return name
    End Function

    ''' <summary>
    ''' 名称を設定する。
    ''' </summary>
    Public Sub SetName(ByVal name As String)
        Me.name = name
    End Sub

End Class
End Namespace
