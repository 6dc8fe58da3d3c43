Imports SK5019

Public Class ScreenTests
    <Fact>
    Public Sub DefaultDefinition_ShowsItsItems_AndTheStaffRangeFollows担当者別()
        Db.Masters()
        Dim seen As New List(Of Boolean)
        Call New Driver().OnScreen(
            Sub()
                ' This records the visibility of the default items and the initial state of the
                ' check boxes and the option, in order, for the single compare at the end.
                seen.AddRange({Driver.Frm.txt店舗From.Visible, Driver.Frm.txt店舗To.Visible, Driver.Frm.txt日付From.Visible, Driver.Frm.txt日付To.Visible,
                               Driver.Frm.txt担当者From.Visible, Driver.Frm.txt担当者To.Visible, Driver.Frm.txt年月From.Visible,
                               Driver.Frm.chk1_1.Checked, Driver.Frm.chk1_2.Checked, Driver.Frm.rbn1_1.Checked, Driver.Frm.txt担当者From.Enabled})
                ' Choosing 担当者別 enables the staff range, which the default option leaves disabled.
                Driver.Frm.rbn1_2.Checked = True
                seen.Add(Driver.Frm.txt担当者From.Enabled And Driver.Frm.txt担当者To.Enabled)
                ' The date field defaults to today's date.
                Assert.Equal(Format(Now, "yyyy/MM/dd"), Driver.Frm.txt日付From.Text)
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal({True, True, True, False, True, True, False, True, True, True, False, True}, seen)
    End Sub

    <Fact>
    Public Sub InputErrors_AndNoStoreCheck_RefuseToRunWithMessage17()
        Db.Masters()
        Dim msgs As New List(Of String)
        ' Each case changes the screen, presses F5 and records the message. Two visible forms
        ' means no report or dialog opened.
        Dim act = Sub(change As Action)
                      change()
                      Driver.Key(5)
                      msgs.Add(Driver.Message())
                      Assert.Equal(2, Driver.VisibleForms().Count)
                  End Sub
        Call New Driver().OnScreen(
            Sub()
                act(Sub()
                        ' Here From is above To.
                        Driver.Frm.txt店舗From.Text = "5"
                        Driver.Frm.txt店舗To.Text = "3"
                    End Sub)
                ' Here the code is not numeric.
                act(Sub() Driver.Frm.txt店舗To.Text = "x")
                act(Sub()
                        Driver.Frm.txt店舗To.Text = "99999"
                        ' 2026/02/30 is not a calendar date.
                        Driver.Frm.txt日付From.Text = "2026/02/30"
                    End Sub)
                ' A date without slashes is typed and both check boxes are turned off. The last
                ' case then restores the slashed date and is still refused.
                Driver.Frm.txt日付From.Text = "20261216"
                Driver.Frm.chk1_1.Checked = False
                Driver.Frm.chk1_2.Checked = False
                act(Sub() Driver.Frm.txt日付From.Text = "2026/12/16")
                Assert.False(Driver.Frm.mblnERR_On)
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal(Enumerable.Repeat("入力内容に誤りがあります。", 4), msgs)
    End Sub

    <Fact>
    Public Sub FixedProcessingStore_AndThePeriodGroup_FollowSettingsAndCommandLine()
        Db.Masters()
        ' This flips the flag before 期間指定 from 0 to 1, in the definition written by a first start.
        Driver.EditDefinition(Function(s) s.Replace(",0,期間指定", ",1,期間指定"))
        Dim drv As New Driver(True)
        ' This is set after the Driver's constructor, which would otherwise restore the shipped
        ' value.
        Driver.EditSettings("Xml処理店舗", "2")
        Dim seen As New List(Of Object)
        drv.OnScreen(
            Sub()
                seen.AddRange({Driver.Frm.txt店舗From.Text, Driver.Frm.txt店舗From.Enabled, Driver.Frm.txt店舗To.Visible,
                               Driver.Frm.ActiveControl Is Driver.Frm.txt日付From, Driver.Frm.rbn2_1.Visible, Driver.Frm.rbn2_6.Checked})
                Driver.Key(1)
            End Sub).Run()
        ' Store 2 is fixed: its field is shown but disabled, To is hidden, and focus starts on the
        ' date. The period group is visible, with rbn2_6 chosen.
        Assert.Equal(New Object() {"2", False, False, True, True, True}, seen)
    End Sub
End Class
