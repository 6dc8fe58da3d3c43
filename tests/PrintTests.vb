Imports System.IO
Imports PdfSharp.Pdf.IO
Imports SK5019

Public Class PrintTests
    <Fact>
    Public Sub F7_WritesEveryPageOfTheReportAsPdf()
        Db.Masters()
        ' generate_series adds stores 10 to 49, each with one sale on 12/14. Together with the two
        ' master stores, that gives enough rows for the two pages asserted below.
        Db.Exec("INSERT INTO TENPOMF SELECT 1, n, '店' || n FROM generate_series(10, 49) n",
                "INSERT INTO URTZM (KAISYA, TENPO, TANTO, S_DATE, KOSU, URKEI) SELECT 1, n, 0, 20261214, n, n * 100 FROM generate_series(10, 49) n")
        Dim intPages As Integer
        Dim drv As New Driver()
        ' These two steps preview the report with F5 and count its pages. RunSaveKey then queues
        ' the F7 steps on the same Driver and runs the whole script.
        drv.OnScreen(
            Sub()
                gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                Driver.Key(5)
            End Sub).OnReport(Sub(p) intPages = p.Count)
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        ' RunSaveKey hands on the message the panel shows just before F1.
        Assert.Equal("ＰＤＦ書出し中", drv.RunSaveKey(7, strFile))
        Assert.Equal(2, intPages)
        ' The PDF must have as many pages as the preview showed.
        Assert.Equal(intPages, PdfReader.Open(strFile, PdfDocumentOpenMode.Import).PageCount)
    End Sub

    <Fact>
    Public Sub F7_Cancelled_ShowsMessage23_AndWritesNothing()
        Db.Sales()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Dim drv As New Driver()
        ' This is set after the Driver is built, because its constructor restores the shipped
        ' settings.
        Driver.EditSettings("XmlPDF_PATH", strFolder)
        Assert.Equal("ＰＤＦ書出しを中止しました。", drv.RunSaveKey(7, Nothing))
        Assert.Empty(Directory.GetFiles(strFolder))
    End Sub

    ''' <summary>
    ''' The default printer is the CUPS-PDF queue that .ci/run sets up; it writes each job to ~/PDF. The
    ''' screen holds the focus, as after a click, and the print form must still close by itself.
    ''' </summary>
    <Fact>
    Public Sub F6_PrintsToThePrinter_WithoutADialog()
        Db.Sales()
        Dim strOut As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(strOut)
        ' Jobs from earlier runs may already be in this folder, so only a new file counts.
        Dim intBefore As Integer = Directory.GetFiles(strOut).Length
        Dim strMsg As String = Nothing
        Call New Driver().OnScreen(
            Sub()
                gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                Driver.Focus(gFrmプリント範囲)
                Driver.Key(6)
                ' No dialog step is queued, so a print dialog would stall the script until the
                ' Driver's timeout.
                strMsg = Driver.Message()
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal("即印字終了", strMsg)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' The queue writes the file some time after the program ends, so the folder is polled for
        ' up to 30 seconds.
        While Directory.GetFiles(strOut).Length = intBefore AndAlso sw.Elapsed.TotalSeconds < 30
            Threading.Thread.Sleep(500)
        End While
        Assert.Equal(intBefore + 1, Directory.GetFiles(strOut).Length)
    End Sub
End Class
