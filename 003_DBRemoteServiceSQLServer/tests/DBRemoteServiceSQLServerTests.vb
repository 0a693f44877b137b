Imports System.Diagnostics
Imports System.IO
Imports EvvaRia
Imports EvvaRia.DbControlEBS

''' <summary>
''' Under xUnit each test gets a new instance, so every test has its own SQL Server process from the
''' constructor, killed again in Dispose.
''' </summary>
Public Class DBRemoteServiceSQLServerTests
    Implements IDisposable

    ReadOnly Servidor As Process
    ReadOnly Direccion As String
    ReadOnly Xml As String = Path.Combine(Salida, "DataTemplate", "USUARIOS.xml")
    ''' <summary>
    ''' Loaded once in the constructor from USUARIOS.xml; it shapes the remote tables and the
    ''' USUARIO records written both to SQL Server and to Access files.
    ''' </summary>
    ReadOnly Tablas As New TablesSqlServerEBS

    Sub New()
        Dim Puerto As Integer
        ' ServidorSql fills Puerto; Direccion uses SQL Server's "host,port" form of Data Source.
        Servidor = ServidorSql(Puerto)
        Direccion = "127.0.0.1," & Puerto
        ' SINCRONIZA_CONSULTAS and EJECUTA_QUERY leave their .view and .qry results in this Data
        ' folder.
        Directory.CreateDirectory(Path.Combine(Salida, "Data"))
        Tablas.CargaScriptXml(Xml)
        ' Each test starts with settings that reach this test's server with the right password;
        ' tests that need a wrong server or password save over them.
        EnProceso(Salida, NameOf(Guarda), Direccion, "sa", "Clave123")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Servidor.Kill()
    End Sub

    ''' <summary>Saves the connection settings as Guardar does.</summary>
    Public Shared Sub Guarda(ByVal Ip As String, ByVal Usuario As String, ByVal Clave As String)
        ' GuardaConfiguracionConexion stores these three module values; the interactive test later
        ' finds neither the password nor the address in plain text in
        ' DBRemoteServiceSQLServer.cfg.
        IpDBSQLServer = Ip
        UsuarioDBSQLServer = Usuario
        PasswordDBSQLServer = Clave
        GuardaConfiguracionConexion()
    End Sub

    ''' <summary>
    ''' Opens FORM_Principal as a start without a command line does and prints what it shows and the
    ''' state its test of the connection reaches.
    ''' </summary>
    Public Shared Function Muestra() As FORM_Principal
        Dim Forma As New FORM_Principal With {.Comando = ""}
        Forma.Show()
        ' The first printed line is the saved server, user and password joined by "|".
        Console.WriteLine(Forma.TEXTBOX_IPServer.Text & "|" & Forma.TEXTBOX_Usuario.Text & "|" & Forma.TEXTBOX_Password.Text)
        Console.WriteLine(Estado(Forma))
        Return Forma
    End Function

    ''' <summary>
    ''' Then types a server, user and password, saves them with Guardar and tests them with Probar; then
    ''' tests a wrong password, and the right one again.
    ''' </summary>
    Public Shared Sub Teclea(ByVal Ip As String, ByVal Usuario As String, ByVal Clave As String)
        Dim Forma As FORM_Principal = Muestra()
        Forma.TEXTBOX_IPServer.Text = Ip
        Forma.TEXTBOX_Usuario.Text = Usuario
        Forma.TEXTBOX_Password.Text = Clave
        ' The connection string is built from the typed boxes and has no Initial Catalog.
        Console.WriteLine(Forma.TEXTBOX_CadenaConexion.Text)
        Forma.BOTON_Guardar.PerformClick()
        ' Right, wrong, right: the state must go back to Conectado after a failed test.
        For Each Probada As String In {Clave, "otra", Clave}
            Forma.TEXTBOX_Password.Text = Probada
            Forma.BOTON_ProbarConexion.PerformClick()
            Console.WriteLine(Estado(Forma))
        Next
    End Sub

    ''' <summary>
    ''' Messages are pumped with DoEvents so the form's test of the connection and its timer can run
    ''' on this thread; the loop ends once the label no longer reads "Probando..." and the timer is
    ''' off, returning, for example, "Conectado GreenYellow" or "Desconectado Red".
    ''' </summary>
    Shared Function Estado(ByVal Forma As FORM_Principal) As String
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Forma.LABEL_ProbandoConexion.Text = "Probando..." OrElse Forma.TIMER_ValidandoCoreDB.Enabled
        Return Forma.LABEL_ProbandoConexion.Text & " " & Forma.LABEL_ProbandoConexion.BackColor.Name
    End Function

    Shared Sub Comando(ByVal Linea As String)
        Corre(Salida, "DBRemoteServiceSQLServer.exe", Linea)
    End Sub

    Function Remoto(ByVal BaseDatos As String) As SQLServerControl
        ' Checks always connect as sa with Clave123, whatever a test has saved.
        Return New SQLServerControl With {.CadenaConeccion = "Data Source=" & Direccion & ";Initial Catalog=" & BaseDatos & ";User Id=sa;Password=Clave123"}
    End Function

    ''' <summary>
    ''' An Access file with the USUARIOS.xml tables and one USUARIO row for each name, RowIds from 1.
    ''' </summary>
    Function Local(ByVal ParamArray Nombres() As String) As String
        Dim Ruta As String = Path.Combine(CarpetaNueva(), "local.ebsdb")
        Dim Alta As New CreateTablesEBS("Tickets", "ana")
        Dim TablasLocales As New TablesEBS
        TablasLocales.CargaScriptXml(Xml)
        Alta.CrearTablas(Ruta, TablasLocales)
        For Each Nombre As String In Nombres
            ' Rows are inserted in the order of the names given, so the first name gets RowId 1,
            ' the second RowId 2.
            Dim Registro As New CreateTablesEBS.Registro(Tablas("USUARIO"))
            Registro("USER_NAME") = Nombre
            Registro("USER_PASSWORD") = "clave-" & Nombre
            Alta.Insert(Registro, Ruta, "", "")
        Next
        Return Ruta
    End Function

    Function Filas(ByVal Ruta As String, ByVal Consulta As String) As DataRow()
        Dim Ac As New AccessControl
        ' Select() with no filter returns every row; Filas also runs UPDATE statements, whose rows
        ' are then ignored.
        Return Ac.Access_QueryExe(Ac.Access_Conexion(Ruta), Consulta).Select()
    End Function

    ''' <summary>
    ''' A remote database with the USUARIOS.xml tables and one USUARIO row for each name.
    ''' </summary>
    Sub RemotaConRegistros(ByVal BaseDatos As String, ByVal ParamArray Nombres() As String)
        ' The database is created through master; the rows follow the names' order, so in
        ' RemotaConRegistros("Sucursal2", "otro", "ana") otro is RowId 1 and ana RowId 2.
        Remoto("master").EjecutaQuery("CREATE DATABASE " & BaseDatos)
        Dim Alta As New CreateTablesEBS("Core", "Admin")
        Alta.CrearTablas(Remoto(BaseDatos).CadenaConeccion, Tablas)
        For Each Nombre As String In Nombres
            Dim Registro As New CreateTablesEBS.Registro(Tablas("USUARIO"))
            Registro("USER_NAME") = Nombre
            Alta.Insert(Remoto(BaseDatos).CadenaConeccion, Registro)
        Next
    End Sub

    <Fact>
    Public Sub Interactivo_MuestraGuardaYPruebaLaConexionYCreaCoreDB()
        ' Port 1 has no server, so the form's first test of the connection shows "Desconectado
        ' Red" before Teclea types the real address.
        EnProceso(Salida, NameOf(Guarda), "127.0.0.1,1", "sa", "Clave123")
        Dim Lineas() As String = Corre(Salida, Prueba, NameOf(Teclea), Direccion, "sa", "Clave123").Value.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"127.0.0.1,1|sa|Clave123", "Desconectado Red", "Data Source=" & Direccion & ";User Id=sa;Password=Clave123", "Conectado GreenYellow", "Desconectado Red", "Conectado GreenYellow"}, Lineas)

        ' After Guardar, neither the password nor the address appears as written in the settings
        ' file.
        Dim Cfg As String = File.ReadAllText(Path.Combine(Salida, "DBRemoteServiceSQLServer.cfg"))
        Assert.DoesNotContain("Clave123", Cfg)
        Assert.DoesNotContain(Direccion, Cfg)
        ' A fresh process reads the saved values back and its test of the connection succeeds.
        Lineas = Corre(Salida, Prueba, NameOf(Muestra)).Value.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({Direccion & "|sa|Clave123", "Conectado GreenYellow"}, Lineas)

        ' The interactive start also leaves CoreDB with four tables, and USUARIO's columns are the
        ' system fields followed by the template's three, in that order.
        Dim CoreDB As SQLServerControl = Remoto("CoreDB")
        Assert.Equal({"APP", "PERMISOS_EBS", "ROL_EBS", "USUARIO"}, CoreDB.ListaTablas().Select().Select(Function(r) CStr(r(0))).OrderBy(Function(t) t))
        Assert.Equal(CreateTablesEBS.CamposSistema.Concat({"USER_NAME", "USER_PASSWORD", "EMAIL"}), CoreDB.ListaCampos("USUARIO").Select().Select(Function(r) CStr(r("COLUMN_NAME"))))
    End Sub

    <Fact>
    Public Sub ProbarConexion_EscribeOKoBAD()
        ' PROBAR_CONEXION writes OK or BAD into this file beside the exe; saving "otra" as the
        ' password turns OK into BAD.
        Dim Prueba As String = Path.Combine(Salida, "DBRemoteServiceSQLServer.test")
        Comando("PROBAR_CONEXION")
        Assert.Equal("OK", File.ReadAllText(Prueba))
        EnProceso(Salida, NameOf(Guarda), Direccion, "sa", "otra")
        Comando("PROBAR_CONEXION")
        Assert.Equal("BAD", File.ReadAllText(Prueba))
    End Sub

    <Fact>
    Public Sub Inserta_CopiaElRegistroYMarcaElLocal()
        Dim Ruta As String = Local("ana", "luis")
        ' The fields are the local file, template, table, local RowId, remote database, app id,
        ' user and a last number, 0 here; only RowId 2, luis, is copied, into a database that did
        ' not exist before.
        Comando("INSERTA|" & Ruta & "|" & Xml & "|USUARIO|2|Sucursal1|Tickets|ana|0")

        Dim Remota As DataRow = Remoto("Sucursal1").EjecutaQuery("SELECT * FROM USUARIO").Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"luis", "clave-luis", "ana", "Tickets"}, {Remota("USER_NAME"), Remota("USER_PASSWORD"), Remota("CreatedBy"), Remota("CreatedAppId")})
        Dim Fila As DataRow = Filas(Ruta, "SELECT * FROM USUARIO WHERE RowId=2").Single()
        ' The copied local row keeps the new remote RowId as RemoteId and goes to EstatusSystem 1;
        ' row 1 stays at 0 and 0.
        Assert.Equal({CStr(Remota("RowId")), "1"}, {CStr(Fila("RemoteId")), CStr(Fila("EstatusSystem"))})
        Assert.Equal({"0", "0"}, Filas(Ruta, "SELECT RemoteId, EstatusSystem FROM USUARIO WHERE RowId=1").Single().ItemArray.Select(Function(v) CStr(v)))
    End Sub

    <Fact>
    Public Sub Update_LlevaLosValoresLocalesAlServidor()
        RemotaConRegistros("Sucursal2", "otro", "ana")
        Dim Ruta As String = Local("ana")
        Filas(Ruta, "UPDATE USUARIO SET USER_PASSWORD='nueva', EMAIL='ana@correo.mx', EstatusSystem=2, RemoteId='2'")
        ' The last field, 2, equals the RemoteId the local row holds, which is ana's remote RowId.
        Comando("UPDATE|" & Ruta & "|" & Xml & "|USUARIO|1|Sucursal2|Tickets|luis|2")

        Dim Remotas As DataTable = Remoto("Sucursal2").EjecutaQuery("SELECT USER_PASSWORD, EMAIL, LastUpdateBy FROM USUARIO ORDER BY RowId").Tables(0)
        ' Remote row 2 takes the local password and email and LastUpdateBy from the command's
        ' user, luis; row 1 keeps its null EMAIL, and the local status goes from 2 to 3.
        Assert.Equal({"nueva", "ana@correo.mx", "luis"}, Remotas.Rows(1).ItemArray)
        Assert.True(IsDBNull(Remotas.Rows(0)("EMAIL")))
        Assert.Equal(3, CInt(Filas(Ruta, "SELECT EstatusSystem FROM USUARIO").Single()(0)))
    End Sub

    ''' <summary>Runs a command line in this process, as the program's form does, with its message boxes printed and closed.</summary>
    Public Shared Sub Ordena(ByVal Linea As String)
        CierraMensajes()
        Application.Run(New FORM_Principal With {.Comando = Linea})
    End Sub

    <Fact>
    Public Sub Update_SinFilaEnElServidorQuedaPendiente()
        RemotaConRegistros("Sucursal7", "otro")
        Dim Ruta As String = Local("ana")
        Filas(Ruta, "UPDATE USUARIO SET EstatusSystem=2, RemoteId='5'")
        ' The server only has RowId 1, so RemoteId 5 finds no row: the message is printed and the
        ' local status stays at 2.
        Assert.Contains("No se actualizo el registro en SQLServer", Corre(Salida, Prueba, NameOf(Ordena), "UPDATE|" & Ruta & "|" & Xml & "|USUARIO|1|Sucursal7|Tickets|luis|5").Value)
        Assert.Equal(2, CInt(Filas(Ruta, "SELECT EstatusSystem FROM USUARIO").Single()(0)))
    End Sub

    <Fact>
    Public Sub InsertaYUpdate_UnaFechaNulaNoDetieneLaCopia()
        Dim Script As String = Path.Combine(CarpetaNueva(), "NOTAS.xml")
        ' FECHA is a DATE that the inserted record leaves empty, so the copy must carry a null
        ' date.
        File.WriteAllText(Script, "<Tablas><Tabla Nombre=""NOTA""><Campo Nombre=""FECHA"" Tipo=""DATE""/><Campo Nombre=""TEXTO"" Tipo=""TEXT(50)""/></Tabla></Tablas>")
        Dim Notas As New TablesEBS
        Notas.CargaScriptXml(Script)
        Dim Ruta As String = Path.Combine(CarpetaNueva(), "notas.ebsdb")
        Dim Alta As New CreateTablesEBS("Tickets", "ana")
        Alta.CrearTablas(Ruta, Notas)
        Dim Registro As New CreateTablesEBS.Registro(Notas("NOTA"))
        Registro("TEXTO") = "hola"
        Alta.Insert(Registro, Ruta, "", "")

        Comando("INSERTA|" & Ruta & "|" & Script & "|NOTA|1|Sucursal8|Tickets|ana|0")
        Assert.Equal({DBNull.Value, "hola"}, Remoto("Sucursal8").EjecutaQuery("SELECT FECHA, TEXTO FROM NOTA").Tables(0).Rows(0).ItemArray)
        Filas(Ruta, "UPDATE NOTA SET TEXTO='adios', EstatusSystem=2")
        ' The last field is 1, the remote RowId the insert gave the only row of the new database.
        Comando("UPDATE|" & Ruta & "|" & Script & "|NOTA|1|Sucursal8|Tickets|ana|1")
        Assert.Equal("adios", Remoto("Sucursal8").EjecutaQuery("SELECT TEXTO FROM NOTA").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Sincroniza_EnviaTodoLoPendiente()
        RemotaConRegistros("Sucursal3", "r1", "r2")
        Dim Ruta As String = Local("nuevo", "especial", "cambio", "cambioEspecial", "enviado")
        Filas(Ruta, "UPDATE USUARIO SET EstatusSystem=5 WHERE RowId=2")
        Filas(Ruta, "UPDATE USUARIO SET EstatusSystem=2, RemoteId='1' WHERE RowId=3")
        Filas(Ruta, "UPDATE USUARIO SET EstatusSystem=8, RemoteId='2' WHERE RowId=4")
        Filas(Ruta, "UPDATE USUARIO SET EstatusSystem=1, RemoteId='7' WHERE RowId=5")
        Comando("SINCRONIZA|" & Ruta & "|" & Xml & "|USUARIO|0|Sucursal3|Tickets|ana|0")

        ' Traced by status: 0 and 5 are inserted (to 1 and 6, getting remote RowIds 3 and 4), 2
        ' and 8 overwrite remote rows 1 and 2 (to 3 and 9), and 1 is left as it is with RemoteId
        ' 7.
        Assert.Equal({"1", "6", "3", "9", "1"}, Filas(Ruta, "SELECT EstatusSystem FROM USUARIO ORDER BY RowId").Select(Function(r) CStr(r(0))))
        Assert.Equal({"cambio", "cambioEspecial", "nuevo", "especial"}, Remoto("Sucursal3").EjecutaQuery("SELECT USER_NAME FROM USUARIO ORDER BY RowId").Tables(0).Select().Select(Function(r) CStr(r(0))))
        Assert.Equal({"3", "4", "1", "2", "7"}, Filas(Ruta, "SELECT RemoteId FROM USUARIO ORDER BY RowId").Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub SincronizaConsultas_GuardaLasTablasDelServidor()
        RemotaConRegistros("Sucursal4", "ana", "luis")
        ' Local() with no names gives an empty file that only fills its field; the server's
        ' USUARIO table is saved as DataSet XML in Sucursal4.view.
        Comando("SINCRONIZA_CONSULTAS|" & Local() & "|" & Xml & "|USUARIO|0|Sucursal4|Tickets|ana|0")

        Dim Vista As New DataSet
        Vista.ReadXml(Path.Combine(Salida, "Data", "Sucursal4.view"))
        Assert.Equal({"ana", "luis"}, Vista.Tables("USUARIO").Select().Select(Function(r) CStr(r("USER_NAME"))))
    End Sub

    <Fact>
    Public Sub EjecutaScriptYQuery_CorrenArchivosEnElServidor()
        Dim Script As String = Path.Combine(CarpetaNueva(), "script.sql")
        File.WriteAllText(Script, "CREATE TABLE NOTA(TEXTO TEXT(20)); INSERT INTO NOTA VALUES('hola')")
        ' The SQL file goes in the template field, with the local file and table left empty; the
        ' script creates its table in Sucursal5, and the query result lands in Sucursal5.qry.
        Comando("EJECUTA_SCRIPT||" & Script & "||0|Sucursal5|Tickets|ana|0")
        Dim Consulta As String = Path.Combine(CarpetaNueva(), "consulta.sql")
        File.WriteAllText(Consulta, "SELECT TEXTO FROM NOTA")
        Comando("EJECUTA_QUERY||" & Consulta & "||0|Sucursal5|Tickets|ana|0")

        Dim Resultado As New DataSet
        Resultado.ReadXml(Path.Combine(Salida, "Data", "Sucursal5.qry"))
        Assert.Equal("hola", Resultado.Tables(0).Rows(0)("TEXTO"))
    End Sub

    <Fact>
    Public Sub ComandoIncompleto_TerminaSinTrabajar()
        Dim Ruta As String = Local("ana")
        ' One field short: no database is created and the local row stays at EstatusSystem 0.
        Comando("INSERTA|" & Ruta & "|" & Xml & "|USUARIO|1|Sucursal6|Tickets|ana")
        Assert.Equal({"master"}, Remoto("master").ListaBasesDatos(True).Select().Select(Function(r) CStr(r(0))))
        Assert.Equal("0", CStr(Filas(Ruta, "SELECT EstatusSystem FROM USUARIO").Single()(0)))
    End Sub

    <Fact>
    Public Sub ArchivoDeComandos_VERSIONTerminaLaInstancia()
        Using Instancia As Process = Arranca(Salida, "DBRemoteServiceSQLServer.exe")
            ' Started without a command, the instance is still running after three seconds;
            ' writing VERSION to its .command file ends it.
            Assert.False(Instancia.WaitForExit(3000))
            File.WriteAllText(Path.Combine(Salida, "DBRemoteServiceSQLServer.command"), "VERSION")
            Assert.True(Instancia.WaitForExit(20000))
        End Using
    End Sub
End Class
