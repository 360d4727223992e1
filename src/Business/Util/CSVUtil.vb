Imports System.IO
Imports System.Text

Namespace Business.Util
''' <summary>
''' CSV項目編集クラス。文字項目は「"」で囲み、数値項目はそのまま書く。
''' ToEnd～はレコードの最終項目で、区切りのカンマを付けない。
''' </summary>
Public Class CSVUtil

    ''' <summary>
    ''' 文字項目を区切り付きで返す。
    ''' </summary>
    Public Shared Function ToCSV(ByVal value As String) As String
        ' Builds on ToEndCSV and only appends the separator, so quoting and doubling of quotes are
        ' the same in both.
        Return ToEndCSV(value) & ","
    End Function

    ''' <summary>
    ''' 数値項目を区切り付きで返す。
    ''' </summary>
    Public Shared Function ToCSVZero(ByVal value As Long) As String
        ' Builds on ToEndCSVZero and appends a comma; the number stays unquoted.
        Return ToEndCSVZero(value) & ","
    End Function

    ''' <summary>
    ''' 最終の文字項目を返す。
    ''' </summary>
    Public Shared Function ToEndCSV(ByVal value As String) As String
        ' Nothing is written as an empty quoted item, and each embedded quote is doubled, so a"b
        ' comes out as "a""b".
        Return """" & If(value, "").Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' 最終の数値項目を返す。
    ''' </summary>
    Public Shared Function ToEndCSVZero(ByVal value As Long) As String
        ' Numbers are written without quotes, and 0 gives the digit 0, never an empty item.
        Return value.ToString()
    End Function

    ''' <summary>
    ''' 出力フォルダのData配下のCSVファイル(UTF-8、1行目は項目名)を読み、行ごとに項目名と値の表を返す。
    ''' </summary>
    ''' <param name="fileName">ファイル名</param>
    Friend Shared Function ReadDataFile(ByVal fileName As String) As IList(Of Dictionary(Of String, String))
        Dim rows As New List(Of Dictionary(Of String, String))
        ' The path is fixed under the application's base directory; a missing file throws, and an
        ' empty file fails at lines(0) below.
        Dim lines() As String = File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "Data", fileName), Encoding.UTF8)
        ' The split is made on every comma with no quote handling, so no cell may contain a comma;
        ' header names are used untrimmed as keys.
        Dim names() As String = lines(0).Split(","c)
        For Each line As String In lines.Skip(1)
            ' Blank and whitespace-only lines, such as a trailing newline, are skipped instead of
            ' becoming empty rows.
            If line.Trim().Length = 0 Then Continue For
            Dim values() As String = line.Split(","c)
            Dim row As New Dictionary(Of String, String)
            For i As Integer = 0 To names.Length - 1
                ' Short lines are padded with empty strings and values past the header count are
                ' dropped, so every row has exactly the header keys; with a duplicate header name,
                ' the later column's value is kept.
                row(names(i)) = If(i < values.Length, values(i), "")
            Next
            rows.Add(row)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' 年月(YYYYMM)が開始年月(StartYm)から終了年月(EndYm)の間にあり、条件に合う最初の行を返す。ない場合はNothingを返す。
    ''' </summary>
    Friend Shared Function FindRow(ByVal rows As IList(Of Dictionary(Of String, String)), ByVal yyyymm As String, ByVal match As Func(Of Dictionary(Of String, String), Boolean)) As Dictionary(Of String, String)
        ' The ordinal comparison works as a date comparison only because YYYYMM is fixed-width
        ' digits; for example, 202404 falls within 202304 to 202503, both ends included, and the
        ' first such row in file order wins.
        Return rows.FirstOrDefault(Function(row) String.CompareOrdinal(row("StartYm"), yyyymm) <= 0 AndAlso _
                                       String.CompareOrdinal(yyyymm, row("EndYm")) <= 0 AndAlso match(row))
    End Function

End Class
End Namespace
