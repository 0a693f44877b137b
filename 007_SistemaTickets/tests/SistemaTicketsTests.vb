Imports System.Diagnostics
Imports System.IO
Imports EvvaRia

''' <summary>
''' Each scenario runs in a separate process started in a copy of this output folder, which holds the
''' program, EvvaRia, 003 and their templates, as the program's own folder.
''' </summary>
Public Class SistemaTicketsTests
    ''' <summary>
    ''' Copies the whole test output folder into a new temporary folder. The scenario process then
    ''' starts from that copy, so Application.StartupPath, and with it RutaData and
    ''' RutaDataTemplate, point inside it, and each test gets its own TICKETS.ebsdb.
    ''' </summary>
    Shared Function Instalacion() As String
        Dim Carpeta As String = CarpetaNueva()
        Copia(Salida, Carpeta)
        Return Carpeta
    End Function

    ''' <summary>The local tickets file with two saved tickets, as the program creates it.</summary>
    Shared Sub DosTickets()
        ' Signs in with AccesoEBS.Login(user, password) without a dialog because ValidaTablas and
        ' InsertarTicket need UsuarioPublico.UserName. The two inserts get NumTicket 1 (MAX over
        ' the empty table is DBNull) and then 2 (1 + 1).
        ValidaDirectorios()
        UsuarioPublico = New AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate).Login("Admin", "Admin2014")
        ValidaTablas()
        InsertarTicket(#12/1/2026#, "Admin", "ana", "SISTEMAS", "La impresora no imprime", "ALTA", "PENDIENTE")
        InsertarTicket(#12/2/2026#, "Admin", "luis", "VENTAS", "Sin correo", "MEDIA", "PENDIENTE")
        ' Cleared so that the UserName check in Inicio can only pass if the form's own sign-in
        ' sets UsuarioPublico again.
        UsuarioPublico = Nothing
    End Sub

    ''' <summary>Starts the main form as the program does, signing in as Admin.</summary>
    Shared Function Abre() As FORM_Principal
        Dim Forma As New FORM_Principal
        ' The answer is given before Show, since Show is where the form asks for the sign-in.
        Responde("Admin", "Admin2014")
        Forma.Show()
        Return Forma
    End Function

    ''' <summary>The tickets the grid shows.</summary>
    Shared Function Filas(ByVal Forma As FORM_Principal) As DataRow()
        ' Skips the grid's new-row placeholder and returns each bound row, so assertions can read
        ' data columns such as RowId even when their grid column is hidden.
        Return Forma.DATAGRID_Solicitudes.Rows.Cast(Of DataGridViewRow).Where(Function(f) Not f.IsNewRow).Select(Function(f) CType(f.DataBoundItem, DataRowView).Row).ToArray()
    End Function

    ''' <summary>
    ''' Each scenario runs in its own process, so the module's shared fields (UsuarioPublico, the
    ''' consultas, the paths) start fresh for every test.
    ''' </summary>
    <Fact>
    Public Sub Inicio_PideSesionYListaLosTickets()
        EnProceso(Instalacion(), NameOf(Inicio))
    End Sub

    ''' <summary>The start also checks for an update at a host that can't be reached here, and goes on.</summary>
    Public Shared Sub Inicio()
        DosTickets()
        Dim Forma As FORM_Principal = Abre()
        Assert.Equal("Admin", UsuarioPublico.UserName)
        ' 1 and 2 are the numbers DosTickets gave, in ascending order.
        Assert.Equal({1, 2}, Filas(Forma).Select(Function(f) CInt(f("NumTicket"))))
        Assert.Equal({"La impresora no imprime", "Sin correo"}, Filas(Forma).Select(Function(f) CStr(f("Descripcion"))))
        ' RowId stays in the bound data but must not be shown.
        Assert.False(Forma.DATAGRID_Solicitudes.Columns("RowId").Visible)
    End Sub

    <Fact>
    Public Sub InicioLento_CreaLasTablasYRefrescaLaLista()
        EnProceso(Instalacion(), NameOf(InicioLento))
    End Sub

    ''' <summary>
    ''' A login that answers only after the refresh timer (made faster) has had time to tick, over the empty
    ''' tickets file such a start used to leave; then a ticket saved elsewhere shows on the next refresh.
    ''' </summary>
    Public Shared Sub InicioLento()
        ValidaDirectorios()
        ' An empty file in place of the tickets database, with no tables in it. The form's start
        ' is expected to create the tables from the template.
        File.WriteAllText(RutaTickets, "")
        Dim Forma As New FORM_Principal
        ' At 100 ms the refresh ticks about ten times before the delayed sign-in at one second.
        ' The form must come through those ticks that run before anyone is signed in.
        Forma.TIMER_Refresh.Interval = 100
        Dim Tarde As New Windows.Forms.Timer With {.Interval = 1000}
        AddHandler Tarde.Tick, Sub()
                                   ' Stopped first so that Responde is called only once.
                                   Tarde.Stop()
                                   Responde("Admin", "Admin2014")
                               End Sub
        Tarde.Start()
        Forma.Show()
        ' Right after Show the tables exist but hold no tickets.
        Assert.Empty(Filas(Forma))
        ' Saved by the test rather than the form, so only the refresh timer can bring it into the
        ' grid. DoEvents inside Espera lets that timer tick on this thread, for up to the default
        ' 30 seconds.
        InsertarTicket(#12/1/2026#, "Admin", "ana", "SISTEMAS", "La impresora no imprime", "ALTA", "PENDIENTE")
        Assert.True(Espera(Function()
                               Application.DoEvents()
                               Return Filas(Forma).Length = 1
                           End Function))
        Assert.False(Forma.DATAGRID_Solicitudes.Columns("RowId").Visible)
    End Sub

    <Fact>
    Public Sub Filtro_ReduceLaListaPorElCampoElegido()
        EnProceso(Instalacion(), NameOf(Filtro))
    End Sub

    Public Shared Sub Filtro()
        DosTickets()
        Dim Forma As FORM_Principal = Abre()
        ' Upper-case "IMPRESORA" must still match "impresora", as LoadTickets compares with
        ' OrdinalIgnoreCase. Setting Text alone is expected to refilter.
        Forma.TEXTBOX_Filtro.Text = "IMPRESORA"
        Assert.Equal({"ana"}, Filas(Forma).Select(Function(f) CStr(f("Solicitante"))))
        Forma.COMBO_CampoFiltro.Text = "Solicitante"
        ' "lu" occurs only in the Solicitante "luis".
        Forma.TEXTBOX_Filtro.Text = "lu"
        Assert.Equal({"Sin correo"}, Filas(Forma).Select(Function(f) CStr(f("Descripcion"))))
        Assert.False(Forma.DATAGRID_Solicitudes.Columns("RowId").Visible)
        ' An empty filter brings back every ticket.
        Forma.TEXTBOX_Filtro.Text = ""
        Assert.Equal(2, Filas(Forma).Length)
    End Sub

    <Fact>
    Public Sub NuevaSolicitud_EnviarGuardaYSalirNo()
        EnProceso(Instalacion(), NameOf(NuevaSolicitud))
    End Sub

    Public Shared Sub NuevaSolicitud()
        DosTickets()
        Dim Forma As FORM_Principal = Abre()
        Dim Visto As Boolean = False
        ' Registered before the click because the dialog is modal: PerformClick does not return
        ' until it closes. The AlAbrir timer acts inside the dialog's message loop.
        AlAbrir(Of FORM_NuevaSolicitud)(Sub(Dialogo)
                                            Visto = True
                                            ' Solicitante starts as the signed-in user's name.
                                            Assert.Equal("Admin", Dialogo.TEXTBOX_Solicitante.Text)
                                            ' Both catalogs keep the order in which ValidaTablas
                                            ' seeded them (ORDER BY RowId).
                                            Assert.Equal({"SISTEMAS", "ADMINISTRACION", "VENTAS", "ALMACEN"}, Dialogo.COMBOBOX_Departamento.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("VALOR"))))
                                            Assert.Equal({"BAJA", "MEDIA", "ALTA"}, Dialogo.COMBOBOX_Prioridad.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("VALOR"))))
                                            ' Index 3 is ALMACEN. Prioridad is left untouched, so
                                            ' the expected BAJA is its first item.
                                            Dialogo.COMBOBOX_Departamento.SelectedIndex = 3
                                            Dialogo.TEXTBOX_Descripcion.Text = "Sin red"
                                            Dialogo.BOTON_Enviar.PerformClick()
                                        End Sub)
        Forma.BOTON_Nueva.PerformClick()
        Assert.True(Visto)
        Dim Nueva As DataRow = Filas(Forma).Last()
        ' 3 because two tickets already exist (MAX 2 + 1).
        Assert.Equal({"3", "Admin", "ALMACEN", "Sin red", "BAJA", "PENDIENTE"}, {"NumTicket", "Solicitante", "Departamento", "Descripcion", "Prioridad", "Estatus"}.Select(Function(c) CStr(Nueva(c))))
        Assert.False(Forma.DATAGRID_Solicitudes.Columns("RowId").Visible)

        AlAbrir(Of FORM_NuevaSolicitud)(Sub(Dialogo)
                                            Dialogo.TEXTBOX_Descripcion.Text = "No se guarda"
                                            ' Leaving with Salir must save nothing, so the count
                                            ' stays at 3.
                                            Dialogo.BOTON_Salir.PerformClick()
                                        End Sub)
        Forma.BOTON_Nueva.PerformClick()
        Assert.Equal(3, Filas(Forma).Length)
    End Sub

    <Fact>
    Public Sub Sincronizar_MandaLosTicketsAlServidor()
        ' Filled in through ByRef by ServidorSql with a free loopback port.
        Dim Puerto As Integer
        Dim Carpeta As String = Instalacion()
        Using Servidor As Process = ServidorSql(Puerto)
            Try
                ' "host,port" is the address form that SQL Server connection strings use.
                EnProceso(Carpeta, NameOf(Sincroniza), "127.0.0.1," & Puerto)
                Dim Ac As New AccessControl
                Dim Local As String = Ac.Access_Conexion(Path.Combine(Carpeta, "Data", "TICKETS.ebsdb"))
                ' Sincronizar only starts the other program through Shell and returns at once, so
                ' the scenario can end before syncing is done. The test polls the local file for
                ' up to 90 seconds until no row still has RemoteId '0'.
                Assert.True(Espera(Function() Ac.Access_CountRegistros(Local, "TICKET_SOPORTE") = 2 AndAlso Ac.Access_QueryExe(Local, "SELECT * FROM TICKET_SOPORTE WHERE RemoteId='0'").Rows.Count = 0, 90))
                Dim Remota As New SQLServerControl With {.CadenaConeccion = "Data Source=127.0.0.1," & Puerto & ";Initial Catalog=SistemaTickets;User Id=sa;Password=Clave123"}
                Assert.Equal({"La impresora no imprime", "Sin correo"}, Remota.EjecutaQuery("SELECT Descripcion FROM TICKET_SOPORTE ORDER BY NumTicket").Tables(0).Select().Select(Function(f) CStr(f(0))))
                ' Each synced row is expected to be left with EstatusSystem 1.
                Assert.Equal({"1", "1"}, Ac.Access_QueryExe(Local, "SELECT EstatusSystem FROM TICKET_SOPORTE").Select().Select(Function(f) CStr(f(0))))
            Finally
                ' In Finally, so the server process stops even when an assertion fails.
                Servidor.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>003, beside the program, is configured for the stand-in as its Guardar does.</summary>
    Public Shared Sub Sincroniza(ByVal Servidor As String)
        DBRemoteServiceSQLServer.ObjetosPublicos.IpDBSQLServer = Servidor
        DBRemoteServiceSQLServer.ObjetosPublicos.UsuarioDBSQLServer = "sa"
        DBRemoteServiceSQLServer.ObjetosPublicos.PasswordDBSQLServer = "Clave123"
        ' Saved before the click so that the program started by Sincronizar finds the connection
        ' settings.
        DBRemoteServiceSQLServer.ObjetosPublicos.GuardaConfiguracionConexion()
        DosTickets()
        ' The click runs Sincronizar for the two tickets that DosTickets saved.
        Abre().BOTON_Sincronizar.PerformClick()
    End Sub
End Class
