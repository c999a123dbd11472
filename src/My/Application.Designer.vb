Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UpdaterUsos.Main
        End Sub
    End Class
End Namespace
