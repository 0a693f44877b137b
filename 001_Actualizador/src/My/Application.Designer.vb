Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Actualizador.FORM_Espere
        End Sub
    End Class
End Namespace
