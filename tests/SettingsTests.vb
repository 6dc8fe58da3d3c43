Imports System.IO
Imports System.Text
Imports SK5019

Public Class SettingsTests
    Private Shared ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    <Fact>
    Public Sub F1_WritesTheSettingsBackUnchanged_AndEnds()
        Db.Masters()
        Call New Driver().OnScreen(Sub() Driver.Key(1)).Run()
        Dim strText As String = File.ReadAllText(Driver.SettingsFile, Shift_JIS)
        Assert.Contains("<Xml担当者>00001</Xml担当者>", strText)
        Assert.Contains("<Xml担当Level>1</Xml担当Level>", strText)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>CSV</XmlCSV_WRITE_PATHLast>", strText)
    End Sub

    ''' <summary>Shift+F5 opens 設定; the printer is chosen and OK or Cancel clicked; the header's printer is handed on.</summary>
    Private Shared Function Choose(ByVal drv As Driver, ByVal blnOK As Boolean) As String
        Dim strHeader As String = Nothing
        drv.OnScreen(Sub() Driver.Key(17)).When(
            Function() Driver.OpenForm("FrmSK5019_設定") IsNot Nothing,
            Sub()
                Dim frm As Form = Driver.OpenForm("FrmSK5019_設定")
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
        Assert.Equal("PDF", Choose(New Driver(), False))
        Assert.Equal("", gstrPrinterNm)
        Assert.Equal("PDF2", Choose(New Driver(True), True))
        Assert.Equal("PDF2", gstrPrinterNm)
        Assert.Contains("<Xmlプリンター>PDF2</Xmlプリンター>", File.ReadAllText(Driver.DefinitionFile, Shift_JIS))
        Dim strHeader As String = Nothing
        Call New Driver(True).OnScreen(
            Sub()
                strHeader = gFrmプリント範囲.CntHP.Controls(11).Text
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal("PDF2", strHeader)
    End Sub
End Class
