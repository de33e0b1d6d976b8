Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DSVGA_SW.frmMain
        End Sub
    End Class
End Namespace
