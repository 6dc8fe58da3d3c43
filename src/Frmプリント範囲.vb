Imports System.Data.OracleClient
Imports System.Globalization

Namespace Frmプリント範囲
    ''' <summary>
    ''' 出力範囲指定の画面：画面定義 (gudt項目Data ほか) の項目、チェック・ラジオのグループ、
    ''' ヘッダーパネルとファンクションキーパネル。キーは Frmプリント範囲_Out で呼び出し元へ渡す。
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

        Public Structure Command項目
            Public mstrConnand As String
        End Structure

        ''' <summary>
        ''' One group box with up to six check or radio buttons. subGroup_Layout builds the field
        ''' names as strings (mblnchkNm{n}Flag, mstrchkNm{n}, mintchkNm{n}_X/_Y, mblnchkNm{n}_Chk),
        ''' so these fields must keep exactly this pattern.
        ''' </summary>
        Public Structure チェックボックス項目
            Public mintFlag As Integer
            Public mstrGbxNm As String
            Public mintLocationX As Integer
            Public mintLocationY As Integer
            Public mintSizeWidth As Integer
            Public mintSizeHeight As Integer
            Public mblnchkNm1Flag As Boolean
            Public mintchkNm1_X As Integer
            Public mintchkNm1_Y As Integer
            Public mstrchkNm1 As String
            Public mblnchkNm1_Chk As Boolean
            Public mblnchkNm2Flag As Boolean
            Public mintchkNm2_X As Integer
            Public mintchkNm2_Y As Integer
            Public mstrchkNm2 As String
            Public mblnchkNm2_Chk As Boolean
            Public mblnchkNm3Flag As Boolean
            Public mintchkNm3_X As Integer
            Public mintchkNm3_Y As Integer
            Public mstrchkNm3 As String
            Public mblnchkNm3_Chk As Boolean
            Public mblnchkNm4Flag As Boolean
            Public mintchkNm4_X As Integer
            Public mintchkNm4_Y As Integer
            Public mstrchkNm4 As String
            Public mblnchkNm4_Chk As Boolean
            Public mblnchkNm5Flag As Boolean
            Public mintchkNm5_X As Integer
            Public mintchkNm5_Y As Integer
            Public mstrchkNm5 As String
            Public mblnchkNm5_Chk As Boolean
            Public mblnchkNm6Flag As Boolean
            Public mintchkNm6_X As Integer
            Public mintchkNm6_Y As Integer
            Public mstrchkNm6 As String
            Public mblnchkNm6_Chk As Boolean
        End Structure

        ''' <summary>
        ''' One input item, used at indexes 1 to 15 of gudt項目Data. mintFlag 0 hides it and 1 shows
        ''' and checks it; for item 1, 10 and 11 show the store list instead. mintPosX/Y place the
        ''' From box, mintIndex sets the tab order, mintToTxtFlag 1 adds a To box, mlngInitFrom/To
        ''' are the first texts, mintNnsMaxByte sizes the boxes, and mstrMemo1 is both the help text
        ''' and the error text.
        ''' </summary>
        Public Structure 項目
            Public mstrName As String
            Public mintFlag As Integer
            Public mintKey As Integer
            Public mintPosX As Integer
            Public mintPosY As Integer
            Public mintIndex As Integer
            Public mintTabStop As Integer
            Public mintHome As Integer
            Public mintOrder As Integer
            Public mintNoteFlag As Integer
            Public mstrNoteContents As String
            Public mintToTxtFlag As Integer
            Public mlngInitFrom As Long
            Public mlngInitTo As Long
            Public mintNnsMaxByte As Integer
            Public mintCopyFlag As Integer
            Public mstrMemo1 As String
            Public mstrMemo2 As String
        End Structure

        ''' <summary>
        ''' Out carries the function key number 1 to 24, and Rbn1Chg carries the number 1 to 6 of
        ''' the button in the first radio group that became checked.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)

        Public mcnnMate As OracleConnection
        Public gobjCommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' FrmSK5019_設定 appends this name to gstrAPL_PATH to find the XML file it rewrites.
        ''' </summary>
        Public mstr画面定義_File As String
        ''' <summary>
        ''' These arrays are used from index 1: gudt項目Data needs 1 to 15 and the two group arrays
        ''' need 1 and 2 by the time OnShown lays out the screen.
        ''' </summary>
        Public gudtCommandData() As Command項目
        Public gudtチェックボックス項目Data() As チェックボックス項目
        Public gudtラジオボックス項目Data() As チェックボックス項目
        Public gudt項目Data() As 項目
        ''' <summary>
        ''' Fkey(n) enables key n, where 1 to 12 are F1 to F12 and 13 to 24 are the same keys with
        ''' Shift. A disabled key is ignored entirely.
        ''' </summary>
        Public Fkey(24) As Boolean
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' This is set after a single box is validated and again over all items before
        ''' Frmプリント範囲_Out is raised, so a handler can read whether the input is valid.
        ''' </summary>
        Public mblnERR_On As Boolean
        Public glngIni担当者 As Long

        Public CntHP As New cntHeadPanel.cntHeadPanel
        Public CntFP As New cntFkeyPanel.cntFkeyPanel
        Public gFrm店舗選択 As New mFrm店舗選択

        Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt大分類From, txt大分類To,
               txt分類From, txt分類To, txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo,
               txt商品From, txt商品To, txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo,
               txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo As New NnsTextBox.NnsTextBox
        Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6 As New CheckBox
        Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6 As New RadioButton

        ''' <summary>
        ''' Item 1 is the store and item 3 is the base date. Key 13 is Shift+F1, since F1 with Shift
        ''' gives 1 + 12.
        ''' </summary>
        Private Const C_店舗 As Integer = 1
        Private Const C_日付 As Integer = 3
        Private Const C_F担当 As Integer = 13
        ''' <summary>
        ''' Index 0 of each array is Nothing, so item numbers 1 to 15 index the arrays directly.
        ''' mblnUse(i) is True only when the item's flag is exactly 1.
        ''' </summary>
        Private ReadOnly mtxtFrom(15), mtxtTo(15) As NnsTextBox.NnsTextBox
        Private ReadOnly mblnUse(15) As Boolean
        ''' <summary>
        ''' Row 0 is group 1 and row 1 is group 2, and column 0 is Nothing, so button n of group g
        ''' sits at (g - 1, n).
        ''' </summary>
        Private ReadOnly mchk(,) As CheckBox
        Private ReadOnly mrbn(,) As RadioButton

        Public Sub New()
            Text = "SK5019"
            ClientSize = New Size(1000, 620)
            StartPosition = FormStartPosition.CenterScreen
            KeyPreview = True
            Controls.Add(CntHP)
            Controls.Add(CntFP)
            mtxtFrom = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From,
                        txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom}
            mtxtTo = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To,
                      txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo}
            mchk = {{Nothing, chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6}, {Nothing, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6}}
            mrbn = {{Nothing, rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6}, {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6}}
            For i As Integer = 1 To 15
                For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(i), mtxtTo(i)}
                    ' Each handler captures intItem, which is declared inside the loop, so it
                    ' keeps its own item number rather than sharing the loop variable.
                    Dim intItem As Integer = i
                    ' Every box starts hidden; only subItem_Layout shows the ones the screen
                    ' definition uses.
                    txt.Visible = False
                    AddHandler txt.Enter, Sub() subMsg(gudt項目Data(intItem).mstrMemo1)
                    AddHandler txt.Validating, Sub(sender, e)
                                                  mblnERR_On = Not fnc項目チェック(intItem)
                                                  ' Cancelling Validating keeps the focus in the box
                                                  ' until its item passes fnc項目チェック.
                                                  e.Cancel = mblnERR_On
                                              End Sub
                    Controls.Add(txt)
                Next
            Next
            For n As Integer = 1 To 6
                Dim intNo As Integer = n
                ' Only the first radio group raises Rbn1Chg, and only for the button that becomes
                ' checked, so one change of choice raises the event once rather than also for the
                ' button that turns off.
                AddHandler mrbn(0, n).CheckedChanged, Sub(sender, e) If CType(sender, RadioButton).Checked Then RaiseEvent Frmプリント範囲_Rbn1Chg(intNo)
            Next
            ' Clicks on the key panel and F keys pressed on the form both go through subFkey_Out.
            AddHandler CntFP.FkeyClick, AddressOf subFkey_Out
            gFrm店舗選択.Visible = False
            Controls.Add(gFrm店舗選択)
        End Sub

        '   ShownGo の後に項目を配置する
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            ' The ShownGo handlers run before any layout, so whatever they put into the definition
            ' arrays decides what is shown.
            RaiseEvent Frmプリント範囲_ShownGo()
            glngIni担当者 = ModSK5019_Main.glngIni担当者
            For i As Integer = 1 To 15
                subItem_Layout(i)
            Next
            For g As Integer = 1 To 2
                subGroup_Layout(gudtチェックボックス項目Data(g), mchk, g)
                subGroup_Layout(gudtラジオボックス項目Data(g), mrbn, g)
            Next
            ' Any store value other than 99999 is fixed into the From store box and locked, with
            ' the focus going to the date box; otherwise the focus goes to the first tab stop.
            If gintIni処理店舗 <> 99999 Then
                txt店舗From.Text = CStr(gintIni処理店舗)
                txt店舗From.Enabled = False
                txt日付From.Focus()
            Else
                SelectNextControl(Me, True, True, True, True)
            End If
            MyBase.OnShown(e)
        End Sub

        Private Sub subItem_Layout(ByVal i As Integer)
            Dim udt As 項目 = gudt項目Data(i)
            With udt
                ' Only flag 1 turns on checking. Flags 10 and 11 on the store item leave mblnUse
                ' False, and any other nonzero flag shows the boxes without checking them.
                mblnUse(i) = .mintFlag = 1
                If .mintFlag = 0 Then Return
                ' The label is right-aligned in the 145 pixels that end 5 pixels before the box;
                ' with mintPosX 200 it spans x 50 to 195.
                Controls.Add(New Label With {.Text = udt.mstrName.Trim, .Bounds = New Rectangle(udt.mintPosX - 150, udt.mintPosY + 3, 145, 20),
                                             .TextAlign = ContentAlignment.MiddleRight})
                ' For the store item the checked store list takes the place of the From and To
                ' boxes, which stay hidden.
                If i = C_店舗 AndAlso (.mintFlag = 10 OrElse .mintFlag = 11) Then
                    gFrm店舗選択.subTenpo_Load(mcnnMate)
                    gFrm店舗選択.Bounds = New Rectangle(.mintPosX, .mintPosY, 300, 64)
                    gFrm店舗選択.Visible = True
                    Return
                End If
                ' The width is 10 pixels per byte plus 20, so mintNnsMaxByte 8 gives 100.
                ' MaxLength is never below 10, which fits the ten characters of yyyy/MM/dd.
                Dim intWidth As Integer = .mintNnsMaxByte * 10 + 20
                mtxtFrom(i).Bounds = New Rectangle(.mintPosX, .mintPosY, intWidth, 24)
                mtxtFrom(i).MaxLength = Math.Max(.mintNnsMaxByte, 10)
                ' From gets twice mintIndex and To gets the next number, so mintIndex 3 gives 6
                ' and 7 and each To follows its From in tab order.
                mtxtFrom(i).TabIndex = .mintIndex * 2
                ' mintSYSDATE must hold a valid yyyyMMdd date by now, or ParseExact throws; the
                ' date item starts at that date shown as yyyy/MM/dd.
                mtxtFrom(i).Text = If(i = C_日付, Format(Date.ParseExact(CStr(gobjCommDB.mintSYSDATE), "yyyyMMdd", Nothing), "yyyy/MM/dd"), CStr(.mlngInitFrom))
                mtxtFrom(i).Visible = True
                If .mintToTxtFlag = 1 Then
                    ' The To box starts just after the 24-pixel tilde label and has the same width
                    ' and length limit as From.
                    Controls.Add(New Label With {.Text = "～", .Bounds = New Rectangle(udt.mintPosX + intWidth, udt.mintPosY + 3, 24, 20)})
                    mtxtTo(i).Bounds = New Rectangle(.mintPosX + intWidth + 24, .mintPosY, intWidth, 24)
                    mtxtTo(i).MaxLength = mtxtFrom(i).MaxLength
                    mtxtTo(i).TabIndex = .mintIndex * 2 + 1
                    mtxtTo(i).Text = CStr(.mlngInitTo)
                    mtxtTo(i).Visible = True
                End If
            End With
        End Sub

        '   グループボックスと、その中のチェック／ラジオ (Flag, X, Y, 名称, Chk)
        Private Sub subGroup_Layout(ByVal udt As チェックボックス項目, ByVal ctls(,) As ButtonBase, ByVal g As Integer)
            If udt.mintFlag <> 1 Then Return
            Dim gbx As New GroupBox With {.Text = udt.mstrGbxNm.Trim,
                                          .Bounds = New Rectangle(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)}
            Controls.Add(gbx)
            gbx.BringToFront()
            ' Boxing the structure into Object lets CallByName read its fields by name. ctls is
            ' typed ButtonBase(,), which CheckBox(,) and RadioButton(,) both convert to.
            Dim obj As Object = udt
            For n As Integer = 1 To 6
                If Not CBool(CallByName(obj, "mblnchkNm" & n & "Flag", CallType.Get)) Then Continue For
                ' Group g 1 or 2 selects row 0 or 1 of the control array.
                Dim ctl As ButtonBase = ctls(g - 1, n)
                ctl.Text = CStr(CallByName(obj, "mstrchkNm" & n, CallType.Get)).Trim
                ctl.Location = New Point(CInt(CallByName(obj, "mintchkNm" & n & "_X", CallType.Get)), CInt(CallByName(obj, "mintchkNm" & n & "_Y", CallType.Get)))
                ctl.AutoSize = True
                gbx.Controls.Add(ctl)
                ' Checked is set late-bound because ButtonBase has no Checked property. A radio
                ' button checked here unchecks its siblings in the same box, and in the first
                ' group it already raises Rbn1Chg, since the handler was attached in the
                ' constructor.
                CallByName(ctl, "Checked", CallType.Let, CallByName(obj, "mblnchkNm" & n & "_Chk", CallType.Get))
            Next
        End Sub

        '   数値、From ≦ To、基準日付は日付 (yyyymmdd または yyyy/MM/dd)
        Private Function fnc項目チェック(ByVal i As Integer) As Boolean
            Dim blnOK As Boolean = True
            ' Items that are not in use or are disabled, like a locked store box, always pass. For
            ' the date item only the From text is checked.
            If mblnUse(i) AndAlso mtxtFrom(i).Enabled Then
                If i = C_日付 Then
                    blnOK = Date.TryParseExact(mtxtFrom(i).Text, {"yyyyMMdd", "yyyy/MM/dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, Nothing)
                ElseIf Not IsNumeric(mtxtFrom(i).Text) Then
                    blnOK = False
                ElseIf gudt項目Data(i).mintToTxtFlag = 1 Then
                    ' Both ends are compared as Decimal, so "9" and "10" compare as numbers and
                    ' pass, 9 ≤ 10; equal values also pass.
                    blnOK = IsNumeric(mtxtTo(i).Text) AndAlso CDec(mtxtFrom(i).Text) <= CDec(mtxtTo(i).Text)
                End If
            End If
            ' A failing item shows its mstrMemo1, the same text that entering the box shows.
            If Not blnOK Then subMsg(gudt項目Data(i).mstrMemo1)
            Return blnOK
        End Function

        Private Sub subMsg(ByVal strMsg As String)
            CntFP.mcntFPstrMsg = strMsg
            CntFP.cntsubFP_Disp(5)
        End Sub

        ''' <summary>
        ''' Copies all 24 key flags to the panel, so call this after Fkey changes.
        ''' </summary>
        Public Sub subFkey_Function()
            For i As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(i) = Fkey(i)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            ' F1 to F12 map to 1 to 12, and Shift adds 12: Shift+F5 gives 5 - 1 + 1 + 12 = 17.
            ' KeyPreview lets the form see the key while a box has the focus.
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                subFkey_Out(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            End If
        End Sub

        '   キー n を、入力項目を確かめてから呼び出し元へ
        Private Sub subFkey_Out(ByVal intKey As Integer)
            If Not Fkey(intKey) Then Return
            ' Shift+F1 asks for the operator code before the checks and the event.
            If intKey = C_F担当 Then sub担当者入力()
            ' All stops at the first item that fails, so only that item's message is shown. The
            ' event is raised whether or not the check passed.
            mblnERR_On = Not Enumerable.Range(1, 15).All(AddressOf fnc項目チェック)
            RaiseEvent Frmプリント範囲_Out(intKey)
            If Visible AndAlso ActiveControl IsNot Nothing Then      '   ダイアログの後もキーがこの画面に届くように
                Dim ctl As Control = ActiveControl
                ActiveControl = Nothing
                ctl.Focus()
            End If
        End Sub

        '   Shift+F1：担当者コードの入力。数値でなければ (取消・空欄も) そのまま
        Private Sub sub担当者入力()
            Dim lngCd As Long
            ' A valid number replaces glngIni担当者 and is shown in header slot 8 without padding.
            If Not Long.TryParse(InputBox("担当者コード", Text, CStr(glngIni担当者)), lngCd) Then Return
            glngIni担当者 = lngCd
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "#0")
            CntHP.mcntHP_Disp()
        End Sub

        '   終了は入力項目の誤り (Validating の Cancel) に関わらず閉じる
        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            e.Cancel = False
            MyBase.OnFormClosing(e)
        End Sub
    End Class

    ''' <summary>店舗選択：店舗マスタの一覧、店舗ごとのチェック</summary>
    Public Class mFrm店舗選択
        Inherits CheckedListBox
        ''' <summary>
        ''' Element i describes item i of the list, and blnTSEL records whether it is checked.
        ''' </summary>
        Public Structure TENPO_SET
            Public intCd As Integer
            Public blnTSEL As Boolean
        End Structure
        Public mintTenpo_Max As Integer
        Public mudtTENPO_SET() As TENPO_SET = {}

        ''' <summary>
        ''' Each load clears the items and rebuilds mudtTENPO_SET in store-code order with every
        ''' blnTSEL False. No rows gives ReDim to -1, which is an empty array.
        ''' </summary>
        Public Sub subTenpo_Load(ByVal cnn As OracleConnection)
            Dim dtb As New DataTable
            Using cmd As New OracleCommand("SELECT TENPO, NAME FROM TENPOMF WHERE KAISYA = :kaisya ORDER BY TENPO", cnn)
                cmd.Parameters.AddWithValue("kaisya", gintIni会社)
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    dtb.Load(rdr)
                End Using
            End Using
            mintTenpo_Max = dtb.Rows.Count
            ReDim mudtTENPO_SET(mintTenpo_Max - 1)
            Items.Clear()
            For i As Integer = 0 To mintTenpo_Max - 1
                mudtTENPO_SET(i).intCd = CInt(dtb.Rows(i)("TENPO"))
                ' The code is padded to five digits before the name, so store 42 shows as "00042 "
                ' followed by its name.
                Items.Add(mudtTENPO_SET(i).intCd.ToString("00000") & " " & CStr(dtb.Rows(i)("NAME")))
            Next
        End Sub

        Protected Overrides Sub OnItemCheck(ByVal ice As ItemCheckEventArgs)
            ' OnItemCheck runs before the state changes, so NewValue gives the state being set,
            ' and the same index keeps the array in step with the list.
            mudtTENPO_SET(ice.Index).blnTSEL = ice.NewValue = CheckState.Checked
            MyBase.OnItemCheck(ice)
        End Sub
    End Class
End Namespace
