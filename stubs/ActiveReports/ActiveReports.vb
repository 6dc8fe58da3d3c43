' Stand-in for DataDynamics.ActiveReports, a report engine (a renderer) that this machine cannot
' have. It is a plain one: it reads a layout of sections and controls from an embedded XML
' resource, fetches the rows of an unbound report, binds the controls, breaks groups with their
' subtotals, places the sections on A4 pages and draws them for the screen, the printer and PDF.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Xml.Linq

Namespace DataDynamics.ActiveReports

    Public Class Field
        Public Property Value As Object
    End Class

    Public Class FieldCollection
        Inherits Dictionary(Of String, Field)
        Public Overloads Sub Add(ByVal strName As String)
            Item(strName) = New Field
        End Sub
    End Class

    Public MustInherit Class ARControl
        Public Name As String
        Public Bounds As RectangleF
        Public Visible As Boolean = True
        Public Text As String = ""
        Public DataField As String
        Public OutputFormat As String
        Public Summary As String             '   SubTotal, PageNumber, PageCount
        Public FontSize As Single = 9
        Public Bold As Boolean
        Public Alignment As StringAlignment = StringAlignment.Near
    End Class
    Public Class Label : Inherits ARControl : End Class
    Public Class TextBox : Inherits ARControl : End Class
    Public Class Line : Inherits ARControl : End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public Visible As Boolean = True
        Public BackColor As Color = Color.Empty
        Public DataField As String           '   GroupHeader: the field it groups on
        Public Repeat As Boolean             '   GroupHeader: printed again at the top of each page
        Public ReadOnly Controls As New List(Of ARControl)
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Friend Sub OnFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class
    Public Class ReportHeader : Inherits Section : End Class
    Public Class PageHeader : Inherits Section : End Class
    Public Class GroupHeader : Inherits Section : End Class
    Public Class GroupFooter : Inherits Section : End Class
    Public Class PageFooter : Inherits Section : End Class
    Public Class ReportFooter : Inherits Section : End Class
    Public Class Detail
        Inherits Section
        Friend ReadOnly Bookmarks As New List(Of String)
        Public Sub AddBookmark(ByVal strText As String)
            Bookmarks.Add(strText)
        End Sub
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Sections As New Dictionary(Of String, Section)
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document.Document

        Private ReadOnly mlstSections As New List(Of Section)
        Private mintMargin As Integer
        Private mpage As Document.Page
        Private msngY As Single
        Private mrow As Dictionary(Of String, Object)
        Private mlstOpen As New List(Of GroupHeader)     '   headers printed for the rows now running

        Public Sub LoadLayout(ByVal t As Type, ByVal strResource As String)
            Dim xRoot As XElement = XDocument.Load(t.Assembly.GetManifestResourceStream(strResource)).Root
            mintMargin = CInt(xRoot.@Margin)
            ' Pages here are A4 only, portrait or landscape, with one margin on all four sides.
            ' ActiveReports takes the paper size and each margin from the report's page settings.
            If CBool(xRoot.@Landscape) Then Document.PageSize = New Size(1169, 827)
            For Each xSec As XElement In xRoot.Elements("Section")
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType(GetType(Section).Namespace & "." & xSec.@Type)), Section)
                sec.Name = xSec.@Name
                sec.Height = Single.Parse(xSec.@Height, CultureInfo.InvariantCulture)
                sec.DataField = xSec.@DataField
                sec.Repeat = xSec.@Repeat = "True"
                For Each xCtl As XElement In xSec.Elements()
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType(GetType(Section).Namespace & "." & xCtl.Name.LocalName)), ARControl)
                    ctl.Name = xCtl.@Name
                    ctl.Bounds = New RectangleF(CSng(xCtl.@Left), CSng(xCtl.@Top), CSng(xCtl.@Width), CSng(xCtl.@Height))
                    ctl.Visible = xCtl.@Visible <> "False"
                    ctl.Text = If(xCtl.@Text, "")
                    ctl.DataField = xCtl.@DataField
                    ctl.OutputFormat = xCtl.@OutputFormat
                    ctl.Summary = xCtl.@Summary
                    If xCtl.@FontSize IsNot Nothing Then ctl.FontSize = CSng(xCtl.@FontSize)
                    ctl.Bold = xCtl.@Bold = "True"
                    If xCtl.@Alignment = "Center" Then ctl.Alignment = StringAlignment.Center
                    If xCtl.@Alignment = "Right" Then ctl.Alignment = StringAlignment.Far
                    sec.Controls.Add(ctl)
                Next
                Sections(sec.Name) = sec
                mlstSections.Add(sec)
            Next
        End Sub

        ''' <summary>DataInitialize, then FetchData row by row until EOF, laying the pages out.</summary>
        Public Sub Run()
            Dim lstHeaders As List(Of GroupHeader) = mlstSections.OfType(Of GroupHeader)().ToList()
            Dim lstFooters As List(Of GroupFooter) = mlstSections.OfType(Of GroupFooter)().Reverse().ToList()
            Dim sums(lstHeaders.Count - 1) As Dictionary(Of String, Decimal)
            Dim prev As Dictionary(Of String, Object) = Nothing
            Document.Pages.Clear()
            mpage = Nothing
            ' This stub raises only DataInitialize and FetchData, plus Format on each section.
            ' ActiveReports also raises ReportStart, ReportEnd, BeforePrint and AfterPrint.
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            ' First() throws here if the layout lacks a ReportHeader, PageHeader, Detail,
            ' PageFooter or ReportFooter, whereas ActiveReports lets a report drop its header and
            ' footer pairs.
            subEmit(mlstSections.OfType(Of ReportHeader)().First(), Nothing)
            Do
                Dim eArgs As New FetchEventArgs
                RaiseEvent FetchData(Me, eArgs)
                If eArgs.EOF Then Exit Do
                Dim row As Dictionary(Of String, Object) = Fields.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.Value)
                Dim intLevel As Integer = 0
                If prev IsNot Nothing Then
                    intLevel = lstHeaders.FindIndex(Function(h) Not String.IsNullOrEmpty(h.DataField) AndAlso Not Equals(prev(h.DataField), row(h.DataField)))
                    If intLevel < 0 Then intLevel = lstHeaders.Count
                    subFooters(lstHeaders, lstFooters, sums, intLevel, prev)
                End If
                mrow = row
                For k As Integer = intLevel To lstHeaders.Count - 1
                    sums(k) = New Dictionary(Of String, Decimal)
                    subEmit(lstHeaders(k), Nothing)
                    mlstOpen.Add(lstHeaders(k))
                Next
                subEmit(mlstSections.OfType(Of Detail)().First(), Nothing)
                For Each dic As Dictionary(Of String, Decimal) In sums
                    For Each kv As KeyValuePair(Of String, Object) In mrow
                        Dim dec As Decimal
                        If kv.Value IsNot Nothing AndAlso Decimal.TryParse(kv.Value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, dec) Then
                            dic(kv.Key) = If(dic.ContainsKey(kv.Key), dic(kv.Key), 0D) + dec
                        End If
                    Next
                Next
                prev = mrow
            Loop
            If prev IsNot Nothing Then subFooters(lstHeaders, lstFooters, sums, 0, prev)
            subEmit(mlstSections.OfType(Of ReportFooter)().First(), Nothing)
            If mpage IsNot Nothing Then subEmit(mlstSections.OfType(Of PageFooter)().First(), Nothing, msngY)
            For Each pg As Document.Page In Document.Pages
                For Each item As Document.PageItem In pg.Items.Where(Function(it) it.PageCount)
                    item.Text = CStr(Document.Pages.Count)
                Next
            Next
        End Sub

        Private Sub subFooters(ByVal lstHeaders As List(Of GroupHeader), ByVal lstFooters As List(Of GroupFooter),
                               ByVal sums() As Dictionary(Of String, Decimal), ByVal intLevel As Integer, ByVal row As Dictionary(Of String, Object))
            mrow = row
            For k As Integer = lstHeaders.Count - 1 To intLevel Step -1
                mlstOpen.Remove(lstHeaders(k))
                If k < lstFooters.Count Then subEmit(lstFooters(k), sums(k))
            Next
        End Sub

        '   バインド → Format → 配置。非表示のセクションは飛ばす
        Private Sub subEmit(ByVal sec As Section, ByVal sums As Dictionary(Of String, Decimal), Optional ByVal sngY As Single = -1)
            If Not sec.Visible Then Return
            For Each ctl As ARControl In sec.Controls.Where(Function(c) Not String.IsNullOrEmpty(c.DataField))
                Dim obj As Object = Nothing
                ' A SubTotal here is always the sum of the field over the group's rows. The
                ' SummaryFunc of an ActiveReports text box, such as average or count, has no
                ' counterpart.
                If ctl.Summary = "SubTotal" Then
                    obj = If(sums IsNot Nothing AndAlso sums.ContainsKey(ctl.DataField), sums(ctl.DataField), 0D)
                ElseIf mrow IsNot Nothing AndAlso mrow.ContainsKey(ctl.DataField) Then
                    obj = mrow(ctl.DataField)
                End If
                Dim dec As Decimal
                If Not String.IsNullOrEmpty(ctl.OutputFormat) AndAlso obj IsNot Nothing AndAlso Decimal.TryParse(obj.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, dec) Then
                    ctl.Text = dec.ToString(ctl.OutputFormat)
                Else
                    ctl.Text = If(obj Is Nothing, "", obj.ToString())
                End If
            Next
            sec.OnFormat()
            If Not sec.Visible Then Return
            If sngY < 0 Then
                If mpage Is Nothing OrElse msngY + sec.Height > Document.PageSize.Height - mintMargin - mlstSections.OfType(Of PageFooter)().First().Height Then subNewPage()
                sngY = msngY
                msngY += sec.Height
            End If
            If Not sec.BackColor.IsEmpty Then mpage.Items.Add(New Document.PageItem With {.Kind = 0, .Bounds = New RectangleF(mintMargin, sngY, Document.PageSize.Width - 2 * mintMargin, sec.Height), .Color = sec.BackColor})
            For Each ctl As ARControl In sec.Controls.Where(Function(c) c.Visible)
                Dim item As New Document.PageItem With {.Kind = If(TypeOf ctl Is Line, 2, 1), .Text = ctl.Text, .FontSize = ctl.FontSize, .Bold = ctl.Bold,
                                                        .Alignment = ctl.Alignment, .Color = Color.Black, .PageCount = ctl.Summary = "PageCount"}
                item.Bounds = New RectangleF(ctl.Bounds.X, ctl.Bounds.Y + sngY, ctl.Bounds.Width, ctl.Bounds.Height)
                If ctl.Summary = "PageNumber" Then item.Text = CStr(Document.Pages.Count)
                mpage.Items.Add(item)
            Next
            If TypeOf sec Is Detail Then
                mpage.Bookmarks.AddRange(CType(sec, Detail).Bookmarks)
                CType(sec, Detail).Bookmarks.Clear()
            End If
        End Sub

        Private Sub subNewPage()
            If mpage IsNot Nothing Then subEmit(mlstSections.OfType(Of PageFooter)().First(), Nothing, Document.PageSize.Height - mintMargin - mlstSections.OfType(Of PageFooter)().First().Height)
            mpage = New Document.Page
            Document.Pages.Add(mpage)
            msngY = mintMargin
            subEmit(mlstSections.OfType(Of PageHeader)().First(), Nothing)
            For Each hdr As GroupHeader In mlstOpen.Where(Function(h) h.Repeat).ToList()
                subEmit(hdr, Nothing)
            Next
        End Sub
    End Class

End Namespace
