'--------------------------------------------------------------------------------
'　機能：日付範囲と締日による年月範囲
'--------------------------------------------------------------------------------
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    ''' <summary>
    ''' A value of 0 or 31 and above means month-end closing, while 1..30 ends each month on that
    ''' day.
    ''' </summary>
    Public mint締日 As Integer             '0,31:月末
    Public mintStartDate As Integer         'yyyyMMdd
    Public mintEndDate As Integer
    Public mintStart月日付 As Integer       '締日で区切った月の初日
    Public mintEnd月日付 As Integer         '　　　　〃　　　　最終日

    Private mdatStart As Date
    Private mdatEnd As Date

    '開始・終了日付を取り込む　日付でない、開始＞終了はFalse
    Public Function Fnc日付範囲取得() As Boolean
        ' This must succeed before Fnc年月範囲取得, which reads mdatStart.
        If Date.TryParseExact(CStr(mintStartDate), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, mdatStart) = False Then
            Return False
        End If
        If Date.TryParseExact(CStr(mintEndDate), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, mdatEnd) = False Then
            Return False
        End If
        Return mdatStart <= mdatEnd
    End Function

    '開始日付を含む締月の範囲
    Public Function Fnc年月範囲取得() As Boolean
        Dim dat月 As Date = New Date(mdatStart.Year, mdatStart.Month, 1)
        ' For example, with 締日 20 a start of 2026/12/16 (16 ≤ 20) gives 2026/11/21..2026/12/20,
        ' and a start of 2026/12/21 moves to 2026/12/21..2027/01/20.
        If mint締日 <= 0 Or mint締日 >= 31 Then
            mintStart月日付 = CInt(Format(dat月, "yyyyMMdd"))
            mintEnd月日付 = CInt(Format(dat月.AddMonths(1).AddDays(-1), "yyyyMMdd"))
            Return True
        End If
        '締日を過ぎていれば翌月締め
        If mdatStart.Day > fnc締日付(dat月).Day Then
            dat月 = dat月.AddMonths(1)
        End If
        mintStart月日付 = CInt(Format(fnc締日付(dat月.AddMonths(-1)).AddDays(1), "yyyyMMdd"))
        mintEnd月日付 = CInt(Format(fnc締日付(dat月), "yyyyMMdd"))
        Return True
    End Function

    '月の締日（月末を超えれば月末）
    Private Function fnc締日付(ByVal dat月 As Date) As Date
        ' The day is clamped to the month length, so 締日 30 in February yields Feb 28 (or 29).
        Return New Date(dat月.Year, dat月.Month, Math.Min(mint締日, Date.DaysInMonth(dat月.Year, dat月.Month)))
    End Function
End Class
