Namespace cls共通
    ''' <summary>日付管理：基準日付の週と、締日で区切った月の範囲 (yyyymmdd)</summary>
    Public Class mCls日付管理
        ''' <summary>
        ''' mint週開始 counts days the same way as Date.DayOfWeek (Sunday = 0).
        ''' </summary>
        Public mint週開始 As Integer      '   日曜日 = 0 から 土曜日 = 6
        Public mint期首 As Integer
        Public mint締日 As Integer        '   0 = 月末締め
        Public mintStartDate As Integer
        Public mintEndDate As Integer
        Public mintStart週日付 As Integer
        Public mintEnd週日付 As Integer
        Public mintStart月日付 As Integer
        Public mintEnd月日付 As Integer

        Private Shared Function fncDate(ByVal intDate As Integer) As Date
            ' Splits yyyymmdd into its parts: \ 10000 is the year, \ 100 Mod 100 the month and Mod
            ' 100 the day. An impossible date makes New Date throw.
            Return New Date(intDate \ 10000, intDate \ 100 Mod 100, intDate Mod 100)
        End Function

        Private Shared Function fncInt(ByVal dtm As Date) As Integer
            Return dtm.Year * 10000 + dtm.Month * 100 + dtm.Day
        End Function

        '   mintStartDate を含み、mint週開始 の曜日から始まる７日間
        Public Function Fnc日付範囲取得() As Boolean
            Dim dtm As Date = fncDate(mintStartDate)
            ' Counts the days back to the week's first day. A Wednesday (3) with start 1 gives (3
            ' - 1 + 7) Mod 7 = 2. The + 7 keeps the result from going negative, so a Tuesday (2)
            ' with start 6 gives 3.
            Dim dtmStart As Date = dtm.AddDays(-((dtm.DayOfWeek - mint週開始 + 7) Mod 7))
            mintStart週日付 = fncInt(dtmStart)
            mintEnd週日付 = fncInt(dtmStart.AddDays(6))
            Return True
        End Function

        '   mintStartDate を含む、mint締日 で締めた月
        Public Function Fnc年月範囲取得() As Boolean
            Dim dtm As Date = fncDate(mintStartDate)
            Dim dtmEnd As Date = fnc締日(dtm.Year, dtm.Month)
            ' With mint締日 = 20, day 25 lies past this month's close. Its period therefore ends on
            ' the 20th of next month and starts on the 21st of this one.
            If dtm > dtmEnd Then dtmEnd = fnc締日(dtm.AddMonths(1).Year, dtm.AddMonths(1).Month)
            Dim dtmPrev As Date = dtmEnd.AddMonths(-1)
            mintStart月日付 = fncInt(fnc締日(dtmPrev.Year, dtmPrev.Month).AddDays(1))
            mintEnd月日付 = fncInt(dtmEnd)
            Return True
        End Function

        Private Function fnc締日(ByVal intYear As Integer, ByVal intMonth As Integer) As Date
            Dim intLast As Integer = Date.DaysInMonth(intYear, intMonth)
            ' With mint締日 = 31, a 30-day month closes on its 30th.
            Return New Date(intYear, intMonth, If(mint締日 = 0, intLast, Math.Min(mint締日, intLast)))
        End Function
    End Class
End Namespace
