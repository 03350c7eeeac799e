Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SubnotatioSolvavoPDF.frmSolvavo
        End Sub
    End Class
End Namespace
