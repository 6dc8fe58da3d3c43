' Builds a four-week sales comparison. Load opens or reuses the database connection and hands it,
' with gobjCommDB, to the lookup objects and sub-forms. It also reads the screen-definition XML
' into shared definition arrays, writing a default file when none exists. Shown sets up the
' print-range dialog and opens it modally, and that dialog's function keys come back through
' gFrmプリント範囲_Out. For an output key, subプリント実行処理 runs the summary-detail form for each of four
' weeks, folds each sorted result into gdtbMain and folds each week's customer counts from URTZT
' into gdtbKyaku. Mode, search ranges and both tables are shared globals, so gdtbMain must be
' rebuilt before any folding.
Imports System.Data.OracleClient
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

''' <summary>
''' Hidden host form: the designer makes it 104×19, with no control box and no taskbar entry (it
''' stays enabled: Main shows it modally, and Mono ignores Close on a disabled form). The user
''' works in gFrmプリント範囲, which Shown opens modally; closing that dialog closes this form and
''' ends the program.
''' </summary>
Public Class mFrmSK5019
    '
    '   initial と終了処理をする
    '

    Private mblnDBOpen As Boolean

    '-------------------------------------------------------------------------------
    '   Windowsフォーム エントリ ポイント
    '-------------------------------------------------------------------------------
    <STAThread()> _
    Public Shared Sub Main()
        ' ShowDialog returns when this form closes, so the Me.Close after the print dialog in Shown
        ' is what ends the process. (Under Mono, Application.Run never ends once the form was closed
        ' inside its own Shown.)
        Call New mFrmSK5019().ShowDialog()
    End Sub

    '-------------------------------------------------------------------------------
    '   フォームクローズ
    '-------------------------------------------------------------------------------
    Private Sub mFrmSK5019_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '------------------------------------------------------------
        '   初期設定をＸＭＬに戻す
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' Three settings are written back on close: the staff code, the staff level and the last
        ' CSV write folder. The staff code is padded to five digits just above, so 42 becomes
        ' '00042'. The staff code can change when F1 copies glngIni担当者 from the print form. The
        ' folder changes after a CSV export whose head and item writes both succeed.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        '------------------------------------------------------------
        '   クラスのターミネート処理
        gobjCommDB.psb共通終了()

        '------------------------------------------------------------
        '   データベースの切断
        If mblnDBOpen Then
            ' mblnDBOpen is True only when Load opened a new connection through pfcDBOpen. A
            ' connection that Load found already open was reused, and it is left open here.
            gobjCommDB.mcnnMate.Close()
        End If

        '   クラスの開放
        gobjCommDB = Nothing
        ' The lookup objects and forms are released after psb共通終了 and the disconnect, because both
        ' of those still work through gobjCommDB. Shown tests gFrmプリント範囲 for Nothing, so clearing
        ' it here lets a late Shown return at once.
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing
        gFrmMs_Get = Nothing        '   クラスのターミネート処理
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
        '------------------------------------------------
    End Sub

    '-------------------------------------------------------------------------------
    '   フォームロード
    '-------------------------------------------------------------------------------
    Private Sub mFrmSK5019_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The startup folder is the root of every relative path used later, including the
        ' screen-definition file. gobjCommDB receives it before pfc共通開始 runs.
        gstrAPL_PATH = Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' If common start-up fails, the message is shown and End stops the program at once, before
        ' any connection is made or any lookup object is wired.
        If gobjCommDB.pfc共通開始 = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        Else
            ' When the shared mcnnMate is closed, gobjCommDB opens its own connection, which is
            ' shared back and marked as owned by this form. When mcnnMate is already open, it is
            ' handed to gobjCommDB instead and left unmarked, so FormClosed does not close it.
            If mcnnMate.State = ConnectionState.Closed Then
                If gobjCommDB.pfcDBOpen = False Then
                    ' A failed connection also ends the program through End, so nothing below runs
                    ' without a connection.
                    MsgBox("データベースに接続できませんでした。強制終了いたします。")
                    End
                End If
                ' The new connection is shared back through mcnnMate, which fncDATA_Get uses for
                ' its queries.
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            Else
                ' The reused connection goes to gobjCommDB, and mblnDBOpen stays False so
                ' FormClosed will not close it.
                gobjCommDB.mcnnMate = mcnnMate
                mblnDBOpen = False
            End If
        End If
        '==================================================================
        '       クラスのインスタンスとデータベースに接続
        '------------------------------------------------------------
        '   すべてのクラスへコネクション設定
        '   単項目の一覧表に渡すためのクラスへコネクション設定
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate                    '   店舗マスタ
        ' Each object listed here, and both sub-forms, receive the same connection object. A
        ' further master object used by this report would need to be wired here too, before Shown
        ' opens the print dialog.
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate                    '   大分類マスタ
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate                    '   分類マスタ
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate                    '   部門マスタ
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate                    '   担当者マスタ
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate                    '   仕入先マスタ
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate                    '   メーカーマスタ
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate                    '   商品マスタ
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate                    '   レジマスタ            
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate                    '   システムマスタ
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate                   '   単項目一覧
        ' The summary-detail form takes its connection through gcnnMate rather than mcnnMate.
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate                 '   集計明細一覧
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        '------------------------------------------------------------
        '   単項目一覧用クラスへ使用中DBを渡す
        gobjTenpo.mobjcommDB = gobjCommDB
        ' The same gobjCommDB instance is shared by reference, so the message texts and CSV path
        ' settings made through it are the ones each lookup object sees.
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        '------------------------------------------------------------
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        ' The system date and time are read through gobjCommDB once the connection is in place,
        ' and are kept as the start stamp of this run.
        gobjCommDB.pfcGetSysdate()                  'システム日付の取得
        gintSTART_Date = gobjCommDB.mintSYSDATE     'プログラム起動の日付取得
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time    'プログラム起動の時間取得
        '
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        ' glngIni担当者 is the staff code shown in the header panel, and FormClosed writes it back
        ' padded.
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        ' In subＣＳＶ書出処理, a value of 1 makes the write path the last folder used; any other value
        ' makes it the configured CSV write folder.
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        ' gintIni処理店舗 steers store handling: 99999 lets the user enter a store range, and any
        ' other value pins the report to one store. ShownGo, subMake_Sql and sub集計明細_共通項目作成 each
        ' branch on it.
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        ' subプリント実行処理 hands the week-start weekday to gobj日付管理 to work out the reference week.
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        '-------------------------------------------------------------------------------
        '   起動パラメタ
        mstrCommand = Command()
        '--------------------------------------------------------------------------------------------------
        subXml_画面定義_Read()
        ' The definition read just above also splits mstrCommand into gudtCommandData, which is
        ' why Command() is read before it. The system master is then cleared and keyed by company
        ' before the fetch.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        ' Period start and closing day come from element 0 of mudtSYSTM after the fetch and go to
        ' gobj日付管理 on each run. gdtbKyaku is then defined once; its columns stay for the rest of
        ' the run, and only its rows are cleared per report.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        '客数集計用テーブルの定義
        subKyakuDataTable_Set()
        '----------------------------------------------------------------------------------------------

    End Sub

    '******************************************************************************
    '
    '   印刷種別選択画面へ初期設定
    '
    '******************************************************************************
    Private Sub gFrmプリント範囲_ShownGo()
        '==============================================================================
        '　出力範囲指定　Ｆ５表示，Ｆ６即印字，Ｆ７ＰＤＦ，Ｆ８ＣＳＶ
        '------------------------------------------------------------------------------
        If gintIni処理店舗 <> 99999 Then
            ' Handler for the print form's ShownGo event. With a fixed store (any value but
            ' 99999), the store item is marked as having no To box, so only the From box applies.
            ' The date box text is selected, so typing replaces it.
            gFrmプリント範囲.gudt項目Data(C_店舗).mintToTxtFlag = 0
            gFrmプリント範囲.txt日付From.SelectAll()
        End If

    End Sub

    '******************************************************************************
    '
    '   印刷種別選択画面へ初期設定
    '
    '******************************************************************************
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        '==============================================================================
        '　出力範囲指定　Ｆ５表示，Ｆ６即印字，Ｆ７ＰＤＦ，Ｆ８ＣＳＶ
        '------------------------------------------------------------------------------
        With gFrmプリント範囲
            '----------------------------------------------------------------------
            If .rbn1_1.Checked Then
                ' rbn1_1 is the by-store option, so the staff range boxes are disabled; choosing
                ' by-staff enables them. subMake_Sql reads these boxes only in by-staff mode.
                .txt担当者From.Enabled = False
                .txt担当者To.Enabled = False
            Else
                .txt担当者From.Enabled = True
                .txt担当者To.Enabled = True
            End If
        End With
        '------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' The path is relative to the startup folder: subXml_画面定義_Read prefixes gstrAPL_PATH, and
    ''' Shown passes this same relative name to the print form. If the file does not exist, the
    ''' built-in default definition is written to this path.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\SK5019_週別売上一覧表.xml"
    ''' <summary>
    ''' Full path built from gstrAPL_PATH and mstr画面定義_File; it is empty until subXml_画面定義_Read
    ''' runs.
    ''' </summary>
    Private mstrXml画面定義_File As String


    '======================================================================================
    '   画面遷移設定
    '======================================================================================
    Private Sub FrmSK5019_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Mono raises Shown even after Load closed the form (message 90); there is nothing to show.
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        With gFrmプリント範囲
            ' The three print-form events are bound here, after Load has filled the definition
            ' arrays. Shown runs once, because closing this form ends Main.
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg

            .mstr画面定義_File = Me.mstr画面定義_File
            '
            ReDim .gudtCommandData(gudtCommandData.Length)
            ' ReDim first allocates an array one element longer than the global, but this
            ' assignment replaces that reference. The print form and the global therefore share
            ' one array, so later settings made through either name are seen by both, such as the
            ' check and radio defaults below.
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            ' The item array is shared the same way. The mintToTxtFlag that ShownGo clears through
            ' the form is the same entry the rest of this class reads.
            .gudt項目Data = gudt項目Data

            ' The title is the Memo1 column of the title row (item 0), with trailing blanks
            ' trimmed. The caption drops both full-width and half-width spaces, so '週 別 売 上 一 覧 表'
            ' from the default definition becomes '週別売上一覧表' after gstrPGMID. The CSV and PDF file
            ' names are built the same way.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")


        End With

        '----------------------------------------------------------------------------
        ' フリーヘッダー設定

        With gFrmプリント範囲.CntHP
            ' Header slots 0 to 8 hold the title, two right-hand labels, and three label/value
            ' pairs for store, terminal and staff. mcntHP_Disp redraws the panel once the names
            ' are set.
            .mcntHP_Init()                                              ' ヘッダーパネル初期化 
            .mcntHP_NAME(0) = gHeaderTitle                              ' タイトル
            .mcntHP_NAME(1) = gstrName                                  ' タイトルの右の２カラムの1
            .mcntHP_NAME(2) = gstrVER                                   ' タイトルの右の２カラムの2
            .mcntHP_NAME(3) = "店舗番号:"                               ' 左の１カラムの1
            ' '####0' prints at least one digit with no padding, so store 7 shows as '7' and 0 as
            ' '0'.
            .mcntHP_NAME(4) = Format(gintIni店舗, "####0")              ' 左の２カラムの1
            .mcntHP_NAME(5) = "端末番号:"                               ' 左の１カラムの2
            .mcntHP_NAME(6) = Format(gintIni端末, "####0")              ' 左の２カラムの2
            .mcntHP_NAME(7) = "担当者:"                                 ' 左の１カラムの3
            .mcntHP_NAME(8) = Format(glngIni担当者, "####0")            ' 左の２カラムの3
            ' Slot 11 receives a printer name only when the definition file names one. The
            ' built-in default writes an empty string, so slot 11 stays unset.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .mcntHP_Disp()
        End With

        '----------------------------------------------------------------------------
        ' ファンクションパネルの使用チェック
        With gFrmプリント範囲.CntFP
            ' The panel arrays are indexed by key number through the C_F constants (1, 3, 5, 6, 7,
            ' 8, 13, 17). Each key gets an enabled flag, a key label, a caption and back and fore
            ' colours. The flags are then copied into the print form's Fkey array.
            .mcntFP_Init()
            .mcntFPintF_FUNC(0) = True                                          'ファンクション機能設定
            .mcntFPintF_FUNC(C_F終了) = True

            '   画面名の記載
            .mcntFPstrL_NAME(C_F終了) = "F1"
            .mcntFPstrB_NAME(C_F終了) = "終了"
            .mcntFPcolBColor(C_F終了) = Color.LightCoral
            .mcntFPcolFColor(C_F終了) = Color.Black
            '
            .mcntFPintF_FUNC(C_F中止) = False                                         ' ファンクション機能設定
            .mcntFPstrL_NAME(C_F中止) = "F3"
            .mcntFPstrB_NAME(C_F中止) = "中止"
            .mcntFPcolBColor(C_F中止) = Color.LightPink
            .mcntFPcolFColor(C_F中止) = Color.Red
            '
            .mcntFPintF_FUNC(C_F印刷) = True                                          ' ファンクション機能設定
            .mcntFPstrL_NAME(C_F印刷) = "F5"
            .mcntFPstrB_NAME(C_F印刷) = "表示"
            ' F5 to F8 take their colours from shared globals such as gcolB表示, so each output key
            ' follows the common colour scheme.
            .mcntFPcolBColor(C_F印刷) = gcolB表示
            .mcntFPcolFColor(C_F印刷) = gcolF表示
            '
            .mcntFPintF_FUNC(C_F即印刷) = True                                          ' ファンクション機能設定
            .mcntFPstrL_NAME(C_F即印刷) = "F6"
            .mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .mcntFPcolFColor(C_F即印刷) = gcolF即印字
            '
            .mcntFPintF_FUNC(C_FＰＤＦ) = True                                          ' ファンクション機能設定
            .mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ
            '
            .mcntFPintF_FUNC(C_FＣＳＶ) = True                                          ' ファンクション機能設定
            .mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ
            '
            .mcntFPintF_FUNC(C_F担当) = False                                   ' ファンクション機能設定
            ' Keys 13 and 17 carry the labels 'F1 ' and 'F5 ' with a trailing space.
            ' gFrmプリント範囲_Out receives C_F担当 and C_F設定 for them and handles them apart from keys 1
            ' and 5.
            .mcntFPstrL_NAME(C_F担当) = "F1 "
            .mcntFPstrB_NAME(C_F担当) = "担当者"
            .mcntFPcolBColor(C_F担当) = Color.LightGray
            .mcntFPcolFColor(C_F担当) = Color.Black
            '
            .mcntFPintF_FUNC(C_F設定) = False                                   ' ファンクション機能設定
            .mcntFPstrL_NAME(C_F設定) = "F5 "
            .mcntFPstrB_NAME(C_F設定) = "設定"
            .mcntFPcolBColor(C_F設定) = Color.LightGray
            .mcntFPcolFColor(C_F設定) = Color.Black
            '
            Dim i As Integer

            ' Copies the enabled flags for keys 1 to 24 into the print form, so Fkey mirrors the
            ' panel at this point.
            For i = 1 To 24
                gFrmプリント範囲.Fkey(i) = .mcntFPintF_FUNC(i)                        ' ファンクション機能設定
            Next
            ' Throughout this class, Disp(5) follows each change of mcntFPstrMsg and Disp(6) each
            ' change of mcntFPintPbar. Disp(1) is used here and again after the settings form
            ' closes.
            .cntsubFP_Disp(1)
            gFrmプリント範囲.mblnChk_Cancel = False

        End With

        With gFrmプリント範囲.CntHP
            ' The staff value is rewritten with '#0', which gives the same text as '####0' for a
            ' non-negative code (42 gives '42'), and the header is redrawn.
            .mcntHP_NAME(8) = Format(glngIni担当者, "#0")
            .mcntHP_Disp()
            ' Fkey is set True for the eight keys configured above, including the three whose
            ' panel flags were False, and subFkey_Function then applies the array.
            gFrmプリント範囲.Fkey(C_F終了) = True
            gFrmプリント範囲.Fkey(C_F中止) = True
            gFrmプリント範囲.Fkey(C_F印刷) = True
            gFrmプリント範囲.Fkey(C_F即印刷) = True
            gFrmプリント範囲.Fkey(C_FＰＤＦ) = True
            gFrmプリント範囲.Fkey(C_FＣＳＶ) = True
            gFrmプリント範囲.Fkey(C_F担当) = True
            gFrmプリント範囲.Fkey(C_F設定) = True
            gFrmプリント範囲.subFkey_Function()
            ' These defaults go into the shared definition arrays before the dialog opens: both
            ' store options (individual stores and store total) on, and the first print-type
            ' option (by store) selected.
            gFrmプリント範囲.gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True                    ' 個別店舗
            gFrmプリント範囲.gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = True                    ' 店舗合計

            gFrmプリント範囲.gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True                    ' 店別
        End With
        '-----------------------------------------------------------------------------------------------
        subCommand_処理()
        '==============================================================================
        '　出力範囲指定　Ｆ５表示，Ｆ６即印字，Ｆ７ＰＤＦ，Ｆ８ＣＳＶ
        gFrmプリント範囲.ShowDialog()
        ' Reached when the print dialog returns, however it was closed. Closing this host form is
        ' what ends ShowDialog in Main.
        Me.Close()

    End Sub

    '******************************************************************************
    '
    '   設定コマンドのチェック処理
    '
    '******************************************************************************
    Private Sub subCommand_処理()
        ' Picks the option of radio group 2 from the first command-line argument, but only when
        ' that group's definition flag is 1. The built-in default has 0, so nothing happens there.
        ' An empty or non-numeric argument, 0, or any number outside 1 to 6 selects option 6. For
        ' example, '3' checks option 3, while '9' or 'abc' checks option 6.
        Dim i As Integer
        '----------------------------------------------------------------------------
        i = C_ラジオ2
        If gFrmプリント範囲.gudtラジオボックス項目Data(i).mintFlag = 1 Then ' コマンド使用時
            ' A VB string compared with Nothing is also equal when it is empty, so a missing
            ' argument and an empty one both take this branch.
            If gudtCommandData(1).mstrConnand = Nothing Then    '   No Data ( Start )
                gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
            ElseIf Not IsNumeric(gudtCommandData(1).mstrConnand) Then
                gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
            ElseIf CInt(gudtCommandData(1).mstrConnand) = 0 Then
                gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
            Else
                ' CInt rounds halves to even, so '2.5' selects option 2 and '3.5' selects option
                ' 4.
                Select Case CInt(gudtCommandData(1).mstrConnand)
                    Case 1
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm1_Chk = True   '   日次
                    Case 2
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm2_Chk = True   '   週
                    Case 3
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm3_Chk = True   '   月次
                    Case 4
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm4_Chk = True   '   ４半期
                    Case 5
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm5_Chk = True   '   年次
                    Case 6
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True   '   期間指定
                    Case Else
                        gFrmプリント範囲.gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True   '   期間指定
                End Select
            End If
        End If


    End Sub

    '******************************************************************************
    '
    '   設定ＸＭＬファイルを読込む
    '
    '   上位XML定義名　M_XML
    '   定義ファイル名　\\Ini\SK5019.XML
    '
    '   参考：シリアライズ
    '       オブジェクトは、状態を保存するときやプロセス間で引き渡すときに、
    '　      シリアライズ（直列化）できると便利です。
    '       また、状態を保存するのではなく、コンピュータ間で引き渡すときもシリアライズされていると、
    '　      オブジェクトを簡単に引き渡すことができます。
    '       一般にシリアライズとは、「オブジェクトを、送受信やファイル出力を行うのに適した形式に
    '       変換する」ことを言います。serialize、直列化といった用語もあります。
    '       逆に、おなじみのようにシリアライズされたオブジェクトをバイト配列などの形式から復元する
    '　      ことを、デシリアライズ（deserialize）あるいはデシリアライゼーション（deserialization）、
    '       非直列化と呼ぶことがあります。シリアライズされた形式を示すための予約語が用意されていたり、
    '       シリアライズを行うための関数やメソッドが用意されているプログラミング言語もあります。
    '       例えば、システム間を連携する際、処理結果を連携を行う相手のシステムが理解できる形式で
    '　      引き渡さなければ、システム同士の連携はできません。
    '       そこで相手先のシステムが理解可能な文字列でやりとり（シリアライズ）を行います。
    '　      相手先のシステムはその文字列を自身のシステムで扱える形式に変換（デシリアライズ）します。
    '       例を示します。
    '       (例) WebServiceで連携する場合 .NET Frameworkが用意しているサーバにより処理を行った結果を
    '　      WebService経由でリモートのVBアプリケーションに引き渡す場合、結果がオブジェクトの時、
    '       シリアライズを行ってリモートのクライアントへ引き渡し、相手方でデシリアライズします。
    '      受取先がJAVAの時は、デシリアライズした結果をJAVAの仕様に合わせて自身のシステムで
    '       扱いやすい形式に変換することも出来ます。
    '
    '******************************************************************************
    'シリアライズ準備

    Const C_F終了 As Integer = 1
    ''' <summary>
    ''' Function-key numbers. They index the panel arrays and Fkey, and they arrive as e in
    ''' gFrmプリント範囲_Out.
    ''' </summary>
    Const C_F中止 As Integer = 3
    Const C_F印刷 As Integer = 5
    Const C_F即印刷 As Integer = 6
    Const C_FＰＤＦ As Integer = 7
    Const C_FＣＳＶ As Integer = 8
    Const C_F実行 As Integer = 12
    Const C_F担当 As Integer = 13
    Const C_F設定 As Integer = 17

    ''' <summary>
    ''' Indices into gudt項目Data, one per definition row. gPara基本 in the summary-detail form has its
    ''' own numbering, so sub集計明細_共通項目作成 uses literal indices for some items: class 9, product 10,
    ''' customer 12, consignment 19, report 15 and register 20.
    ''' </summary>
    Const C_店舗 As Integer = 1
    Const C_年月 As Integer = 2
    Const C_日付 As Integer = 3
    Const C_大分 As Integer = 4
    Const C_分類 As Integer = 5
    Const C_部門 As Integer = 6
    Const C_仕入先 As Integer = 7
    Const C_メーカー As Integer = 8
    Const C_商品 As Integer = 9
    Const C_得意先 As Integer = 10
    Const C_担当者 As Integer = 11
    Const C_担当者変更 As Integer = 91
    Const C_クラス As Integer = 12
    Const C_委託 As Integer = 13
    Const C_レポート As Integer = 14
    Const C_レジ As Integer = 15

    ''' <summary>
    ''' Indices into the check and radio definition arrays. In the default definition, C_チェック1 holds
    ''' the two store options, C_ラジオ1 the print type, and C_ラジオ2 the period group that subCommand_処理
    ''' reads.
    ''' </summary>
    Const C_チェック1 As Integer = 1
    Const C_チェック2 As Integer = 2

    Const C_ラジオ1 As Integer = 1
    Const C_ラジオ2 As Integer = 2

    ''' <summary>
    ''' Indices into gudt帳票ヘッダー項目Data for report header rows A to D.
    ''' </summary>
    Const C_ヘッダー1 As Integer = 1
    Const C_ヘッダー2 As Integer = 2
    Const C_ヘッダー3 As Integer = 3
    Const C_ヘッダー4 As Integer = 4

    ''' <summary>
    ''' Output type handed to the summary-detail form as gintBaraType; this report uses C_基本.
    ''' </summary>
    Const C_基本 As Integer = 0
    Const C_バラ As Integer = 1
    ''' <summary>
    ''' The whole screen definition, as serialized to and from the XML file. Each string field is
    ''' one comma-separated row whose column 0 is a 'Dummy' placeholder, so each converter starts
    ''' reading at index 1. The Xml名称 row of the built-in default spells out the column layout of
    ''' the item rows.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String '起動プロセス ProgramId
        '
        Public Xmlタイトル As String '
        Public Xml店舗 As String '店舗情報
        Public Xml年月 As String '年月情報
        Public Xml日付 As String '日付情報
        '
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String

        ''' <summary>
        ''' Check rows and radio rows share one layout of 31 fields: flag, group caption, X, Y,
        ''' width and height, then six groups of exists-flag, X, Y and caption.
        ''' </summary>
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String

        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        '
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Printer name. An empty value leaves header slot 11 unset, and the value is copied to
        ''' gstrPrinterNm either way.
        ''' </summary>
        Public Xmlプリンター As String
    End Structure

    ''' <summary>
    ''' A structure set to Nothing takes its default value, with each string field Nothing, until
    ''' the file is read or subXML_NoFile fills it in.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    ''' <summary>
    ''' The definition file is read and written as Shift_JIS, so a file saved in another encoding is
    ''' still decoded as Shift_JIS.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer for XmlData serves both the read and the default write.
    ''' </summary>
    Private serializer As _
     New XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Sum of the row counts returned by the four summary-detail runs of the last report. A value
    ''' of 0 means no data and blocks preview, print, PDF and CSV.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Raw command line from Command(), split on commas into gudtCommandData(1) to (5).
    ''' </summary>
    Private mstrCommand As String
    ''' <summary>
    ''' Per-week day counters, added to DAYS_1 to DAYS_4 in subMain_Update. gFrmプリント範囲_Out zeroes
    ''' them, and subRowData_Syori sets them to 1.
    ''' </summary>
    Private mintCnt_1 As Integer = 0
    Private mintCnt_2 As Integer = 0
    Private mintCnt_3 As Integer = 0
    Private mintCnt_4 As Integer = 0
    ''' <summary>
    ''' mintInitFlag records whether the first row of the current week has been seen, and it is
    ''' reset to 0 before each week. mintTenpo holds the store of the last row processed by
    ''' subRowData_Syori.
    ''' </summary>
    Private mintInitFlag As Integer = 0
    Private mintTenpo As Integer = 0

    Private Sub subXml_画面定義_Read()
        '------------------------------------------------
        '    XLMファイル　定義有　
        '------------------------------------------------
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        ' When the file exists it is deserialized and converted. When it does not, the built-in
        ' default is written out and converted the same way, so the next start reads it from disk.
        If (File.Exists(mstrXml画面定義_File)) Then
            Dim reader As New StreamReader _
              (mstrXml画面定義_File, Shift_JIS)
            Try
                ' Any failure in the read, or in the conversion that follows (a short row or a
                ' non-numeric number field), shows message 90 and closes the form from inside
                ' Load. FormClosed then releases gFrmプリント範囲, which the Nothing test at the top of
                ' Shown relies on.
                mXml画面定義 = CType(serializer.Deserialize(reader), XmlData)
                reader.Close()
                ' Conversion runs only after a successful deserialize and inside the same Try, so
                ' a bad row is caught by the same handler.
                subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                reader.Close()
                Me.Close()
            End Try
        Else
            '------------------------------------------------
            '    XLMファイル　定義無
            '         ・バージョン　0.1
            '         ・見出し行　　1
            '------------------------------------------------
            subXML_NoFile()
            ' Unlike the read branch, this conversion is outside any Try, so an exception here
            ' reaches Load. The INI folder must exist under the startup path, because the
            ' StreamWriter in subXML_NoFile throws otherwise.
            subXml_to_項目Data()
        End If
        '-------------------------------------------------------------------------------------------------------

    End Sub

    '************************************************************************************************
    '    XLMファイル　定義無
    '         ・バージョン　0.1
    '         ・見出し行　　1
    '------------------------------------------------
    Private Sub subXML_NoFile()
        '------------------------------------------------
        With mXml画面定義
            '   手動設定（初期設定）
            '   スキーマ定義
            .Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
            ' Title row: column 8 (Home) is 0999, and column 17 (Memo1) holds the spaced title
            ' that Shown trims into gHeaderTitle.
            .Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,週 別 売 上 一 覧 表                                 ,                  ,"

            ' Store row traced through sub各項目定義変換処理: index 2 '0001' gives mintFlag 1, so the store
            ' range is active. Index 12 gives mintToTxtFlag 1, index 14 gives mlngInitTo 99999,
            ' and index 15 a width of 5. CInt and CLng accept the leading zeros.
            .Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0220,0200,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
            ' This row and the master rows below have flag 0000, except the staff row. By default,
            ' therefore, only store, date and staff are flagged 1.
            .Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0176,0000,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"

            .Xml日付 = "Dummy,基準日付*:     ,0001,001,0220,0266,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000007,00000000,日付を設定してください。                                   ,                  ,"

            .Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0234,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"

            .Xml分類 = "Dummy,分類*:         ,0000,005,0220,0286,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"

            .Xml部門 = "Dummy,部門*:         ,0000,006,0220,0336,0000,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"

            .Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"

            .Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0442,0000,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"

            .Xml商品 = "Dummy,商品*:         ,0000,010,0220,0498,0000,0001,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"

            .Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0234,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"

            ' Staff row: flag 0001 makes sub集計明細_共通項目作成, and subMake_Sql in by-staff mode, read
            ' the staff range boxes.
            .Xml担当者 = "Dummy,担当者*:   　,0001,011,0220,0298,0003,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"

            .Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"

            .Xml委託 = "Dummy,委託   :     　,0000,019,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"

            .Xmlレポート = "Dummy,レポート : ,0000,015,0220,0582,0000,0001,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"

            .Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
            '
            .Xmlチェック1 = "Dummy,1,プリント店舗,220,410,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            .Xmlチェック2 = "Dummy,0,プリント店舗,222,400,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            ' The leading full-width space falls in column 0, which no converter reads. Boxes 1
            ' and 2 ('店別', '担当者別') exist; the other four do not.
            .Xmlラジオ1 = "　Dummy,1,印刷種別    ,220,124,590,062,1,152,024,店別    ,1,388,024,担当者別,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            ' The period group's flag is 0, so with this default subCommand_処理 leaves the period
            ' options alone. All six options exist, and option 6 ('期間指定') is its fallback.
            .Xmlラジオ2 = "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"

            '   項目セット
            .Xml帳票ヘッダーA = "Dummy,,,,,,,日数,ｾｯﾄ率,売上金額,平均額,日数,ｾｯﾄ率,売上金額,平均額,日数,ｾｯﾄ率,売上金額,平均額,日数,ｾｯﾄ率,売上金額,平均額,,,,,,,,,,"

            .Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"

            .Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            '
            .Xmlプリンター = ""
        End With
        ' The defaults are written before conversion. The False argument overwrites any file
        ' already at that path.
        Dim writer As New _
          StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(writer, mXml画面定義)
        writer.Close()

    End Sub

    '************************************************************************************************
    '   初期設定のファイル値をフォームクラスへ設定する
    '------------------------------------------------
    Private Sub subXml_to_項目Data()
        '-------------------------------------------------------
        '   項目クラス
        gudt項目Data(0).mintHome = C_レポート
        '   ヘッダー項目 Data
        Dim strDataI() As String
        '
        strDataI = Split(mXml画面定義.Xmlタイトル, ",")
        ' Row 0 is the title row; Shown takes gHeaderTitle from its Memo1.
        sub各項目定義変換処理(strDataI, 0)
        '---------------------------------------------------------------------------------------
        strDataI = Split(mXml画面定義.Xml店舗, ",")
        ' Each item row lands at the index named by its constant. A row that splits into fewer
        ' than 19 fields, or that has text in a numeric column, throws inside sub各項目定義変換処理.
        sub各項目定義変換処理(strDataI, C_店舗)

        strDataI = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strDataI, C_年月)

        strDataI = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strDataI, C_日付)

        strDataI = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strDataI, C_大分)

        strDataI = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strDataI, C_分類)

        strDataI = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strDataI, C_部門)

        strDataI = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strDataI, C_仕入先)

        strDataI = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strDataI, C_メーカー)

        strDataI = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strDataI, C_商品)

        strDataI = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strDataI, C_得意先)

        strDataI = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strDataI, C_担当者)

        strDataI = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strDataI, C_クラス)

        strDataI = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strDataI, C_委託)

        strDataI = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strDataI, C_レポート)

        strDataI = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strDataI, C_レジ)

        strDataI = Split(mXml画面定義.Xmlチェック1, ",")
        ' Both check rows and both radio rows are converted with the 31-field layout; a shorter
        ' row throws.
        subチェックボックス定義変換処理(strDataI, C_チェック1)

        strDataI = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strDataI, C_チェック2)

        strDataI = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(strDataI, C_ラジオ1)

        strDataI = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strDataI, C_ラジオ2)

        strDataI = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Header rows A to D fill gudt帳票ヘッダー項目Data(1) to (4) from columns 1 to 30.
        sub帳票ヘッダー項目定義変換処理(strDataI, C_ヘッダー1)

        strDataI = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strDataI, C_ヘッダー2)

        strDataI = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strDataI, C_ヘッダー3)

        strDataI = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strDataI, C_ヘッダー4)

        ' The printer name is copied out whether or not it is empty.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        '-------------------------------------------------------------------------------------------------
        '   Ｃｏｍｍａｎｄ項目変換
        strDataI = Split(mstrCommand, ",")
        ' Split on an empty command line returns one empty element. gudtCommandData(1) then
        ' becomes empty, and subCommand_処理 treats that as no argument.
        subＣｏｍｍａｎｄ項目定義変換処理(strDataI)

    End Sub

    '******************************************************************************
    '   Ｃｏｍｍａｎｄ項目定義構造体　データセット
    '******************************************************************************
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        ' Copies up to five comma-separated arguments, in order, into gudtCommandData(1) to (5).
        ' For example, '2,foo' sets (1) to '2' and (2) to 'foo'. Arguments past the fifth are
        ' ignored, and slots not reached keep their previous contents.
        Dim intI As Integer
        '-----------------------------------------------------------------------------------------------
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
                Case Else
            End Select
        Next
    End Sub

    '******************************************************************************
    '   帳票ヘッダ項目定義構造体　データセット
    '******************************************************************************
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Copies columns 1 to 30 of a header row into mstrHeaderNm1 to 30 of entry intI. Column 0
        ' is skipped, and a row with fewer than 31 fields throws.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)           '   １．項目名称
            .mstrHeaderNm2 = strData(2)           '   ２．項目名称
            .mstrHeaderNm3 = strData(3)           '   ３．項目名称
            .mstrHeaderNm4 = strData(4)           '   ４．項目名称
            .mstrHeaderNm5 = strData(5)           '   ５．項目名称
            .mstrHeaderNm6 = strData(6)           '   ６．項目名称
            .mstrHeaderNm7 = strData(7)           '   ７．項目名称
            .mstrHeaderNm8 = strData(8)           '   ８．項目名称
            .mstrHeaderNm9 = strData(9)           '   ９．項目名称
            .mstrHeaderNm10 = strData(10)           '   １０．項目名称
            .mstrHeaderNm11 = strData(11)          '   １１．項目名称
            .mstrHeaderNm12 = strData(12)           '   １２．項目名称
            .mstrHeaderNm13 = strData(13)           '   １３．項目名称
            .mstrHeaderNm14 = strData(14)           '   １４．項目名称
            .mstrHeaderNm15 = strData(15)           '   １５．項目名称
            .mstrHeaderNm16 = strData(16)           '   １６．項目名称
            .mstrHeaderNm17 = strData(17)           '   １７．項目名称
            .mstrHeaderNm18 = strData(18)           '   １８．項目名称
            .mstrHeaderNm19 = strData(19)           '   １９．項目名称
            .mstrHeaderNm20 = strData(20)           '   ２０．項目名称
            .mstrHeaderNm21 = strData(21)           '   ２１．項目名称
            .mstrHeaderNm22 = strData(22)           '   ２２．項目名称
            .mstrHeaderNm23 = strData(23)           '   ２３．項目名称
            .mstrHeaderNm24 = strData(24)           '   ２４．項目名称
            .mstrHeaderNm25 = strData(25)           '   ２５．項目名称
            .mstrHeaderNm26 = strData(26)           '   ２６．項目名称
            .mstrHeaderNm27 = strData(27)           '   ２７．項目名称
            .mstrHeaderNm28 = strData(28)           '   ２８．項目名称
            .mstrHeaderNm29 = strData(29)           '   ２９．項目名称
            .mstrHeaderNm30 = strData(30)           '   ３０．項目名称

        End With
    End Sub

    '******************************************************************************
    '   チェックボックス項目定義構造体　データセット
    '******************************************************************************
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Fills check group intI from a 31-field row. Columns 1 to 6 describe the group (flag,
        ' caption, position, size), followed by four columns for each of six boxes. Numeric
        ' columns go through CInt and exists-flags through CBool, so a blank or non-numeric value
        ' there throws.
        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))           '   １．項目フラグ
            .mstrGbxNm = strData(2)           '   ２．項目名称
            .mintLocationX = CInt(strData(3))           '   ３．Ｘ座標
            .mintLocationY = CInt(strData(4))           '   ４．Ｙ座標
            .mintSizeWidth = CInt(strData(5))           '   ５．巾
            .mintSizeHeight = CInt(strData(6))          '   ６．高さ
            '----------------------------------------------------------
            .mblnchkNm1Flag = CBool(strData(7))          '   ７．CHK1存在する
            .mintchkNm1_X = CInt(strData(8))           '   ８．CHK1のX座標
            .mintchkNm1_Y = CInt(strData(9))          '   ９．CHK1のY座標
            .mstrchkNm1 = strData(10)          '  １０．CHK1の名称
            '----------------------------------------------------------
            .mblnchkNm2Flag = CBool(strData(11))         ' １１．CHK2存在する
            .mintchkNm2_X = CInt(strData(12))           ' １２．CHK2のX座標
            .mintchkNm2_Y = CInt(strData(13))           ' １３．CHK2のY座標
            .mstrchkNm2 = strData(14)          ' １４．CHK2の名称
            '----------------------------------------------------------
            .mblnchkNm3Flag = CBool(strData(15))          ' １５．CHK3存在する
            .mintchkNm3_X = CInt(strData(16))           ' １６．CHK3のX座標
            .mintchkNm3_Y = CInt(strData(17))           ' １７．CHK3のY座標
            .mstrchkNm3 = strData(18)           ' １８．CHK3の名称
            '----------------------------------------------------------
            .mblnchkNm4Flag = CBool(strData(19))           ' １９．CHK4存在する
            .mintchkNm4_X = CInt(strData(20))          ' ２０．CHK4のX座標
            .mintchkNm4_Y = CInt(strData(21))           ' ２１．CHK4のY座標
            .mstrchkNm4 = strData(22)          ' ２２．CHK4の名称
            '----------------------------------------------------------
            .mblnchkNm5Flag = CBool(strData(23))           ' ２３．CHK5存在する
            .mintchkNm5_X = CInt(strData(24))          ' ２４．CHK5のX座標
            .mintchkNm5_Y = CInt(strData(25))           ' ２５．CHK5のY座標
            .mstrchkNm5 = strData(26)          ' ２６．CHK5の名称
            '----------------------------------------------------------
            .mblnchkNm6Flag = CBool(strData(27))          ' ２７．CHK6存在する
            .mintchkNm6_X = CInt(strData(28))          ' ２８．CHK6のX座標
            .mintchkNm6_Y = CInt(strData(29))          ' ２９．CHK6のY座標
            .mstrchkNm6 = strData(30)          ' ３０．CHK6の名称
            '----------------------------------------------------------
        End With
    End Sub
    '******************************************************************************
    '   ラジオボックス項目定義構造体　データセット
    '******************************************************************************
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Same 31-field layout as the check groups, written into the radio definition array.
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))           '   １．項目フラグ
            .mstrGbxNm = strData(2)           '   ２．項目名称
            .mintLocationX = CInt(strData(3))           '   ３．Ｘ座標
            .mintLocationY = CInt(strData(4))           '   ４．Ｙ座標
            .mintSizeWidth = CInt(strData(5))           '   ５．巾
            .mintSizeHeight = CInt(strData(6))          '   ６．高さ
            '----------------------------------------------------------
            .mblnchkNm1Flag = CBool(strData(7))          '   ７．CHK1存在する
            .mintchkNm1_X = CInt(strData(8))           '   ８．CHK1のX座標
            .mintchkNm1_Y = CInt(strData(9))          '   ９．CHK1のY座標
            .mstrchkNm1 = strData(10)          '  １０．CHK1の名称
            '----------------------------------------------------------
            .mblnchkNm2Flag = CBool(strData(11))         ' １１．CHK2存在する
            .mintchkNm2_X = CInt(strData(12))           ' １２．CHK2のX座標
            .mintchkNm2_Y = CInt(strData(13))           ' １３．CHK2のY座標
            .mstrchkNm2 = strData(14)          ' １４．CHK2の名称
            '----------------------------------------------------------
            .mblnchkNm3Flag = CBool(strData(15))          ' １５．CHK3存在する
            .mintchkNm3_X = CInt(strData(16))           ' １６．CHK3のX座標
            .mintchkNm3_Y = CInt(strData(17))           ' １７．CHK3のY座標
            .mstrchkNm3 = strData(18)           ' １８．CHK3の名称
            '----------------------------------------------------------
            .mblnchkNm4Flag = CBool(strData(19))           ' １９．CHK4存在する
            .mintchkNm4_X = CInt(strData(20))          ' ２０．CHK4のX座標
            .mintchkNm4_Y = CInt(strData(21))           ' ２１．CHK4のY座標
            .mstrchkNm4 = strData(22)          ' ２２．CHK4の名称
            '----------------------------------------------------------
            .mblnchkNm5Flag = CBool(strData(23))           ' ２３．CHK5存在する
            .mintchkNm5_X = CInt(strData(24))          ' ２４．CHK5のX座標
            .mintchkNm5_Y = CInt(strData(25))           ' ２５．CHK5のY座標
            .mstrchkNm5 = strData(26)          ' ２６．CHK5の名称
            '----------------------------------------------------------
            .mblnchkNm6Flag = CBool(strData(27))          ' ２７．CHK6存在する
            .mintchkNm6_X = CInt(strData(28))          ' ２８．CHK6のX座標
            .mintchkNm6_Y = CInt(strData(29))          ' ２９．CHK6のY座標
            .mstrchkNm6 = strData(30)          ' ３０．CHK6の名称
            '----------------------------------------------------------
        End With
    End Sub

    '******************************************************************************
    '   各項目定義構造体　データセット
    '******************************************************************************
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Maps columns 1 to 18 of an item row onto gudt項目Data(intI), in the order named by the
        ' Xml名称 row. Numeric columns go through CInt or CLng, so a blank one throws.
        With gudt項目Data(intI)
            .mstrName = strData(1)     '   １．項目タイトル
            .mintFlag = CInt(strData(2))      '   ２．使用フラグ
            .mintKey = CInt(strData(3))       '   ３．KEY項目（使用はtype=2の時の一位）
            .mintPosX = CInt(strData(4))      '   ４．Ｘ座標
            .mintPosY = CInt(strData(5))      '   ５．Ｙ座標
            .mintIndex = CInt(strData(6))     '   ６．レジスト順
            .mintTabStop = CInt(strData(7))      '   ７．タブストップ
            .mintHome = CInt(strData(8))   '   ８．項目番号
            .mintOrder = CInt(strData(9))      '   ９．印刷順号（未使用）
            .mintNoteFlag = CInt(strData(10))      ' １０．項目説明文有無 
            .mstrNoteContents = strData(11)    ' １１．項目説明文（未使用）
            ' mintToTxtFlag is the value ShownGo clears for the store item when the store is
            ' fixed.
            .mintToTxtFlag = CInt(strData(12))     ' １２．ToText有無
            .mlngInitFrom = CLng(strData(13))     ' １３．初期From（未使用）
            .mlngInitTo = CLng(strData(14))       ' １４．初期To（未使用）
            .mintNnsMaxByte = CInt(strData(15))    ' １５．バイト数（未使用）
            .mintCopyFlag = CInt(strData(16))       ' １６．次項目コピー（未使用）
            .mstrMemo1 = strData(17)       ' １７．説明１
            .mstrMemo2 = strData(18)     ' １８．説明２

        End With
    End Sub

    '******************************************************************************
    '   ＣＳＶ書出し処理
    '******************************************************************************
    Private Sub subＣＳＶ書出処理()
        ' Exports gdtbMain after subプリント実行処理 has filled it. gobjCommDB receives the title, folder,
        ' file name and filter, and pfcCSV_Write_Main leaves a status; only status 0 goes on to
        ' write the head and the rows.
        Dim intStatus As Integer
        '
        With gobjCommDB
            ' ＣＳＶ書出し開始
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        '------------------------------------------------------------
        '   ＣＳＶファイル書出し
        '------------------------------------------------------------
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' With gintIniCSV_WRITE_Last = 1 the last folder used becomes the write path; otherwise
        ' the configured folder does.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' The file name is the space-free title, an underscore, gstrPGMID and '.csv'.
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        '
        intStatus = gobjCommDB.mintCSV_Write_Status
        ' Status 0 writes the head line, the column titles and the rows. Only when all three
        ' succeed is message 27 shown and the folder remembered for FormClosed to save.
        If intStatus = 0 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            If fncCSV_Write_Head() Then
                If fncCSV_Write_Item() Then
                    With gobjCommDB
                        ' ＣＳＶ書出し終了
                        If .FncGET_MSG(27, 27) Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        ElseIf intStatus = 1 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            ' Status 1, status 2 and any other value only post message 21, 22 or 20 on the panel;
            ' nothing is written.
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intStatus = 2 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            With gobjCommDB
                If .FncGET_MSG(22, 22) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
    End Sub

    '******************************************************************************
    '   ＣＳＶ　ヘッダー書出し
    '******************************************************************************
    Private Function fncCSV_Write_Head() As Boolean
        ' The first line is the space-free title followed by gstrPGMID in brackets and a CRLF. It
        ' is written with False as the second argument; each later line uses True.
        Dim strData As String = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strData) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If
    End Function

    '******************************************************************************
    '   ＣＳＶ　見出し行書出し
    '******************************************************************************
    Private Function fncCSV_Write_Title() As Boolean
        ' Builds the column-title line. By store it starts with store code and name; by staff it
        ' also adds staff code and name. Then come four headings for each week, from the oldest
        ' week to the reference week: 18 columns by store, 20 by staff.
        Dim strData As String = ""
        If gintRbnFlag = C_店別 Then
            strData = "店舗,店舗名称,"
        ElseIf gintRbnFlag = C_担当者別 Then
            strData = "店舗,店舗名称,担当者,担当者名称,"
        End If
        '   ３週前
        strData = strData & Replace(CStr(gdtmStart日付＿１), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿１), "/", "") & "＿日数,"
        ' The earlier weeks are labelled from the DateTime globals set in subプリント実行処理. CStr gives
        ' a midnight date without its time, and removing '/' turns 'YYYY/MM/DD' into 'YYYYMMDD'
        ' wherever the culture formats dates that way. Each label therefore reads start-end, then
        ' the heading.
        strData = strData & Replace(CStr(gdtmStart日付＿１), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿１), "/", "") & "＿ｾｯﾄ率,"
        strData = strData & Replace(CStr(gdtmStart日付＿１), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿１), "/", "") & "＿売上金額,"
        strData = strData & Replace(CStr(gdtmStart日付＿１), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿１), "/", "") & "＿平均額,"
        '   ２週前
        strData = strData & Replace(CStr(gdtmStart日付＿２), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿２), "/", "") & "＿日数,"
        strData = strData & Replace(CStr(gdtmStart日付＿２), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿２), "/", "") & "＿ｾｯﾄ率,"
        strData = strData & Replace(CStr(gdtmStart日付＿２), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿２), "/", "") & "＿売上金額,"
        strData = strData & Replace(CStr(gdtmStart日付＿２), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿２), "/", "") & "＿平均額,"
        '   前週
        strData = strData & Replace(CStr(gdtmStart日付＿３), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿３), "/", "") & "＿日数,"
        strData = strData & Replace(CStr(gdtmStart日付＿３), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿３), "/", "") & "＿ｾｯﾄ率,"
        strData = strData & Replace(CStr(gdtmStart日付＿３), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿３), "/", "") & "＿売上金額,"
        strData = strData & Replace(CStr(gdtmStart日付＿３), "/", "") & "-" & Replace(CStr(gdtmEnd日付＿３), "/", "") & "＿平均額,"
        '   当週
        strData = strData & CStr(gobj日付管理.mintStart週日付) & "-" & CStr(gobj日付管理.mintEnd週日付) & "＿日数,"
        ' The reference week is labelled straight from gobj日付管理's integer dates, which subプリント実行処理
        ' also parses as YYYYMMDD.
        strData = strData & CStr(gobj日付管理.mintStart週日付) & "-" & CStr(gobj日付管理.mintEnd週日付) & "＿ｾｯﾄ率,"
        strData = strData & CStr(gobj日付管理.mintStart週日付) & "-" & CStr(gobj日付管理.mintEnd週日付) & "＿売上金額,"
        strData = strData & CStr(gobj日付管理.mintStart週日付) & "-" & CStr(gobj日付管理.mintEnd週日付) & "＿平均額,"
        '
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If
    End Function

    '******************************************************************************
    '   ＣＳＶ　明細行書出し
    '******************************************************************************
    Private Function fncCSV_Write_Item() As Boolean
        Dim intCnt As Integer = 0

        ' The progress maximum is the row count of gdtbMain, which subプリント実行処理 has already sorted
        ' in key order; the bar advances one step per row.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intCnt
        fncCSV_Write_Item = True
        For Each dRow As DataRow In gdtbMain.Rows
            intCnt = intCnt + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intCnt
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            Dim rowFind As DataRow
            Dim strData As String = ""
            '   店舗
            If CInt(dRow("TENPO")) <> 99999 Then
                strData = strData & dRow("TENPO").ToString & ","
                strData = strData & gFnc店舗名称取得(CInt(dRow("TENPO"))) & ","
            End If
            If gintRbnFlag = C_店別 Then
                If CInt(dRow("TENPO")) = 99999 Then
                    strData = strData & ","
                    strData = strData & "合計,"
                End If
            ElseIf gintRbnFlag = C_担当者別 Then
                ' In by-staff mode the store-99999 rows are per-staff totals across stores. They
                ' keep the staff code and name after ',店舗合計,'.
                If CInt(dRow("TENPO")) = 99999 Then
                    strData = strData & ","
                    strData = strData & "店舗合計,"
                    strData = strData & dRow("TANTO").ToString & ","
                    strData = strData & gFnc担当者名称取得(CLng(dRow("TANTO"))) & ","
                Else
                    strData = strData & dRow("TANTO").ToString & ","
                    strData = strData & gFnc担当者名称取得(CLng(dRow("TANTO"))) & ","
                End If
            End If
            '------------------------------------------------------------
            '   ３週前
            strData = strData & dRow("DAYS_1").ToString & ","
            Dim decKyaku As Decimal
            ' Customer counts are keyed by store and staff. In by-store mode each customer row is
            ' stored under staff 99999, since the query selects 99999 AS TANTO, so the lookup uses
            ' (store, 99999). In by-staff mode it uses the row's own staff.
            Dim objKey(1) As Object
            decKyaku = 0
            If gintRbnFlag = C_店別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = 99999
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = dRow("TANTO")
            End If
            ' Find needs values for both key columns of gdtbKyaku; no match counts as zero
            ' customers.
            rowFind = gdtbKyaku.Rows.Find(objKey)
            If rowFind Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = CDec(rowFind("KYAKU_1"))
            End If
            ' The set rate is items sold divided by customers, formatted '##0.00': KOSU_1 of 150
            ' over 60 customers gives '2.50'. When either value is zero the column is '0', and the
            ' division is skipped.
            If CDec(dRow("KOSU_1")) = 0 Or decKyaku = 0 Then
                strData = strData & CStr(0) & ","
            Else
                strData = strData & Format(CDec(dRow("KOSU_1")) / decKyaku, "##0.00") & ","
            End If
            strData = strData & dRow("URKEI_1").ToString & ","
            ' The average is sales divided by counted days, rounded by '########0': 100000 over 3
            ' days gives '33333'. Zero sales or zero days print '0'.
            If CDec(dRow("URKEI_1")) = 0 Or CDec(dRow("DAYS_1")) = 0 Then
                strData = strData & Format(0, "########0") & ","
            Else
                strData = strData & Format(CDec(dRow("URKEI_1")) / CDec(dRow("DAYS_1")), "########0") & ","
            End If
            '------------------------------------------------------------
            '   ２週前
            strData = strData & dRow("DAYS_2").ToString & ","
            ' The same lookup and the same two calculations repeat for week 2, using KOSU_2,
            ' URKEI_2, DAYS_2 and KYAKU_2. objKey is refilled from the same row.
            If gintRbnFlag = C_店別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = 99999
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = dRow("TANTO")
            End If
            rowFind = gdtbKyaku.Rows.Find(objKey)
            If rowFind Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = CDec(rowFind("KYAKU_2"))
            End If
            If CDec(dRow("KOSU_2")) = 0 Or decKyaku = 0 Then
                strData = strData & CStr(0) & ","
            Else
                strData = strData & Format(CDec(dRow("KOSU_2")) / decKyaku, "##0.00") & ","
            End If
            strData = strData & dRow("URKEI_2").ToString & ","
            If CDec(dRow("URKEI_2")) = 0 Or CDec(dRow("DAYS_2")) = 0 Then
                strData = strData & Format(0, "########0") & ","
            Else
                strData = strData & Format(CDec(dRow("URKEI_2")) / CDec(dRow("DAYS_2")), "########0") & ","
            End If
            '------------------------------------------------------------
            '   前週
            strData = strData & dRow("DAYS_3").ToString & ","
            ' The week before the reference week follows the same pattern in the _3 columns.
            If gintRbnFlag = C_店別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = 99999
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = dRow("TANTO")
            End If
            rowFind = gdtbKyaku.Rows.Find(objKey)
            If rowFind Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = CDec(rowFind("KYAKU_3"))
            End If
            If CDec(dRow("KOSU_3")) = 0 Or decKyaku = 0 Then
                strData = strData & CStr(0) & ","
            Else
                strData = strData & Format(CDec(dRow("KOSU_3")) / decKyaku, "##0.00") & ","
            End If
            strData = strData & dRow("URKEI_3").ToString & ","
            If CDec(dRow("URKEI_3")) = 0 Or CDec(dRow("DAYS_3")) = 0 Then
                strData = strData & Format(0, "########0") & ","
            Else
                strData = strData & Format(CDec(dRow("URKEI_3")) / CDec(dRow("DAYS_3")), "########0") & ","
            End If
            '------------------------------------------------------------
            '   当週
            strData = strData & dRow("DAYS_4").ToString & ","
            ' The reference week uses the _4 columns.
            If gintRbnFlag = C_店別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = 99999
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = dRow("TENPO")
                objKey(1) = dRow("TANTO")
            End If
            rowFind = gdtbKyaku.Rows.Find(objKey)
            If rowFind Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = CDec(rowFind("KYAKU_4"))
            End If
            If CDec(dRow("KOSU_4")) = 0 Or decKyaku = 0 Then
                strData = strData & CStr(0) & ","
            Else
                strData = strData & Format(CDec(dRow("KOSU_4")) / decKyaku, "##0.00") & ","
            End If
            strData = strData & dRow("URKEI_4").ToString & ","
            If CDec(dRow("URKEI_4")) = 0 Or CDec(dRow("DAYS_4")) = 0 Then
                strData = strData & Format(0, "########0") & ","
            Else
                strData = strData & Format(CDec(dRow("URKEI_4")) / CDec(dRow("DAYS_4")), "########0") & ","
            End If
            '------------------------------------------------------------
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then
            Else
                ' A failed line shows message 20, the function returns False and the loop stops.
                ' subＣＳＶ書出処理 then neither shows the finish message nor remembers the folder.
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                fncCSV_Write_Item = False
                Exit For
            End If
        Next
    End Function

    '******************************************************************************
    '   売上集計用メインテーブルの定義
    '******************************************************************************
    Private Sub subMainDataTable_Set()
        ' Rebuilds gdtbMain's schema for the current mode. Reset drops the previous columns and
        ' key, so switching between by-store and by-staff runs gives the right key: TENPO alone,
        ' or TENPO plus TANTO. The remaining columns hold counted days, item quantity and sales
        ' for each of the four weeks, suffixes 1 to 4 from oldest to newest.
        gdtbMain.Reset()
        gdtbMain.Clear()
        If gintRbnFlag = C_店別 Then
            Dim colKey1(0) As DataColumn
            colKey1(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
            gdtbMain.Columns("TENPO").DefaultValue = 0
            gdtbMain.PrimaryKey = colKey1
        ElseIf gintRbnFlag = C_担当者別 Then
            Dim colKey2(1) As DataColumn
            colKey2(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
            colKey2(1) = gdtbMain.Columns.Add("TANTO", GetType(Long))
            gdtbMain.Columns("TENPO").DefaultValue = 0
            gdtbMain.Columns("TANTO").DefaultValue = 0
            gdtbMain.PrimaryKey = colKey2
        End If
        ' DATE defaults to 0 and is part of the final sort key.
        gdtbMain.Columns.Add("DATE", GetType(Integer))
        gdtbMain.Columns("DATE").DefaultValue = 0
        gdtbMain.Columns.Add("DAYS_1", GetType(Integer))
        gdtbMain.Columns("DAYS_1").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_1", GetType(Decimal))
        gdtbMain.Columns("KOSU_1").DefaultValue = 0
        gdtbMain.Columns.Add("URKEI_1", GetType(Decimal))
        gdtbMain.Columns("URKEI_1").DefaultValue = 0
        gdtbMain.Columns.Add("DAYS_2", GetType(Integer))
        gdtbMain.Columns("DAYS_2").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_2", GetType(Decimal))
        gdtbMain.Columns("KOSU_2").DefaultValue = 0
        gdtbMain.Columns.Add("URKEI_2", GetType(Decimal))
        gdtbMain.Columns("URKEI_2").DefaultValue = 0
        gdtbMain.Columns.Add("DAYS_3", GetType(Integer))
        gdtbMain.Columns("DAYS_3").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_3", GetType(Decimal))
        gdtbMain.Columns("KOSU_3").DefaultValue = 0
        gdtbMain.Columns.Add("URKEI_3", GetType(Decimal))
        gdtbMain.Columns("URKEI_3").DefaultValue = 0
        gdtbMain.Columns.Add("DAYS_4", GetType(Integer))
        gdtbMain.Columns("DAYS_4").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU_4", GetType(Decimal))
        gdtbMain.Columns("KOSU_4").DefaultValue = 0
        gdtbMain.Columns.Add("URKEI_4", GetType(Decimal))
        gdtbMain.Columns("URKEI_4").DefaultValue = 0
    End Sub

    '******************************************************************************
    '   客数集計用テーブルの定義
    '******************************************************************************
    Private Sub subKyakuDataTable_Set()
        ' Called once, from Load. It clears rows only and then adds columns, so a second call on
        ' the same table would fail on duplicate column names. The key is store plus staff in both
        ' modes; by-store rows use staff 99999.
        gdtbKyaku.Clear()
        Dim colKey(1) As DataColumn
        colKey(0) = gdtbKyaku.Columns.Add("TENPO", GetType(Integer))
        colKey(1) = gdtbKyaku.Columns.Add("TANTO", GetType(Integer))
        gdtbKyaku.Columns("TENPO").DefaultValue = 0
        gdtbKyaku.Columns("TANTO").DefaultValue = 0
        gdtbKyaku.PrimaryKey = colKey
        gdtbKyaku.Columns.Add("KYAKU_1", GetType(Decimal))
        gdtbKyaku.Columns("KYAKU_1").DefaultValue = 0
        gdtbKyaku.Columns.Add("KYAKU_2", GetType(Decimal))
        gdtbKyaku.Columns("KYAKU_2").DefaultValue = 0
        gdtbKyaku.Columns.Add("KYAKU_3", GetType(Decimal))
        gdtbKyaku.Columns("KYAKU_3").DefaultValue = 0
        gdtbKyaku.Columns.Add("KYAKU_4", GetType(Decimal))
        gdtbKyaku.Columns("KYAKU_4").DefaultValue = 0
    End Sub

    '******************************************************************************
    '   取得した客数を客数集計テーブルへ集計
    '******************************************************************************
    Private Sub subdtbData_To_dtbKyaku_Syori(ByVal [Type] As Integer)
        ' Folds each row of gdtbKyaku_Sub into gdtbKyaku for the week given by Type. The four
        ' branches differ only in the constant passed on.
        Dim intI As Integer
        Dim intRowCnt As Integer
        Select Case [Type]
            Case C_3週間前
                intRowCnt = gdtbKyaku_Sub.Rows.Count
                For intI = 0 To intRowCnt - 1
                    subRowData_Syori_Kyaku(C_3週間前, gdtbKyaku_Sub.Rows(intI))
                Next
            Case C_2週間前
                intRowCnt = gdtbKyaku_Sub.Rows.Count
                For intI = 0 To intRowCnt - 1
                    subRowData_Syori_Kyaku(C_2週間前, gdtbKyaku_Sub.Rows(intI))
                Next
            Case C_1週間前
                intRowCnt = gdtbKyaku_Sub.Rows.Count
                For intI = 0 To intRowCnt - 1
                    subRowData_Syori_Kyaku(C_1週間前, gdtbKyaku_Sub.Rows(intI))
                Next
            Case C_基準週
                intRowCnt = gdtbKyaku_Sub.Rows.Count
                For intI = 0 To intRowCnt - 1
                    subRowData_Syori_Kyaku(C_基準週, gdtbKyaku_Sub.Rows(intI))
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Copies one customer-query row into gItemData and adds its week's value to the gdtbKyaku row
    ''' with the same (store, staff) key. When no such row exists, a zero row is inserted first.
    ''' </summary>
    Private Sub subRowData_Syori_Kyaku(ByVal intTYpe As Integer, ByVal dROW As DataRow)
        Dim objKey(1) As Object
        gItemData.intTENPO = CInt(dROW("TENPO"))
        If gintRbnFlag = C_店別 Then
            ' By store, staff is forced to 99999, matching both the query and the lookup in
            ' fncCSV_Write_Item.
            gItemData.lngTanto = 99999
        ElseIf gintRbnFlag = C_担当者別 Then
            gItemData.lngTanto = CInt(dROW("TANTO"))
        End If
        ' All four KYAKU columns are copied, but subKyaku_Update adds only the one for intTYpe;
        ' the query sets the other three to 0.
        gItemData.decKyaku_1 = CDec(dROW("KYAKU_1"))
        gItemData.decKyaku_2 = CDec(dROW("KYAKU_2"))
        gItemData.decKyaku_3 = CDec(dROW("KYAKU_3"))
        gItemData.decKyaku_4 = CDec(dROW("KYAKU_4"))
        objKey(0) = gItemData.intTENPO
        objKey(1) = gItemData.lngTanto
        Dim rowFind As DataRow = gdtbKyaku.Rows.Find(objKey)
        If rowFind Is Nothing Then
            subKyaku_Insert(intTYpe)
        Else
            subKyaku_Update(intTYpe, rowFind)
        End If
    End Sub

    ''' <summary>
    ''' Key columns are set before Rows.Add, which rejects a duplicate primary key. The counts start
    ''' at zero and take this week's value before the row is added.
    ''' </summary>
    Private Sub subKyaku_Insert(ByVal intType As Integer)
        Dim rowNew As DataRow = gdtbKyaku.NewRow()
        rowNew("TENPO") = gItemData.intTENPO
        rowNew("TANTO") = gItemData.lngTanto
        rowNew("KYAKU_1") = 0
        rowNew("KYAKU_2") = 0
        rowNew("KYAKU_3") = 0
        rowNew("KYAKU_4") = 0
        subKyaku_Update(intType, rowNew)
        gdtbKyaku.Rows.Add(rowNew)
    End Sub

    ''' <summary>
    ''' Adds only to the column for the week: a KYAKU_2 of 120 plus a query value of 35 becomes 155.
    ''' Any other intType leaves the row unchanged.
    ''' </summary>
    Private Sub subKyaku_Update(ByVal intType As Integer, ByVal rowFind As DataRow)
        Select Case intType
            Case C_3週間前
                rowFind("KYAKU_1") = CDec(rowFind("KYAKU_1")) + gItemData.decKyaku_1
            Case C_2週間前
                rowFind("KYAKU_2") = CDec(rowFind("KYAKU_2")) + gItemData.decKyaku_2
            Case C_1週間前
                rowFind("KYAKU_3") = CDec(rowFind("KYAKU_3")) + gItemData.decKyaku_3
            Case C_基準週
                rowFind("KYAKU_4") = CDec(rowFind("KYAKU_4")) + gItemData.decKyaku_4
        End Select
    End Sub

    '******************************************************************************
    '   集計明細の出力テーブルをメインテーブルへ集計
    '******************************************************************************
    Private Sub subdtbData_To_dtbMain_Syori(ByVal [Type] As Integer)
        ' Feeds each row of one week's summary-detail output into gdtbMain. The caller has already
        ' sorted gudtOutTable_1 by store, staff and date, and the store tracking in
        ' subRowData_Syori follows that order.
        Dim intI As Integer
        Dim intRowCnt As Integer
        With gFrm集計明細
            Select Case [Type]
                Case C_3週間前
                    intRowCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intRowCnt - 1
                        subRowData_Syori(C_3週間前, .gudtOutTable_1.Rows(intI))
                    Next
                Case C_2週間前
                    intRowCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intRowCnt - 1
                        subRowData_Syori(C_2週間前, .gudtOutTable_1.Rows(intI))
                    Next
                Case C_1週間前
                    intRowCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intRowCnt - 1
                        subRowData_Syori(C_1週間前, .gudtOutTable_1.Rows(intI))
                    Next
                Case C_基準週
                    intRowCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intRowCnt - 1
                        subRowData_Syori(C_基準週, .gudtOutTable_1.Rows(intI))
                    Next
            End Select
        End With
    End Sub

    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)
        ' The key array needs as many values as gdtbMain's primary key: one (store) by store, two
        ' (store, staff) by staff. ReDim without Preserve gives a fresh array.
        Dim objKey(0) As Object
        If gintRbnFlag = C_店別 Then
            ReDim objKey(0)
        ElseIf gintRbnFlag = C_担当者別 Then
            ReDim objKey(1)
        End If
        If gintRbnFlag = C_店別 Then
            gItemData.intTENPO = CInt(dROW("GTENPO"))
        ElseIf gintRbnFlag = C_担当者別 Then
            gItemData.intTENPO = CInt(dROW("GTENPO"))
            ' GTANTO goes through CInt before being stored in the Long lngTanto.
            gItemData.lngTanto = CInt(dROW("GTANTO"))
        End If
        ' This row's quantity and sales are added in full to the week's columns.
        gItemData.decKosu = CDec(dROW("URIALL_KOSU"))
        gItemData.decUrkei = CDec(dROW("URIALL_URKEI"))
        ' subプリント実行処理 resets mintInitFlag to 0 before each week, so the first row of a week sets
        ' mintTenpo.
        If mintInitFlag = 0 Then
            mintTenpo = gItemData.intTENPO
            mintInitFlag = 1
        End If
        ' The week's counter becomes 1 on that first row, whose store equals mintTenpo, and is not
        ' set back to 0 until the next key press. Each row therefore adds one to DAYS: a store
        ' with five rows in the week ends with DAYS of 5.
        If mintTenpo = gItemData.intTENPO Then
            Select Case intTYpe
                Case C_3週間前
                    mintCnt_1 = 1
                Case C_2週間前
                    mintCnt_2 = 1
                Case C_1週間前
                    mintCnt_3 = 1
                Case C_基準週
                    mintCnt_4 = 1
            End Select
        Else
            mintTenpo = gItemData.intTENPO
        End If
        Dim rowFind As DataRow
        '   個別店舗
        If gblnItemTenpo Then
            If gintRbnFlag = C_店別 Then
                objKey(0) = gItemData.intTENPO
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = gItemData.intTENPO
                objKey(1) = gItemData.lngTanto
            End If
            rowFind = gdtbMain.Rows.Find(objKey)
            If rowFind Is Nothing Then
                subMain_Insert(intTYpe)
            Else
                subMain_Update(intTYpe, rowFind)
            End If
        End If
        '   店舗合計
        If gblnAllTenpo Then
            ' With 店舗合計 checked, the same values are also added to the 99999 entry, keeping the
            ' staff in by-staff mode. With both boxes checked, a row counts once in each entry.
            gItemData.intTENPO = 99999
            If gintRbnFlag = C_店別 Then
                objKey(0) = gItemData.intTENPO
            ElseIf gintRbnFlag = C_担当者別 Then
                objKey(0) = gItemData.intTENPO
                objKey(1) = gItemData.lngTanto
            End If
            rowFind = gdtbMain.Rows.Find(objKey)
            If rowFind Is Nothing Then
                subMain_Insert(intTYpe)
            Else
                subMain_Update(intTYpe, rowFind)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key columns come from gItemData for the current mode, all twelve counters start at zero,
    ''' and subMain_Update adds this row's values before the row is added.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intType As Integer)
        Dim rowNew As DataRow = gdtbMain.NewRow()
        If gintRbnFlag = C_店別 Then
            rowNew("TENPO") = gItemData.intTENPO
        ElseIf gintRbnFlag = C_担当者別 Then
            rowNew("TENPO") = gItemData.intTENPO
            rowNew("TANTO") = gItemData.lngTanto
        End If
        rowNew("DAYS_1") = 0
        rowNew("KOSU_1") = 0
        rowNew("URKEI_1") = 0
        rowNew("DAYS_2") = 0
        rowNew("KOSU_2") = 0
        rowNew("URKEI_2") = 0
        rowNew("DAYS_3") = 0
        rowNew("KOSU_3") = 0
        rowNew("URKEI_3") = 0
        rowNew("DAYS_4") = 0
        rowNew("KOSU_4") = 0
        rowNew("URKEI_4") = 0
        subMain_Update(intType, rowNew)
        gdtbMain.Rows.Add(rowNew)
    End Sub

    ''' <summary>
    ''' Adds the week's day counter, quantity and sales to the columns for intType. For example, a
    ''' URKEI_3 of 50000 plus a row of 12000 becomes 62000, and DAYS_3 grows by mintCnt_3.
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow)
        Select Case intType
            Case C_3週間前
                rowFind("DAYS_1") = CDec(rowFind("DAYS_1")) + mintCnt_1
                rowFind("KOSU_1") = CDec(rowFind("KOSU_1")) + gItemData.decKosu
                rowFind("URKEI_1") = CDec(rowFind("URKEI_1")) + gItemData.decUrkei
            Case C_2週間前
                rowFind("DAYS_2") = CDec(rowFind("DAYS_2")) + mintCnt_2
                rowFind("KOSU_2") = CDec(rowFind("KOSU_2")) + gItemData.decKosu
                rowFind("URKEI_2") = CDec(rowFind("URKEI_2")) + gItemData.decUrkei
            Case C_1週間前
                rowFind("DAYS_3") = CDec(rowFind("DAYS_3")) + mintCnt_3
                rowFind("KOSU_3") = CDec(rowFind("KOSU_3")) + gItemData.decKosu
                rowFind("URKEI_3") = CDec(rowFind("URKEI_3")) + gItemData.decUrkei
            Case C_基準週
                rowFind("DAYS_4") = CDec(rowFind("DAYS_4")) + mintCnt_4
                rowFind("KOSU_4") = CDec(rowFind("KOSU_4")) + gItemData.decKosu
                rowFind("URKEI_4") = CDec(rowFind("URKEI_4")) + gItemData.decUrkei
        End Select
    End Sub

    ''' <summary>
    ''' Raised by the print form for each function key. e is the key number: C_F終了, C_F印刷 to
    ''' C_FＣＳＶ, C_F担当 or C_F設定.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        '==========================================================================
        '　出力範囲指定　Ｆ５表示，Ｆ６即印字，Ｆ７ＰＤＦ，Ｆ８ＣＳＶ
        '==========================================================================
        Dim mFrmPrt As New mFrmRptPrint()
        ' mFrmPrt is created on every key press, including F1 and the settings key; only the
        ' output keys show it.
        Dim intRet As Integer
        Dim mFrmSK5019_設定 As FrmSK5019_設定

        '------------------------------------------------------------
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""                    '   メッセージ初期値設定
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '------------------------------------------------------------
        '   印刷種別取得
        If gFrmプリント範囲.rbn1_1.Checked Then         '   店別
            ' The print type is read from the radio buttons on every key. If neither is checked,
            ' gintRbnFlag keeps its previous value.
            gintRbnFlag = C_店別     '   1：店別
        ElseIf gFrmプリント範囲.rbn1_2.Checked Then     '   担当者別
            gintRbnFlag = C_担当者別     '   2：担当者別
        End If
        '売上集計用メインテーブルの定義
        subMainDataTable_Set()

        ' gdtbMain has just been rebuilt, and the four day counters are zeroed here, on every key
        ' before it is dispatched.
        mintCnt_1 = 0
        mintCnt_2 = 0
        mintCnt_3 = 0
        mintCnt_4 = 0
        Select Case e
            ' Key 13 has no action here.
            Case C_F担当     '//　Ｆ１
            Case C_F設定     '//　Ｆ５
                ' The settings form runs modally and is then disposed, after which the panel is
                ' redrawn.
                mFrmSK5019_設定 = New FrmSK5019_設定
                mFrmSK5019_設定.ShowDialog()
                mFrmSK5019_設定.Dispose()
                mFrmSK5019_設定 = Nothing
                gFrmプリント範囲.CntFP.cntsubFP_Disp(1)
            Case C_F終了          '//　Ｆ１
                ' The staff code chosen in the print form is taken over so FormClosed can write it
                ' to the settings file; then both forms close.
                glngIni担当者 = gFrmプリント範囲.glngIni担当者
                gFrmプリント範囲.Close()
                Me.Close()
            Case C_F印刷          '//　Ｆ５
                ' Each output key runs the same check and the same data build, and differs only
                ' afterwards. F5 runs the report form with gintPrintType 1, F6 with 2, F7 writes a
                ' PDF and uses 3, and F8 writes CSV. Nothing is output when mdecRec_Cnt is 0.
                If fnc実行条件チェック() = True Then
                    '処理実行
                    subプリント実行処理()
                    '処理終了
                    If mdecRec_Cnt > 0 Then
                        gintPrintType = 1
                        mFrmPrt.ShowDialog()
                        mFrmPrt.Dispose()
                        mFrmPrt = Nothing
                    End If
                End If
            Case C_F即印刷          '//　Ｆ６
                If fnc実行条件チェック() = True Then
                    '処理実行
                    subプリント実行処理()
                    '処理終了
                    If mdecRec_Cnt > 0 Then
                        '-------------------------------------------------------------------
                        '即印刷開始
                        With gobjCommDB
                            ' Messages 24 and 25 bracket the direct print. Refresh repaints the
                            ' panel so each message shows while the modal report form runs.
                            If .FncGET_MSG(24, 24) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        gFrmプリント範囲.CntFP.Refresh()
                        gintPrintType = 2
                        mFrmPrt.ShowDialog()                       '  ﾌﾟﾚﾋﾞｭｰ
                        mFrmPrt.Dispose()
                        mFrmPrt = Nothing
                        '
                        With gobjCommDB
                            If .FncGET_MSG(25, 25) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        gFrmプリント範囲.CntFP.Refresh()
                        '-------------------------------------------------------------------
                    End If
                End If
            Case C_FＰＤＦ          '//　Ｆ７
                '-------------------------------------------------------------------
                If fnc実行条件チェック() = True Then
                    '処理実行
                    subプリント実行処理()
                    '処理終了
                    If mdecRec_Cnt > 0 Then
                        With gobjCommDB
                            If .FncGET_MSG(28, 28) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   メッセージ初期値設定
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' The PDF path and name are chosen first. The report form runs with
                        ' gintPrintType 3 only when that step returns status 0.
                        intRet = subPDFFile_Out()
                        If intRet = 0 Then
                            gintPrintType = 3
                            mFrmPrt.ShowDialog()                       '  ﾌﾟﾚﾋﾞｭｰ
                            mFrmPrt.Dispose()
                            mFrmPrt = Nothing
                        End If
                    Else
                        With gobjCommDB
                            ' With no data the panel message is cleared; subプリント実行処理 has already
                            ' shown message 15.
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""  '   
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End With
                    End If
                End If
            Case C_FＣＳＶ          '//　Ｆ８
                '-------------------------------------------------------------------
                If fnc実行条件チェック() = True Then
                    '処理実行
                    subプリント実行処理()
                    '処理終了
                    If mdecRec_Cnt > 0 Then
                        'CSV書き出し処理
                        subＣＳＶ書出処理()
                    Else
                        ' With no data the message line is cleared, as for PDF.
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""  '   
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    End If
                End If
        End Select
        e = Nothing

    End Sub

    '******************************************************************************
    '   事前チェック
    '******************************************************************************
    Private Function fnc実行条件チェック() As Boolean

        ' Checks run before any output key. Returns False with message number 17 when the print
        ' form reports an input error, or when neither 個別店舗 nor 店舗合計 is checked, since then no
        ' row would reach gdtbMain.
        fnc実行条件チェック = True

        With gFrmプリント範囲                      '//　Ｆ５表示，Ｆ６即印字，Ｆ７ＰＤＦ，Ｆ８ＣＳＶ
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   メッセージ初期値設定
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False
            End If

            ' chk1_1 and chk1_2 are the two store options whose states subプリント実行処理 copies into
            ' gblnItemTenpo and gblnAllTenpo.
            If .chk1_1.Checked = False And _
               .chk1_2.Checked = False Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   メッセージ初期値設定
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False
            End If
        End With

    End Function


    ''' <summary>
    ''' Runs the customer-count query for one week and folds the result into gdtbKyaku.
    ''' gdtbKyaku_Sub is cleared and mstrSQL emptied first, because fncDATA_Get loads into the
    ''' existing table and subMake_Main_Sql appends to the string.
    ''' </summary>
    Public Sub sub客数取得_Main(ByVal int期間 As Integer)
        '------------------------------------------------
        '
        gdtbKyaku_Sub.Clear()
        '
        mstrSQL = ""
        '   Ｗｈｅｒｅ文作成（リクエスト範囲）
        Call subMake_Sql(int期間)
        ' On a query error fncDATA_Get logs and returns -1, and the fold then runs over whatever
        ' gdtbKyaku_Sub holds.
        Call fncDATA_Get()
        Call subdtbData_To_dtbKyaku_Syori(int期間)
        ' mintRowCo becomes the number of (store, staff) rows in gdtbKyaku so far.
        mintRowCo = gdtbKyaku.Rows.Count
        gdtbKyaku_Sub.Dispose()
    End Sub

    '******************************************************************************
    '    
    '******************************************************************************
    Private mstrSQL As String               ' SQL
    ''' <summary>
    ''' One OracleCommand is reused for each query; its text and connection are set again before
    ''' each execution.
    ''' </summary>
    Private mcmdMate As New OracleCommand   ' okmate command
    ''' <summary>
    ''' Row count of the customer table after the last query, or 0 after a failed one.
    ''' </summary>
    Private mintRowCo As Integer

    '******************************************************************************
    '
    '   項目セットから　Sqlの作成
    '
    '******************************************************************************
    Private Sub subMake_Sql(ByVal int期間 As Integer)

        '   抽出条件文の作成
        '----------------------------------------------------------------------------
        If gudt項目Data(C_店舗).mintFlag = 1 Then
            ' Sets the store range for the customer query. With free store choice, a full range
            ' (From 0, To 99999 or more) sets nothing. That leaves the 0/0 reset from subプリント実行処理,
            ' which subWhere＿共通 reads as no filter; any narrower range uses the entered bounds.
            ' With a fixed store, both bounds come from the From box, so From 3 gives TENPO = 3.
            If gintIni処理店舗 = 99999 Then
                If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then

                Else
                    glngSearchFromTenpo = CLng(gFrmプリント範囲.txt店舗From.Text)
                    glngSearchToTenpo = CLng(gFrmプリント範囲.txt店舗To.Text)
                End If
            Else
                glngSearchFromTenpo = CLng(gFrmプリント範囲.txt店舗From.Text)
                glngSearchToTenpo = CLng(gFrmプリント範囲.txt店舗From.Text)
            End If

        End If

        '----------------------------------------------------------------------------
        If gintRbnFlag = C_担当者別 Then     '   2：担当者別
            ' The staff range applies only in by-staff mode and only when the staff item is
            ' active. From 0 with a To of 9999999999999 or more leaves the 0/0 reset in place.
            ' CLng throws on an empty or non-numeric box.
            If gudt項目Data(C_担当者).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then

                Else
                    glngSearchFromTanto = CLng(gFrmプリント範囲.txt担当者From.Text)
                    glngSearchToTanto = CLng(gFrmプリント範囲.txt担当者To.Text)
                End If

            End If
        End If

        Call subMake_Main_Sql(int期間)

    End Sub
    '******************************************************************************
    '
    '   客数データ取得
    '
    '******************************************************************************
    Private Function fncDATA_Get() As Integer
        ' Runs mstrSQL on the shared connection and loads the rows into gdtbKyaku_Sub. It returns
        ' the row count, or -1 after logging the SQL on any error.
        Dim mRecord As OracleDataReader = Nothing

        Try
            With mcmdMate
                .CommandText = mstrSQL
                ' mcnnMate is the connection variable Load prepared; Load makes it and
                ' gobjCommDB.mcnnMate refer to the same connection.
                .Connection = mcnnMate
            End With

            mRecord = mcmdMate.ExecuteReader

            ' Load adds any columns missing from the table, taken from the reader, and then takes
            ' in its rows.
            gdtbKyaku_Sub.Load(mRecord, LoadOption.PreserveChanges)

            fncDATA_Get = gdtbKyaku_Sub.Rows.Count
        Catch ex As Exception
            ' The error path closes the reader if it was opened, and zeroes mintRowCo.
            gobjCommDB.psbログ出力ERR("," & gstrPGMID, mstrSQL)
            If mRecord IsNot Nothing Then mRecord.Close()
            mintRowCo = 0
            fncDATA_Get = -1
            Exit Function
        End Try

        ' On success the reader is closed here.
        mRecord.Close()

    End Function

    '******************************************************************************
    '
    '   メインＳＱＬ文の作成
    '
    '******************************************************************************
    '   売上区分  0;売上 1:請求  2:丸め額  3:返品  8:純売上 
    '   0で計上 １，３差引き  ＝純売上    ２で集計
    '******************************************************************************
    Private Sub subMake_Main_Sql(ByVal int期間 As Integer)
        ' Builds a UNION ALL of two SELECTs over URTZT for one week. Only that week's KYAKU column
        ' carries the sum; the other three are literal 0, so subKyaku_Update adds the right week.
        ' The first SELECT gives detail rows: per store by store, per store and staff by staff.
        ' The second gives totals.
        Select Case int期間
            Case C_3週間前      ' ３週前 
                If gintRbnFlag = C_店別 Then     '   1：店別
                    '
                    '   店舗別の値
                    '
                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    ' The leading '+' is a unary plus, so the customer figure is the DATA1 sum of
                    ' KUBN 1 rows plus the DATA1 sum of KUBN 2 rows; for example, 40 and 5 give
                    ' 45. Rows with any other KUBN add 0 through DECODE.
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_1, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    ' Company, DELDATE 0 and DKUBN 0 are fixed conditions; subWhere＿共通 then
                    ' appends the store, staff and date ranges.
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    ' GROUP BY follows the ranges because subWhere＿共通 only appends AND clauses.
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       99999           AS TENPO, "
                    ' The total part has no GROUP BY, so it returns exactly one row even when
                    ' nothing matches. The outer NVL turns its empty sum into 0, and the row is
                    ' keyed (99999, 99999).
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_1, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                ElseIf gintRbnFlag = C_担当者別 Then '   2：担当者別
                    '
                    '   担当者別の値
                    '
                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    ' By staff, the detail part groups by store and staff.
                    mstrSQL = mstrSQL & "       NVL(A.TANTO,0)  AS TANTO, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)             "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_1, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO, A.TANTO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    ' By staff, the second part groups by store with staff 99999, giving one total
                    ' per store across staff rather than a grand total.
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_1, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                End If
            ' Same two shapes as three weeks before, with the sum in KYAKU_2.
            Case C_2週間前      ' ２週前 

                If gintRbnFlag = C_店別 Then     '   1：店別

                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_2, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       99999           AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_2, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                ElseIf gintRbnFlag = C_担当者別 Then '   2：担当者別
                    '
                    '   担当者別の値
                    '
                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       NVL(A.TANTO,0)  AS TANTO, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)             "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_2, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO, A.TANTO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_2, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                End If

            ' Same again for the week before the reference week, with the sum in KYAKU_3.
            Case C_1週間前      ' 前週

                If gintRbnFlag = C_店別 Then     '   1：店別

                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_3, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       99999           AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_3, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                ElseIf gintRbnFlag = C_担当者別 Then '   2：担当者別
                    '
                    '   担当者別の値
                    '
                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       NVL(A.TANTO,0)  AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)             "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_3, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO, A.TANTO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_3, "

                    mstrSQL = mstrSQL & "       0               AS KYAKU_4 "
                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                End If

            ' Reference week, with the sum in KYAKU_4, the last column before FROM.
            Case C_基準週      ' 当週

                If gintRbnFlag = C_店別 Then     '   1：店別

                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       99999           AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                ElseIf gintRbnFlag = C_担当者別 Then '   2：担当者別
                    '
                    '   担当者別の値
                    '
                    mstrSQL = mstrSQL + " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       NVL(A.TANTO,0)  AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)             "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO, A.TANTO"
                    '
                    mstrSQL = mstrSQL & " UNION ALL   "
                    '
                    '   合計値
                    '
                    mstrSQL = mstrSQL & " SELECT  "
                    '
                    mstrSQL = mstrSQL & "       NVL(A.TENPO,0)  AS TENPO, "
                    mstrSQL = mstrSQL & "       99999           AS TANTO, "
                    '
                    mstrSQL = mstrSQL & "       0               AS KYAKU_1, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_2, "
                    mstrSQL = mstrSQL & "       0               AS KYAKU_3, "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,1,(NVL(A.DATA1,0)),0)),0)            "
                    mstrSQL = mstrSQL & "       + NVL(SUM(DECODE(A.KUBN,2,(NVL(A.DATA1,0)),0)),0)  AS KYAKU_4 "

                    mstrSQL = mstrSQL & " FROM  URTZT A "
                    mstrSQL = mstrSQL & " WHERE A.KAISYA   = " & gintIni会社 & ""
                    mstrSQL = mstrSQL & "   AND A.DELDATE  = 0 "
                    mstrSQL = mstrSQL & "   AND A.DKUBN    = 0 "      '   データーを問わない
                    Call subWhere＿共通()   ' 条件指定
                    mstrSQL = mstrSQL & " GROUP BY A.TENPO"
                End If

        End Select


    End Sub
    '******************************************************************************
    '   共通の抽出条件
    '******************************************************************************
    Private Sub subWhere＿共通()
        '
        '   店舗コード
        If (glngSearchFromTenpo = 0 And glngSearchToTenpo = 0) Or
           (glngSearchFromTenpo = 99999 And glngSearchToTenpo = 99999) Then
        ElseIf glngSearchFromTenpo = glngSearchToTenpo Then
            ' Store filter rules: 0/0 or 99999/99999 adds nothing, and so does From 0 with a To of
            ' 99999 or more. Equal bounds give '=', and anything else gives BETWEEN. For example,
            ' 3/3 gives 'AND A.TENPO = 3' and 5/99999 gives 'BETWEEN 5 AND 99999'.
            mstrSQL = mstrSQL & "  AND  A.TENPO = " & glngSearchFromTenpo
        ElseIf glngSearchFromTenpo = 0 And glngSearchToTenpo >= 99999 Then
        Else
            mstrSQL = mstrSQL & "  AND  A.TENPO BETWEEN " & glngSearchFromTenpo & " AND " & glngSearchToTenpo
        End If

        '   担当者コード
        If gintRbnFlag = C_担当者別 Then
            If (glngSearchFromTanto = 0 And glngSearchToTanto = 0) Or
               (glngSearchFromTanto = 99999 And glngSearchToTanto = 99999) Then
            ElseIf glngSearchFromTanto = glngSearchToTanto Then
                ' The staff filter applies only in by-staff mode, with the same rules and 99999 as
                ' its upper limit.
                mstrSQL = mstrSQL & "  AND  A.TANTO = " & glngSearchFromTanto
            ElseIf glngSearchFromTanto = 0 And glngSearchToTanto >= 99999 Then
            Else
                mstrSQL = mstrSQL & "  AND  A.TANTO BETWEEN " & glngSearchFromTanto & " AND " & glngSearchToTanto
            End If
        End If
        '
        '   売上日コード
        If (glngSearchFromS_date = 0 And glngSearchToS_date = 0) Or
           (glngSearchFromS_date = 99999999 And glngSearchToS_date = 99999999) Then
        ElseIf glngSearchFromS_date = glngSearchToS_date Then
            ' Date filter: the bounds are the YYYYMMDD values that subプリント実行処理 set for the current
            ' week, so a week yields 'BETWEEN start AND end'. A one-day range gives '='.
            mstrSQL = mstrSQL & "  AND  A.S_DATE = " & glngSearchFromS_date
        ElseIf glngSearchFromS_date = 0 And glngSearchToS_date >= 99999999 Then
        Else
            mstrSQL = mstrSQL & "  AND  A.S_DATE BETWEEN " & glngSearchFromS_date & " AND " & glngSearchToS_date
        End If
        '
    End Sub

    ''' <summary>
    ''' Resets the summary-detail form's parameters through subPara_new, then sets grouping, fetch
    ''' flags, hint and the range conditions from the print form. It is called before each of the
    ''' four weekly runs; the caller then sets the date bounds in gPara基本(1).
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細

            .subPara_new()  ' ﾒﾝﾊﾞｰのクリア
            .gintDataTableNo = 1            '   出力用DataTable１
            .gintBaraType = C_基本             '   出力種別 ( 0:基本印刷, 1:商品バラ印刷)
            .gblnFrmDisp = True
            .gintTanaDate = 0               '   棚卸日付
            .WindowState = FormWindowState.Normal
            '
            If gintRbnFlag = C_店別 Then     '   1：店別
                '   グループ項目
                .gPara基本(3).intGroup = 0       '   基本　項目　３.プリント店舗
                .gPara基本(1).intGroup = 1       '   基本　項目　１.    年月日
            ElseIf gintRbnFlag = C_担当者別 Then '   2：担当者別
                '   グループ項目
                .gPara基本(3).intGroup = 0       '   基本　項目　３.プリント店舗
                .gPara基本(C_担当者).intGroup = 1
                .gPara基本(1).intGroup = 2       '   基本　項目　１.    年月日
            End If
            '------------------------------
            '------------------------------
            '   販売金額、数量
            .gPara取得(51).blnGetFlag = True
            '------------------------------
            '   明細の設定
            .gPara明細(1).blnGetFlag = True      'チェック項目
            .gPara明細(4).blnGetFlag = True          '得意先コード
            '------------------------------
            '   オプションヒントの設定
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "
            '------------------------------------------------------
            If gudt項目Data(C_店舗).mintFlag = 1 Then         ' 項目を選択する＝１
                ' With free store choice, a full range sets no store condition; otherwise the
                ' entered range is used. A fixed store uses gintIni処理店舗 itself for both bounds.
                If gintIni処理店舗 = 99999 Then
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And
                        CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(3).blnWhereFlag = False
                    Else
                        .gPara基本(3).blnWhereFlag = True
                        .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)          ' FT    店舗ｺｰﾄﾞ
                        .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)           ' To
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗       ' FT    店舗ｺｰﾄﾞ
                    .gPara基本(3).lngTo = gintIni処理店舗          ' To
                End If
            End If
            '------------------------------------------------------
            .gPara基本(1).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
            '------------------------------------------------------
            If gudt項目Data(C_大分).mintFlag = 1 Then         ' 項目を選択する＝１
                ' Each master range below applies only when its item's flag is 1 and the range is
                ' narrower than everything. From 0 with a To at or above that code's top value
                ' means no condition: 9999 for four digits, 999999 for supplier, 999999999 for
                ' maker, and 9999999999999 for product, staff and customer. For example, 分類 From
                ' 10 To 20 sets a condition with bounds 10 and 20.
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(C_大分).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_大分).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)          ' FT    大分類ｺｰﾄﾞ
                    .gPara基本(C_大分).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_分類).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(C_分類).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_分類).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)          ' FT    分類ｺｰﾄﾞ
                    .gPara基本(C_分類).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_部門).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                Else
                    .gPara基本(C_部門).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_部門).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)          ' FT    部門ｺｰﾄﾞ
                    .gPara基本(C_部門).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_仕入先).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                Else
                    .gPara基本(C_仕入先).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_仕入先).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)          ' FT    仕入先ｺｰﾄﾞ
                    .gPara基本(C_仕入先).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_メーカー).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And
                    CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                Else
                    .gPara基本(C_メーカー).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_メーカー).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)          ' FT    ﾒｰｶｰｺｰﾄﾞ
                    .gPara基本(C_メーカー).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_クラス).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And
                    CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    ' Class, product, customer, consignment, report and register use literal
                    ' gPara基本 indices rather than their C_ constants.
                    .gPara基本(9).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)          ' FT    ｸﾗｽｺｰﾄﾞ
                    .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_商品).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)          ' FT    商品ｺｰﾄﾞ
                    .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_担当者).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(C_担当者).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(C_担当者).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)          ' FT    担当者ｺｰﾄﾞ
                    .gPara基本(C_担当者).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_得意先).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And
                    CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(12).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)          ' FT    得意先ｺｰﾄﾞ
                    .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_委託).mintFlag = 1 Then         ' 項目を選択する＝１
                ' Here only From 0 together with a To of exactly 999999999 counts as the whole
                ' range.
                If CLng(gFrmプリント範囲.txt委託From.Text) = 0 And _
                    CLng(gFrmプリント範囲.txt委託To.Text) = 999999999 Then
                Else
                    .gPara基本(19).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)          ' FT    委託ｺｰﾄﾞ
                    .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託To.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_レポート).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And
                    CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else
                    .gPara基本(15).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)          ' FT    ﾚﾎﾟｰﾄ番号
                    .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)           ' To
                End If
            End If
            '------------------------------------------------------
            If gudt項目Data(C_レジ).mintFlag = 1 Then         ' 項目を選択する＝１
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And
                    CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True       '   Where文の設定 ( ﾌﾗｸﾞ)
                    .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)          ' FT    ﾚｼﾞ番号
                    .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)           ' To
                End If
            End If
            '-------------------------------------------------------------------------------
        End With
    End Sub

    '******************************************************************************
    '    印刷処理
    '******************************************************************************
    '                	
    '------------------------------------------------------

    Private Function subPDFFile_Out() As Integer
        '------------------------------------------------------------
        '   ＰＤＦファイル書出し
        '------------------------------------------------------------
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        ' Reuses gobjCommDB's CSV path settings for a PDF file in the configured PDF folder; there
        ' is no last-folder option here.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()
        '
        Dim intStatus As Integer
        '
        intStatus = gobjCommDB.mintCSV_Write_Status
        ' Returns the status from pfcCSV_Write_Main unchanged. Status 0 posts message 29, 1 posts
        ' 21, 2 posts 23, and any other value posts 20; the caller shows the report only on 0.
        If intStatus = 0 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            With gobjCommDB
                ' ＰＤＦ 書出し中
                If .FncGET_MSG(29, 29) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            '
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            '
        ElseIf intStatus = 1 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intStatus = 2 Then       '   PASS = 0 , RETRY = 1 , CANCEL = 2
            With gobjCommDB
                If .FncGET_MSG(23, 23) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
        subPDFFile_Out = intStatus
    End Function

    '****************************************************************************
    '    プリント実行処理
    '****************************************************************************
    Private Sub subプリント実行処理()

        ' Builds gdtbMain for the report. It clears the tables and search ranges and works out the
        ' reference week and the three weeks before it. For each week, oldest first, it runs the
        ' summary-detail form, sorts the output, folds it into gdtbMain, and folds that week's
        ' customer counts into gdtbKyaku. Finally gdtbMain is sorted by key, and the progress bar
        ' steps from 1 to 10 along the way.
        Dim dtbPrintTable_Sub As DataTable
        Dim dtbSortTable_Sub1 As DataTable
        Dim dtbSortTable_Sub2 As DataTable
        Dim dtbSortTable_Sub3 As DataTable
        Dim dtbSortTable_Sub4 As DataTable

        With gFrmプリント範囲
            Dim strSortKey_Normal As String '  item sort key 
            Dim strSortKey_Sub1 As String '  item sort key 
            Dim strSortKey_Sub2 As String '  item sort key 
            Dim strSortKey_Sub3 As String '  item sort key 
            Dim strSortKey_Sub4 As String '  item sort key 
            Dim intI As Integer
            '-----------------------------------------------------------

            strSortKey_Normal = ""
            If gintRbnFlag = C_店別 Then
                ' Final order of gdtbMain: store then DATE by store; store, staff, then DATE by
                ' staff.
                strSortKey_Normal = "TENPO , DATE"
            ElseIf gintRbnFlag = C_担当者別 Then
                strSortKey_Normal = "TENPO , TANTO , DATE"
            End If

            '------------------------------------------------------------
            '   メインデーター取得

            Dim dtmStartDate As DateTime
            Dim dtmEndDate As DateTime

            '------------------------------------------------------------
            '   메세지선언(실행준비중입니다.)
            .CntFP.mcntFPintPbar(0) = 10
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
            With gobjCommDB
                ' Message 37 shows before the work starts.
                If .FncGET_MSG(37, 37) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '   
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            '------------------------------------------------------------
            gblnItemTenpo = gFrmプリント範囲.chk1_1.Checked
            gblnAllTenpo = gFrmプリント範囲.chk1_2.Checked


            ' Rows from an earlier report are cleared, and every search bound goes to 0.
            ' subWhere＿共通 reads 0 as no condition until subMake_Sql or this method sets a bound.
            gdtbMain.Clear()
            gdtbKyaku.Clear()
            gdtbTenpoTotal.Clear()
            glngSearchFromTenpo = 0
            glngSearchToTenpo = 0
            glngSearchFromTanto = 0
            glngSearchToTanto = 0
            glngSearchFromS_date = 0
            glngSearchToS_date = 0


            If gintRbnFlag = C_店別 Then
            ElseIf gintRbnFlag = C_担当者別 Then

                ' By staff, when item 0's flag is 1, gdtbMain is pre-filled from the staff master
                ' through gobjTanto, using a store condition built below. The default title row
                ' has flag 0.
                If gudt項目Data(0).mintFlag = 1 Then
                    '
                    gobjTanto.mintKAISYA = gintIni会社
                    '
                    Dim strTenpo As String
                    '------------------------------------------------------
                    If gintIni処理店舗 = 99999 Then
                        ' With free store choice and the store item flagged 10 or 11, the
                        ' condition is an IN list of the stores ticked in the store selection
                        ' form. For example, stores 3 and 5 give ' IN ( 0 ,3,5 ) ', and the
                        ' leading 0 keeps the list valid when nothing is ticked.
                        If gudt項目Data(C_店舗).mintFlag = 10 Or gudt項目Data(C_店舗).mintFlag = 11 Then     '   担当者マスタ出力項目である
                            '
                            Dim intTypeCount As Integer
                            '
                            intTypeCount = .gFrm店舗選択.mintTenpo_Max
                            strTenpo = " IN ( 0 "
                            For intI = 0 To intTypeCount - 1
                                If .gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                                    strTenpo = strTenpo & "," & Format(.gFrm店舗選択.mudtTENPO_SET(intI).intCd, "#0")
                                End If
                            Next
                            strTenpo = strTenpo & " ) "
                        Else
                            ' Otherwise, equal bounds give ' = 3' and different ones ' BETWEEN 3
                            ' AND 7'.
                            If CInt(.txt店舗From.Text) = CInt(.txt店舗To.Text) Then
                                strTenpo = " = " & Format(CInt(.txt店舗From.Text), "#0")
                            Else
                                strTenpo = " BETWEEN " & Format(CInt(.txt店舗From.Text), "#0")
                                strTenpo = strTenpo & "    AND " & Format(CInt(.txt店舗To.Text), "#0")
                            End If
                        End If
                    Else
                        ' A fixed store is formatted with '0#', so store 3 becomes '03', which SQL
                        ' compares as the number 3.
                        strTenpo = " = " & Format(CInt(.txt店舗From.Text), "0#")
                    End If

                    '------------------------------------------------------
                    gobjTanto.FncTANTO_DataTable_Get_Tenpo(gdtbMain, gblnItemTenpo, gblnAllTenpo, strTenpo, CLng(.txt担当者From.Text), CLng(.txt担当者To.Text))

                End If

            End If
            '------------------------------------------------------------
            mdecRec_Cnt = 0
            '-------------------------------------------------------------------------------------------
            '集計対象の週範囲を取得する

            With gobj日付管理
                ' gobj日付管理 receives the week start, period start and closing day. Both its start
                ' and end are set from the date box with '/' removed, so the text 'YYYY/MM/DD'
                ' becomes YYYYMMDD. The reference week is then read back from mintStart週日付 and
                ' mintEnd週日付.
                .mint週開始 = gintIni週開始曜日
                .mint期首 = gint期首
                .mint締日 = gint締日
                .mintStartDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
                .mintEndDate = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
                .Fnc日付範囲取得()
                .Fnc年月範囲取得()
                ' The YYYYMMDD integers are cut with Mid into 'YYYY/MM/DD' for CDate. The three
                ' earlier weeks are the same span shifted back 21, 14 and 7 days, so each starts
                ' on the same weekday.
                dtmStartDate = CDate(Mid(.mintStart週日付, 1, 4) & "/" & Mid(.mintStart週日付, 5, 2) & "/" & Mid(.mintStart週日付, 7, 2))
                dtmEndDate = CDate(Mid(.mintEnd週日付, 1, 4) & "/" & Mid(.mintEnd週日付, 5, 2) & "/" & Mid(.mintEnd週日付, 7, 2))
                gdtmStart日付＿１ = dtmStartDate.AddDays(-21)
                gdtmEnd日付＿１ = dtmEndDate.AddDays(-21)
                gdtmStart日付＿２ = dtmStartDate.AddDays(-14)
                gdtmEnd日付＿２ = dtmEndDate.AddDays(-14)
                gdtmStart日付＿３ = dtmStartDate.AddDays(-7)
                gdtmEnd日付＿３ = dtmEndDate.AddDays(-7)
            End With

            '------------------------------------------------------------
            Call sub集計明細_共通項目作成()
            '------------------------------------------------------------
            '※商品、部門指定時に店別を全店で取得している場合、日付（順でのソートかかる）の処理でソートが
            '  かかっている為、店ごとの処理になっていない可能性があり　商品指定時は仮に客数処理にも特殊処理
            '  をかける
            '

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)


            '-------------------------------------------------------------------------------------------
            '------------------------------------------------------------
            '   集計明細表　起動
            '   ３週前
            With gFrm集計明細
                ' Replace on a DateTime goes through its culture date string. Removing '/' gives
                ' YYYYMMDD only where that string reads year/month/day with slashes; CLng throws
                ' otherwise. The same bounds feed both the summary form and subWhere＿共通.
                .gPara基本(1).lngFrom = CLng(Replace(gdtmStart日付＿１, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gdtmEnd日付＿１, "/", ""))
                glngSearchFromS_date = CLng(Replace(gdtmStart日付＿１, "/", ""))
                glngSearchToS_date = CLng(Replace(gdtmEnd日付＿１, "/", ""))
                ' The summary-detail form runs modally and leaves its result in gudtOutTable_1,
                ' whose row count adds to mdecRec_Cnt.
                .ShowDialog()      '   条件指定用のテーブルの発生
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            '------------------------------------------------------------
            '   キー項目順にソートし出力テーブルの取得

            strSortKey_Sub1 = ""
            If gintRbnFlag = C_店別 Then
                ' Sorting by store, staff and date keeps each store's rows together.
                strSortKey_Sub1 = "GTENPO , GDATE"
            ElseIf gintRbnFlag = C_担当者別 Then
                strSortKey_Sub1 = "GTENPO , GTANTO , GDATE"
            End If

            ' Clone copies the columns without rows. Rows are imported into the clone in view
            ' order, the original is cleared, and the sorted clone takes its place, so the fold
            ' reads rows in key order.
            dtbSortTable_Sub1 = gFrm集計明細.gudtOutTable_1.DefaultView.Table.Clone
            gFrm集計明細.gudtOutTable_1.DefaultView.Sort = strSortKey_Sub1
            For Each drv As DataRowView In gFrm集計明細.gudtOutTable_1.DefaultView
                dtbSortTable_Sub1.ImportRow(drv.Row)
            Next
            gFrm集計明細.gudtOutTable_1.Clear()
            gFrm集計明細.gudtOutTable_1 = dtbSortTable_Sub1

            ' mintInitFlag is reset so the first row of this week sets mintTenpo.
            mintInitFlag = 0
            '
            Call subdtbData_To_dtbMain_Syori(C_3週間前)

            '-------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 3
            ' Customer counts for the same week follow, keyed the same way and using the SQL date
            ' bounds set above.
            .CntFP.cntsubFP_Disp(6)
            '-------------------------------------------------------------------------------------------
            '   客数取得

            Call sub客数取得_Main(C_3週間前)

            '-------------------------------------------------------------------------------------------
            '------------------------------------------------------------
            '   集計明細表　起動
            '   ２週前
            Call sub集計明細_共通項目作成()
            ' The parameters are set up again for the second week, starting from subPara_new.
            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                ' Two weeks before: the date bounds move to gdtmStart日付＿２ and gdtmEnd日付＿２.
                .gPara基本(1).lngFrom = CLng(Replace(gdtmStart日付＿２, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gdtmEnd日付＿２, "/", ""))
                glngSearchFromS_date = CLng(Replace(gdtmStart日付＿２, "/", ""))
                glngSearchToS_date = CLng(Replace(gdtmEnd日付＿２, "/", ""))
                .ShowDialog()      '   条件指定用のテーブルの発生
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            '------------------------------------------------------------
            '   キー項目順にソートし出力テーブルの取得

            strSortKey_Sub2 = ""
            If gintRbnFlag = C_店別 Then
                strSortKey_Sub2 = "GTENPO , GDATE"
            ElseIf gintRbnFlag = C_担当者別 Then
                strSortKey_Sub2 = "GTENPO , GTANTO , GDATE"
            End If

            dtbSortTable_Sub2 = gFrm集計明細.gudtOutTable_1.DefaultView.Table.Clone
            gFrm集計明細.gudtOutTable_1.DefaultView.Sort = strSortKey_Sub2

            For Each drv As DataRowView In gFrm集計明細.gudtOutTable_1.DefaultView
                dtbSortTable_Sub2.ImportRow(drv.Row)
            Next
            gFrm集計明細.gudtOutTable_1.Clear()
            gFrm集計明細.gudtOutTable_1 = dtbSortTable_Sub2

            mintInitFlag = 0
            '
            Call subdtbData_To_dtbMain_Syori(C_2週間前)

            '-------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 5
            .CntFP.cntsubFP_Disp(6)

            '------------------------------------------------------------
            '   客数取得
            Call sub客数取得_Main(C_2週間前)

            '-------------------------------------------------------------------------------------------
            '------------------------------------------------------------
            '   集計明細表　起動
            '   前週
            Call sub集計明細_共通項目作成()
            .CntFP.mcntFPintPbar(1) = 6
            .CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                ' The week before the reference week uses gdtmStart日付＿３ and gdtmEnd日付＿３.
                .gPara基本(1).lngFrom = CLng(Replace(gdtmStart日付＿３, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gdtmEnd日付＿３, "/", ""))
                glngSearchFromS_date = CLng(Replace(gdtmStart日付＿３, "/", ""))
                glngSearchToS_date = CLng(Replace(gdtmEnd日付＿３, "/", ""))
                .ShowDialog()      '   条件指定用のテーブルの発生
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            '------------------------------------------------------------
            '   キー項目順にソートし出力テーブルの取得

            strSortKey_Sub3 = ""
            If gintRbnFlag = C_店別 Then
                strSortKey_Sub3 = "GTENPO , GDATE"
            ElseIf gintRbnFlag = C_担当者別 Then
                strSortKey_Sub3 = "GTENPO , GTANTO , GDATE"
            End If

            dtbSortTable_Sub3 = gFrm集計明細.gudtOutTable_1.DefaultView.Table.Clone
            gFrm集計明細.gudtOutTable_1.DefaultView.Sort = strSortKey_Sub3

            For Each drv As DataRowView In gFrm集計明細.gudtOutTable_1.DefaultView
                dtbSortTable_Sub3.ImportRow(drv.Row)
            Next
            gFrm集計明細.gudtOutTable_1.Clear()
            gFrm集計明細.gudtOutTable_1 = dtbSortTable_Sub3

            mintInitFlag = 0
            '
            Call subdtbData_To_dtbMain_Syori(C_1週間前)

            '-------------------------------------------------------------------------------------------
            '   客数取得

            .CntFP.mcntFPintPbar(1) = 7
            .CntFP.cntsubFP_Disp(6)

            Call sub客数取得_Main(C_1週間前)

            '-------------------------------------------------------------------------------------------
            '------------------------------------------------------------
            '   集計明細表　起動
            '   当週
            Call sub集計明細_共通項目作成()
            .CntFP.mcntFPintPbar(1) = 8
            .CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                ' The reference week uses gobj日付管理's YYYYMMDD integers without conversion.
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付
                glngSearchFromS_date = gobj日付管理.mintStart週日付
                glngSearchToS_date = gobj日付管理.mintEnd週日付
                .ShowDialog()      '   条件指定用のテーブルの発生
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            '------------------------------------------------------------
            '   キー項目順にソートし出力テーブルの取得

            strSortKey_Sub4 = ""
            If gintRbnFlag = C_店別 Then
                strSortKey_Sub4 = "GTENPO , GDATE"
            ElseIf gintRbnFlag = C_担当者別 Then
                strSortKey_Sub4 = "GTENPO , GTANTO , GDATE"
            End If

            dtbSortTable_Sub4 = gFrm集計明細.gudtOutTable_1.DefaultView.Table.Clone
            gFrm集計明細.gudtOutTable_1.DefaultView.Sort = strSortKey_Sub4

            For Each drv As DataRowView In gFrm集計明細.gudtOutTable_1.DefaultView
                dtbSortTable_Sub4.ImportRow(drv.Row)
            Next
            gFrm集計明細.gudtOutTable_1.Clear()
            gFrm集計明細.gudtOutTable_1 = dtbSortTable_Sub4

            mintInitFlag = 0
            '
            Call subdtbData_To_dtbMain_Syori(C_基準週)

            '-------------------------------------------------------------------------------------------
            '   客数取得

            .CntFP.mcntFPintPbar(1) = 9
            .CntFP.cntsubFP_Disp(6)

            Call sub客数取得_Main(C_基準週)

            '-------------------------------------------------------------------------------------------

            .CntFP.mcntFPintPbar(1) = 10
            .CntFP.cntsubFP_Disp(6)

            ' gdtbMain is copied in final key order into a clone, which replaces the global; Clone
            ' keeps the schema and primary key.
            Dim dtvSort1 As DataView
            dtvSort1 = gdtbMain.DefaultView
            dtbPrintTable_Sub = gdtbMain.Clone
            dtvSort1.Sort = strSortKey_Normal
            For Each drvData As DataRowView In dtvSort1
                dtbPrintTable_Sub.ImportRow(drvData.Row)
            Next

            gdtbMain.Clear()
            gdtbMain = dtbPrintTable_Sub
            '------------------------------------------------------------
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)                                                   '   
            '------------------------------------------------------------
            '   対象データなし
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    ' Focus returns to the store field when it is editable, otherwise to the date.
                    If .FncGET_MSG(15, 15) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                If .txt店舗From.Enabled Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If
                ' The progress bar is reset here, in the no-data case.
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
            End If
        End With

    End Sub

    '******************************************************************************

End Class
