Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FinderBot.MainForm
        End Sub
    End Class
End Namespace
