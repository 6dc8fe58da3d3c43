''' <summary>
''' 帳票の出力：読込み時に RptSK5019_Out を作って実行し、gintPrintType 1 は画面に表示、
''' 2 は gstrPrinterNm のプリンターへ即印字、3 は gobjCommDB.mstrCSV_Write_File_Name へ PDF。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form
    Private ReadOnly mViewer As New DataDynamics.ActiveReports.Document.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        ' Both full-width and half-width spaces are removed from the title.
        Text = gstrPGMID & " " & Replace(Replace(gHeaderTitle, "　", ""), " ", "")
        ClientSize = New Size(1000, 720)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(mViewer)
        ' KeyPreview lets OnKeyDown see Esc even while the viewer holds the focus.
        KeyPreview = True
    End Sub

    '   Esc で閉じて画面へ戻る
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then Close()
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The report is built and run on every load, before the form is shown, so printing and PDF
        ' output finish before OnShown closes the form.
        Dim rpt As New RptSK5019_Out
        rpt.Run()
        ' A type other than 1 to 3 produces no output, and OnShown still closes the form because
        ' the type is not 1.
        Select Case gintPrintType
            Case 1
                mViewer.Document = rpt.Document
            Case 2
                rpt.Document.Print(gstrPrinterNm)
            Case 3
                rpt.Document.ExportPdf(gobjCommDB.mstrCSV_Write_File_Name)
        End Select
    End Sub

    '   印字・PDF は出力済みで閉じる。Mono は別のモーダル画面がアクティブな間の Close を無視するため、
    '   DialogResult で ShowDialog を終える
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If gintPrintType = 1 Then
            mViewer.Focus()
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub
End Class
