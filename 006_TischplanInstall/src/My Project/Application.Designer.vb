Namespace My
    ' The application framework's start form (MyType WindowsForms).
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TischplanInstall.frmHauptmaske
        End Sub
    End Class
End Namespace
