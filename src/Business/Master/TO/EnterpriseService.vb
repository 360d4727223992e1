Namespace Business.Master.TO
''' <summary>
''' 事業者サービス情報クラス
''' </summary>
Public Class EnterpriseService
    Implements ICloneable

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The class declares no fields, so this returns a new instance of the runtime type; any
        ' subclass fields are copied shallowly.
        Return MyBase.MemberwiseClone
    End Function

End Class
End Namespace
