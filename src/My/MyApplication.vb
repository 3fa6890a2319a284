Namespace My
    ' Application framework settings: frmMain is the startup form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UniSettle4.frmMain
        End Sub
    End Class
End Namespace
