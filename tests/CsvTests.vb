Imports System.IO
Imports System.Text
Imports SK5019

Public Class CsvTests
    ''' <summary>
    ''' The CSV output and the settings file are both read back with this encoding.
    ''' </summary>
    Private Shared ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    Private Shared Function NewFolder() As String
        ' Each test gets its own GUID-named folder, so files from other runs never mix in; the
        ' empty-folder check in the cancel test relies on this.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "sk5019-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub F8_店別_WritesTitleHeadingAndLines_AndF1KeepsTheFolder()
        Db.Sales()
        Dim strFolder As String = NewFolder()
        ' The dialog is given a name with no extension, and the file is then found as weekly.CSV.
        Dim strMsg As String = New Driver().RunSaveKey(8, Path.Combine(strFolder, "weekly"))
        Assert.Equal("ＣＳＶ書出し終了", strMsg)
        ' Splitting on CrLf instead of using ReadAllLines keeps every piece, so the count below
        ' also checks the line ends.
        Dim lines() As String = File.ReadAllText(Path.Combine(strFolder, "weekly.CSV"), Shift_JIS).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("週別売上一覧表(SK5019)", lines(0))
        Assert.StartsWith("店舗,店舗名称,20261122-20261128＿日数,20261122-20261128＿ｾｯﾄ率,20261122-20261128＿売上金額,20261122-20261128＿平均額,20261129-20261205＿日数,", lines(1))
        Assert.EndsWith(",20261213-20261219＿平均額,", lines(1))
        ' Store 1 in the first week sold on 11/23 and 11/24, giving 2 days, 10+5+3 = 18 items and
        ' 19000. That makes 18 / 7 customers = 2.57 and 19000 / 2 = 9500. The 11/21 row lies
        ' before the first week.
        Assert.Equal("1,本店,2,2.57,19000,9500,0,0,0,0,1,2.00,4400,4400,1,3.50,7700,7700,", lines(2))
        ' In the last week, 7700 + 2500 = 10200 over 2 days gives 5100, and 9 items / 3 customers
        ' gives 3.00. The 12/20 row falls after that week.
        Assert.Equal(",合計,2,2.57,19000,9500,1,2.67,8000,8000,2,2.00,11400,5700,2,3.00,10200,5100,", lines(4))
        ' The six pieces are the title, the heading, two store lines, the total and the piece
        ' after the last CrLf.
        Assert.Equal(6, lines.Length)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & strFolder & "</XmlCSV_WRITE_PATHLast>", File.ReadAllText(Driver.SettingsFile, Shift_JIS))
    End Sub

    <Fact>
    Public Sub F8_担当者別_WritesStaffLinesAndStaffTotals()
        Db.Sales()
        Dim strFile As String = Path.Combine(NewFolder(), "staff.csv")
        Call New Driver().RunSaveKey(8, strFile, Sub() Driver.Frm.rbn1_2.Checked = True)
        Dim lines() As String = File.ReadAllLines(strFile, Shift_JIS)
        Assert.StartsWith("店舗,店舗名称,担当者,担当者名称,20261122-20261128＿日数,", lines(1))
        Assert.Equal("1,本店,101,山田,2,2.50,16000,8000,0,0,0,0,1,2.00,4400,4400,0,0,0,0,", lines(2))
        Assert.Equal(",店舗合計,202,高橋,0,0,0,0,0,0,0,0,1,0,7000,7000,0,0,0,0,", lines(9))
    End Sub

    <Fact>
    Public Sub F8_Cancelled_ShowsMessage22_AndWritesNothing()
        Db.Sales()
        Dim strFolder As String = NewFolder()
        Dim drv As New Driver()
        ' This is set after the Driver is built, because its constructor copies the shipped
        ' settings over this file.
        Driver.EditSettings("XmlCSV_WRITE_PATHLast", strFolder)
        Assert.Equal("ＣＳＶ書出しを中止しました。", drv.RunSaveKey(8, Nothing))
        Assert.Empty(Directory.GetFiles(strFolder))
    End Sub
End Class
