''' <summary>
''' Collects a new ticket: on load it shows the current user as requester and binds the department
''' and priority lists, and on send it passes the entered values with status "PENDIENTE" to
''' ObjetosPublicos.InsertarTicket, then closes.
''' </summary>
Public Class FORM_NuevaSolicitud
    Dim TicketId As Integer = 0
    Private Sub FORM_NuevaSolicitud_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load


        TEXTBOX_Solicitante.Text = ObjetosPublicos.UsuarioPublico.UserName
        ObjetosPublicos.LoadDepartamentos()
        ObjetosPublicos.LoadPrioridades()
        COMBOBOX_Departamento.DataSource = ObjetosPublicos.ConsultaDepartamentos
        ' Each item shows its "VALOR" field, and that displayed text is what gets sent.
        COMBOBOX_Departamento.DisplayMember = "VALOR"
        COMBOBOX_Prioridad.DataSource = ObjetosPublicos.ConsultaPrioridades
        COMBOBOX_Prioridad.DisplayMember = "VALOR"

    End Sub

    Private Sub BOTON_Enviar_Click(sender As System.Object, e As System.EventArgs) Handles BOTON_Enviar.Click

        ' The logged-in name and the editable requester text are both sent, so they can differ.
        TicketId = ObjetosPublicos.InsertarTicket(DATE_Fecha.Value, ObjetosPublicos.UsuarioPublico.UserName, _
                                         TEXTBOX_Solicitante.Text, _
                                         COMBOBOX_Departamento.Text, _
                                         TEXTBOX_Descripcion.Text, _
                                         COMBOBOX_Prioridad.Text, "PENDIENTE")

        ' Closes without checking the returned id.
        Me.Close()


    End Sub

    Private Sub BOTON_Salir_Click(sender As System.Object, e As System.EventArgs) Handles BOTON_Salir.Click
        Me.Close()
    End Sub
End Class
