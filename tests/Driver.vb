Imports System.Data.OracleClient
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports SK5019

''' <summary>
''' Starts the program in this process as its Main does, on an STA thread, and plays a script on
''' that thread: each step runs once its condition holds, also while the program sits in one of its
''' modal dialogs. The program's module starts afresh for each run.
''' </summary>
Friend Class Driver
    Private ReadOnly mSteps As New List(Of KeyValuePair(Of Func(Of Boolean), Action))
    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly DefinitionFile As String = Path.Combine(Folder, "INI", "SK5019_週別売上一覧表.xml")
    Public Shared ReadOnly SettingsFile As String = Path.Combine(Folder, "INI", "NNS_MATE.xml")

    ''' <summary>Puts the shipped settings back and removes the screen definition, so it is written anew.</summary>
    Public Sub New(Optional ByVal blnKeepDefinition As Boolean = False)
        File.Copy(Path.Combine(Folder, "shipped", "INI", "NNS_MATE.xml"), SettingsFile, True)
        If Not blnKeepDefinition Then File.Delete(DefinitionFile)
    End Sub

    ''' <summary>Edits the screen definition file (Shift_JIS); a first start writes the defaults.</summary>
    Public Shared Sub EditDefinition(ByVal edit As Func(Of String, String))
        If Not File.Exists(DefinitionFile) Then Call New Driver().OnScreen(Sub() Key(1)).Run()
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        File.WriteAllText(DefinitionFile, edit(File.ReadAllText(DefinitionFile, enc)), enc)
    End Sub

    Public Shared Sub EditSettings(ByVal strField As String, ByVal strValue As String)
        Dim strText As String = File.ReadAllText(SettingsFile)
        File.WriteAllText(SettingsFile, Text.RegularExpressions.Regex.Replace(strText, "<" & strField & ">[^<]*<", "<" & strField & ">" & strValue & "<"))
    End Sub

    Public Shared ReadOnly Property Frm As Frmプリント範囲.mFrmプリント範囲
        Get
            Return gFrmプリント範囲
        End Get
    End Property

    ''' <summary>
    ''' Key n (F7, F8) on the screen with base date 2026/12/16, the save dialog answered by strFile
    ''' (Nothing cancels), then F1; hands on the message the key left.
    ''' </summary>
    Public Function RunSaveKey(ByVal intKey As Integer, ByVal strFile As String, Optional ByVal setup As Action = Nothing) As String
        Dim strMsg As String = Nothing
        OnScreen(Sub()
                     Frm.txt日付From.Text = "2026/12/16"
                     If setup IsNot Nothing Then setup()
                     Key(intKey)
                 End Sub).OnSaveDialog(strFile).OnScreen(
            Sub()
                strMsg = Message()
                Key(1)
            End Sub).Run()
        Return strMsg
    End Function

    Public Function [When](ByVal cond As Func(Of Boolean), ByVal act As Action) As Driver
        mSteps.Add(New KeyValuePair(Of Func(Of Boolean), Action)(cond, act))
        Return Me
    End Function

    ''' <summary>When the print screen is up with no dialog over it.</summary>
    Public Function OnScreen(ByVal act As Action) As Driver
        Return [When](Function() gFrmプリント範囲 IsNot Nothing AndAlso gFrmプリント範囲.Visible AndAlso VisibleForms().Count = 2, act)
    End Function

    ''' <summary>When a message box is open: hands its text on and closes it.</summary>
    Public Function OnMessage(ByVal act As Action(Of String)) As Driver
        Return [When](Function() OpenForm("MessageBoxForm") IsNot Nothing,
                      Sub()
                          Dim frm As Form = OpenForm("MessageBoxForm")
                          Dim strText As String = CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
                          frm.Close()
                          act(strText)
                      End Sub)
    End Function

    ''' <summary>When the save dialog is open: types strFile and saves, or cancels when it is Nothing.</summary>
    Public Function OnSaveDialog(ByVal strFile As String) As Driver
        Return [When](Function() OpenForm("DialogForm") IsNot Nothing,
                      Sub()
                          Dim frm As Form = OpenForm("DialogForm")
                          Dim dlg As Object = frm.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
                          Dim fld = Function(strName As String) dlg.GetType().BaseType.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg)
                          If strFile Is Nothing Then
                              CType(fld("cancelButton"), Button).PerformClick()
                          Else
                              CType(fld("fileNameComboBox"), ComboBox).Text = strFile
                              CType(fld("openSaveButton"), Button).PerformClick()
                          End If
                      End Sub)
    End Function

    ''' <summary>When the report is on screen: hands on the texts of its pages, then closes it.</summary>
    Public Function OnReport(ByVal act As Action(Of List(Of String()))) As Driver
        Return [When](Function() OpenForm("mFrmRptPrint") IsNot Nothing,
                      Sub()
                          Dim frm As Form = OpenForm("mFrmRptPrint")
                          Dim doc = frm.Controls.OfType(Of DataDynamics.ActiveReports.Document.Viewer)().First().Document
                          act(doc.Pages.Select(Function(p) p.Items.Where(Function(i) i.Kind = 1).Select(Function(i) i.Text).ToArray()).ToList())
                          frm.Close()
                      End Sub)
    End Function

    ''' <summary>A table's rows, the given columns joined by "/", for comparing.</summary>
    Public Shared Function Rows(ByVal dtb As DataTable, ByVal ParamArray strCols() As String) As String()
        Return dtb.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("/", strCols.Select(Function(c) CDec(r(c)).ToString("0.##")))).ToArray()
    End Function

    Public Shared Function VisibleForms() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
    End Function

    Public Shared Function OpenForm(ByVal strType As String) As Form
        Return VisibleForms().FirstOrDefault(Function(f) f.GetType().Name = strType)
    End Function

    ''' <summary>Types function key n on the print screen (13..24 with Shift).</summary>
    Public Shared Sub Key(ByVal intKey As Integer)
        Dim k As Keys = CType(Keys.F1 + (intKey - 1) Mod 12, Keys) Or If(intKey > 12, Keys.Shift, Keys.None)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(gFrmプリント範囲, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>Gives the window the X focus, as a click does; with no window manager nothing moves it.</summary>
    Public Shared Sub Focus(ByVal frm As Form)
        Process.Start("xdotool", "windowfocus --sync " & frm.Handle.ToInt64()).WaitForExit()
        Application.DoEvents()
    End Sub

    Public Shared Function Message() As String
        Return gFrmプリント範囲.CntFP.Controls.OfType(Of Label)().First().Text
    End Function

    Public Sub Run(Optional ByVal intSeconds As Integer = 90)
        Dim ex As Exception = Nothing
        Dim intDone As Integer = 0
        Dim thread As New Thread(
            Sub()
                Try
                    GetType(ModSK5019_Main).TypeInitializer.Invoke(Nothing, Nothing)
                    Dim sw As Stopwatch = Stopwatch.StartNew()
                    ' Mono does not fire a timer again while its Tick runs, so each step hands the
                    ' script on to a new timer before it runs (it may open a modal dialog).
                    Dim startTimer As Action = Nothing
                    startTimer =
                        Sub()
                            Dim tmr As New Windows.Forms.Timer With {.Interval = 50}
                            AddHandler tmr.Tick,
                                Sub()
                                    If ex Is Nothing AndAlso sw.Elapsed.TotalSeconds > intSeconds Then ex = New TimeoutException("step " & intDone & " never came; open: " & String.Join(", ", VisibleForms().Select(Function(f) f.GetType().Name)))
                                    If ex IsNot Nothing Then
                                        tmr.Stop()
                                        Application.Exit()
                                    ElseIf intDone < mSteps.Count AndAlso mSteps(intDone).Key.Invoke() Then
                                        tmr.Stop()
                                        intDone += 1
                                        startTimer()
                                        Try
                                            mSteps(intDone - 1).Value.Invoke()
                                        Catch e As Exception
                                            If ex Is Nothing Then ex = e
                                        End Try
                                    End If
                                End Sub
                            tmr.Start()
                        End Sub
                    startTimer()
                    mFrmSK5019.Main()
                Catch e As Exception
                    If ex Is Nothing Then ex = e
                End Try
            End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ' A dialog that never closes leaves the thread in its modal loop: the run fails, not hangs.
        If Not thread.Join(TimeSpan.FromSeconds(intSeconds + 30)) AndAlso ex Is Nothing Then ex = New TimeoutException("the program never ended")
        If ex IsNot Nothing Then Throw New Exception("the program's run failed", ex)
        Assert.Equal(mSteps.Count, intDone)
    End Sub
End Class

''' <summary>The test database: rows the tests put in, through the Oracle stand-in.</summary>
Friend Module Db
    Public Sub Exec(ByVal ParamArray strSQL() As String)
        Dim db As New clsCommDB.mclsCommDB With {.mstrPATH = Driver.Folder & "shipped"}
        db.pfc共通開始()
        db.pfcDBOpen()
        For Each s As String In strSQL
            Using cmd As New OracleCommand(s, db.mcnnMate)
                cmd.ExecuteNonQuery()
            End Using
        Next
        db.mcnnMate.Close()
    End Sub

    ''' <summary>
    ''' Sales and customers of the two stores over the four weeks up to base date 2026/12/16 (Sunday
    ''' starts the week: 11/22, 11/29, 12/06, 12/13), and rows outside them.
    ''' </summary>
    Public Sub Sales()
        Masters()
        Exec("INSERT INTO URTZM (KAISYA, TENPO, TANTO, S_DATE, KOSU, URKEI) VALUES " &
             "(1, 1, 101, 20261123, 10, 10000), (1, 1, 101, 20261124, 5, 6000), (1, 1, 102, 20261124, 3, 3000), " &
             "(1, 2, 201, 20261201, 8, 8000), (1, 1, 101, 20261207, 4, 4400), (1, 2, 202, 20261210, 6, 7000), " &
             "(1, 1, 102, 20261214, 7, 7700), (1, 2, 201, 20261216, 2, 2500), (1, 1, 101, 20261220, 100, 100000), " &
             "(1, 1, 101, 20261121, 100, 100000)",
             "INSERT INTO URTZT (KAISYA, TENPO, TANTO, S_DATE, KUBN, DATA1, DKUBN) VALUES " &
             "(1, 1, 101, 20261123, 1, 4, 0), (1, 1, 101, 20261124, 2, 2, 0), (1, 1, 102, 20261124, 1, 1, 0), " &
             "(1, 1, 101, 20261124, 3, 9, 0), (1, 1, 101, 20261124, 1, 9, 1), (1, 2, 201, 20261201, 1, 3, 0), " &
             "(1, 1, 101, 20261207, 1, 2, 0), (1, 2, 202, 20261210, 2, 3, 0), (1, 1, 102, 20261214, 1, 2, 0), " &
             "(1, 2, 201, 20261216, 1, 1, 0), (1, 1, 101, 20261220, 1, 50, 0)")
    End Sub

    ''' <summary>Two stores with two staff each, the system master, no sales.</summary>
    Public Sub Masters()
        Exec("DELETE FROM URTZM", "DELETE FROM URTZT", "DELETE FROM TENPOMF", "DELETE FROM TANTOMF", "DELETE FROM SYSTM",
             "INSERT INTO SYSTM VALUES (1, 4, 0)",
             "INSERT INTO TENPOMF VALUES (1, 1, '本店'), (1, 2, '駅前店')",
             "INSERT INTO TANTOMF VALUES (1, 101, 1, '山田'), (1, 102, 1, '佐藤'), (1, 201, 2, '鈴木'), (1, 202, 2, '高橋')")
    End Sub
End Module
