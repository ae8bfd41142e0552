Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.NLEシーン切り替えツール.Form1
        End Sub
    End Class
End Namespace
