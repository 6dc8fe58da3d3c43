Imports System.IO
Imports SK5019

Public Class StartTests
    <Fact>
    Public Sub Start_ReachesThePrintScreen_WithSettingsDefinitionAndSystemMaster()
        Db.Masters()
        ' The system master values are set so the start can be seen copying them into gint期首 and
        ' gint締日.
        Db.Exec("UPDATE SYSTM SET HAJIME = 3, SIME = 20")
        Dim strTitle As String = Nothing
        Call New Driver().OnScreen(
            Sub()
                ' These globals are checked while the program runs, before F1 ends it.
                Assert.Equal(1, gintIni会社)
                Assert.Equal(99999, gintIni処理店舗)
                Assert.Equal(3, gint期首)
                Assert.Equal(20, gint締日)
                strTitle = gFrmプリント範囲.Text
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal("SK5019週別売上一覧表", strTitle)
        Assert.Contains("店舗コード", File.ReadAllText(Driver.DefinitionFile, Text.Encoding.GetEncoding("Shift_JIS")))
    End Sub

    <Fact>
    Public Sub NameLookups_GiveTheMasterName_OrMessage87ForAnUnknownCode()
        Db.Masters()
        Dim names As New List(Of String)
        Call New Driver().OnScreen(
            Sub()
                ' Codes 2 and 101 exist in the masters, while 7 and 999 do not. Unknown codes give
                ' the message text rather than an empty string.
                names.AddRange({gFnc店舗名称取得(2), gFnc担当者名称取得(101), gFnc店舗名称取得(7), gFnc担当者名称取得(999)})
                Driver.Key(1)
            End Sub).Run()
        Assert.Equal({"駅前店", "山田", "該当データ無し", "該当データ無し"}, names)
    End Sub

    <Fact>
    Public Sub UnreadableDefinition_ShowsMessage90_AndTheProgramCloses()
        Db.Masters()
        Dim drv As New Driver()
        ' The truncated XML replaces the definition file after the Driver is created, so it is the
        ' content in place when Run starts.
        File.WriteAllText(Driver.DefinitionFile, "<XmlData><Xml店舗>broken")
        Dim strMsg As String = Nothing
        ' No screen step is queued. Only the shown message is captured while the program closes.
        drv.OnMessage(Sub(s) strMsg = s).Run()
        Assert.Equal("画面定義ファイルが読み込めません。", strMsg)
    End Sub
End Class
