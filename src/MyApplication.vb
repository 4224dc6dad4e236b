Namespace My
    ' The application framework's start: frmMain is the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PrjBrowseW.frmMain
        End Sub
    End Class
End Namespace
