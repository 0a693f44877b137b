Module Sesion
    ''' <summary>Signs in with EvvaRia's login dialog as soon as it opens.</summary>
    Sub Responde(ByVal Usuario As String, ByVal Clave As String)
        AlAbrir(Of EvvaRia.FORM_Login)(Sub(Dialogo)
                                           Dialogo.TEXTBOX_Usuario.Text = Usuario
                                           Dialogo.TEXTBOX_Contraseña.Text = Clave
                                           Dialogo.BOTON_IniciarSesion.PerformClick()
                                       End Sub)
    End Sub
End Module
