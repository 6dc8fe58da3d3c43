Imports System.Data.OracleClient

Namespace Frm集計明細
    ''' <summary>
    ''' 集計明細：表示されている間に URTZM を gPara基本 の条件とグループで集計し、gudtOutTable_1 へ
    ''' 置いて閉じる。グループ列は G＋項目名、販売数量・金額は URIALL_KOSU / URIALL_URKEI。
    ''' </summary>
    Public Class mFrm集計明細
        Inherits Form

        Public Structure 基本項目
            ''' <summary>
            ''' Items are grouped in ascending intGroup order; the value only decides the order, so
            ''' 0 and 5 behave like 0 and 1.
            ''' </summary>
            Public intGroup As Integer          '   グループの順 (0 から)、C_グループ無し = 無し
            Public blnWhereFlag As Boolean
            Public lngFrom As Long
            Public lngTo As Long
        End Structure
        Public Structure 明細項目
            Public blnGetFlag As Boolean
        End Structure
        Public Structure 取得項目
            Public blnGetFlag As Boolean
        End Structure
        Public Structure ソート項目
            Public intSort As Integer
        End Structure
        Public Structure ヒント項目
            Public strHinto As String
        End Structure

        Private Const C_グループ無し As Integer = -1
        ''' <summary>
        ''' This is the index in gPara取得 whose flag adds the summed quantity and amount columns.
        ''' </summary>
        Private Const C_販売数量金額 As Integer = 51

        '   基本項目の番号ごとの URTZM の列と、グループ列の名前 (G＋名前)
        Private Shared ReadOnly mstr列() As String = {"", "S_DATE", "", "TENPO", "DBNRI", "BUNRI", "BUMON", "SIIRE", "MAKER", "CLASS",
                                                      "SYOHN", "TANTO", "TOKUI", "", "", "REPORT", "", "", "", "ITAKU", "REGI"}
        Private Shared ReadOnly mstr名前() As String = {"", "DATE", "", "TENPO", "DBNRI", "BUNRI", "BUMON", "SIIRE", "MAKER", "CLASS",
                                                       "SYOHN", "TANTO", "TOKUI", "", "", "REPORT", "", "", "", "ITAKU", "REGI"}

        Public gcnnMate As OracleConnection
        Public gintDataTableNo As Integer
        Public gintBaraType As Integer          '   0:基本印刷, 1:商品バラ印刷
        Public gblnFrmDisp As Boolean
        Public gintTanaDate As Integer
        Public gPara基本(20) As 基本項目
        Public gPara明細(12) As 明細項目
        Public gPara取得(C_販売数量金額) As 取得項目
        Public gParaヒント(5) As ヒント項目
        Public gudtOutTable_1 As New DataTable

        Public Sub New()
            Text = "集計中"
            ClientSize = New Size(240, 40)
            StartPosition = FormStartPosition.CenterScreen
            ControlBox = False
        End Sub

        Public Sub subPara_new()
            ' Every intGroup is reset to -1, because the Integer default 0 would put each item
            ' into the grouping.
            ReDim gPara基本(20), gPara明細(12), gPara取得(C_販売数量金額), gParaヒント(5)
            For i As Integer = 0 To 20
                gPara基本(i).intGroup = C_グループ無し
            Next
        End Sub

        '   表示されるたびに集計して閉じる。Mono は別のモーダル画面がアクティブな間の Close を無視するため、
        '   DialogResult で ShowDialog を終える
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            ' BeginInvoke runs the query only after the visibility change has finished, so it runs
            ' once for each time the form is shown.
            If Visible Then BeginInvoke(New MethodInvoker(Sub()
                                                               sub集計()
                                                               DialogResult = DialogResult.OK
                                                           End Sub))
        End Sub

        Private Sub sub集計()
            Dim lst列 As New List(Of String)
            Dim lstSelect As New List(Of String)
            ' With item 3 at intGroup 0 and item 1 at 1, the SELECT and the GROUP BY both list
            ' TENPO, then S_DATE.
            For Each i As Integer In Enumerable.Range(0, 21).Where(Function(n) gPara基本(n).intGroup <> C_グループ無し).OrderBy(Function(n) gPara基本(n).intGroup)
                lst列.Add(mstr列(i))
                lstSelect.Add(mstr列(i) & " AS ""G" & mstr名前(i) & """")
            Next
            If gPara取得(C_販売数量金額).blnGetFlag Then
                lstSelect.Add("SUM(KOSU) AS ""URIALL_KOSU""")
                lstSelect.Add("SUM(URKEI) AS ""URIALL_URKEI""")
            End If
            ' The hint text from gParaヒント(4) is placed directly after SELECT, before the first
            ' column.
            Dim strSQL As String = "SELECT " & gParaヒント(4).strHinto & String.Join(", ", lstSelect) &
                                   " FROM URTZM WHERE KAISYA = :kaisya AND DELDATE = 0"
            Dim cmd As New OracleCommand
            cmd.Parameters.AddWithValue("kaisya", gintIni会社)
            For i As Integer = 0 To 20
                If gPara基本(i).blnWhereFlag AndAlso mstr列(i) <> "" Then
                    ' The parameter names carry the item index, so item 3 adds TENPO BETWEEN
                    ' :from3 AND :to3, with both ends included.
                    strSQL &= " AND " & mstr列(i) & " BETWEEN :from" & i & " AND :to" & i
                    cmd.Parameters.AddWithValue("from" & i, gPara基本(i).lngFrom)
                    cmd.Parameters.AddWithValue("to" & i, gPara基本(i).lngTo)
                End If
            Next
            ' With no group columns there is no GROUP BY, and the sums return one row covering
            ' every matching line.
            If lst列.Count > 0 Then strSQL &= " GROUP BY " & String.Join(", ", lst列)
            gudtOutTable_1 = New DataTable
            Try
                cmd.CommandText = strSQL
                cmd.Connection = gcnnMate
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    gudtOutTable_1.Load(rdr)
                End Using
            Catch ex As Exception
                ' On any failure the SQL is logged and the table is left empty, so callers get no
                ' rows instead of an exception.
                gobjCommDB.psbログ出力ERR("," & gstrPGMID, strSQL)
                gudtOutTable_1 = New DataTable
            End Try
        End Sub
    End Class
End Namespace
