Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' 設定：帳票のプリンター。OK で gstrPrinterNm、画面定義ファイルの Xmlプリンター、ヘッダーへ。
''' </summary>
Public Class FrmSK5019_設定
    Inherits Form
    ''' <summary>
    ''' The list can only be chosen from, so the saved name is always one of the installed printers
    ''' listed in the constructor.
    ''' </summary>
    Private ReadOnly mcmbPrinter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(16, 36, 360, 24)}
    Private ReadOnly mbtnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(200, 76, 80, 28), .DialogResult = DialogResult.OK}
    Private ReadOnly mbtnCancel As New Button With {.Text = "キャンセル", .Bounds = New Rectangle(296, 76, 80, 28), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = gstrPGMID & " 設定"
        ClientSize = New Size(392, 116)
        StartPosition = FormStartPosition.CenterScreen
        Controls.AddRange({New Label With {.Text = "プリンター", .Bounds = New Rectangle(16, 12, 200, 20)}, mcmbPrinter, mbtnOK, mbtnCancel})
        AcceptButton = mbtnOK
        CancelButton = mbtnCancel
        For Each strName As String In PrinterSettings.InstalledPrinters
            mcmbPrinter.Items.Add(strName)
        Next
        ' An empty gstrPrinterNm falls back to the default printer's name from a new
        ' PrinterSettings. If that name is not in the list, setting SelectedItem selects nothing,
        ' and OnFormClosed then returns without saving.
        mcmbPrinter.SelectedItem = If(gstrPrinterNm = "", New PrinterSettings().PrinterName, gstrPrinterNm)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Nothing is stored unless the dialog closes with OK and a printer is selected, so
        ' cancelling or closing the window leaves the name, the file and the header as they were.
        If DialogResult <> DialogResult.OK OrElse mcmbPrinter.SelectedItem Is Nothing Then Return
        gstrPrinterNm = CStr(mcmbPrinter.SelectedItem)
        ' The screen definition path is gstrAPL_PATH joined directly to the file name that the
        ' range form holds.
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim enc As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New XmlSerializer(GetType(mFrmSK5019.XmlData))
        Dim udt As mFrmSK5019.XmlData
        ' The whole file is read as Shift_JIS, only Xmlプリンター is changed, and the same serializer
        ' writes it back over the file, so every other field makes the round trip through
        ' mFrmSK5019.XmlData.
        Using reader As New StreamReader(strFile, enc)
            udt = CType(serializer.Deserialize(reader), mFrmSK5019.XmlData)
        End Using
        udt.Xmlプリンター = gstrPrinterNm
        Using writer As New StreamWriter(strFile, False, enc)
            serializer.Serialize(writer, udt)
        End Using
        ' Header name slot 11 receives the printer name before mcntHP_Disp is called.
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
    End Sub
End Class
