Imports EvvaRia
Imports EvvaRia.DbControlEBS

''' <summary>
''' Estado compartido de los tickets: la aplicación, el usuario que inició sesión, las tablas de la
''' plantilla TICKETS.xml y las consultas que muestran las formas.
''' </summary>
Module ObjetosPublicos
    Public AppId As String = Application.ProductName
    Public VersionActual As String = Application.ProductVersion
    Public UsuarioPublico As AccesoEBS.Usuario
    Public Comandos As String = Command()
    Public RutaData As String = Application.StartupPath & "\Data"
    Public RutaDataTemplate As String = Application.StartupPath & "\DataTemplate"
    Public RutaTickets As String = RutaData & "\TICKETS.ebsdb"
    Public Ac As AccessControl = New AccessControl
    Public TablasSistemaTickets As TablesEBS = New TablesEBS
    Public ConsultaTickets As DataTable
    Public ConsultaDepartamentos As DataTable
    Public ConsultaPrioridades As DataTable

    ''' <summary>
    ''' Muestra el inicio de sesión de EvvaRia sobre las carpetas Data y DataTemplate.
    ''' </summary>
    Public Sub Login()
        UsuarioPublico = New AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate).Login(AppId, RutaData, RutaDataTemplate)
    End Sub

    Public Sub ValidaDirectorios()
        IO.Directory.CreateDirectory(RutaData)
        IO.Directory.CreateDirectory(RutaDataTemplate)
    End Sub

    ''' <summary>
    ''' Una línea de comando "VERSION" termina el programa.
    ''' </summary>
    Public Sub CheckCommand()
        If Comandos = "VERSION" Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Crea las tablas que falten en la base local de tickets desde la plantilla, y llena los catálogos vacíos.
    ''' </summary>
    Public Sub ValidaTablas()
        TablasSistemaTickets.CargaScriptXml(RutaDataTemplate & "\TICKETS.xml")
        Dim Alta As New CreateTablesEBS(AppId, UsuarioPublico.UserName)
        Alta.CrearTablas(RutaTickets, TablasSistemaTickets)
        For Each Catalogo In {New With {.Tabla = "DEPARTAMENTO", .Valores = {"SISTEMAS", "ADMINISTRACION", "VENTAS", "ALMACEN"}},
                              New With {.Tabla = "PRIORIDAD", .Valores = {"BAJA", "MEDIA", "ALTA"}}}
            If Ac.Access_CountRegistros(Ac.Access_Conexion(RutaTickets), Catalogo.Tabla) = 0 Then
                For Each Valor As String In Catalogo.Valores
                    Dim Registro As New CreateTablesEBS.Registro(TablasSistemaTickets(Catalogo.Tabla))
                    Registro("VALOR") = Valor
                    Alta.Insert(Registro, RutaTickets, "", "")
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Los tickets cuyo campo contiene el filtro, sin distinguir mayúsculas; todos con un filtro vacío.
    ''' </summary>
    Public Sub LoadTickets(ByVal Campo As String, ByVal Filtro As String)
        Dim Tickets As DataTable = Ac.Access_QueryExe(Ac.Access_Conexion(RutaTickets), "SELECT RowId, NumTicket, Fecha, Usuario, Solicitante, Departamento, Descripcion, Prioridad, Estatus FROM TICKET_SOPORTE ORDER BY NumTicket")
        ConsultaTickets = Tickets.Clone()
        For Each Ticket As DataRow In Tickets.Rows
            If Filtro = "" OrElse Convert.ToString(Ticket(Campo)).IndexOf(Filtro, StringComparison.OrdinalIgnoreCase) >= 0 Then
                ConsultaTickets.ImportRow(Ticket)
            End If
        Next
    End Sub

    Public Sub LoadDepartamentos()
        ConsultaDepartamentos = Ac.Access_QueryExe(Ac.Access_Conexion(RutaTickets), "SELECT VALOR FROM DEPARTAMENTO ORDER BY RowId")
    End Sub

    Public Sub LoadPrioridades()
        ConsultaPrioridades = Ac.Access_QueryExe(Ac.Access_Conexion(RutaTickets), "SELECT VALOR FROM PRIORIDAD ORDER BY RowId")
    End Sub

    ''' <summary>
    ''' Guarda un ticket con el siguiente número y regresa su RowId (0 si no se guardó).
    ''' </summary>
    Public Function InsertarTicket(ByVal Fecha As Date, ByVal Usuario As String, ByVal Solicitante As String, ByVal Departamento As String, ByVal Descripcion As String, ByVal Prioridad As String, ByVal Estatus As String) As Integer
        Dim Ultimo As Object = Ac.Access_QueryExe(Ac.Access_Conexion(RutaTickets), "SELECT MAX(NumTicket) FROM TICKET_SOPORTE").Rows(0)(0)
        Dim Registro As New CreateTablesEBS.Registro(TablasSistemaTickets("TICKET_SOPORTE"))
        Registro("NumTicket") = If(IsDBNull(Ultimo), 1, CInt(Ultimo) + 1)
        Registro("Fecha") = Fecha
        Registro("Usuario") = Usuario
        Registro("Solicitante") = Solicitante
        Registro("Departamento") = Departamento
        Registro("Descripcion") = Descripcion
        Registro("Prioridad") = Prioridad
        Registro("Estatus") = Estatus
        Dim Alta As New CreateTablesEBS(AppId, Usuario)
        Alta.Insert(Registro, RutaTickets, "", "")
        Return Alta.UltimoIdReg
    End Function

    ''' <summary>
    ''' Manda los registros pendientes al SQL Server configurado en DBRemoteServiceSQLServer, que corre aparte.
    ''' </summary>
    Public Sub Sincronizar()
        Shell("""" & IO.Path.Combine(Application.StartupPath, "DBRemoteServiceSQLServer.exe") & """ SINCRONIZA|" & RutaTickets & "|" & RutaDataTemplate & "\TICKETS.xml|TICKET_SOPORTE|0|SistemaTickets|" & AppId & "|" & UsuarioPublico.UserName & "|0", AppWinStyle.Hide)
    End Sub
End Module
