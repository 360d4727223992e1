Namespace Business.Master.TO
''' <summary>
''' サービスマスタ検索設定クラス(加算・減算の区分)
''' </summary>
Public Class SearchConfiguration
    Implements ICloneable

    '施設等の区分
    Private facilityType As String = ""

    '特別地域加算
    Private specialAreaAdder As String = ""

    '小規模事業所加算(中山間地域等)
    Private officedivision As String = ""

    '規模区分
    Private scaledivision As String = ""

    '中山間地域等提供加算
    Private areaivision As String = ""

    '職員の欠員による減算("0"はなし)
    Private sybsgsn As String = "0"

    '同一建物減算("0"はなし)
    Private smbldgsn As String = "0"

    '感染症対応
    Private kansenTiaou As String = ""

    '特定事業所加算V
    Private tokuteiV As String = ""

    '移行未定
    Private ikouMitei As String = ""

    '生活機能向上連携
    Private seikatuRiha As String = ""

    '感染症特例
    Private kaigoKansenTokurei As String = ""

    '過少サービス減算
    Private kaigoKsyouService As String = ""

    'サテライト体制
    Private kaigoSatelliteTaisei As String = ""

    '業務継続計画未策定減算
    Private kaigoGyomuKeikakuMisakutei As String = ""

    ''' <summary>
    ''' 施設等の区分を返す。
    ''' </summary>
    Public Function GetFacilityType() As String
        ' Like most fields here, this starts empty; only the two reduction fields start at "0".
        Return facilityType
    End Function

    ''' <summary>
    ''' 施設等の区分を設定する。
    ''' </summary>
    Public Sub SetFacilityType(ByVal facilityType As String)
        ' The value is stored without validation, and this class makes no cross-field check
        ' between facility type and any adder or reduction.
        Me.facilityType = facilityType
    End Sub

    ''' <summary>
    ''' 特別地域加算を返す。
    ''' </summary>
    Public Function GetSpecialAreaAdder() As String
        Return specialAreaAdder
    End Function

    ''' <summary>
    ''' 特別地域加算を設定する。
    ''' </summary>
    Public Sub SetSpecialAreaAdder(ByVal specialAreaAdder As String)
        ' The value is kept as passed; an empty string and Nothing are both accepted and are not
        ' normalised to each other.
        Me.specialAreaAdder = specialAreaAdder
    End Sub

    ''' <summary>
    ''' 小規模事業所加算(中山間地域等)を返す。
    ''' </summary>
    Public Function GetOfficedivision() As String
        Return officedivision
    End Function

    ''' <summary>
    ''' 小規模事業所加算(中山間地域等)を設定する。
    ''' </summary>
    Public Sub SetOfficedivision(ByVal officedivision As String)
        ' The value is kept as passed; nothing here relates it to the scale division or the area
        ' provision adder.
        Me.officedivision = officedivision
    End Sub

    ''' <summary>
    ''' 規模区分を返す。
    ''' </summary>
    Public Function GetScaledivision() As String
        Return scaledivision
    End Function

    ''' <summary>
    ''' 規模区分を設定する。
    ''' </summary>
    Public Sub SetScaledivision(ByVal scaledivision As String)
        ' The value is kept as passed, with no check against the facility type set above.
        Me.scaledivision = scaledivision
    End Sub

    ''' <summary>
    ''' 中山間地域等提供加算を返す。
    ''' </summary>
    Public Function GetAreaivision() As String
        Return areaivision
    End Function

    ''' <summary>
    ''' 中山間地域等提供加算を設定する。
    ''' </summary>
    Public Sub SetAreaivision(ByVal areaivision As String)
        ' This setter is independent of SetOfficedivision, so both area-related adders may be set
        ' at once.
        Me.areaivision = areaivision
    End Sub

    ''' <summary>
    ''' 職員の欠員による減算を返す。
    ''' </summary>
    Public Function GetSybsgsn() As String
        ' Defaults to "0", the no-reduction value per its field comment, unlike the empty defaults
        ' of the other codes; a fresh object therefore reports no staffing-shortage reduction.
        Return sybsgsn
    End Function

    ''' <summary>
    ''' 職員の欠員による減算を設定する。
    ''' </summary>
    Public Sub SetSybsgsn(ByVal sybsgsn As String)
        ' Setting an empty string here replaces the "0" default, so the value no longer equals
        ' that no-reduction code.
        Me.sybsgsn = sybsgsn
    End Sub

    ''' <summary>
    ''' 同一建物減算を返す。
    ''' </summary>
    Public Function GetSmbldgsn() As String
        ' Like the staffing reduction, this defaults to "0", meaning no same-building reduction,
        ' rather than to an empty string.
        Return smbldgsn
    End Function

    ''' <summary>
    ''' 同一建物減算を設定する。
    ''' </summary>
    Public Sub SetSmbldgsn(ByVal smbldgsn As String)
        ' The value is kept as passed, so callers that want no reduction must set "0" explicitly,
        ' not an empty string.
        Me.smbldgsn = smbldgsn
    End Sub

    ''' <summary>
    ''' 感染症対応を返す。
    ''' </summary>
    Public Function GetKansenTiaou() As String
        Return kansenTiaou
    End Function

    ''' <summary>
    ''' 感染症対応を設定する。
    ''' </summary>
    Public Sub SetKansenTiaou(ByVal kansenTiaou As String)
        Me.kansenTiaou = kansenTiaou
    End Sub

    ''' <summary>
    ''' 特定事業所加算Vを返す。
    ''' </summary>
    Public Function GetTokuteiV() As String
        Return tokuteiV
    End Function

    ''' <summary>
    ''' 特定事業所加算Vを設定する。
    ''' </summary>
    Public Sub SetTokuteiV(ByVal tokuteiV As String)
        ' The value is kept as passed; this field has no link to the other adder fields.
        Me.tokuteiV = tokuteiV
    End Sub

    ''' <summary>
    ''' 移行未定を返す。
    ''' </summary>
    Public Function GetIkouMitei() As String
        Return ikouMitei
    End Function

    ''' <summary>
    ''' 移行未定を設定する。
    ''' </summary>
    Public Sub SetIkouMitei(ByVal ikouMitei As String)
        Me.ikouMitei = ikouMitei
    End Sub

    ''' <summary>
    ''' 生活機能向上連携を返す。
    ''' </summary>
    Public Function GetSeikatuRiha() As String
        Return seikatuRiha
    End Function

    ''' <summary>
    ''' 生活機能向上連携を設定する。
    ''' </summary>
    Public Sub SetSeikatuRiha(ByVal seikatuRiha As String)
        ' The value is kept as passed; like the other setters, this does no format or range check.
        Me.seikatuRiha = seikatuRiha
    End Sub

    ''' <summary>
    ''' 感染症特例を返す。
    ''' </summary>
    Public Function GetKaigoKansenTokurei() As String
        Return kaigoKansenTokurei
    End Function

    ''' <summary>
    ''' 感染症特例を設定する。
    ''' </summary>
    Public Sub SetKaigoKansenTokurei(ByVal kaigoKansenTokurei As String)
        Me.kaigoKansenTokurei = kaigoKansenTokurei
    End Sub

    ''' <summary>
    ''' 過少サービス減算を返す。
    ''' </summary>
    Public Function GetKaigoKsyouService() As String
        Return kaigoKsyouService
    End Function

    ''' <summary>
    ''' 過少サービス減算を設定する。
    ''' </summary>
    Public Sub SetKaigoKsyouService(ByVal kaigoKsyouService As String)
        ' The value is stored without validation, and nothing here relates it to the staffing or
        ' same-building reductions.
        Me.kaigoKsyouService = kaigoKsyouService
    End Sub

    ''' <summary>
    ''' サテライト体制を返す。
    ''' </summary>
    Public Function GetKaigoSatelliteTaisei() As String
        Return kaigoSatelliteTaisei
    End Function

    ''' <summary>
    ''' サテライト体制を設定する。
    ''' </summary>
    Public Sub SetKaigoSatelliteTaisei(ByVal kaigoSatelliteTaisei As String)
        Me.kaigoSatelliteTaisei = kaigoSatelliteTaisei
    End Sub

    ''' <summary>
    ''' 業務継続計画未策定減算を返す。
    ''' </summary>
    Public Function GetKaigoGyomuKeikakuMisakutei() As String
        Return kaigoGyomuKeikakuMisakutei
    End Function

    ''' <summary>
    ''' 業務継続計画未策定減算を設定する。
    ''' </summary>
    Public Sub SetKaigoGyomuKeikakuMisakutei(ByVal kaigoGyomuKeikakuMisakutei As String)
        ' This is the last of the string settings; every field in the class is a String, which is
        ' what lets Clone stay shallow.
        Me.kaigoGyomuKeikakuMisakutei = kaigoGyomuKeikakuMisakutei
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone is enough because every field is an immutable String, so the copy shares
        ' no mutable state; CareService.Clone relies on this for independent search settings.
        Return MyBase.MemberwiseClone
    End Function

End Class
End Namespace
