Imports SK5019

Public Class ReportTests
    ''' <summary>
    ''' The columns are TENPO, then days, items and sales for weeks 1 to 4, in the order in which
    ''' gdtbMain is compared.
    ''' </summary>
    Private Shared ReadOnly Weeks() As String = {"TENPO", "DAYS_1", "KOSU_1", "URKEI_1", "DAYS_2", "KOSU_2", "URKEI_2",
                                                "DAYS_3", "KOSU_3", "URKEI_3", "DAYS_4", "KOSU_4", "URKEI_4"}

    ''' <summary>Sets the screen, clicks F5 on the panel, and hands on gdtbMain, gdtbKyaku and the report's pages.</summary>
    Private Shared Sub RunF5(ByVal setup As Action, ByVal check As Action(Of List(Of String())), Optional ByVal drv As Driver = Nothing)
        ' Tests that edited the screen definition pass New Driver(True). A plain New Driver
        ' deletes the definition, so the defaults are written again.
        Call If(drv, New Driver()).OnScreen(
            Sub()
                Driver.Frm.txt日付From.Text = "2026/12/16"
                setup()
                ' The F5 button on the panel, found by its Tag, is clicked instead of typing the
                ' key.
                Driver.Frm.CntFP.Controls.OfType(Of Button)().First(Function(b) CInt(b.Tag) = 5).PerformClick()
            End Sub).OnReport(check).OnScreen(Sub() Driver.Key(1)).Run()
    End Sub

    <Fact>
    Public Sub F5_店別_SumsTheFourWeeksPerStoreAndTotal_AndShowsThem()
        Db.Sales()
        Dim main() As String = Nothing, kyaku() As String = Nothing, pages As List(Of String()) = Nothing
        RunF5(Sub()
              End Sub,
              Sub(p)
                  main = Driver.Rows(gdtbMain, Weeks)
                  kyaku = Driver.Rows(gdtbKyaku, "TENPO", "TANTO", "KYAKU_1", "KYAKU_2", "KYAKU_3", "KYAKU_4")
                  pages = p
              End Sub)
        ' Store 2 has one sale in each of weeks 2 to 4: 8 items for 8000, 6 for 7000 and 2 for
        ' 2500. The 99999 row adds both stores; in week 3, for example, that is 1+1 = 2 days, 4+6
        ' = 10 items and 4400+7000 = 11400.
        Assert.Equal({"1/2/18/19000/0/0/0/1/4/4400/1/7/7700", "2/0/0/0/1/8/8000/1/6/7000/1/2/2500",
                      "99999/2/18/19000/1/8/8000/2/10/11400/2/9/10200"}, main)
        ' Store 1's week-1 count of 7 can only be 4+2+1 of its URTZT rows, so the KUBN 3 row and
        ' the DKUBN 1 row are not counted. The rows are sorted so that their order does not
        ' matter.
        Assert.Equal({"1/99999/7/0/2/2", "2/99999/0/3/3/1", "99999/99999/7/3/5/3"}, kyaku.OrderBy(Function(s) s))
        Assert.Single(pages)
        Dim texts As String() = pages(0)
        ' The two store names and the total label must appear in this order on the page.
        Assert.Equal({"本店", "駅前店", "合　計"}, texts.Where(Function(t) t = "本店" OrElse t = "駅前店" OrElse t = "合　計"))
        Assert.Contains("2.57", texts)         ' 18 items / 7 customers, store 1, three weeks back
        Assert.Contains("2.00", texts)         ' 10 items / 5 customers, total, last week
        Assert.Contains("5,700", texts)        ' 11,400 / 2 days, total, last week
        Assert.Contains("2026/11/22-2026/11/28", texts)
    End Sub

    <Fact>
    Public Sub F5_担当者別_ListsStaffWithinStore_WithStoreSubtotals_AndTheStaffRangeNarrows()
        Db.Sales()
        Dim main() As String = Nothing, pages As List(Of String()) = Nothing
        RunF5(Sub() Driver.Frm.rbn1_2.Checked = True,
              Sub(p)
                  main = Driver.Rows(gdtbMain, {"TANTO"}.Concat(Weeks).ToArray())
                  pages = p
              End Sub)
        ' Each staff row appears twice, once under its store and again with TENPO 99999, with the
        ' same figures. In week 1, 101 and 102 together give store 1's 18 items and 19000.
        Assert.Equal({"101/1/2/15/16000/0/0/0/1/4/4400/0/0/0", "102/1/1/3/3000/0/0/0/0/0/0/1/7/7700",
                      "201/2/0/0/0/1/8/8000/0/0/0/1/2/2500", "202/2/0/0/0/0/0/0/1/6/7000/0/0/0",
                      "101/99999/2/15/16000/0/0/0/1/4/4400/0/0/0", "102/99999/1/3/3000/0/0/0/0/0/0/1/7/7700",
                      "201/99999/0/0/0/1/8/8000/0/0/0/1/2/2500", "202/99999/0/0/0/0/0/0/1/6/7000/0/0/0"}, main)
        Dim texts As String() = pages.SelectMany(Function(p) p).ToArray()
        ' Up to the first subtotal, 山田 comes before 佐藤.
        Assert.Equal({"山田", "佐藤", "小　計"}, texts.Take(Array.IndexOf(texts, "小　計") + 1).Where(Function(t) t = "山田" OrElse t = "佐藤" OrElse t = "小　計"))
        Assert.Contains("2.50", texts)         ' 山田: 15 items / 6 customers
        ' The subtotal's days add each staff member's days: 2 for 101 plus 1 for 102 makes 3,
        ' although store 1 sold on only two dates.
        Assert.Contains("6,333", texts)        ' 本店 subtotal: 19,000 / 3 days
        Assert.Contains("2.57", texts)         ' 本店 subtotal: 18 items / 7 store customers

        ' A second run with the staff range 102 to 201 keeps only those codes, across both stores.
        RunF5(Sub()
                  Driver.Frm.rbn1_2.Checked = True
                  Driver.Frm.txt担当者From.Text = "102"
                  Driver.Frm.txt担当者To.Text = "201"
              End Sub,
              Sub(p) main = Driver.Rows(gdtbMain, "TENPO", "TANTO"))
        Assert.Equal({"1/102", "2/201", "99999/102", "99999/201"}, main)
    End Sub

    <Fact>
    Public Sub F5_担当者別_WithTheTitleItemOn_ListsStaffWithoutSalesAsZeros()
        Db.Masters()
        Db.Exec("INSERT INTO URTZM (KAISYA, TENPO, TANTO, S_DATE, KOSU, URKEI) VALUES (1, 1, 101, 20261214, 2, 1000)")
        ' This switches the title item's flag from 0000 to 0001. If the definition is missing,
        ' EditDefinition first has a start write the defaults.
        Driver.EditDefinition(Function(s) s.Replace("<Xmlタイトル>Dummy,           ,0000,", "<Xmlタイトル>Dummy,           ,0001,"))
        Dim main() As String = Nothing, texts() As String = Nothing
        RunF5(Sub() Driver.Frm.rbn1_2.Checked = True,
              Sub(p)
                  main = Driver.Rows(gdtbMain, "TENPO", "TANTO", "DAYS_4", "URKEI_4")
                  texts = p.SelectMany(Function(x) x).ToArray()
              End Sub, New Driver(True))
        ' Only 101 sold, 2 items for 1000 on 12/14 in week 4. The other three staff from TANTOMF
        ' appear with zeros.
        Assert.Equal({"1/101/1/1000", "1/102/0/0", "2/201/0/0", "2/202/0/0", "99999/101/1/1000", "99999/102/0/0", "99999/201/0/0", "99999/202/0/0"}, main)
        Assert.Contains("高橋", texts)
    End Sub

    <Fact>
    Public Sub F5_担当者別_WithTheStoreSelection_PrefillsOnlyTheCheckedStoresStaff()
        Db.Masters()
        Db.Exec("INSERT INTO URTZM (KAISYA, TENPO, TANTO, S_DATE, KOSU, URKEI) VALUES (1, 1, 101, 20261214, 2, 1000)")
        ' The store item becomes the selection list (flag 10); the date and staff items then are the
        ' first and second ranges of the report's conditions.
        Driver.EditDefinition(Function(s) s.Replace("<Xmlタイトル>Dummy,           ,0000,", "<Xmlタイトル>Dummy,           ,0001,").
                                            Replace("店舗コード*:   ,0001,", "店舗コード*:   ,0010,").Replace("0266,0002,", "0266,0001,").Replace("0298,0003,", "0298,0002,"))
        Dim main() As String = Nothing
        RunF5(Sub()
                  ' With flag 10 on the store item, the screen shows the store selection list.
                  Assert.True(Driver.Frm.gFrm店舗選択.Visible)
                  Driver.Frm.gFrm店舗選択.SetItemChecked(1, True)
                  Driver.Frm.rbn1_2.Checked = True
              End Sub,
              Sub(p) main = Driver.Rows(gdtbMain, "TENPO", "TANTO", "URKEI_4"), New Driver(True))
        ' 101 appears through its sale, and both staff of store 2 appear with zeros. 102, which
        ' belongs to store 1 and has no sales, is not prefilled.
        Assert.Equal({"1/101/1000", "2/201/0", "2/202/0", "99999/101/1000", "99999/201/0", "99999/202/0"}, main)
    End Sub

    ''' <summary>
    ''' As subプリント実行処理 runs it for each week, from a screen that is shown modally and holds the
    ''' focus (on plain Xvfb no window manager moves it): shown modally, with no timer or input waking
    ''' its message loop, it must return with that week's rows.
    ''' </summary>
    <Fact>
    Public Sub 集計明細_ShownModallyFromAFocusedModalScreen_ReturnsEachWeeksRows()
        Db.Sales()
        ' This is the test's own connection, handed to the form as gcnnMate. It is closed once the
        ' thread ends or the wait runs out.
        Dim objDB As New clsCommDB.mclsCommDB With {.mstrPATH = Driver.Folder & "shipped"}
        objDB.pfc共通開始()
        objDB.pfcDBOpen()
        ' This matches KAISYA 1 of the inserted rows.
        gintIni会社 = 1
        Dim weeks As New List(Of String())
        Dim thread As New Threading.Thread(
            Sub()
                ' A plain form shown modally plays the screen that opens 集計明細.
                Dim frmScreen As New Form
                Dim frm As New Frm集計明細.mFrm集計明細 With {.gcnnMate = objDB.mcnnMate}
                AddHandler frmScreen.Shown,
                    Sub()
                        Driver.Focus(frmScreen)
                        ' These are the first and last of the four weeks. lngFrom + 6 gives
                        ' 20261128 and 20261219, which works only because neither week crosses a
                        ' month end.
                        For Each lngFrom As Long In {20261122, 20261213}
                            ' The parameters are reset for each week before the range and flags
                            ' are set.
                            frm.subPara_new()
                            frm.gPara基本(3).intGroup = 0
                            frm.gPara取得(51).blnGetFlag = True
                            frm.gPara基本(1).blnWhereFlag = True
                            frm.gPara基本(1).lngFrom = lngFrom
                            frm.gPara基本(1).lngTo = lngFrom + 6
                            ' Nothing in the test closes this dialog, so it must return by itself.
                            frm.ShowDialog()
                            ' Week 1 gives store 1's 10000+6000+3000. Week 4 gives 7700 and 2500
                            ' for the two stores.
                            weeks.Add(Driver.Rows(frm.gudtOutTable_1, "GTENPO", "URIALL_URKEI").OrderBy(Function(r) r).ToArray())
                        Next
                        ' Closing the outer screen ends its ShowDialog, and with it the thread.
                        frmScreen.Close()
                    End Sub
                frmScreen.ShowDialog()
            End Sub) With {.IsBackground = True}
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        ' A hung dialog leaves the background thread running; the 30-second limit on the join
        ' turns that into a failure.
        Dim blnReturned As Boolean = thread.Join(30000)
        ' The connection is closed before the asserts, so a failing assert cannot leave it open.
        objDB.mcnnMate.Close()
        Assert.True(blnReturned, "ShowDialog of 集計明細 never returned")
        Assert.Equal({({"1/19000"}), ({"1/7700", "2/2500"})}, weeks)
    End Sub
End Class
