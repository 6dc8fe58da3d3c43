' Stand-in for DataDynamics.ActiveReports (see ActiveReports.vb): the laid-out pages, drawn the same
' way on the screen (Viewer), on the printer and into a PDF file (through PDFsharp).
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace DataDynamics.ActiveReports.Document

    Public Class PageItem
        Public Kind As Integer                  '   0 塗り, 1 文字, 2 線
        Public Bounds As RectangleF
        Public Text As String
        Public FontSize As Single
        Public Bold As Boolean
        Public Alignment As StringAlignment
        Public Color As Color
        Public PageCount As Boolean
    End Class

    Public Class Page
        Public ReadOnly Items As New List(Of PageItem)
        Public ReadOnly Bookmarks As New List(Of String)

        ''' <summary>Draws the page in units of 1/100 inch, times sngScale.</summary>
        Public Sub Draw(ByVal g As Graphics, ByVal size As Size, ByVal sngScale As Single)
            g.ScaleTransform(sngScale, sngScale)
            g.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height)
            Using fmt As New StringFormat(StringFormatFlags.NoWrap)
                fmt.LineAlignment = StringAlignment.Center
                For Each item As PageItem In Items
                    Select Case item.Kind
                        Case 0
                            Using br As New SolidBrush(item.Color)
                                g.FillRectangle(br, item.Bounds)
                            End Using
                        Case 1
                            fmt.Alignment = item.Alignment
                            ' Every text is drawn in MS Gothic on one line, centred vertically,
                            ' whatever the layout holds; ActiveReports draws each control in its
                            ' own font.
                            Using fnt As New Font("MS Gothic", item.FontSize, If(item.Bold, FontStyle.Bold, FontStyle.Regular))
                                g.DrawString(item.Text, fnt, Brushes.Black, item.Bounds, fmt)
                            End Using
                        Case 2
                            g.DrawLine(Pens.Black, item.Bounds.Left, item.Bounds.Top, item.Bounds.Right, item.Bounds.Bottom)
                    End Select
                Next
            End Using
            g.ResetTransform()
        End Sub

        Public Function ToBitmap(ByVal size As Size, ByVal sngScale As Single) As Bitmap
            ' At scale 2, as Print and ExportPdf use, an 827 × 1169 page becomes a 1654 × 2338
            ' bitmap, about 200 dots per inch. ActiveReports sends text and lines to the printer
            ' and to PDF as vectors instead.
            Dim bmp As New Bitmap(CInt(size.Width * sngScale), CInt(size.Height * sngScale))
            Using g As Graphics = Graphics.FromImage(bmp)
                Draw(g, size, sngScale)
            End Using
            Return bmp
        End Function
    End Class

    Public Class Document
        Public PageSize As New Size(827, 1169)
        Public ReadOnly Pages As New List(Of Page)

        '   プリンターへ（空はデフォルトプリンター）、A4横、ダイアログ無し。文字は画像にして送る
        Public Sub Print(ByVal strPrinter As String)
            Using doc As New PrintDocument
                If Not String.IsNullOrEmpty(strPrinter) Then doc.PrinterSettings.PrinterName = strPrinter
                doc.DefaultPageSettings.Landscape = PageSize.Width > PageSize.Height
                For Each ps As PaperSize In doc.PrinterSettings.PaperSizes
                    If ps.Kind = PaperKind.A4 Then doc.DefaultPageSettings.PaperSize = ps
                Next
                Dim intPage As Integer = 0
                AddHandler doc.PrintPage, Sub(sender, e)
                                              Using bmp As Bitmap = Pages(intPage).ToBitmap(PageSize, 2)
                                                  e.Graphics.DrawImage(bmp, 0, 0, PageSize.Width, PageSize.Height)
                                              End Using
                                              intPage += 1
                                              e.HasMorePages = intPage < Pages.Count
                                          End Sub
                doc.Print()
            End Using
        End Sub

        '   各ページを画像として PDF へ
        Public Sub ExportPdf(ByVal strFile As String)
            Using pdf As New PdfDocument
                For Each pg As Page In Pages
                    Dim pdfPage As PdfPage = pdf.AddPage()
                    pdfPage.Width = XUnit.FromInch(PageSize.Width / 100.0)
                    pdfPage.Height = XUnit.FromInch(PageSize.Height / 100.0)
                    Using bmp As Bitmap = pg.ToBitmap(PageSize, 2), stream As New MemoryStream
                        bmp.Save(stream, Imaging.ImageFormat.Png)
                        stream.Position = 0
                        Using gfx As XGraphics = XGraphics.FromPdfPage(pdfPage), img As XImage = XImage.FromStream(stream)
                            gfx.DrawImage(img, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point)
                        End Using
                    End Using
                Next
                pdf.Save(strFile)
            End Using
        End Sub
    End Class

    ''' <summary>Shows the pages one at a time, fitted to the control; PageUp and PageDown turn them.</summary>
    Public Class Viewer
        Inherits Control
        Private mdoc As Document
        Private PageIndex As Integer

        Public Sub New()
            DoubleBuffered = True
            SetStyle(ControlStyles.Selectable, True)
        End Sub

        Public Property Document As Document
            Get
                Return mdoc
            End Get
            Set(value As Document)
                mdoc = value
                PageIndex = 0
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Only PageUp and PageDown act here, while the ActiveReports viewer also offers a toolbar,
        ''' zoom and printing from the screen.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If mdoc Is Nothing Then Return
            If e.KeyCode = Keys.PageDown Then PageIndex = Math.Min(PageIndex + 1, mdoc.Pages.Count - 1)
            If e.KeyCode = Keys.PageUp Then PageIndex = Math.Max(PageIndex - 1, 0)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(Color.Gray)
            If mdoc Is Nothing OrElse mdoc.Pages.Count = 0 Then Return
            Dim sngScale As Single = Math.Min(ClientSize.Width / CSng(mdoc.PageSize.Width), ClientSize.Height / CSng(mdoc.PageSize.Height))
            mdoc.Pages(PageIndex).Draw(e.Graphics, mdoc.PageSize, sngScale)
            e.Graphics.DrawString((PageIndex + 1) & " / " & mdoc.Pages.Count, Font, Brushes.Blue, 4, 4)
        End Sub
    End Class

End Namespace
