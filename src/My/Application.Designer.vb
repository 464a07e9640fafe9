Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_RALMEBEX2OPT_Offline.Form1
        End Sub
    End Class
End Namespace
