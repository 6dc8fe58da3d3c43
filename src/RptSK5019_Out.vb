Imports DataDynamics
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
''' <summary>
''' ActiveReports layout for SK5019, filled in unbound mode one gdtbMain row at a time. Customer
''' counts for the ratios come from gdtbKyaku. gintRbnFlag 1 prints one row per store; 2 prints one
''' row per staff member, with a footer per store.
''' </summary>
Public Class RptSK5019_Out
    Inherits DataDynamics.ActiveReports.ActiveReport
    'A4横 revision 650 帳票作成
    '2013.12.06　仕入クラスを単品に変更
    '2015.02.13  軽減税率対応
    '=================================================================================================================================================================
    Private mintI As Integer = 0


    Private Row_Main As DataRow


    ''' <summary>
    ''' Detail_Format picks the row colour from the parity of this counter and then adds one to it.
    ''' DataInitialize and GrpFTENPO_Format both set it to 0, so the starting value of 1 is replaced
    ''' before the first detail row is formatted.
    ''' </summary>
    Private mintShadeCnt As Integer = 1
    ''' <summary>
    ''' DataInitialize resets mintGyo and mintPage to 0 and mbln1LinePrint to True once before the
    ''' first row. The other fields declared here keep their default values.
    ''' </summary>
    Private mintGyo As Integer
    Private mintDataMax As Integer
    ''' <summary>
    ''' This runs once, when the report object is created and before InitializeReport. gdtbMain must
    ''' therefore hold every row by then. Rows added later are never fetched, and this count is also
    ''' the progress bar maximum.
    ''' </summary>
    Private mintDitailMax As Integer = gdtbMain.Rows.Count
    Private mintMaxPage As Integer
    Private mintPage As Integer
    Private mbln1LinePrint As Boolean
    Private mintTenpo As Integer

    ''' <summary>
    ''' WithEvents lets the Handles clauses attach once InitializeReport assigns the sections. Until
    ''' then these fields are Nothing.
    ''' </summary>
    Private WithEvents ReportHeader As ActiveReports.ReportHeader
    ''' <summary>
    ''' PageHeader is the only section field declared Public, so code outside the class can reach
    ''' it. Like the other section fields, it stays Nothing until InitializeReport assigns it.
    ''' </summary>
    Public WithEvents PageHeader As ActiveReports.PageHeader
    Private WithEvents GrpHead As ActiveReports.GroupHeader
    Private WithEvents GrpHTENPO As ActiveReports.GroupHeader
    Private WithEvents GrpHDBNRI As ActiveReports.GroupHeader
    Private WithEvents GrpHBUNRI As ActiveReports.GroupHeader
    Private WithEvents Detail As ActiveReports.Detail
    Private WithEvents GrpFBUNRI As ActiveReports.GroupFooter
    Private WithEvents GrpFDBNRI As ActiveReports.GroupFooter
    Private WithEvents GrpFTENPO As ActiveReports.GroupFooter
    Private WithEvents GroupFooter1 As ActiveReports.GroupFooter
    Private WithEvents PageFooter As ActiveReports.PageFooter
    Private WithEvents ReportFooter As ActiveReports.ReportFooter

    ''' <summary>
    ''' lblH1 to lblH30 are the column captions that subヘッダー項目設定処理 fills. lblH5 and lblH6 take their
    ''' text from the mode rather than from the header data.
    ''' </summary>
    Private lblH6 As ActiveReports.Label
    Private lblH23 As ActiveReports.Label
    Private lblH22 As ActiveReports.Label
    Private lblH21 As ActiveReports.Label
    Private lblH8 As ActiveReports.Label
    Private lblH7 As ActiveReports.Label
    Private lblH20 As ActiveReports.Label
    Private lblH19 As ActiveReports.Label
    Private lblH18 As ActiveReports.Label
    Private lblH17 As ActiveReports.Label
    Private lblH16 As ActiveReports.Label
    Private lblH3 As ActiveReports.Label
    Private lblH4 As ActiveReports.Label
    Private lblH5 As ActiveReports.Label
    Private lblH9 As ActiveReports.Label
    Private lblH10 As ActiveReports.Label
    Private lblH11 As ActiveReports.Label
    Private lblH12 As ActiveReports.Label
    Private lblH13 As ActiveReports.Label
    Private lblH14 As ActiveReports.Label
    Private lblH15 As ActiveReports.Label
    Private lblH2 As ActiveReports.Label
    Private lblH1 As ActiveReports.Label
    Private txtHead As ActiveReports.TextBox
    Private lblDATE As ActiveReports.Label
    Private Label1 As ActiveReports.Label
    Private Label3 As ActiveReports.Label
    Private Label4 As ActiveReports.Label
    Private txtPGMID As ActiveReports.TextBox
    Private txtVer As ActiveReports.TextBox
    Private txtSEQ As ActiveReports.TextBox
    Private txtPage As ActiveReports.TextBox
    Private txtTotalPage As ActiveReports.TextBox
    Private Label5 As ActiveReports.Label
    Private Label6 As ActiveReports.Label
    Private Line1 As ActiveReports.Line
    Private Label19 As ActiveReports.Label
    Private lblH_TENPO_CD As ActiveReports.Label
    Private lblH_TENPO_NM As ActiveReports.Label
    Private lblH24 As ActiveReports.Label
    Private lblH25 As ActiveReports.Label
    Private lblH26 As ActiveReports.Label
    Private lblH27 As ActiveReports.Label
    Private lblH28 As ActiveReports.Label
    Private lblH29 As ActiveReports.Label
    Private lblH30 As ActiveReports.Label
    ''' <summary>
    ''' lbl1 to lbl10, each with its From, Kara and To labels, form ten slots in the
    ''' search-condition block. Only sub検索条件設定処理 makes any of them visible.
    ''' </summary>
    Private lbl1 As ActiveReports.Label
    Private lbl2 As ActiveReports.Label
    Private lbl3 As ActiveReports.Label
    Private lbl4 As ActiveReports.Label
    Private lbl5 As ActiveReports.Label
    Private lbl6 As ActiveReports.Label
    Private lbl1Kara As ActiveReports.Label
    Private lbl2Kara As ActiveReports.Label
    Private lbl4Kara As ActiveReports.Label
    Private lbl3Kara As ActiveReports.Label
    Private lbl1From As ActiveReports.Label
    Private lbl1To As ActiveReports.Label
    Private lbl2From As ActiveReports.Label
    Private lbl2To As ActiveReports.Label
    Private lbl3From As ActiveReports.Label
    Private lbl4From As ActiveReports.Label
    Private lbl3To As ActiveReports.Label
    Private lbl4To As ActiveReports.Label
    Private lbl5Kara As ActiveReports.Label
    Private lbl6Kara As ActiveReports.Label
    Private lbl5From As ActiveReports.Label
    Private lbl6From As ActiveReports.Label
    Private lbl5To As ActiveReports.Label
    Private lbl6To As ActiveReports.Label
    Private lbl7 As ActiveReports.Label
    Private lbl8 As ActiveReports.Label
    Private lbl7Kara As ActiveReports.Label
    Private lbl8Kara As ActiveReports.Label
    Private lbl7From As ActiveReports.Label
    Private lbl8From As ActiveReports.Label
    Private lbl7To As ActiveReports.Label
    Private lbl8To As ActiveReports.Label
    Private lbl9 As ActiveReports.Label
    Private lbl10 As ActiveReports.Label
    Private lbl9Kara As ActiveReports.Label
    Private lbl9From As ActiveReports.Label
    Private lbl10From As ActiveReports.Label
    Private lbl9To As ActiveReports.Label
    Private lbl10To As ActiveReports.Label
    Private lbl10Kara As ActiveReports.Label
    Private LineHead As ActiveReports.Line
    Private lbl12 As ActiveReports.Label
    Private lbl11 As ActiveReports.Label
    ''' <summary>
    ''' Detail boxes cover four periods, each with a day count, amount, average, ratio and count,
    ''' plus the row's code and name and the hidden key boxes used for bookmarks.
    ''' </summary>
    Private txtDAYS_1 As ActiveReports.TextBox
    Private txtKINGAKU_1 As ActiveReports.TextBox
    Private txtAVERAGE_1 As ActiveReports.TextBox
    Private txtDAYS_2 As ActiveReports.TextBox
    Private txtKINGAKU_2 As ActiveReports.TextBox
    Private txtAVERAGE_2 As ActiveReports.TextBox
    Private txtDAYS_3 As ActiveReports.TextBox
    Private txtKINGAKU_3 As ActiveReports.TextBox
    Private txtAVERAGE_3 As ActiveReports.TextBox
    Private txtBUMON_CD As ActiveReports.TextBox
    Private txtBUMON_NM As ActiveReports.TextBox
    Private txtBUNRI_KEY As ActiveReports.TextBox
    Private txtDBNRI_KEY As ActiveReports.TextBox
    Private txtTENPO_KEY As ActiveReports.TextBox
    Private txtNM As ActiveReports.TextBox
    Private txtCD As ActiveReports.TextBox
    Private txtSETRITU_1 As ActiveReports.TextBox
    Private txtSETRITU_2 As ActiveReports.TextBox
    Private txtSETRITU_3 As ActiveReports.TextBox
    Private txtDAYS_4 As ActiveReports.TextBox
    Private txtKINGAKU_4 As ActiveReports.TextBox
    Private txtAVERAGE_4 As ActiveReports.TextBox
    Private txtSETRITU_4 As ActiveReports.TextBox
    Private txtKOSU_1 As ActiveReports.TextBox
    Private txtKOSU_2 As ActiveReports.TextBox
    Private txtKOSU_3 As ActiveReports.TextBox
    Private txtKOSU_4 As ActiveReports.TextBox
    Private txtBUNRI_M_SETRITU As ActiveReports.TextBox
    Private txtBUNRI_W_SETRITU As ActiveReports.TextBox
    Private txtBUNRI_D_SETRITU As ActiveReports.TextBox
    Private txtBUNRI_M_ZENNEN As ActiveReports.TextBox
    Private txtBUNRI_M_KOUSEI As ActiveReports.TextBox
    Private txtBUNRI_M_KINGAKU As ActiveReports.TextBox
    Private txtBUNRI_M_KOSU As ActiveReports.TextBox
    Private txtBUNRI_W_ZENNEN As ActiveReports.TextBox
    Private txtBUNRI_W_KOUSEI As ActiveReports.TextBox
    Private txtBUNRI_W_KINGAKU As ActiveReports.TextBox
    Private txtBUNRI_W_KOSU As ActiveReports.TextBox
    Private txtBUNRI_D_ZENNEN As ActiveReports.TextBox
    Private txtBUNRI_D_KOUSEI As ActiveReports.TextBox
    Private txtBUNRI_D_KINGAKU As ActiveReports.TextBox
    Private txtBUNRI_D_KOSU As ActiveReports.TextBox
    Private txtBUNRI_CD As ActiveReports.TextBox
    Private txtBUNRI_NM As ActiveReports.TextBox
    Private txt As ActiveReports.TextBox
    Private Line3 As ActiveReports.Line
    Private txtBUNRI_ZD_KINGAKU As ActiveReports.TextBox
    Private txtBUNRI_ZW_KINGAKU As ActiveReports.TextBox
    Private txtBUNRI_ZM_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_M_SETRITU As ActiveReports.TextBox
    Private txtDBNRI_W_SETRITU As ActiveReports.TextBox
    Private txtDBNRI_D_SETRITU As ActiveReports.TextBox
    Private txtDBNRI_M_ZENNEN As ActiveReports.TextBox
    Private txtDBNRI_M_KOUSEI As ActiveReports.TextBox
    Private txtDBNRI_M_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_M_KOSU As ActiveReports.TextBox
    Private txtDBNRI_W_ZENNEN As ActiveReports.TextBox
    Private txtDBNRI_W_KOUSEI As ActiveReports.TextBox
    Private txtDBNRI_W_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_W_KOSU As ActiveReports.TextBox
    Private txtDBNRI_D_ZENNEN As ActiveReports.TextBox
    Private txtDBNRI_D_KOUSEI As ActiveReports.TextBox
    Private txtDBNRI_D_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_D_KOSU As ActiveReports.TextBox
    Private txtDBNRI_CD As ActiveReports.TextBox
    Private txtDBNRI_NM As ActiveReports.TextBox
    Private TextBox As ActiveReports.TextBox
    Private Line As ActiveReports.Line
    Private txtDBNRI_ZD_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_ZW_KINGAKU As ActiveReports.TextBox
    Private txtDBNRI_ZM_KINGAKU As ActiveReports.TextBox
    ''' <summary>
    ''' Store footer boxes. GrpFTENPO_Format reads the code, count, amount and day boxes back and
    ''' writes the ratio and average boxes for each of the four periods.
    ''' </summary>
    Private txtTENPO_AVERAGE_4 As ActiveReports.TextBox
    Private txtTENPO_AVERAGE_3 As ActiveReports.TextBox
    Private txtTENPO_KINGAKU_2 As ActiveReports.TextBox
    Private txtTENPO_SETRITU_1 As ActiveReports.TextBox
    Private txtTENPO_KINGAKU_4 As ActiveReports.TextBox
    Private txtTENPO_SETRITU_4 As ActiveReports.TextBox
    Private txtTENPO_DAYS_4 As ActiveReports.TextBox
    Private txtTENPO_KINGAKU_3 As ActiveReports.TextBox
    Private txtTENPO_SETRITU_3 As ActiveReports.TextBox
    Private txtTENPO_DAYS_3 As ActiveReports.TextBox
    Private txtTENPO_AVERAGE_2 As ActiveReports.TextBox
    Private txtTENPO_SETRITU_2 As ActiveReports.TextBox
    Private txtTENPO_DAYS_2 As ActiveReports.TextBox
    Private txtTENPO_AVERAGE_1 As ActiveReports.TextBox
    Private txtTENPO_KINGAKU_1 As ActiveReports.TextBox
    Private txtTENPO_DAYS_1 As ActiveReports.TextBox
    Private txtTENPO_CD As ActiveReports.TextBox
    Private txtTENPO_NM As ActiveReports.TextBox
    Private TextBox1 As ActiveReports.TextBox
    Private Line2 As ActiveReports.Line
    Private txtTENPO_KOSU_1 As ActiveReports.TextBox
    Private txtTENPO_KOSU_2 As ActiveReports.TextBox
    Private txtTENPO_KOSU_3 As ActiveReports.TextBox
    Private txtTENPO_KOSU_4 As ActiveReports.TextBox
    ''' <summary>
    ''' Report footer total boxes. DataInitialize hides their section in both modes.
    ''' </summary>
    Private txtTOTAL_M_ZENNEN As ActiveReports.TextBox
    Private txtTOTAL_M_KINGAKU As ActiveReports.TextBox
    Private txtTOTAL_M_KOSU As ActiveReports.TextBox
    Private txtTOTAL_W_ZENNEN As ActiveReports.TextBox
    Private txtTOTAL_W_KINGAKU As ActiveReports.TextBox
    Private txtTOTAL_W_KOSU As ActiveReports.TextBox
    Private txtTOTAL_D_ZENNEN As ActiveReports.TextBox
    Private txtTOTAL_D_KINGAKU As ActiveReports.TextBox
    Private txtTOTAL_D_KOSU As ActiveReports.TextBox
    Private Label7 As ActiveReports.Label
    Private Line4 As ActiveReports.Line

    ''' <summary>
    ''' The layout and all control wiring are done inside the constructor, so the object is ready
    ''' for its events as soon as New returns. Field initializers, including the row count read from
    ''' gdtbMain, run right after MyBase.New and before InitializeReport.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

    Public Sub InitializeReport()
        ' The layout is loaded from the embedded resource with this exact name. Every Controls(n)
        ' cast below depends on the order of the controls inside that file. Reordering or
        ' inserting a control there shifts the indices, and the cast then either throws
        ' InvalidCastException or wires a field to the wrong box.
        Me.LoadLayout(Me.GetType, "SK5019.RptSK5019_Out.rpx")
        ' Each section is looked up by the name it has in the layout file, so renaming a section
        ' there means changing the same string here. Assigning these WithEvents fields is what
        ' hooks Detail_Format and GrpFTENPO_Format to their sections.
        Me.ReportHeader = CType(Me.Sections("ReportHeader"), ActiveReports.ReportHeader)
        Me.PageHeader = CType(Me.Sections("PageHeader"), ActiveReports.PageHeader)
        Me.GrpHead = CType(Me.Sections("GrpHead"), ActiveReports.GroupHeader)
        Me.GrpHTENPO = CType(Me.Sections("GrpHTENPO"), ActiveReports.GroupHeader)
        Me.GrpHDBNRI = CType(Me.Sections("GrpHDBNRI"), ActiveReports.GroupHeader)
        Me.GrpHBUNRI = CType(Me.Sections("GrpHBUNRI"), ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), ActiveReports.Detail)
        Me.GrpFBUNRI = CType(Me.Sections("GrpFBUNRI"), ActiveReports.GroupFooter)
        Me.GrpFDBNRI = CType(Me.Sections("GrpFDBNRI"), ActiveReports.GroupFooter)
        Me.GrpFTENPO = CType(Me.Sections("GrpFTENPO"), ActiveReports.GroupFooter)
        Me.GroupFooter1 = CType(Me.Sections("GroupFooter1"), ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), ActiveReports.PageFooter)
        Me.ReportFooter = CType(Me.Sections("ReportFooter"), ActiveReports.ReportFooter)

        ' GrpHead must hold 89 controls, indexes 0 to 88, in exactly this order. Besides the
        ' column captions, it holds the search-range labels that sub検索条件設定処理 fills and the store
        ' heading labels that store mode hides.
        Me.lblH6 = CType(Me.GrpHead.Controls(0), ActiveReports.Label)
        Me.lblH23 = CType(Me.GrpHead.Controls(1), ActiveReports.Label)
        Me.lblH22 = CType(Me.GrpHead.Controls(2), ActiveReports.Label)
        Me.lblH21 = CType(Me.GrpHead.Controls(3), ActiveReports.Label)
        Me.lblH8 = CType(Me.GrpHead.Controls(4), ActiveReports.Label)
        Me.lblH7 = CType(Me.GrpHead.Controls(5), ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHead.Controls(6), ActiveReports.Label)
        Me.lblH19 = CType(Me.GrpHead.Controls(7), ActiveReports.Label)
        Me.lblH18 = CType(Me.GrpHead.Controls(8), ActiveReports.Label)
        Me.lblH17 = CType(Me.GrpHead.Controls(9), ActiveReports.Label)
        Me.lblH16 = CType(Me.GrpHead.Controls(10), ActiveReports.Label)
        Me.lblH3 = CType(Me.GrpHead.Controls(11), ActiveReports.Label)
        Me.lblH4 = CType(Me.GrpHead.Controls(12), ActiveReports.Label)
        Me.lblH5 = CType(Me.GrpHead.Controls(13), ActiveReports.Label)
        Me.lblH9 = CType(Me.GrpHead.Controls(14), ActiveReports.Label)
        Me.lblH10 = CType(Me.GrpHead.Controls(15), ActiveReports.Label)
        Me.lblH11 = CType(Me.GrpHead.Controls(16), ActiveReports.Label)
        Me.lblH12 = CType(Me.GrpHead.Controls(17), ActiveReports.Label)
        Me.lblH13 = CType(Me.GrpHead.Controls(18), ActiveReports.Label)
        Me.lblH14 = CType(Me.GrpHead.Controls(19), ActiveReports.Label)
        Me.lblH15 = CType(Me.GrpHead.Controls(20), ActiveReports.Label)
        Me.lblH2 = CType(Me.GrpHead.Controls(21), ActiveReports.Label)
        Me.lblH1 = CType(Me.GrpHead.Controls(22), ActiveReports.Label)
        Me.txtHead = CType(Me.GrpHead.Controls(23), ActiveReports.TextBox)
        Me.lblDATE = CType(Me.GrpHead.Controls(24), ActiveReports.Label)
        Me.Label1 = CType(Me.GrpHead.Controls(25), ActiveReports.Label)
        Me.Label3 = CType(Me.GrpHead.Controls(26), ActiveReports.Label)
        Me.Label4 = CType(Me.GrpHead.Controls(27), ActiveReports.Label)
        Me.txtPGMID = CType(Me.GrpHead.Controls(28), ActiveReports.TextBox)
        Me.txtVer = CType(Me.GrpHead.Controls(29), ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.GrpHead.Controls(30), ActiveReports.TextBox)
        Me.txtPage = CType(Me.GrpHead.Controls(31), ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.GrpHead.Controls(32), ActiveReports.TextBox)
        Me.Label5 = CType(Me.GrpHead.Controls(33), ActiveReports.Label)
        Me.Label6 = CType(Me.GrpHead.Controls(34), ActiveReports.Label)
        Me.Line1 = CType(Me.GrpHead.Controls(35), ActiveReports.Line)
        Me.Label19 = CType(Me.GrpHead.Controls(36), ActiveReports.Label)
        Me.lblH_TENPO_CD = CType(Me.GrpHead.Controls(37), ActiveReports.Label)
        Me.lblH_TENPO_NM = CType(Me.GrpHead.Controls(38), ActiveReports.Label)
        Me.lblH24 = CType(Me.GrpHead.Controls(39), ActiveReports.Label)
        Me.lblH25 = CType(Me.GrpHead.Controls(40), ActiveReports.Label)
        Me.lblH26 = CType(Me.GrpHead.Controls(41), ActiveReports.Label)
        Me.lblH27 = CType(Me.GrpHead.Controls(42), ActiveReports.Label)
        Me.lblH28 = CType(Me.GrpHead.Controls(43), ActiveReports.Label)
        Me.lblH29 = CType(Me.GrpHead.Controls(44), ActiveReports.Label)
        Me.lblH30 = CType(Me.GrpHead.Controls(45), ActiveReports.Label)
        Me.lbl1 = CType(Me.GrpHead.Controls(46), ActiveReports.Label)
        Me.lbl2 = CType(Me.GrpHead.Controls(47), ActiveReports.Label)
        Me.lbl3 = CType(Me.GrpHead.Controls(48), ActiveReports.Label)
        Me.lbl4 = CType(Me.GrpHead.Controls(49), ActiveReports.Label)
        Me.lbl5 = CType(Me.GrpHead.Controls(50), ActiveReports.Label)
        Me.lbl6 = CType(Me.GrpHead.Controls(51), ActiveReports.Label)
        Me.lbl1Kara = CType(Me.GrpHead.Controls(52), ActiveReports.Label)
        Me.lbl2Kara = CType(Me.GrpHead.Controls(53), ActiveReports.Label)
        Me.lbl4Kara = CType(Me.GrpHead.Controls(54), ActiveReports.Label)
        Me.lbl3Kara = CType(Me.GrpHead.Controls(55), ActiveReports.Label)
        Me.lbl1From = CType(Me.GrpHead.Controls(56), ActiveReports.Label)
        Me.lbl1To = CType(Me.GrpHead.Controls(57), ActiveReports.Label)
        Me.lbl2From = CType(Me.GrpHead.Controls(58), ActiveReports.Label)
        Me.lbl2To = CType(Me.GrpHead.Controls(59), ActiveReports.Label)
        Me.lbl3From = CType(Me.GrpHead.Controls(60), ActiveReports.Label)
        Me.lbl4From = CType(Me.GrpHead.Controls(61), ActiveReports.Label)
        Me.lbl3To = CType(Me.GrpHead.Controls(62), ActiveReports.Label)
        Me.lbl4To = CType(Me.GrpHead.Controls(63), ActiveReports.Label)
        Me.lbl5Kara = CType(Me.GrpHead.Controls(64), ActiveReports.Label)
        Me.lbl6Kara = CType(Me.GrpHead.Controls(65), ActiveReports.Label)
        Me.lbl5From = CType(Me.GrpHead.Controls(66), ActiveReports.Label)
        Me.lbl6From = CType(Me.GrpHead.Controls(67), ActiveReports.Label)
        Me.lbl5To = CType(Me.GrpHead.Controls(68), ActiveReports.Label)
        Me.lbl6To = CType(Me.GrpHead.Controls(69), ActiveReports.Label)
        Me.lbl7 = CType(Me.GrpHead.Controls(70), ActiveReports.Label)
        Me.lbl8 = CType(Me.GrpHead.Controls(71), ActiveReports.Label)
        Me.lbl7Kara = CType(Me.GrpHead.Controls(72), ActiveReports.Label)
        Me.lbl8Kara = CType(Me.GrpHead.Controls(73), ActiveReports.Label)
        Me.lbl7From = CType(Me.GrpHead.Controls(74), ActiveReports.Label)
        Me.lbl8From = CType(Me.GrpHead.Controls(75), ActiveReports.Label)
        Me.lbl7To = CType(Me.GrpHead.Controls(76), ActiveReports.Label)
        Me.lbl8To = CType(Me.GrpHead.Controls(77), ActiveReports.Label)
        Me.lbl9 = CType(Me.GrpHead.Controls(78), ActiveReports.Label)
        Me.lbl10 = CType(Me.GrpHead.Controls(79), ActiveReports.Label)
        Me.lbl9Kara = CType(Me.GrpHead.Controls(80), ActiveReports.Label)
        Me.lbl9From = CType(Me.GrpHead.Controls(81), ActiveReports.Label)
        Me.lbl10From = CType(Me.GrpHead.Controls(82), ActiveReports.Label)
        Me.lbl9To = CType(Me.GrpHead.Controls(83), ActiveReports.Label)
        Me.lbl10To = CType(Me.GrpHead.Controls(84), ActiveReports.Label)
        Me.lbl10Kara = CType(Me.GrpHead.Controls(85), ActiveReports.Label)
        Me.LineHead = CType(Me.GrpHead.Controls(86), ActiveReports.Line)
        Me.lbl12 = CType(Me.GrpHead.Controls(87), ActiveReports.Label)
        Me.lbl11 = CType(Me.GrpHead.Controls(88), ActiveReports.Label)

        ' Detail must hold 27 controls. Detail_Format reads txtCD, txtNM and txtTENPO_KEY from
        ' this set to build bookmarks, so those boxes must keep their indexes.
        Me.txtDAYS_1 = CType(Me.Detail.Controls(0), ActiveReports.TextBox)
        Me.txtKINGAKU_1 = CType(Me.Detail.Controls(1), ActiveReports.TextBox)
        Me.txtAVERAGE_1 = CType(Me.Detail.Controls(2), ActiveReports.TextBox)
        Me.txtDAYS_2 = CType(Me.Detail.Controls(3), ActiveReports.TextBox)
        Me.txtKINGAKU_2 = CType(Me.Detail.Controls(4), ActiveReports.TextBox)
        Me.txtAVERAGE_2 = CType(Me.Detail.Controls(5), ActiveReports.TextBox)
        Me.txtDAYS_3 = CType(Me.Detail.Controls(6), ActiveReports.TextBox)
        Me.txtKINGAKU_3 = CType(Me.Detail.Controls(7), ActiveReports.TextBox)
        Me.txtAVERAGE_3 = CType(Me.Detail.Controls(8), ActiveReports.TextBox)
        Me.txtBUMON_CD = CType(Me.Detail.Controls(9), ActiveReports.TextBox)
        Me.txtBUMON_NM = CType(Me.Detail.Controls(10), ActiveReports.TextBox)
        Me.txtBUNRI_KEY = CType(Me.Detail.Controls(11), ActiveReports.TextBox)
        Me.txtDBNRI_KEY = CType(Me.Detail.Controls(12), ActiveReports.TextBox)
        Me.txtTENPO_KEY = CType(Me.Detail.Controls(13), ActiveReports.TextBox)
        Me.txtNM = CType(Me.Detail.Controls(14), ActiveReports.TextBox)
        Me.txtCD = CType(Me.Detail.Controls(15), ActiveReports.TextBox)
        Me.txtSETRITU_1 = CType(Me.Detail.Controls(16), ActiveReports.TextBox)
        Me.txtSETRITU_2 = CType(Me.Detail.Controls(17), ActiveReports.TextBox)
        Me.txtSETRITU_3 = CType(Me.Detail.Controls(18), ActiveReports.TextBox)
        Me.txtDAYS_4 = CType(Me.Detail.Controls(19), ActiveReports.TextBox)
        Me.txtKINGAKU_4 = CType(Me.Detail.Controls(20), ActiveReports.TextBox)
        Me.txtAVERAGE_4 = CType(Me.Detail.Controls(21), ActiveReports.TextBox)
        Me.txtSETRITU_4 = CType(Me.Detail.Controls(22), ActiveReports.TextBox)
        Me.txtKOSU_1 = CType(Me.Detail.Controls(23), ActiveReports.TextBox)
        Me.txtKOSU_2 = CType(Me.Detail.Controls(24), ActiveReports.TextBox)
        Me.txtKOSU_3 = CType(Me.Detail.Controls(25), ActiveReports.TextBox)
        Me.txtKOSU_4 = CType(Me.Detail.Controls(26), ActiveReports.TextBox)

        ' GrpFBUNRI must hold 22 controls. DataInitialize hides this footer in every mode, so
        ' these boxes are cast and stored but do not appear in the output.
        Me.txtBUNRI_M_SETRITU = CType(Me.GrpFBUNRI.Controls(0), ActiveReports.TextBox)
        Me.txtBUNRI_W_SETRITU = CType(Me.GrpFBUNRI.Controls(1), ActiveReports.TextBox)
        Me.txtBUNRI_D_SETRITU = CType(Me.GrpFBUNRI.Controls(2), ActiveReports.TextBox)
        Me.txtBUNRI_M_ZENNEN = CType(Me.GrpFBUNRI.Controls(3), ActiveReports.TextBox)
        Me.txtBUNRI_M_KOUSEI = CType(Me.GrpFBUNRI.Controls(4), ActiveReports.TextBox)
        Me.txtBUNRI_M_KINGAKU = CType(Me.GrpFBUNRI.Controls(5), ActiveReports.TextBox)
        Me.txtBUNRI_M_KOSU = CType(Me.GrpFBUNRI.Controls(6), ActiveReports.TextBox)
        Me.txtBUNRI_W_ZENNEN = CType(Me.GrpFBUNRI.Controls(7), ActiveReports.TextBox)
        Me.txtBUNRI_W_KOUSEI = CType(Me.GrpFBUNRI.Controls(8), ActiveReports.TextBox)
        Me.txtBUNRI_W_KINGAKU = CType(Me.GrpFBUNRI.Controls(9), ActiveReports.TextBox)
        Me.txtBUNRI_W_KOSU = CType(Me.GrpFBUNRI.Controls(10), ActiveReports.TextBox)
        Me.txtBUNRI_D_ZENNEN = CType(Me.GrpFBUNRI.Controls(11), ActiveReports.TextBox)
        Me.txtBUNRI_D_KOUSEI = CType(Me.GrpFBUNRI.Controls(12), ActiveReports.TextBox)
        Me.txtBUNRI_D_KINGAKU = CType(Me.GrpFBUNRI.Controls(13), ActiveReports.TextBox)
        Me.txtBUNRI_D_KOSU = CType(Me.GrpFBUNRI.Controls(14), ActiveReports.TextBox)
        Me.txtBUNRI_CD = CType(Me.GrpFBUNRI.Controls(15), ActiveReports.TextBox)
        Me.txtBUNRI_NM = CType(Me.GrpFBUNRI.Controls(16), ActiveReports.TextBox)
        Me.txt = CType(Me.GrpFBUNRI.Controls(17), ActiveReports.TextBox)
        Me.Line3 = CType(Me.GrpFBUNRI.Controls(18), ActiveReports.Line)
        Me.txtBUNRI_ZD_KINGAKU = CType(Me.GrpFBUNRI.Controls(19), ActiveReports.TextBox)
        Me.txtBUNRI_ZW_KINGAKU = CType(Me.GrpFBUNRI.Controls(20), ActiveReports.TextBox)
        Me.txtBUNRI_ZM_KINGAKU = CType(Me.GrpFBUNRI.Controls(21), ActiveReports.TextBox)

        ' GrpFDBNRI has the same 22-control shape as GrpFBUNRI, and DataInitialize likewise hides
        ' it in both modes.
        Me.txtDBNRI_M_SETRITU = CType(Me.GrpFDBNRI.Controls(0), ActiveReports.TextBox)
        Me.txtDBNRI_W_SETRITU = CType(Me.GrpFDBNRI.Controls(1), ActiveReports.TextBox)
        Me.txtDBNRI_D_SETRITU = CType(Me.GrpFDBNRI.Controls(2), ActiveReports.TextBox)
        Me.txtDBNRI_M_ZENNEN = CType(Me.GrpFDBNRI.Controls(3), ActiveReports.TextBox)
        Me.txtDBNRI_M_KOUSEI = CType(Me.GrpFDBNRI.Controls(4), ActiveReports.TextBox)
        Me.txtDBNRI_M_KINGAKU = CType(Me.GrpFDBNRI.Controls(5), ActiveReports.TextBox)
        Me.txtDBNRI_M_KOSU = CType(Me.GrpFDBNRI.Controls(6), ActiveReports.TextBox)
        Me.txtDBNRI_W_ZENNEN = CType(Me.GrpFDBNRI.Controls(7), ActiveReports.TextBox)
        Me.txtDBNRI_W_KOUSEI = CType(Me.GrpFDBNRI.Controls(8), ActiveReports.TextBox)
        Me.txtDBNRI_W_KINGAKU = CType(Me.GrpFDBNRI.Controls(9), ActiveReports.TextBox)
        Me.txtDBNRI_W_KOSU = CType(Me.GrpFDBNRI.Controls(10), ActiveReports.TextBox)
        Me.txtDBNRI_D_ZENNEN = CType(Me.GrpFDBNRI.Controls(11), ActiveReports.TextBox)
        Me.txtDBNRI_D_KOUSEI = CType(Me.GrpFDBNRI.Controls(12), ActiveReports.TextBox)
        Me.txtDBNRI_D_KINGAKU = CType(Me.GrpFDBNRI.Controls(13), ActiveReports.TextBox)
        Me.txtDBNRI_D_KOSU = CType(Me.GrpFDBNRI.Controls(14), ActiveReports.TextBox)
        Me.txtDBNRI_CD = CType(Me.GrpFDBNRI.Controls(15), ActiveReports.TextBox)
        Me.txtDBNRI_NM = CType(Me.GrpFDBNRI.Controls(16), ActiveReports.TextBox)
        Me.TextBox = CType(Me.GrpFDBNRI.Controls(17), ActiveReports.TextBox)
        Me.Line = CType(Me.GrpFDBNRI.Controls(18), ActiveReports.Line)
        Me.txtDBNRI_ZD_KINGAKU = CType(Me.GrpFDBNRI.Controls(19), ActiveReports.TextBox)
        Me.txtDBNRI_ZW_KINGAKU = CType(Me.GrpFDBNRI.Controls(20), ActiveReports.TextBox)
        Me.txtDBNRI_ZM_KINGAKU = CType(Me.GrpFDBNRI.Controls(21), ActiveReports.TextBox)

        ' GrpFTENPO must hold 24 controls. GrpFTENPO_Format reads txtTENPO_CD and the KOSU,
        ' KINGAKU and DAYS boxes from this set and writes the SETRITU and AVERAGE boxes. Moving
        ' any of them breaks that calculation.
        Me.txtTENPO_AVERAGE_4 = CType(Me.GrpFTENPO.Controls(0), ActiveReports.TextBox)
        Me.txtTENPO_AVERAGE_3 = CType(Me.GrpFTENPO.Controls(1), ActiveReports.TextBox)
        Me.txtTENPO_KINGAKU_2 = CType(Me.GrpFTENPO.Controls(2), ActiveReports.TextBox)
        Me.txtTENPO_SETRITU_1 = CType(Me.GrpFTENPO.Controls(3), ActiveReports.TextBox)
        Me.txtTENPO_KINGAKU_4 = CType(Me.GrpFTENPO.Controls(4), ActiveReports.TextBox)
        Me.txtTENPO_SETRITU_4 = CType(Me.GrpFTENPO.Controls(5), ActiveReports.TextBox)
        Me.txtTENPO_DAYS_4 = CType(Me.GrpFTENPO.Controls(6), ActiveReports.TextBox)
        Me.txtTENPO_KINGAKU_3 = CType(Me.GrpFTENPO.Controls(7), ActiveReports.TextBox)
        Me.txtTENPO_SETRITU_3 = CType(Me.GrpFTENPO.Controls(8), ActiveReports.TextBox)
        Me.txtTENPO_DAYS_3 = CType(Me.GrpFTENPO.Controls(9), ActiveReports.TextBox)
        Me.txtTENPO_AVERAGE_2 = CType(Me.GrpFTENPO.Controls(10), ActiveReports.TextBox)
        Me.txtTENPO_SETRITU_2 = CType(Me.GrpFTENPO.Controls(11), ActiveReports.TextBox)
        Me.txtTENPO_DAYS_2 = CType(Me.GrpFTENPO.Controls(12), ActiveReports.TextBox)
        Me.txtTENPO_AVERAGE_1 = CType(Me.GrpFTENPO.Controls(13), ActiveReports.TextBox)
        Me.txtTENPO_KINGAKU_1 = CType(Me.GrpFTENPO.Controls(14), ActiveReports.TextBox)
        Me.txtTENPO_DAYS_1 = CType(Me.GrpFTENPO.Controls(15), ActiveReports.TextBox)
        Me.txtTENPO_CD = CType(Me.GrpFTENPO.Controls(16), ActiveReports.TextBox)
        Me.txtTENPO_NM = CType(Me.GrpFTENPO.Controls(17), ActiveReports.TextBox)
        Me.TextBox1 = CType(Me.GrpFTENPO.Controls(18), ActiveReports.TextBox)
        Me.Line2 = CType(Me.GrpFTENPO.Controls(19), ActiveReports.Line)
        Me.txtTENPO_KOSU_1 = CType(Me.GrpFTENPO.Controls(20), ActiveReports.TextBox)
        Me.txtTENPO_KOSU_2 = CType(Me.GrpFTENPO.Controls(21), ActiveReports.TextBox)
        Me.txtTENPO_KOSU_3 = CType(Me.GrpFTENPO.Controls(22), ActiveReports.TextBox)
        Me.txtTENPO_KOSU_4 = CType(Me.GrpFTENPO.Controls(23), ActiveReports.TextBox)

        ' These 11 controls are cast and stored, but DataInitialize hides the section itself.
        Me.txtTOTAL_M_ZENNEN = CType(Me.ReportFooter.Controls(0), ActiveReports.TextBox)
        Me.txtTOTAL_M_KINGAKU = CType(Me.ReportFooter.Controls(1), ActiveReports.TextBox)
        Me.txtTOTAL_M_KOSU = CType(Me.ReportFooter.Controls(2), ActiveReports.TextBox)
        Me.txtTOTAL_W_ZENNEN = CType(Me.ReportFooter.Controls(3), ActiveReports.TextBox)
        Me.txtTOTAL_W_KINGAKU = CType(Me.ReportFooter.Controls(4), ActiveReports.TextBox)
        Me.txtTOTAL_W_KOSU = CType(Me.ReportFooter.Controls(5), ActiveReports.TextBox)
        Me.txtTOTAL_D_ZENNEN = CType(Me.ReportFooter.Controls(6), ActiveReports.TextBox)
        Me.txtTOTAL_D_KINGAKU = CType(Me.ReportFooter.Controls(7), ActiveReports.TextBox)
        Me.txtTOTAL_D_KOSU = CType(Me.ReportFooter.Controls(8), ActiveReports.TextBox)
        Me.Label7 = CType(Me.ReportFooter.Controls(9), ActiveReports.Label)
        Me.Line4 = CType(Me.ReportFooter.Controls(10), ActiveReports.Line)
    End Sub
    ''' <summary>
    ''' Runs once before the first FetchData. Captions, search ranges and section visibility are
    ''' fixed here and are not changed per row.
    ''' </summary>
    Private Sub RptSK5019_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        '------------------------------------------------------------------------------
        '機能：初期化処理
        '------------------------------------------------------------------------------
        Call sub検索条件設定処理()
        ' The two setup routines touch separate labels. sub検索条件設定処理 sets lbl1 to lbl11 with their
        ' From, Kara and To labels, and this one sets lblH1 to lblH30, so swapping the calls does
        ' not change the result.
        Call subヘッダー項目設定処理()
        '20070118
        GrpFDBNRI.Visible = False
        GrpFBUNRI.Visible = False

        ' Store mode hides the store footer and the store heading labels, because every detail row
        ' is already a store and the 99999 row carries the total. Staff mode keeps the footer as
        ' the per-store subtotal.
        If gintRbnFlag = C_店別 Then
            GrpFTENPO.Visible = False
            '20070425
            '店舗フッダーから店舗コードの見出し非表示に変更 
            Label19.Visible = False
            lblH_TENPO_CD.Visible = False
            lblH_TENPO_NM.Visible = False

        ElseIf gintRbnFlag = C_担当者別 Then
            ' Staff mode sets the store footer visible explicitly. A gintRbnFlag other than 1 or 2
            ' leaves its visibility as the layout defines it.
            GrpFTENPO.Visible = True
        End If
        ' The report footer is hidden in both modes, so its TOTAL boxes never print.
        ReportFooter.Visible = False

        ' These are unbound fields. Every name that FetchData or the data block below writes must
        ' be added here first, before the first FetchData, or the Fields lookup fails.
        Fields.Add("PGMID")
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")

        ' FetchData rewrites TITLE on every row. H_TENPO_CD and H_TENPO_NM carry the store of the
        ' current row, or blank and the total caption for the 99999 row.
        Fields.Add("TITLE")
        Fields.Add("H_TENPO_CD")
        Fields.Add("H_TENPO_NM")

        Fields.Add("BUNRI_KEY")
        Fields.Add("DBNRI_KEY")
        Fields.Add("TENPO_KEY")


        Fields.Add("CD")
        Fields.Add("NM")

        ' Each of the four periods gets the same five fields: day count, ratio, amount, average
        ' and count. FetchData fills all twenty on every row.
        Fields.Add("DAYS_1")
        Fields.Add("SETRITU_1")
        Fields.Add("KINGAKU_1")
        Fields.Add("AVERAGE_1")
        Fields.Add("KOSU_1")
        Fields.Add("DAYS_2")
        Fields.Add("SETRITU_2")
        Fields.Add("KINGAKU_2")
        Fields.Add("AVERAGE_2")
        Fields.Add("KOSU_2")
        Fields.Add("DAYS_3")
        Fields.Add("SETRITU_3")
        Fields.Add("KINGAKU_3")
        Fields.Add("AVERAGE_3")
        Fields.Add("KOSU_3")

        Fields.Add("DAYS_4")
        Fields.Add("SETRITU_4")
        Fields.Add("KINGAKU_4")
        Fields.Add("AVERAGE_4")
        Fields.Add("KOSU_4")

        ' TENPO_CD and TENPO_NM are written on every row next to the H_ pair. For the total row,
        ' TENPO_CD holds the integer 99999 rather than formatted text.
        Fields.Add("TENPO_CD")
        Fields.Add("TENPO_NM")

        ' The run counters restart here, once before the first row. Because mintShadeCnt starts at
        ' 0, the first detail row is shaded.
        mintShadeCnt = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        '--------------------
        'データセット
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' This prints a plain integer without separators; zero prints as 0.
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The label text sits inside the date pattern, so any y, M, d, H, m or s added to it would
        ' be read as a date part. The ':' prints the culture's time separator.
        Fields("DATE").Value = Format(Now(), "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' The progress maximum is the row count captured when the object was built. FetchData
        ' raises the current value by one per row.
        gcntFP.mcntFPintPbar(0) = mintDitailMax
    End Sub

    ''' <summary>
    ''' Called once per detail row. Each call copies one gdtbMain row into the unbound fields and
    ''' computes the ratio and the average for each of the four periods. gintRbnFlag 1 lists stores,
    ''' and 2 lists staff within each store.
    ''' </summary>
    Private Sub RptSK5019_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        Dim drMain As DataRow     'Mainテーブル用のデータロウ
        ' Dim key2(1) gives two elements, indexes 0 and 1, one for each primary-key column of
        ' gdtbKyaku that Rows.Find matches in order.
        Dim key2(1) As Object  '検索キー
        Dim dr As DataRow
        Dim decKyaku As Decimal

        ' mintI indexes gdtbMain and only moves forward. Once it passes the last row, EOF ends the
        ' data; an empty table ends the report on the first call. Only the field initializer sets
        ' mintI to 0, so one instance walks the table once.
        If mintI > mintDitailMax - 1 Then
            ' Setting EOF and leaving at once stops the data loop without touching any field or
            ' progress counter, so the last row's values stay in the fields.
            eArgs.EOF = True
            Exit Sub
        End If
        ' mintI moves forward only at the end of this handler, so every read below uses the same
        ' row.
        drMain = gdtbMain.Rows(mintI)

        ' The title comes from one module value but is written into the field again for each row.
        Fields("TITLE").Value = ModSK5019_Main.gHeaderTitle

        ' TENPO_KEY is filled only in staff mode, and Detail_Format reads it only in that mode, to
        ' build the bookmark.
        If gintRbnFlag = C_担当者別 Then
            ' The '####0' pattern prints the code as a plain integer with no separators, so 123
            ' prints 123 and 0 prints 0.
            Fields("TENPO_KEY").Value = Format(drMain.Item("TENPO"), "####0")
        End If

        '店舗
        If CType(drMain.Item("TENPO"), Integer) = 99999 Then
            Fields("H_TENPO_CD").Value = ""                             'CODE
            Fields("H_TENPO_NM").Value = "店舗合計"  'NAME
            Fields("TENPO_CD").Value = ""                             'CODE
            Fields("TENPO_NM").Value = "店舗合計"  'NAME

            ' This overwrites the blank written just above. txtTENPO_CD, hidden on the next line,
            ' is the box GrpFTENPO_Format reads as its customer lookup key. For the total row that
            ' key is 99999, and the box is hidden so the number does not print.
            Fields("TENPO_CD").Value = CType(drMain.Item("TENPO"), Integer)
            txtTENPO_CD.Visible = False
        Else
            ' For an ordinary store, the H_ pair and the TENPO_ pair get the same code and name,
            ' and gFnc店舗名称取得 is called once for each pair.
            Fields("H_TENPO_CD").Value = Format(drMain.Item("TENPO"), "####0")           'CODE
            Fields("H_TENPO_NM").Value = gFnc店舗名称取得(CType(drMain.Item("TENPO"), Integer))     'NAME
            Fields("TENPO_CD").Value = Format(drMain.Item("TENPO"), "####0")           'CODE
            Fields("TENPO_NM").Value = gFnc店舗名称取得(CType(drMain.Item("TENPO"), Integer))     'NAME

            ' Visibility is set back on for each non-total row, because an earlier total row hid
            ' the same box.
            txtTENPO_CD.Visible = True
        End If

        ' In store mode, each ordinary row prints its store's code and name. The total row prints
        ' a blank code and a fixed total caption.
        If gintRbnFlag = C_店別 Then
            '店舗のとき
            If CType(drMain.Item("TENPO"), Integer) = 99999 Then
                Fields("CD").Value = ""
                Fields("NM").Value = "合　計"
            Else
                Fields("CD").Value = Format(drMain.Item("TENPO"), "####0")             'CODE
                Fields("NM").Value = gFnc店舗名称取得(CType(drMain.Item("TENPO"), Integer))     'NAME 
            End If
        ElseIf gintRbnFlag = C_担当者別 Then
            '担当者のとき
            Fields("CD").Value = Format(drMain.Item("TANTO"), "####0")              'CODE
            Fields("NM").Value = gFnc担当者名称取得(CType(drMain.Item("TANTO"), Long))        'NAME
        End If

        ' The KOSU_n, URKEI_n and DAYS_n columns are later cast straight to Decimal. A DBNull in
        ' any of them throws InvalidCastException, so these columns must hold numbers, with zero
        ' where there is nothing to report.
        Fields("KOSU_1").Value = drMain.Item("KOSU_1")
        Fields("KOSU_2").Value = drMain.Item("KOSU_2")
        Fields("KOSU_3").Value = drMain.Item("KOSU_3")
        Fields("KOSU_4").Value = drMain.Item("KOSU_4")

        ' The '###,###,##0' pattern groups thousands and prints zero as 0, so a value of 1234
        ' prints 1,234.
        Fields("DAYS_1").Value = Format(drMain.Item("DAYS_1"), "###,###,##0")

        ' The customer key is rebuilt the same way before each of the four periods. Only the
        ' KYAKU_n column read from the found row changes.
        If gintRbnFlag = C_店別 Then
            ' The key parts are the raw TENPO and TANTO column values, not the formatted text
            ' written into the fields above.
            key2(0) = drMain.Item("TENPO")
            ' In store mode the second key part is 99999, which picks the store-level customer row
            ' rather than a staff row.
            key2(1) = 99999
        ElseIf gintRbnFlag = C_担当者別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = drMain.Item("TANTO")
        End If
        ' Rows.Find needs gdtbKyaku to have a two-column primary key: the store first, then the
        ' staff code or 99999. Without such a key it throws. When no row matches, the customer
        ' count is taken as zero and the ratio prints 0.
        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            ' Only the KYAKU_1 column is read from the found row. A DBNull there makes the cast
            ' throw, even when KOSU_1 is zero.
            decKyaku = CType(dr.Item("KYAKU_1"), Decimal)
        End If

        ' The ratio is count divided by customers, shown to two decimals. A count of 150 against
        ' 120 customers prints 1.25. A zero on either side prints 0 instead of dividing, so a zero
        ' or missing customer count never raises a divide error.
        If CType(drMain.Item("KOSU_1"), Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            Fields("SETRITU_1").Value = 0
        Else
            '構成比
            Fields("SETRITU_1").Value = Format(CType(drMain.Item("KOSU_1"), Decimal) / decKyaku, "##0.00")
        End If
        ' The amount prints with thousands separators, so 1234567 becomes 1,234,567. Unlike the
        ' average, it is formatted without any division.
        Fields("KINGAKU_1").Value = Format(drMain.Item("URKEI_1"), "###,###,##0")
        ' The average per day is the sales amount divided by the day count, rounded to a whole
        ' number with separators. 1,234,567 over 30 days is 41,152.23 and prints 41,152. Zero
        ' sales or zero days print 0.
        If CType(drMain.Item("URKEI_1"), Decimal) = 0 Or CType(drMain.Item("DAYS_1"), Decimal) = 0 Then
            '平均客単価
            Fields("AVERAGE_1").Value = Format(0, "###,###,##0")
        Else
            '平均客単価
            Fields("AVERAGE_1").Value = Format(CType(drMain.Item("URKEI_1"), Decimal) / CType(drMain.Item("DAYS_1"), Decimal), "###,###,##0")
        End If
        ' Period 2 repeats the period 1 steps exactly, reading the _2 columns from the row and
        ' KYAKU_2 from the customer row.
        Fields("DAYS_2").Value = Format(drMain.Item("DAYS_2"), "###,###,##0")

        ' The key gets the same two values as for period 1, because TENPO and TANTO do not change
        ' within the row.
        If gintRbnFlag = C_店別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = 99999
        ElseIf gintRbnFlag = C_担当者別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = drMain.Item("TANTO")
        End If
        ' This lookup uses the same key as before and returns the same customer row. Only the
        ' column read from it differs.
        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_2"), Decimal)
        End If

        ' VB's Or evaluates both operands, so the KOSU_2 cast runs even when the customer count is
        ' zero, and a DBNull in KOSU_2 still throws.
        If CType(drMain.Item("KOSU_2"), Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            Fields("SETRITU_2").Value = 0
        Else
            '構成比
            Fields("SETRITU_2").Value = Format(CType(drMain.Item("KOSU_2"), Decimal) / decKyaku, "##0.00")
        End If
        ' The period 2 amount uses the same pattern as KINGAKU_1.
        Fields("KINGAKU_2").Value = Format(drMain.Item("URKEI_2"), "###,###,##0")
        ' Both URKEI_2 and DAYS_2 are cast before the test, because Or does not short-circuit. For
        ' example, 600,000 over 25 days averages 24,000.
        If CType(drMain.Item("URKEI_2"), Decimal) = 0 Or CType(drMain.Item("DAYS_2"), Decimal) = 0 Then
            '平均客単価
            Fields("AVERAGE_2").Value = Format(0, "###,###,##0")
        Else
            '平均客単価
            Fields("AVERAGE_2").Value = Format(CType(drMain.Item("URKEI_2"), Decimal) / CType(drMain.Item("DAYS_2"), Decimal), "###,###,##0")
        End If

        ' Period 3 follows the same sequence with the _3 columns and KYAKU_3.
        Fields("DAYS_3").Value = Format(drMain.Item("DAYS_3"), "###,###,##0")

        If gintRbnFlag = C_店別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = 99999
        ElseIf gintRbnFlag = C_担当者別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = drMain.Item("TANTO")
        End If
        ' The same store and staff key is looked up a third time. A missing customer row again
        ' sets the count to zero rather than failing.
        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_3"), Decimal)
        End If
        ' The period 3 ratio: 45 items against 60 customers gives 0.75, and a zero on either side
        ' gives 0.
        If CType(drMain.Item("KOSU_3"), Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            Fields("SETRITU_3").Value = 0
        Else
            '構成比
            Fields("SETRITU_3").Value = Format(CType(drMain.Item("KOSU_3"), Decimal) / decKyaku, "##0.00")
        End If
        Fields("KINGAKU_3").Value = Format(drMain.Item("URKEI_3"), "###,###,##0")
        ' The period 3 average: 90,000 over 4 days is 22,500. The amount and the day count must
        ' both be numeric, because both casts run.
        If CType(drMain.Item("URKEI_3"), Decimal) = 0 Or CType(drMain.Item("DAYS_3"), Decimal) = 0 Then
            '平均客単価
            Fields("AVERAGE_3").Value = Format(0, "###,###,##0")
        Else
            '平均客単価
            Fields("AVERAGE_3").Value = Format(CType(drMain.Item("URKEI_3"), Decimal) / CType(drMain.Item("DAYS_3"), Decimal), "###,###,##0")
        End If

        ' Period 4 is the last of the four identical blocks and uses the _4 columns and KYAKU_4.
        Fields("DAYS_4").Value = Format(drMain.Item("DAYS_4"), "###,###,##0")

        If gintRbnFlag = C_店別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = 99999
        ElseIf gintRbnFlag = C_担当者別 Then
            key2(0) = drMain.Item("TENPO")
            key2(1) = drMain.Item("TANTO")
        End If
        ' The fourth lookup uses the same key once more. Only KYAKU_4 is taken from the result.
        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_4"), Decimal)
        End If

        ' The period 4 ratio: 7 items against 3 customers is 2.333… and prints 2.33 under
        ' '##0.00'.
        If CType(drMain.Item("KOSU_4"), Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            Fields("SETRITU_4").Value = 0
        Else
            '構成比
            Fields("SETRITU_4").Value = Format(CType(drMain.Item("KOSU_4"), Decimal) / decKyaku, "##0.00")
        End If
        Fields("KINGAKU_4").Value = Format(drMain.Item("URKEI_4"), "###,###,##0")
        ' The period 4 average rounds to a whole number: 1,000 over 3 days is 333.33 and prints
        ' 333.
        If CType(drMain.Item("URKEI_4"), Decimal) = 0 Or CType(drMain.Item("DAYS_4"), Decimal) = 0 Then
            '平均客単価
            Fields("AVERAGE_4").Value = Format(0, "###,###,##0")
        Else
            '平均客単価
            Fields("AVERAGE_4").Value = Format(CType(drMain.Item("URKEI_4"), Decimal) / CType(drMain.Item("DAYS_4"), Decimal), "###,###,##0")
        End If

        '進捗バー
        mintI += 1
        ' mintI now counts the rows already fetched, so after the last row it equals
        ' mintDitailMax, the progress maximum set in DataInitialize.
        gcntFP.mcntFPintPbar(1) = mintI                    '入力1の進捗バーの現在の値をセット
        ' The progress display routine is called once per fetched row, after both progress values
        ' have been set.
        Call gcntFP.cntsubFP_Disp(6)
        ' EOF False tells the report that a row is ready. The next call checks mintI against the
        ' row count again before reading.
        eArgs.EOF = False

    End Sub
    ''' <summary>
    ''' Runs for each detail row after its FetchData, so the text boxes already show that row's
    ''' values. It adds one bookmark per row and alternates the background colour.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        'レコードの色をスライド
        If gintRbnFlag = C_店別 Then
            ' The store-mode bookmark is the code in parentheses followed by the name. The total
            ' row, whose code is blank, gets empty parentheses and the total caption.
            Me.Detail.AddBookmark("(店舗：" & txtCD.Text & ")" & txtNM.Text)
        ElseIf gintRbnFlag = C_担当者別 Then
            ' A backslash in the bookmark text separates levels, so each staff entry is nested
            ' under its store. Store mode gives a flat list of stores.
            Me.Detail.AddBookmark("(店舗：" & txtTENPO_KEY.Text & ")" & lblH_TENPO_NM.Text & "\" & "(担当者：" & txtCD.Text & ")" & txtNM.Text)
        End If

        ' Even counts get Gainsboro. The first row after DataInitialize or after a store footer is
        ' therefore always shaded, and rows alternate from there.
        If (mintShadeCnt Mod 2 = 0) Then
            ' Even counts get Gainsboro shading, and Color.Empty leaves odd rows without a
            ' background colour.
            Me.Detail.BackColor = System.Drawing.Color.Gainsboro
        Else
            Me.Detail.BackColor = Color.Empty
        End If
        ' The counter goes up after the colour is chosen, so counts 0, 1 and 2 give shaded, plain
        ' and shaded rows.
        mintShadeCnt = mintShadeCnt + 1
    End Sub

    ''' <summary>
    ''' Sets the GrpHead column captions once per run, from the date globals, the week range, the
    ''' mode and one header data element.
    ''' </summary>
    Private Sub subヘッダー項目設定処理()
        ' i is fixed at 1, so only the first element of gudt帳票ヘッダー項目Data is ever read.
        Dim i As Integer = 1

        ' Every header caption is read from element 1 of gudt帳票ヘッダー項目Data. lblH5 and lblH6 are set
        ' by mode instead.
        With gudt帳票ヘッダー項目Data(i)
            ' The first three captions join each period's start and end with a hyphen, using the
            ' string form of the date globals.
            lblH1.Text = gdtmStart日付＿１ & "-" & gdtmEnd日付＿１
            lblH2.Text = gdtmStart日付＿２ & "-" & gdtmEnd日付＿２
            lblH3.Text = gdtmStart日付＿３ & "-" & gdtmEnd日付＿３
            ' The week start and end are integers in yyyymmdd form. The 0000/00/00 mask inserts
            ' the slashes and pads a shorter value with leading zeros.
            lblH4.Text = Format(gobj日付管理.mintStart週日付, "0000/00/00") & "-" & Format(gobj日付管理.mintEnd週日付, "0000/00/00")
            ' A gintRbnFlag other than 1 or 2 leaves these two captions at their layout text.
            If gintRbnFlag = C_店別 Then
                ' Store mode captions the code and name columns for stores, and staff mode
                ' captions them for staff members.
                lblH5.Text = "店舗ｺｰﾄﾞ"
                lblH6.Text = "店舗名称"
            ElseIf gintRbnFlag = C_担当者別 Then
                lblH5.Text = "担当者ｺｰﾄﾞ"
                lblH6.Text = "担当名称"
            End If

            ' Captions 7 to 23 are copied unchanged from the header data element.
            lblH7.Text = .mstrHeaderNm7
            lblH8.Text = .mstrHeaderNm8
            lblH9.Text = .mstrHeaderNm9
            lblH10.Text = .mstrHeaderNm10
            lblH11.Text = .mstrHeaderNm11
            lblH12.Text = .mstrHeaderNm12
            lblH13.Text = .mstrHeaderNm13
            lblH14.Text = .mstrHeaderNm14
            lblH15.Text = .mstrHeaderNm15
            lblH16.Text = .mstrHeaderNm16
            lblH17.Text = .mstrHeaderNm17
            lblH18.Text = .mstrHeaderNm18
            lblH19.Text = .mstrHeaderNm19
            lblH20.Text = .mstrHeaderNm20
            lblH21.Text = .mstrHeaderNm21
            lblH22.Text = .mstrHeaderNm22
            lblH23.Text = .mstrHeaderNm23

            ' lblH24 to lblH30 follow the same rule as the captions above.
            lblH24.Text = .mstrHeaderNm24
            lblH25.Text = .mstrHeaderNm25
            lblH26.Text = .mstrHeaderNm26
            lblH27.Text = .mstrHeaderNm27
            lblH28.Text = .mstrHeaderNm28
            lblH29.Text = .mstrHeaderNm29
            lblH30.Text = .mstrHeaderNm30


        End With

    End Sub

#Region "ヘッダー部設定処理"
    ''' <summary>
    ''' Fills the search-condition block at the top of GrpHead in two passes. The first collects the
    ''' From and To text of each flagged range item from gFrmプリント範囲 into udt検索Data. The second shows
    ''' the label set that matches each flagged item. The radio-group caption lbl11 is set last.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        'ヘッダー部設定処理
        Dim i As Integer
        Dim intWk As Integer
        ' intToCount is the number of flagged items found so far, and it is also the upper bound
        ' of udt検索Data.
        Dim intToCount As Integer = 0
        ' The array starts with only slot 0, which the loop never fills. Each flagged item then
        ' extends it by one slot.
        Dim udt検索Data(0) As FromToData

        intWk = 1

        ' First pass: each of the fifteen range items with flag 1 is appended at the next slot of
        ' udt検索Data, starting at 1. Slot 0 is never filled. A slot number follows the order of the
        ' flagged items, not the item number.
        Do Until intWk > 15
            '-2011.05.31.名称検索の変更-----------------------------
            With gFrmプリント範囲
                ' Each item number maps to a fixed pair of From and To boxes on gFrmプリント範囲. Apart
                ' from which boxes are read, every case is identical.
                Select Case intWk
                    Case 1
                        ' For example, if only items 2, 5 and 9 are flagged, slots 1, 2 and 3
                        ' receive the txt年月, txt分類 and txt商品 ranges in that order.
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ' ReDim Preserve keeps the slots already filled while raising the
                            ' upper bound to intToCount.
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt店舗From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt店舗To.Text
                        End If
                    Case 2
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt年月From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt年月To.Text
                        End If
                    Case 3
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt日付From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt日付To.Text
                        End If
                    Case 4
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt大分類From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt大分類To.Text
                        End If
                    Case 5
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt分類From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt分類To.Text
                        End If
                    Case 6
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt部門From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt部門To.Text
                        End If
                    Case 7
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt仕入先From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt仕入先To.Text

                        End If
                    Case 8
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txtメーカーFrom.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txtメーカーTo.Text
                        End If
                    Case 9
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt商品From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt商品To.Text
                        End If
                    Case 10
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt得意先From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt得意先To.Text
                        End If
                    Case 11
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt担当者From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt担当者To.Text
                        End If
                    Case 12
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txtクラスFrom.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txtクラスTo.Text
                        End If
                    Case 13
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txt委託From.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txt委託To.Text
                        End If
                    Case 14
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txtレポートFrom.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txtレポートTo.Text
                        End If
                    Case 15
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            intToCount += 1
                            ReDim Preserve udt検索Data(intToCount)
                            udt検索Data(intToCount).strFrom = gFrmプリント範囲.txtレジFrom.Text
                            udt検索Data(intToCount).strTo = gFrmプリント範囲.txtレジTo.Text
                        End If
                End Select
            End With
            '----------------------------------------------------------------
            intWk = intWk + 1
        Loop
        'ボタン部（Fromの上）
        intWk = 1

        ' This second pass places labels by mintIndex, and case k reads slot k from the first
        ' pass. So the k-th flagged item must carry mintIndex k. A mintIndex larger than the
        ' number of flagged items reads past the end of udt検索Data and throws
        ' IndexOutOfRangeException. Only indexes 1 to 10 have labels.
        Do Until intWk > 15
            '-2011.05.31.名称検索の変更-----------------------------
            With gFrmプリント範囲
                ' The label set is chosen by the item's mintIndex, not by intWk. Continuing the
                ' example, items 2, 5 and 9 need mintIndex 1, 2 and 3 so that each label set shows
                ' its own range.
                Select Case .gudt項目Data(intWk).mintIndex
                    Case 1
                        ' The flag is tested again here, so an unflagged item with a mintIndex
                        ' from 1 to 10 leaves that label set as the layout has it.
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            ' With the To flag set, the Kara and To labels show as well; otherwise
                            ' only the name and the From value print.
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl1Kara.Visible = True
                                Me.lbl1To.Visible = True
                                Me.lbl1To.Text = udt検索Data(1).strTo
                            End If
                            ' The name and From labels show for every flagged item, whether or not
                            ' it has a To value.
                            Me.lbl1.Visible = True
                            Me.lbl1From.Visible = True
                            ' Asterisks are removed from the item name before it is printed.
                            Me.lbl1.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl1From.Text = udt検索Data(1).strFrom
                        End If
                    ' Cases 2 to 10 repeat case 1, each with its own label set and the udt検索Data
                    ' slot of the same number.
                    Case 2
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl2Kara.Visible = True
                                Me.lbl2To.Visible = True
                                Me.lbl2To.Text = udt検索Data(2).strTo
                            End If
                            Me.lbl2.Visible = True
                            Me.lbl2From.Visible = True
                            Me.lbl2.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl2From.Text = udt検索Data(2).strFrom
                        End If
                    Case 3
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl3Kara.Visible = True
                                Me.lbl3To.Visible = True
                                Me.lbl3To.Text = udt検索Data(3).strTo
                            End If
                            Me.lbl3.Visible = True
                            Me.lbl3From.Visible = True
                            Me.lbl3.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl3From.Text = udt検索Data(3).strFrom
                        End If
                    Case 4
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl4Kara.Visible = True
                                Me.lbl4To.Visible = True
                                Me.lbl4To.Text = udt検索Data(4).strTo
                            End If
                            Me.lbl4.Visible = True
                            Me.lbl4From.Visible = True
                            Me.lbl4.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl4From.Text = udt検索Data(4).strFrom
                        End If
                    Case 5
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl5Kara.Visible = True
                                Me.lbl5To.Visible = True
                                Me.lbl5To.Text = udt検索Data(5).strTo
                            End If
                            Me.lbl5.Visible = True
                            Me.lbl5From.Visible = True
                            Me.lbl5.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl5From.Text = udt検索Data(5).strFrom
                        End If
                    Case 6
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl6Kara.Visible = True
                                Me.lbl6To.Visible = True
                                Me.lbl6To.Text = udt検索Data(6).strTo
                            End If
                            Me.lbl6.Visible = True
                            Me.lbl6From.Visible = True
                            Me.lbl6.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl6From.Text = udt検索Data(6).strFrom
                        End If
                    Case 7
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl7Kara.Visible = True
                                Me.lbl7To.Visible = True
                                Me.lbl7To.Text = udt検索Data(7).strTo
                            End If
                            Me.lbl7.Visible = True
                            Me.lbl7From.Visible = True
                            Me.lbl7.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl7From.Text = udt検索Data(7).strFrom
                        End If
                    Case 8
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl8Kara.Visible = True
                                Me.lbl8To.Visible = True
                                Me.lbl8To.Text = udt検索Data(8).strTo
                            End If
                            Me.lbl8.Visible = True
                            Me.lbl8From.Visible = True
                            Me.lbl8.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl8From.Text = udt検索Data(8).strFrom
                        End If
                    Case 9
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl9Kara.Visible = True
                                Me.lbl9To.Visible = True
                                Me.lbl9To.Text = udt検索Data(9).strTo
                            End If
                            Me.lbl9.Visible = True
                            Me.lbl9From.Visible = True
                            Me.lbl9.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl9From.Text = udt検索Data(9).strFrom
                        End If
                    ' Index 10 is the last label set, so a flagged item with a higher mintIndex
                    ' prints nothing.
                    Case 10
                        If .gudt項目Data(intWk).mintFlag = 1 Then
                            If .gudt項目Data(intWk).mintToTxtFlag = 1 Then
                                Me.lbl10Kara.Visible = True
                                Me.lbl10To.Visible = True
                                Me.lbl10To.Text = udt検索Data(10).strTo
                            End If
                            Me.lbl10.Visible = True
                            Me.lbl10From.Visible = True
                            Me.lbl10.Text = Replace(gFrmプリント範囲.gudt項目Data(intWk).mstrName, "*", "")
                            Me.lbl10From.Text = udt検索Data(10).strFrom
                        End If
                End Select
            End With
            '----------------------------------------------------------------
            intWk = intWk + 1
        Loop

        ' lbl11 shows the first radio group's name, two spaces, then the option text for the
        ' current gintRbnFlag. This happens only when that group's flag is 1.
        For i = 1 To 2
            If i = 1 Then
                With gudtラジオボックス項目Data(i)
                    If .mintFlag = 1 Then
                        Me.lbl11.Visible = True
                        '20071127
                        If gintRbnFlag = C_店別 Then
                            ' Store mode appends the first option's text and staff mode the
                            ' second, so the caption matches the list that is printed.
                            Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                        ElseIf gintRbnFlag = C_担当者別 Then
                            Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                        End If
                    End If
                End With
            ElseIf i = 2 Then
            End If
        Next
    End Sub
#End Region
    ''' <summary>
    ''' This footer is visible only in staff mode. It rebuilds each period's ratio and average from
    ''' the values the footer shows.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format

        Dim decKyaku As Decimal
        Dim key2(1) As Object  '検索キー
        Dim dr As DataRow

        ' Each lookup below reassigns decKyaku, so this starting zero matters only before the
        ' first lookup.
        decKyaku = 0

        ' The store key is read back from the footer's own code box, and the second part 99999
        ' selects the store-level customer row. In staff mode the detail rows used staff-level
        ' customers, but this subtotal uses the store's customers.
        key2(0) = txtTENPO_CD.Text
        key2(1) = 99999

        ' The first key part is the footer box's text, not a number. When Find returns nothing,
        ' the customer count is zero and the ratio prints 0.00.
        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_1"), Decimal)
        End If

        ' The store subtotal ratio and average are recomputed from the footer's own count, amount
        ' and day texts, not taken from any detail row. A footer count of 150 against 120 store
        ' customers prints 1.25. Each of these texts must convert to Decimal; an empty text makes
        ' CType throw.
        If CType(txtTENPO_KOSU_1.Text, Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            txtTENPO_SETRITU_1.Text = Format(0, "##0.00")
        Else
            '構成比
            txtTENPO_SETRITU_1.Text = Format(CType(txtTENPO_KOSU_1.Text, Decimal) / decKyaku, "##0.00")
        End If
        ' The store average is the footer's amount text divided by its day text, and a zero on
        ' either side prints 0. Or evaluates both casts, so both texts must convert even when one
        ' of them is zero.
        If CType(txtTENPO_KINGAKU_1.Text, Decimal) = 0 Or CType(txtTENPO_DAYS_1.Text, Decimal) = 0 Then
            '平均客単価
            txtTENPO_AVERAGE_1.Text = Format(0, "###,###,##0")
        Else
            '平均客単価
            txtTENPO_AVERAGE_1.Text = Format(CType(txtTENPO_KINGAKU_1.Text, Decimal) / CType(txtTENPO_DAYS_1.Text, Decimal), "###,###,##0")
        End If

        '2年前
        key2(0) = txtTENPO_CD.Text
        ' Each later period rebuilds the same store key and reads its own KYAKU column from the
        ' found row.
        key2(1) = 99999

        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_2"), Decimal)
        End If

        ' The period 2 ratio uses the footer's KOSU_2 text. A zero count or zero customers prints
        ' 0.00, formatted with two decimals unlike the detail rows' plain 0.
        If CType(txtTENPO_KOSU_2.Text, Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            txtTENPO_SETRITU_2.Text = Format(0, "##0.00")
        Else
            '構成比
            txtTENPO_SETRITU_2.Text = Format(CType(txtTENPO_KOSU_2.Text, Decimal) / decKyaku, "##0.00")
        End If
        ' The period 2 average is built the same way as period 1, from the _2 footer boxes.
        If CType(txtTENPO_KINGAKU_2.Text, Decimal) = 0 Or CType(txtTENPO_DAYS_2.Text, Decimal) = 0 Then
            '平均客単価
            txtTENPO_AVERAGE_2.Text = Format(0, "###,###,##0")
        Else
            '平均客単価
            txtTENPO_AVERAGE_2.Text = Format(CType(txtTENPO_KINGAKU_2.Text, Decimal) / CType(txtTENPO_DAYS_2.Text, Decimal), "###,###,##0")
        End If

        '3年前
        key2(0) = txtTENPO_CD.Text
        ' Period 3 repeats the lookup and both calculations with the _3 boxes and KYAKU_3.
        key2(1) = 99999

        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_3"), Decimal)
        End If

        If CType(txtTENPO_KOSU_3.Text, Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            txtTENPO_SETRITU_3.Text = Format(0, "##0.00")
        Else
            '構成比
            txtTENPO_SETRITU_3.Text = Format(CType(txtTENPO_KOSU_3.Text, Decimal) / decKyaku, "##0.00")
        End If
        If CType(txtTENPO_KINGAKU_3.Text, Decimal) = 0 Or CType(txtTENPO_DAYS_3.Text, Decimal) = 0 Then
            '平均客単価
            txtTENPO_AVERAGE_3.Text = Format(0, "###,###,##0")
        Else
            '平均客単価
            txtTENPO_AVERAGE_3.Text = Format(CType(txtTENPO_KINGAKU_3.Text, Decimal) / CType(txtTENPO_DAYS_3.Text, Decimal), "###,###,##0")
        End If

        '4年前
        key2(0) = txtTENPO_CD.Text
        ' Period 4 repeats them once more with the _4 boxes and KYAKU_4.
        key2(1) = 99999

        dr = gdtbKyaku.Rows.Find(key2)
        If dr Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = CType(dr.Item("KYAKU_4"), Decimal)
        End If

        If CType(txtTENPO_KOSU_4.Text, Decimal) = 0 Or decKyaku = 0 Then
            '構成比
            txtTENPO_SETRITU_4.Text = Format(0, "##0.00")
        Else
            '構成比
            txtTENPO_SETRITU_4.Text = Format(CType(txtTENPO_KOSU_4.Text, Decimal) / decKyaku, "##0.00")
        End If
        ' The period 4 average rounds like the detail rows, so 10,000 over 3 days prints 3,333.
        If CType(txtTENPO_KINGAKU_4.Text, Decimal) = 0 Or CType(txtTENPO_DAYS_4.Text, Decimal) = 0 Then
            '平均客単価
            txtTENPO_AVERAGE_4.Text = Format(0, "###,###,##0")
        Else
            '平均客単価
            txtTENPO_AVERAGE_4.Text = Format(CType(txtTENPO_KINGAKU_4.Text, Decimal) / CType(txtTENPO_DAYS_4.Text, Decimal), "###,###,##0")
        End If

        ' This restarts the shading counter, so the first detail row after each store footer is
        ' shaded again.
        mintShadeCnt = 0

    End Sub

End Class
