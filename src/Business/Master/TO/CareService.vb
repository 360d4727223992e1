Namespace Business.Master.TO
''' <summary>
''' 介護サービスマスタ情報クラス
''' </summary>
Public Class CareService
    Inherits Service
    Implements ICloneable

    '処遇改善加算であるか
    Private syoguksn As Boolean = False

    '特定処遇改善加算であるか
    Private tokuteiSyoguksn As Boolean = False

    'ベースアップ等支援加算であるか
    Private baseupSienKsn As Boolean = False

    'サービス種類で施設種類判断するか
    Private facilityTypeSyoguksnByServiceKindCode As Boolean = False

    '施設種類で施設種類判断するか
    Private facilityTypeSyoguksnByFacilityType As Boolean = False

    '制御設定
    Private controlConfiguration As New ControlMaster.TO.ControlConfiguration

    '検索設定
    Private searchConfiguration As New SearchConfiguration

    ''' <summary>
    ''' 処遇改善加算であるかを返す。
    ''' </summary>
    Public Function IsSyoguksn() As Boolean
        ' Defaults to False until SetSyoguksn is called; the Service base fields are separate from
        ' these flags.
        Return syoguksn
    End Function

    ''' <summary>
    ''' 処遇改善加算であるかを設定する。
    ''' </summary>
    Public Sub SetSyoguksn(ByVal syoguksn As Boolean)
        Me.syoguksn = syoguksn
    End Sub

    ''' <summary>
    ''' 特定処遇改善加算であるかを返す。
    ''' </summary>
    Public Function IsTokuteiSyoguksn() As Boolean
        Return tokuteiSyoguksn
    End Function

    ''' <summary>
    ''' 特定処遇改善加算であるかを設定する。
    ''' </summary>
    Public Sub SetTokuteiSyoguksn(ByVal tokuteiSyoguksn As Boolean)
        ' This flag is independent of the other two adder flags; nothing here stops several of
        ' them from being true together.
        Me.tokuteiSyoguksn = tokuteiSyoguksn
    End Sub

    ''' <summary>
    ''' ベースアップ等支援加算であるかを返す。
    ''' </summary>
    Public Function IsBaseupSienKsn() As Boolean
        Return baseupSienKsn
    End Function

    ''' <summary>
    ''' ベースアップ等支援加算であるかを設定する。
    ''' </summary>
    Public Sub SetBaseupSienKsn(ByVal baseupSienKsn As Boolean)
        Me.baseupSienKsn = baseupSienKsn
    End Sub

    ''' <summary>
    ''' サービス種類で施設種類判断するかを返す。
    ''' </summary>
    Public Function IsFacilityTypeSyoguksnByServiceKindCode() As Boolean
        ' Both facility-type flags start False, and they are independent of each other; no code
        ' here prevents both from being true.
        Return facilityTypeSyoguksnByServiceKindCode
    End Function

    ''' <summary>
    ''' サービス種類で施設種類判断するかを設定する。
    ''' </summary>
    Public Sub SetFacilityTypeSyoguksnByServiceKindCode(ByVal facilityTypeSyoguksnByServiceKindCode As Boolean)
        Me.facilityTypeSyoguksnByServiceKindCode = facilityTypeSyoguksnByServiceKindCode
    End Sub

    ''' <summary>
    ''' 施設種類で施設種類判断するかを返す。
    ''' </summary>
    Public Function IsFacilityTypeSyoguksnByFacilityType() As Boolean
        Return facilityTypeSyoguksnByFacilityType
    End Function

    ''' <summary>
    ''' 施設種類で施設種類判断するかを設定する。
    ''' </summary>
    Public Sub SetFacilityTypeSyoguksnByFacilityType(ByVal facilityTypeSyoguksnByFacilityType As Boolean)
        ' The value is stored as given, with no check against the service-kind flag.
        Me.facilityTypeSyoguksnByFacilityType = facilityTypeSyoguksnByFacilityType
    End Sub

    ''' <summary>
    ''' 制御設定を返す。
    ''' </summary>
    Public Function GetControlConfiguration() As ControlMaster.TO.ControlConfiguration
        ' Returns the held object itself, so changes made through it alter this CareService; use
        ' Clone for a separate copy.
        Return controlConfiguration
    End Function

    ''' <summary>
    ''' 制御設定を設定する。
    ''' </summary>
    Public Sub SetControlConfiguration(ByVal controlConfiguration As ControlMaster.TO.ControlConfiguration)
        ' The given reference is stored as is, so the caller and this object share it; if Nothing
        ' is set, Clone throws when it copies this field.
        Me.controlConfiguration = controlConfiguration
    End Sub

    ''' <summary>
    ''' 検索設定を返す。
    ''' </summary>
    Public Function GetSearchConfiguration() As SearchConfiguration
        ' Returns the live object, so calling setters on it changes this CareService's search
        ' settings.
        Return searchConfiguration
    End Function

    ''' <summary>
    ''' 検索設定を設定する。
    ''' </summary>
    Public Sub SetSearchConfiguration(ByVal searchConfiguration As SearchConfiguration)
        ' The reference is stored without a copy, and the same sharing and Nothing rule as
        ' SetControlConfiguration applies.
        Me.searchConfiguration = searchConfiguration
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies every field, including those declared in Service, shallowly; the
    ''' strings, integers and Booleans need nothing more, so only the two configuration references
    ''' are replaced.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The copy has its own configuration objects.
        Dim copy As CareService = DirectCast(MyBase.MemberwiseClone, CareService)
        ' Without this, the copy and the original would share one ControlConfiguration, and a
        ' change through either would show in both; how deep this copy goes depends on
        ' ControlConfiguration.Clone.
        copy.controlConfiguration = DirectCast(controlConfiguration.Clone, ControlMaster.TO.ControlConfiguration)
        ' SearchConfiguration.Clone is a MemberwiseClone over String fields only, so this gives
        ' the copy fully independent search settings.
        copy.searchConfiguration = DirectCast(searchConfiguration.Clone, SearchConfiguration)
        ' The result is typed Object to satisfy ICloneable, so callers must DirectCast it back to
        ' CareService.
        Return copy
    End Function

End Class
End Namespace
