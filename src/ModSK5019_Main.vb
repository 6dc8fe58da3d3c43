' Shared program-wide state for the SK5019 report and two code-to-name lookups. It holds the
' program identity strings, the structures for sales rows and header labels, settings read from
' the INI file, and the master-data objects and DataTables that all forms use. It also holds the
' arrays that configure the detail and print-range forms, and the search range bounds. Because
' every member is Public in a Module, any form can read or change it, and values persist for the
' life of the process. The two functions set company and code on a shared master object, run its
' check and return either the name or the text of message 87.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
'=========================================================================================
' モジュール名  : ModSK5019_Main
' 
' 機能          : SK5019 カタログ売上表
'=========================================================================================
' 作成          : 2013年10月07日
'  変更履歴     :
'=========================================================================================
Module ModSK5019_Main
#Region "定数宣言(End=>未定)"
    ''' <summary>
    ''' Identity strings for the program; the version is only a starting value and, being a Public
    ''' field, can be reassigned at run time.
    ''' </summary>
    Public gstrName As String = "NNS_MATE"
    Public gstrVER As String = "Ver 1.00" '初期値
    Public gstrPGMID As String = "SK5019"
#End Region

#Region "Public Structure"
    'プロパティー値
    Public Structure UriData
        ''' <summary>
        ''' One aggregated sales row; the first two fields carry the store or person key, and the
        ''' other integer fields carry further key codes. The Decimal fields hold quantities and
        ''' amounts, so sums stay exact without floating-point rounding.
        ''' </summary>
        Dim intTENPO As Integer '店別売上
        Dim lngTanto As Long '担当者売上
        Dim intDate As Integer
        Dim intDbnri As Integer
        Dim intbunri As Integer
        Dim intBumon As Integer
        Dim decKosu As Decimal
        Dim decUrkei As Decimal
        Dim decNebiki As Decimal
        Dim decKyaku As Decimal
        Dim decKyaku_1 As Decimal
        Dim decKyaku_2 As Decimal
        Dim decKyaku_3 As Decimal
        Dim decKyaku_4 As Decimal
    End Structure
    ''' <summary>
    ''' A pair of bounds kept as strings, so any code format can be carried as entered, before it is
    ''' converted.
    ''' </summary>
    Public Structure FromToData
        Dim strFrom As String
        Dim strTo As String
    End Structure
    ''' <summary>
    ''' Thirty label slots for a report header; gudt帳票ヘッダー項目Data(4) below holds five such sets,
    ''' indices 0 to 4.
    ''' </summary>
    Public Structure 帳票ヘッダー項目
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure
#End Region

#Region "INIファイルより取得する項目"
    ''' <summary>
    ''' Declared here with default values only (0, Nothing or False); they hold nothing useful until
    ''' the INI file has been read.
    ''' </summary>
    Public gintIni会社 As Integer '会社
    Public gintIni店舗 As Integer '店舗
    Public gstrIni名称 As String '名称
    Public gintIni端末 As Integer '端末
    Public gstrIni端末名称 As String '端末名称
    Public glngIni担当者 As Long '担当者
    Public gintInt複数起動 As Integer '複数起動
    Public gstrIniオラクル As String 'オラクル
    Public gstrIniCSV_READ_PATH As String 'CSVファイル検索パス
    Public gstrIniCSV_READ_PATHLast As String '前、取得じのCSVファイル検索パス
    Public gintIniCSV_READ_Last As Integer '前、取得じのCSVファイルは取り込みを実行する状態
    Public gstrIniCSV_WRITE_PATH As String 'CSVファイル出力バス
    Public gstrIniCSV_WRITE_PATHLast As String '前、取得じのCSVファイル出力バス
    Public gintIniCSV_WRITE_Last As Integer '前、取得じのCSVファイル出力を実行する状態
    Public gstrIniEXCEL_PATH As String 'EXCELファイル出力バス
    Public gstrIniPDF_PATH As String 'PDFファイル出力バス
    Public gstrIniLOG_PATH As String 'ログファイルパス
    Public gstrIniLOG As String 'プリントモード
    Public gintIni端末Level As Integer '端末Level
    Public gintIni担当Level As Integer '担当LEVEL
    Public gintIniメンテMode As Integer 'メンテモード
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer 'スーパーパスワード
    Public gintIniPrintNo As Integer 'IniプリントNo
    Public gintIni検索 As Integer '条件検索
    Public gintIni処理店舗 As Integer '処理中の店舗を使う
    Public gstrIniプリンター As String 'プリンター名
    Public gintIni週開始曜日 As Integer '日曜日 = 0 から 土曜日 = 6 まで想定

    Public gstrAPL_PATH As String

    ''' <summary>
    ''' Start date and time held as Integer, so they are stored as packed numbers rather than Date
    ''' values.
    ''' </summary>
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首           As Integer
    Public gint締日                 As Integer   '←締日  0 = 月末締め
    Public gintPrintType As Integer
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean

    ''' <summary>
    ''' Two distinct grouping codes, 1 and 2, so an Integer setting can select store-level or
    ''' person-level totals.
    ''' </summary>
    Public Const C_店別 As Integer = 1
    Public Const C_担当者別 As Integer = 2

    ''' <summary>
    ''' Week offsets numbered so that an ascending value follows time order: three weeks before is 1
    ''' and the base week is 4.
    ''' </summary>
    Public Const C_3週間前 As Integer = 1
    Public Const C_2週間前 As Integer = 2
    Public Const C_1週間前 As Integer = 3
    Public Const C_基準週 As Integer = 4
    ''' <summary>
    ''' Three start and end date pairs, one per numbered period; each start is expected to be no
    ''' later than its matching end.
    ''' </summary>
    Public gdtmStart日付＿１ As Date
    Public gdtmEnd日付＿１ As Date
    Public gdtmStart日付＿２ As Date
    Public gdtmEnd日付＿２ As Date
    Public gdtmStart日付＿３ As Date
    Public gdtmEnd日付＿３ As Date

    Public gItemData As UriData
    Public gHeaderTitle As String


    Public gintRbnFlag As Integer
    Public gstrPrinterNm As String
    Public gHandle As IntPtr


#End Region

#Region "クラス定義宣言"
    ''' <summary>
    ''' The connection is created without a connection string and is not open; it must be configured
    ''' and opened before any master object queries through it.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Each master object is created once when the module first loads and is shared, so property
    ''' values set by one caller stay set for the next caller.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.mclsCommDB
    Public gobjTenpo As New clsTENPO.mclsTENPO
    Public gobjDbnri As New clsDBNRI.mclsDBNRI
    Public gobjBunri As New clsBUNRI.mclsBUNRI
    Public gobjBumon As New clsBUMON.mclsBUMON
    Public gobjRegmf As New clsREGMF.mclsREGMF
    Public gobjSystm As New clsSYSTM.mclsSYSTM
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjSiire As New clsSIIRE.mclsSIIRE
    Public gobjMaker As New clsMAKER.mclsMAKER
    Public gobjSyohn As New clsSYOHN.mclsSYOHN
    Public gobjKmf As New clsKMF.mclsKMF
    Public gobjClass As New clsCLASS.mclsCLASS

    Public gobjPassWord As New cls共通.mFrmPassWord
    Public gobj日付管理 As New cls共通.mCls日付管理

    Public gFrmMs_Get As New frmMASTER_GET.mfrmMASTER_GET

    Public gFrm集計明細 As New Frm集計明細.mFrm集計明細

    Public gFrmプリント範囲 As New Frmプリント範囲.mFrmプリント範囲

#End Region

#Region "ボタンカラー項目"
    Public gcolF表示 As Color = Color.FromArgb(40, 255, 40)
    Public gcolF即印字 As Color = Color.FromArgb(255, 130, 0)
    Public gcolFＰＤＦ As Color = Color.FromArgb(255, 0, 130)
    Public gcolFＣＳＶ As Color = Color.FromArgb(0, 130, 255)

    Public gcolB表示 As Color = Color.FromArgb(190, 255, 190)
    Public gcolB即印字 As Color = Color.FromArgb(255, 255, 190)
    Public gcolBＰＤＦ As Color = Color.FromArgb(255, 190, 255)
    Public gcolBＣＳＶ As Color = Color.FromArgb(190, 255, 255)
#End Region

#Region "ワークテーブル"
    ''' <summary>
    ''' These tables start with no columns or rows; the code that fills them defines their schema,
    ''' and they must be cleared before they are reused.
    ''' </summary>
    Public gdtbMain As New DataTable             '抽出データーテーブル
    Public gdtbKyaku As New DataTable            '客数データーテーブル
    Public gdtbKyaku_Sub As New DataTable        '客数データーテーブル
    Public gdtbTenpoTotal As New DataTable       '店別・商品計データー
#End Region

#Region "マスタデータテーブル"
    Public gcntFP As New cntFkeyPanel.cntFkeyPanel    'FkeyPanel
    '店舗マスタデーターテーブル
    Public gdtbTenpo As New DataTable
    '大分類マスタデーターテーブル
    Public gdtbDbnri As New DataTable
    '分類マスタデーターテーブル
    Public gdtbBunri As New DataTable
    '部門マスタデータテーブル
    Public gdtbBumon As New DataTable
    '仕入先マスタデーターテーブル
    Public gdtbSiire As New DataTable
    'メーカーマスタデータテーブル
    Public gdtbMaker As New DataTable
    '担当者マスタデーターテーブル
    Public gdtbTanto As New DataTable
    '商品名マスタデータテーブル
    Public gdtbSyohn As New DataTable
    'KMFマスタデーテーブル
    Public gdtbKmf As New DataTable
    'クラスマスタデーテーブル
    Public gdtbClass As New DataTable
#End Region

#Region "明細画面設定項目"
    '基本項目
    Public gPara基本明細(20) As Frm集計明細.mFrm集計明細.基本項目
    '明細項目
    Public gpara明細明細(12) As Frm集計明細.mFrm集計明細.明細項目
    '取得項目
    Public gpara取得明細(50) As Frm集計明細.mFrm集計明細.取得項目
    'ソート項目
    Public gparaソート明細(5) As Frm集計明細.mFrm集計明細.ソート項目
#End Region

#Region "範囲選択テーブル定義"

    'コマンドボタン項目
    Public gudtCommandData(5) As Frmプリント範囲.mFrmプリント範囲.Command項目

    'ヘッダー項目
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目

    'チェックボックス項目
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    'ラジオボックス項目
    Public gudtラジオボックス項目Data(2) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目

    'テキストボックス項目
    Public gudt項目Data(20) As Frmプリント範囲.mFrmプリント範囲.項目

#End Region

#Region "初期値項目"
    '日付管理
    Public g日付管理 As New cls共通.mCls日付管理()

#End Region

    ''' <summary>
    ''' Lower and upper search bounds for store, person and date codes; Long allows wide date values
    ''' such as eight-digit numbers.
    ''' </summary>
    Public glngSearchFromTenpo As Long
    Public glngSearchToTenpo As Long
    Public glngSearchFromTanto As Long
    Public glngSearchToTanto As Long
    Public glngSearchFromS_date As Long
    Public glngSearchToS_date As Long
    Public mblnFromTo As Boolean
    '================================================================================
    ' 機能          : 店舗名称取得
    '
    ' 返り値        : strTEMP      - 店舗名称
    '
    ' 機能説明      : 店舗マスタから指定された会社、店舗の名称を取得する。
    '
    '================================================================================
    Public Function gFnc店舗名称取得(ByVal intCd As Integer) As String
        ' blnRtn receives the result of the master check, which decides between the name and the
        ' not-found message.
        Dim strTEMP As String
        Dim blnRtn As Boolean

        ' Starting from an empty string means the result is "" if the check fails and message 87
        ' cannot be read either.
        strTEMP = ""
        With gobjTenpo
            ' The company always comes from the INI value, so the lookup covers only the current
            ' company; the code stays set on the shared gobjTenpo after the call.
            .mintKAISYA = gintIni会社
            .mintCD = intCd
            blnRtn = .fncTENPO_Check()
            If blnRtn = True Then
                strTEMP = .mstrTENPO_Name
            Else
                ' On a miss the result is the first text of message 87 rather than an empty value,
                ' so a caller sees that text in place of a name.
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        '該当データ無し
                        strTEMP = .mstrMsg_1
                    End If
                End With
            End If
        End With

        '終了
        gFnc店舗名称取得 = strTEMP
    End Function


    ''' <summary>
    ''' Returns the person's name for the INI company and the given code, in the same way as the
    ''' store lookup: it sets the keys on the shared gobjTanto and calls its check. On a miss it
    ''' returns the first text of message 87, or "" if that message cannot be read. The code is a
    ''' Long to match the person key type in UriData.
    ''' </summary>
    Public Function gFnc担当者名称取得(ByVal lngCd As Long) As String
        Dim strTEMP As String
        Dim blnRtn As Boolean

        strTEMP = ""
        With gobjTanto
            .mintKAISYA = gintIni会社
            ' The code set here is left on gobjTanto after the call, so later users of that object
            ' see this key unless they set their own.
            .mlngCD = lngCd
            blnRtn = .fncTANTO_Check()
            If blnRtn = True Then
                strTEMP = .mstrTANTO_Name
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        '該当データ無し
                        strTEMP = .mstrMsg_1
                    End If
                End With
            End If
        End With

        '終了
        gFnc担当者名称取得 = strTEMP
    End Function

End Module
