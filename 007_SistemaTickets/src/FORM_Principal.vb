''' <summary>
''' Main ticket window: on load it checks directories, records the app version, handles the command
''' line, runs the updater, logs in and checks tables, then loads the ticket list into the grid and
''' starts both timers. Each later reload goes through LoadTickets, which fills the shared
''' ConsultaTickets that the grid is bound to again. A filter change or the refresh timer reloads
''' the list. The sync button and the sync timer each call Sincronizar, and so does saving a new
''' request.
''' </summary>
Public Class FORM_Principal

#Region "Procedimientos Privados"

    ''' <summary>
    ''' Filters on the field chosen in the combo and the text typed in the box.
    ''' </summary>
    Public Sub RefrescarDataGrid()

        Call LoadTickets(COMBO_CampoFiltro.Text, TEXTBOX_Filtro.Text)
        DATAGRID_Solicitudes.DataSource = ConsultaTickets

    End Sub

#End Region

    Private Sub FORM_Principal_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ValidaDirectorios()

        Dim ActualizaSistema As New EvvaRia.VersionEBS
        ActualizaSistema.VersionApp(VersionActual, AppId)

        Call CheckCommand()

        ActualizaSistema.ActualizaSistema("http://actualizaciones.example/apps/" & AppId, AppId, "Actualizador", False)

        Call Login()

        Call ValidaTablas()

        Call LoadTickets(COMBO_CampoFiltro.Text, TEXTBOX_Filtro.Text)

        DATAGRID_Solicitudes.DataSource = ConsultaTickets

        TIMER_Refresh.Start()
        TIMER_Sincronizar.Start()

    End Sub

    Private Sub DATAGRID_Solicitudes_DataBindingComplete(sender As System.Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DATAGRID_Solicitudes.DataBindingComplete

        ' Each reload binds a new table and the grid makes its columns again.
        Try
            DATAGRID_Solicitudes.Columns.Item("RowId").Visible = False

            DATAGRID_Solicitudes.Columns.Item("NumTicket").Width = 65
            DATAGRID_Solicitudes.Columns.Item("Descripcion").Width = 350
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' End stops the whole process at once, without the normal closing events of open forms.
    ''' </summary>
    Private Sub BOTON_Salir_Click(sender As System.Object, e As System.EventArgs) Handles BOTON_Salir.Click
        End
    End Sub

    Private Sub BOTON_Nueva_Click(sender As System.Object, e As System.EventArgs) Handles BOTON_Nueva.Click

        Dim FormNuevo As New FORM_NuevaSolicitud
        ' Both timers keep ticking while this dialog is open.
        FormNuevo.ShowDialog()

        ' The filter is cleared, so the list shows every ticket, the new one among them.
        TEXTBOX_Filtro.Text = ""
        ' Clearing the box may already reload through TextChanged. This call reloads anyway, with
        ' an empty filter.
        Call LoadTickets(COMBO_CampoFiltro.Text, "")

        DATAGRID_Solicitudes.DataSource = ConsultaTickets

        Call Sincronizar()

    End Sub

    Private Sub TEXTBOX_Filtro_TextChanged(sender As System.Object, e As System.EventArgs) Handles TEXTBOX_Filtro.TextChanged

        RefrescarDataGrid()

    End Sub

    Private Sub BOTON_Sincronizar_Click(sender As System.Object, e As System.EventArgs) Handles BOTON_Sincronizar.Click

        Call Sincronizar()

    End Sub

    Private Sub TIMER_Refresh_Tick(sender As System.Object, e As System.EventArgs) Handles TIMER_Refresh.Tick

        RefrescarDataGrid()

    End Sub

    Private Sub TIMER_Sincronizar_Tick(sender As System.Object, e As System.EventArgs) Handles TIMER_Sincronizar.Tick

        Call Sincronizar()

    End Sub

End Class
