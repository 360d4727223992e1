Namespace Business.ControlMaster.TO
''' <summary>
''' サービスマスタ制御設定クラス
''' </summary>
Public Class ControlConfiguration
    Implements ICloneable

    '居室区分(空は食費)
    Private serviceRoomType As String = ""

    '支給限度額対象区分(1:対象 0:対象外)
    Private supplyLimitType As String = ""

    'サービス日数区分(2:日数に数える)
    Private serviceDayType As String = ""

    '外泊区分(1,3:外泊)
    Private overnightType As String = ""

    '緊急時算定区分(1:緊急時 2:所定疾患)
    Private emergencyCalcType As String = ""

    '外部サービス種類コード
    Private externalServiceKindCode As String = ""

    'サービス条件
    Private serviceCondition As String = ""

    ''' <summary>
    ''' 居室区分(空は食費)を返す。
    ''' </summary>
    Public Function GetServiceRoomType() As String
        ' Starts as an empty string, and by the field note that default marks a food row.
        Return serviceRoomType
    End Function

    ''' <summary>
    ''' 居室区分(空は食費)を設定する。
    ''' </summary>
    Public Sub SetServiceRoomType(ByVal serviceRoomType As String)
        ' The value is stored as given, with no check against known room types.
        Me.serviceRoomType = serviceRoomType
    End Sub

    ''' <summary>
    ''' 支給限度額対象区分(1:対象 0:対象外)を返す。
    ''' </summary>
    Public Function GetSupplyLimitType() As String
        ' The sample program sets "1" here, so its rows count toward the supply limit.
        Return supplyLimitType
    End Function

    ''' <summary>
    ''' 支給限度額対象区分(1:対象 0:対象外)を設定する。
    ''' </summary>
    Public Sub SetSupplyLimitType(ByVal supplyLimitType As String)
        ' No check is made: a value other than 1 or 0 is stored as it is.
        Me.supplyLimitType = supplyLimitType
    End Sub

    ''' <summary>
    ''' サービス日数区分(2:日数に数える)を返す。
    ''' </summary>
    Public Function GetServiceDayType() As String
        Return serviceDayType
    End Function

    ''' <summary>
    ''' サービス日数区分(2:日数に数える)を設定する。
    ''' </summary>
    Public Sub SetServiceDayType(ByVal serviceDayType As String)
        ' The sample program sets "2" here, so its service lines are counted as days.
        Me.serviceDayType = serviceDayType
    End Sub

    ''' <summary>
    ''' 外泊区分(1,3:外泊)を返す。
    ''' </summary>
    Public Function GetOvernightType() As String
        ' Both 1 and 3 mark an overnight stay, so a test on this value has to accept either one.
        Return overnightType
    End Function

    ''' <summary>
    ''' 外泊区分(1,3:外泊)を設定する。
    ''' </summary>
    Public Sub SetOvernightType(ByVal overnightType As String)
        Me.overnightType = overnightType
    End Sub

    ''' <summary>
    ''' 緊急時算定区分(1:緊急時 2:所定疾患)を返す。
    ''' </summary>
    Public Function GetEmergencyCalcType() As String
        ' The empty default is neither an emergency (1) nor a designated illness (2).
        Return emergencyCalcType
    End Function

    ''' <summary>
    ''' 緊急時算定区分(1:緊急時 2:所定疾患)を設定する。
    ''' </summary>
    Public Sub SetEmergencyCalcType(ByVal emergencyCalcType As String)
        Me.emergencyCalcType = emergencyCalcType
    End Sub

    ''' <summary>
    ''' 外部サービス種類コードを返す。
    ''' </summary>
    Public Function GetExternalServiceKindCode() As String
        Return externalServiceKindCode
    End Function

    ''' <summary>
    ''' 外部サービス種類コードを設定する。
    ''' </summary>
    Public Sub SetExternalServiceKindCode(ByVal externalServiceKindCode As String)
        Me.externalServiceKindCode = externalServiceKindCode
    End Sub

    ''' <summary>
    ''' サービス条件を返す。
    ''' </summary>
    Public Function GetServiceCondition() As String
        Return serviceCondition
    End Function

    ''' <summary>
    ''' サービス条件を設定する。
    ''' </summary>
    Public Sub SetServiceCondition(ByVal serviceCondition As String)
        Me.serviceCondition = serviceCondition
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies each field; all seven fields are immutable Strings, so setting a
    ''' value on the copy leaves the original unchanged.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The result is typed as Object, so callers cast it back to ControlConfiguration.
        Return MyBase.MemberwiseClone
    End Function

End Class
End Namespace
