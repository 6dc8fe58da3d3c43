Namespace cntFkeyPanel
    ''' <summary>
    ''' ファンクションキーパネル：キー 1..12 と 13..24 (Shift) のボタン、メッセージ行、進捗バー
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl
        ''' <summary>
        ''' These arrays run 0..24, but only 1..24 reach the buttons; index 0 is cleared by
        ''' mcntFP_Init and never drawn.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        Public mcntFPintPbar(1) As Integer              '   (0) 最大値, (1) 現在値
        Public Event FkeyClick(ByVal intKey As Integer)

        Private ReadOnly mbtn(24) As Button
        Private ReadOnly mlblMsg As New Label With {.Bounds = New Rectangle(4, 4, 700, 20)}
        Private ReadOnly mpbr As New ProgressBar With {.Bounds = New Rectangle(712, 4, 280, 18)}

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 120
            Controls.Add(mlblMsg)
            Controls.Add(mpbr)
            For i As Integer = 1 To 24
                ' Keys 1..12 fill the first row and 13..24 the second. Key 14 gets column 13 Mod
                ' 12 = 1, so x = 4 + 83 = 87, and row 13 \ 12 = 1, so y = 28 + 44 = 72.
                mbtn(i) = New Button With {.Bounds = New Rectangle(4 + ((i - 1) Mod 12) * 83, 28 + ((i - 1) \ 12) * 44, 80, 42),
                                           .Tag = i, .CausesValidation = False, .TabStop = False}
                ' Each button's Tag holds its key number, so this one handler raises FkeyClick
                ' with 1..24. Because CausesValidation is off, a click does not validate the
                ' focused control first.
                AddHandler mbtn(i).Click, Sub(sender, e) RaiseEvent FkeyClick(CInt(CType(sender, Button).Tag))
                Controls.Add(mbtn(i))
            Next
            ' This only resets the arrays. The buttons stay blank and enabled until
            ' cntsubFP_Disp(1) copies the arrays onto them.
            mcntFP_Init()
        End Sub

        Public Sub mcntFP_Init()
            For i As Integer = 0 To 24
                mcntFPintF_FUNC(i) = False
                mcntFPstrL_NAME(i) = ""
                mcntFPstrB_NAME(i) = ""
                mcntFPcolBColor(i) = SystemColors.Control
                mcntFPcolFColor(i) = Color.Black
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        '   1：キー、5：メッセージ、6：進捗
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1
                    For i As Integer = 1 To 24
                        mbtn(i).Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                        mbtn(i).BackColor = mcntFPcolBColor(i)
                        mbtn(i).ForeColor = mcntFPcolFColor(i)
                        mbtn(i).Enabled = mcntFPintF_FUNC(i)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' Maximum is set before Value, and Value is clamped into 0..Maximum. A current
                    ' value of 15 against a maximum of 10 shows 10, and a negative maximum becomes
                    ' 0.
                    mpbr.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbr.Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mpbr.Maximum))
            End Select
        End Sub
    End Class
End Namespace
