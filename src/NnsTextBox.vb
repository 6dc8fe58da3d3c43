Namespace NnsTextBox
    ''' <summary>入力項目のテキストボックス</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace
