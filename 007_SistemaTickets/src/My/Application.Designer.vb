Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SistemaTickets.FORM_Principal
        End Sub
    End Class
End Namespace
