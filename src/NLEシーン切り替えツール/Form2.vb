' Closes the scene rename dialog when its button is clicked, then writes the text of TextBox1 to
' TextBox12 as twelve lines to scenename.cfg in the application directory. The file is encoded as
' Shift_JIS and overwritten on each save.
Imports System.IO

Namespace NLEシーン切り替えツール
Public Class Form2

    Private Function GetTextBox(ByVal index As Integer) As TextBox
        Return CType(Me.Controls.Item("TextBox" & index.ToString), TextBox)
    End Function

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "シーン名称変更"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()

        Dim sr As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\scenename.cfg", False, System.Text.Encoding.GetEncoding("shift_jis"))

        Dim i As Integer
        For i = 1 To 12
            sr.WriteLine(GetTextBox(i).Text)
        Next
        sr.Close()
    End Sub
End Class
End Namespace
