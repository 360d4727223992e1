Namespace Business.Util
''' <summary>
''' 計算ユーティリティ
''' </summary>
Public Class MathUtil

    ''' <summary>
    ''' 指定桁で四捨五入する(0.5は0から遠い方へ丸める)。
    ''' </summary>
    ''' <param name="value">値</param>
    ''' <param name="digits">小数桁数</param>
    Public Shared Function ToHalfAjust(ByVal value As Double, ByVal digits As Integer) As Double
        Return CDbl(Math.Round(CDec(value), digits, MidpointRounding.AwayFromZero))
    End Function

End Class
End Namespace
