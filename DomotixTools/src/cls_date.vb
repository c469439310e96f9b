Public Class cls_date

    ''' <summary>
    ''' True on a French public holiday: the fixed ones, Easter Monday, Ascension and Whit Monday.
    ''' </summary>
    Public Shared Function is_holiday(ByVal e_day As Date) As Boolean
        Select Case e_day.Month * 100 + e_day.Day
            Case 101, 501, 508, 714, 815, 1101, 1111, 1225
                Return True
        End Select
        Dim l_easter As Date = easter_sunday(e_day.Year)
        Dim l_offset As Integer = CInt(e_day.Date.Subtract(l_easter).TotalDays)
        Return l_offset = 1 Or l_offset = 39 Or l_offset = 50
    End Function

    ''' <summary>
    ''' Gregorian Easter Sunday (anonymous algorithm).
    ''' </summary>
    Private Shared Function easter_sunday(ByVal e_year As Integer) As Date
        Dim a As Integer = e_year Mod 19
        Dim b As Integer = e_year \ 100
        Dim c As Integer = e_year Mod 100
        Dim d As Integer = b \ 4
        Dim e As Integer = b Mod 4
        Dim f As Integer = (b + 8) \ 25
        Dim g As Integer = (b - f + 1) \ 3
        Dim h As Integer = (19 * a + b - d - g + 15) Mod 30
        Dim i As Integer = c \ 4
        Dim k As Integer = c Mod 4
        Dim l As Integer = (32 + 2 * e + 2 * i - h - k) Mod 7
        Dim m As Integer = (a + 11 * h + 22 * l) \ 451
        Dim l_month As Integer = (h + l - 7 * m + 114) \ 31
        Dim l_day As Integer = ((h + l - 7 * m + 114) Mod 31) + 1
        Return New Date(e_year, l_month, l_day)
    End Function

End Class
