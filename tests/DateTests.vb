Imports SK5019

Public Class DateTests
    <Fact>
    Public Sub WeekRange_StartsOnTheSetWeekday_AndHoldsTheBaseDate()
        Dim d As New cls共通.mCls日付管理 With {.mint週開始 = 1, .mintStartDate = 20261213}      ' a Sunday, weeks from Monday
        d.Fnc日付範囲取得()
        ' Monday 12/07 starts the week that holds Sunday 12/13, and that Sunday ends it.
        Assert.Equal({20261207, 20261213}, {d.mintStart週日付, d.mintEnd週日付})
    End Sub

    <Fact>
    Public Sub MonthRange_AfterTheClosingDay_RunsIntoTheNextMonth()
        Dim d As New cls共通.mCls日付管理 With {.mint締日 = 20, .mintStartDate = 20261225}
        d.Fnc年月範囲取得()
        ' 12/25 is past the 20th, so the period runs from 12/21 through 1/20 of the next year.
        Assert.Equal({20261221, 20270120}, {d.mintStart月日付, d.mintEnd月日付})
    End Sub
End Class
