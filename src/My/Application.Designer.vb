Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.bsbReader.frmMain
        End Sub
    End Class
End Namespace
