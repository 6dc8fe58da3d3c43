Imports System.IO
Imports System.Text
Imports SK5019

Public Class SettingsTests
    ''' <summary>
    ''' Both files are read back as Shift_JIS, so the Japanese element names in the asserted XML
    ''' compare as text.
    ''' </summary>
    Private Shared ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    <Fact>
    Public Sub F1_WritesTheSettingsBackUnchanged_AndEnds()
        Db.Masters()
        Call New Driver().OnScreen(Sub() Driver.Key(1)).Run()
        ' The file is read after Run has returned. The staff code shows as five zero-padded digits
        ' next to the level and CSV path, which is what the test name calls writing the settings
        ' back unchanged.
        Dim strText As String = File.ReadAllText(Driver.SettingsFile, Shift_JIS)
        Assert.Contains("<Xml担当者>00001</Xml担当者>", strText)
        Assert.Contains("<Xml担当Level>1</Xml担当Level>", strText)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>CSV</XmlCSV_WRITE_PATHLast>", strText)
    End Sub

    <Fact>
    Public Sub F1_Ends_WhileTheCursorSitsInAWrongEntry()
        Db.Masters()
        Call New Driver().OnScreen(
            Sub()
                ' An empty From date with focus on it leaves the cursor in an entry that fails.
                ' The test can only finish because the F1 below still ends the program.
                Driver.Frm.txt日付From.Text = ""
                Driver.Frm.txt日付From.Focus()
                Driver.Key(1)
            End Sub).Run(30)
    End Sub

    ''' <summary>
    ''' Shift+F1 answered with "123", then "abc": the box's title and prefill, and the header's 担当者
    ''' after each; F1 writes the code to the settings.
    ''' </summary>
    <Fact>
    Public Sub ShiftF1_ANumberBecomesTheStaffCode_OtherTextChangesNothing()
        Db.Masters()
        Dim seen As New List(Of String)
        Dim drv As New Driver()
        For Each strAnswer As String In {"123", "abc"}
            ' Each pass copies its answer into a local for the lambdas, because they run later
            ' inside Run, after the loop has finished.
            Dim strText As String = strAnswer
            ' Each pass queues three steps on the same driver: press key 13, answer the box once
            ' it is visible, then record the header text.
            drv.OnScreen(Sub() Driver.Key(13)).When(
                Function() Driver.VisibleForms().Any(Function(f) f.GetType() Is GetType(Form)),
                Sub()
                    Dim frm As Form = Driver.VisibleForms().First(Function(f) f.GetType() Is GetType(Form))
                    Dim txt As TextBox = frm.Controls.OfType(Of TextBox)().First()
                    ' Title and prefill are recorded before typing. The prefill is the current
                    ' staff code: "1" on the first pass and "123" on the second.
                    seen.AddRange({frm.Text, txt.Text})
                    txt.Text = strText
                    CType(frm.AcceptButton, Button).PerformClick()
                End Sub).OnScreen(Sub() seen.Add(gFrmプリント範囲.CntHP.Controls(8).Text))
        Next
        drv.OnScreen(Sub() Driver.Key(1)).Run()
        ' Trace: pass one records the title, "1" and header "123". Pass two records the title,
        ' prefill "123" and header "123", because "abc" leaves the code as it was.
        Assert.Equal({"SK5019週別売上一覧表", "1", "123", "SK5019週別売上一覧表", "123", "123"}, seen)
        Assert.Contains("<Xml担当者>00123</Xml担当者>", File.ReadAllText(Driver.SettingsFile, Shift_JIS))
    End Sub

    ''' <summary>Shift+F5 opens 設定; the printer is chosen and OK or Cancel clicked; the header's printer is handed on.</summary>
    Private Shared Function Choose(ByVal drv As Driver, ByVal blnOK As Boolean) As String
        Dim strHeader As String = Nothing
        drv.OnScreen(Sub() Driver.Key(17)).When(
            Function() Driver.OpenForm("FrmSK5019_設定") IsNot Nothing,
            Sub()
                Dim frm As Form = Driver.OpenForm("FrmSK5019_設定")
                ' PDF2 is selected before either button is clicked. The Cancel case therefore
                ' shows that selecting alone changes nothing.
                frm.Controls.OfType(Of ComboBox)().First().SelectedItem = "PDF2"
                CType(If(blnOK, frm.AcceptButton, frm.CancelButton), Button).PerformClick()
            End Sub).OnScreen(
            Sub()
                strHeader = gFrmプリント範囲.CntHP.Controls(11).Text
                Driver.Key(1)
            End Sub).Run()
        Return strHeader
    End Function

    <Fact>
    Public Sub 設定_OK_KeepsThePrinterInTheDefinitionAndHeader_Cancel_ChangesNothing()
        Db.Masters()
        ' After Cancel the header keeps "PDF" and gstrPrinterNm stays empty.
        Assert.Equal("PDF", Choose(New Driver(), False))
        Assert.Equal("", gstrPrinterNm)
        Assert.Equal("PDF2", Choose(New Driver(True), True))
        Assert.Equal("PDF2", gstrPrinterNm)
        Assert.Contains("<Xmlプリンター>PDF2</Xmlプリンター>", File.ReadAllText(Driver.DefinitionFile, Shift_JIS))
        Dim strHeader As String = Nothing
        ' A fresh start after the OK run shows the saved PDF2 reaching the header.
        Call New Driver(True).OnScreen(
            Sub()
                strHeader = gFrmプリント範囲.CntHP.Controls(11).Text
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal("PDF2", strHeader)
    End Sub
End Class
