Imports System.Drawing.Printing

Namespace cntHeadPanel
    ''' <summary>
    ''' ヘッダーパネル：(0) タイトル、(1)(2) 右、(3)..(8) 左の見出しと値の３組、(11) プリンター
    ''' </summary>
    Public Class cntHeadPanel
        Inherits UserControl
        Public mcntHP_NAME(11) As String
        Private ReadOnly mlbl(11) As Label

        Public Sub New()
            Dock = DockStyle.Top
            Height = 100
            BackColor = Color.FromArgb(0, 64, 128)
            ForeColor = Color.White
            ' Entries 9 and 10 are empty rectangles, so their labels are created hidden and
            ' mcntHP_NAME(9) and (10) never show.
            Dim rect() As Rectangle = {New Rectangle(300, 8, 420, 36), New Rectangle(760, 8, 240, 20), New Rectangle(760, 30, 240, 20),
                                       New Rectangle(8, 54, 80, 20), New Rectangle(88, 54, 100, 20), New Rectangle(196, 54, 80, 20),
                                       New Rectangle(276, 54, 100, 20), New Rectangle(384, 54, 80, 20), New Rectangle(464, 54, 100, 20),
                                       Rectangle.Empty, Rectangle.Empty, New Rectangle(600, 76, 400, 20)}
            For i As Integer = 0 To 11
                mlbl(i) = New Label With {.Bounds = rect(i), .Visible = Not rect(i).IsEmpty}
                Controls.Add(mlbl(i))
            Next
            mlbl(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
            mlbl(0).TextAlign = ContentAlignment.MiddleCenter
            mlbl(11).TextAlign = ContentAlignment.MiddleRight
        End Sub

        Public Sub mcntHP_Init()
            For i As Integer = 0 To 11
                mcntHP_NAME(i) = ""
            Next
            ' A new PrinterSettings names the system's default printer. Label 11 shows that name
            ' unless the caller replaces the entry before mcntHP_Disp.
            mcntHP_NAME(11) = New PrinterSettings().PrinterName
        End Sub

        ''' <summary>
        ''' Nothing reaches the labels until this runs, so callers fill mcntHP_NAME after
        ''' mcntHP_Init and then call it.
        ''' </summary>
        Public Sub mcntHP_Disp()
            For i As Integer = 0 To 11
                mlbl(i).Text = mcntHP_NAME(i)
            Next
        End Sub
    End Class
End Namespace
