' Runs a SQL Server sync helper in one of two modes, chosen by the command line at startup. With a
' "|"-separated command it runs without user interaction. It either tests the connection and
' writes an AppId.test file, or reads one row from a local Access database, makes sure the named
' remote database and its tables exist, runs the insert, update, sync, view export, query or
' script, and in most cases ends the process. Without a command it shows a settings form. Its test
' button starts a chain of one-shot timers that checks the server, shows the status and creates
' CoreDB if it is missing. Connection settings, the connection string and MsgBoxes are shared
' state that the handlers read and overwrite, so a call that regenerates the string changes which
' database later queries reach.
Imports EvvaRia.DbControlEBS

Public Class FORM_Principal
    ''' <summary>
    ''' Read once when the form is built. An empty value selects interactive mode; anything else is
    ''' split on "|" in the load handler.
    ''' </summary>
    Public Comando As String = Command()

    ''' <summary>
    ''' Database list from the last successful server check. ExisteDB compares names against its
    ''' first column.
    ''' </summary>
    Public DtDBs As DataTable

    ''' <summary>
    ''' Only VerificarDatos sets this to True, and it never resets it, so each caller that needs a
    ''' fresh result sets it False or clears DtDBs first.
    ''' </summary>
    Public PruebaConexion As Boolean = False

    Private Sub FORM_Principal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CargaConfiguracionConexion()

            If Comando <> "" Then
                Dim ComandosArray() As String = Split(Comando, "|")

                If ComandosArray(0) = "PROBAR_CONEXION" Then
                    MsgBoxes = False
                    ' Reset before the check, because VerificarDatos can only turn the flag on.
                    PruebaConexion = False
                    ' An empty name builds a server-level string, so the test only needs the
                    ' server to list its databases.
                    GeneraCadenaConexion("")
                    VerificarDatos()


                    If PruebaConexion = True Then
                        ' The caller reads this file to get the result: "OK" if the database list
                        ' loaded, "BAD" otherwise. The process then ends without showing the form.
                        Fc.CreaArchivo(Application.StartupPath & "\" & AppId & ".test", "OK", False, False)
                    Else
                        Fc.CreaArchivo(Application.StartupPath & "\" & AppId & ".test", "BAD", False, False)
                    End If

                    End
                End If

                ' Every other command reads fields 1 to 8 below, so a shorter command ends the
                ' process silently instead of failing on an index.
                If ComandosArray.Count < 9 Then
                    End
                End If

                Dim RutaDBLocal As String = Trim(ComandosArray(1))
                Dim QueryPath As String = Trim(ComandosArray(2))
                Dim TablaLocal As String = Trim(ComandosArray(3))
                ' Val takes the leading number and gives 0 for text such as "abc". The RowId
                ' lookup below then normally finds no row.
                Dim IdDbLocal As Integer = Val(ComandosArray(4))
                Dim NombreDBRemote As String = Trim(ComandosArray(5))
                Dim AppIdLocal As String = Trim(ComandosArray(6))
                Dim UserLocal As String = Trim(ComandosArray(7))
                Dim IdRemoteDb As String = Trim(ComandosArray(8))

                Dim UltimoIdRegRemote As Integer = 0

                Dim EsTablaCore As Boolean = False

                ' Only the two query commands skip the table script. For them QueryPath names a
                ' SQL text file, not the XML script that is loaded below.
                If Not ComandosArray(0) = "EJECUTA_QUERY" And Not ComandosArray(0) = "EJECUTA_SCRIPT" Then
                    EsTablaCore = True
                Else
                    EsTablaCore = False
                End If


                'CARGA EL SCRIPT CORRESPONDIENTE A LA TABLA DE LA CUAL LLEGA EL COMANDO
                If EsTablaCore = True Then
                    TablasLocalesXml.CargaScriptXml(QueryPath)
                End If


                '************* CONSULTA EL REGISTRO MODIFICADO O INSERTADO AFECTADO  ****************************************************
                Dim DtConsultaRegistro As DataTable

                If Not TablaLocal = "" Then
                    ' Any "]" is removed from the name so it cannot close the bracket early. The
                    ' row is read before any SQL Server work, so a missing or locked Access file
                    ' fails here and goes to the catch below.
                    DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM [" & TablaLocal.Replace("]", "") & "] WHERE RowId=" & IdDbLocal)
                Else
                    DtConsultaRegistro = Nothing
                End If

                '*************************************************************************************************************************


                ActualizaCadenaConexion()
                ' Sets SQLServerCtrl to the server-level string, so the CREATE DATABASE below runs
                ' outside any particular database.
                VerificarDatos()

                '*********** CREAR BASE DE DATOS INTERNA SI NO EXISTE ***********************************************************************
                Dim CrearTablas As New EvvaRia.DbControlEBS.CreateTablesEBS(AppId, "Admin")


                ' When the check failed, PruebaConexion stays False and ExisteDB returns False, so
                ' a CREATE DATABASE is still tried and throws if the server cannot be reached.
                If Not ExisteDB(NombreDBRemote) Then
                    ' Doubling "]" escapes it inside the bracketed name. For example, a]b becomes
                    ' [a]]b].
                    SQLServerCtrl.EjecutaQuery("CREATE DATABASE [" & NombreDBRemote.Replace("]", "]]") & "]")

                    ' From here on, CadenaConexionDBSQLServer points at the remote database, and
                    ' table creation and every command below use it.
                    GeneraCadenaConexion(NombreDBRemote)

                    If EsTablaCore = True Then
                        CrearTablas.CrearTablas(CadenaConexionDBSQLServer, TablasLocalesXml)
                    End If
                Else
                    GeneraCadenaConexion(NombreDBRemote)

                    If EsTablaCore = True Then
                        CrearTablas.CrearTablas(CadenaConexionDBSQLServer, TablasLocalesXml)
                    End If

                End If

                '*********** FIN CREAR BASE DE DATOS INTERNA ********************************************************************************


                '*********************** VALIDAR COMANDO LLEGADO DE SERVIDOR LOCAL **************************************************
                Try
                    Select Case ComandosArray(0)
                        Case "INSERTA"
                            If Not DtConsultaRegistro Is Nothing Then
                                ' TablasLocalesXml(TablaLocal) picks, by name, the table
                                ' definition from the script loaded above.
                                UltimoIdRegRemote = InsertarSQLServerRemote(AppIdLocal, UserLocal, DtConsultaRegistro, TablasLocalesXml(TablaLocal))

                                ' A failed insert (0) leaves the local row pending, as in Inserts.
                                If UltimoIdRegRemote <> 0 Then
                                    ActualizaRemoteIdLocal(AppIdLocal, UserLocal, UltimoIdRegRemote, TablasLocalesXml(TablaLocal), IdDbLocal, RutaDBLocal, 1)
                                End If
                            End If
                            End
                        Case "UPDATE"
                            If Not DtConsultaRegistro Is Nothing Then
                                ' IdRemoteDb comes from field 8 as text and is passed through
                                ' unchanged.
                                ActualizarSQLServerRemote(AppIdLocal, UserLocal, DtConsultaRegistro, TablasLocalesXml(TablaLocal), IdRemoteDb, IdDbLocal, RutaDBLocal, 3)
                            End If
                            End
                        Case "SINCRONIZA"
                            ' The SINCRONIZA path ignores the TablaLocal value given here, because
                            ' CicloLocalToRemote walks every table in the loaded script.
                            CicloLocalToRemote(TablaLocal, DtConsultaRegistro, RutaDBLocal, IdDbLocal, UltimoIdRegRemote, AppIdLocal, UserLocal, IdRemoteDb)
                            End
                        Case "SINCRONIZA_CONSULTAS"
                            Dim DsConsultas As DataSet
                            DsConsultas = Consultas(NombreDBRemote, RutaDBLocal, AppIdLocal, UserLocal)
                            Try
                                ' The output file is named after the remote database. Any older
                                ' copy is deleted first, and errors are swallowed, so the caller
                                ' finds either the new file or none.
                                If System.IO.File.Exists(Application.StartupPath & "\Data\" & NombreDBRemote & ".view") = True Then
                                    System.IO.File.Delete(Application.StartupPath & "\Data\" & NombreDBRemote & ".view")
                                End If

                                DsConsultas.WriteXml(Application.StartupPath & "\Data\" & NombreDBRemote & ".view")
                            Catch ex As Exception

                            End Try
                            End
                        Case "EJECUTA_QUERY"
                            Dim ResultadoQuery As New DataSet
                            SQLServerCtrl.CadenaConeccion = CadenaConexionDBSQLServer
                            ' For this command QueryPath holds SQL text, read as UTF-8.
                            Dim Query As String = Fc.AbrirFileTxt(QueryPath, System.Text.Encoding.UTF8, False)
                            ' If the file is empty, the empty DataSet is still written below, so a
                            ' .qry file is produced either way.
                            If Not Query = "" Then
                                ResultadoQuery = SQLServerCtrl.EjecutaQuery(Query)
                            End If
                            Try
                                If System.IO.File.Exists(Application.StartupPath & "\Data\" & NombreDBRemote & ".qry") = True Then
                                    System.IO.File.Delete(Application.StartupPath & "\Data\" & NombreDBRemote & ".qry")
                                End If

                                ResultadoQuery.WriteXml(Application.StartupPath & "\Data\" & NombreDBRemote & ".qry")
                            Catch ex As Exception

                            End Try
                            End
                        Case "EJECUTA_SCRIPT"
                            SQLServerCtrl.CadenaConeccion = CadenaConexionDBSQLServer
                            Dim Query As String = Fc.AbrirFileTxt(QueryPath, System.Text.Encoding.UTF8, False)
                            If Not Query = "" Then SQLServerCtrl.EjecutaScript(Query)
                            End
                        Case Else
                            ' Unknown commands go to CheckCommand through the shared Comandos, the
                            ' same route the file poll uses. There is no End on this branch, so
                            ' the process keeps running with the form.
                            Comandos = Command()
                            CheckCommand()
                    End Select
                Catch ex As Exception
                    ' With MsgBoxes off, a failed command ends the process without any message.
                    If MsgBoxes = True Then
                        MsgBox(ex.Message)
                    End If
                    End
                End Try

                '********************* FIN VALIDAR COMANDO LLEGADO DE SERVIDOR LOCAL *******************************************************
            Else
                TEXTBOX_IPServer.Text = IpDBSQLServer
                TEXTBOX_Usuario.Text = UsuarioDBSQLServer
                TEXTBOX_Password.Text = PasswordDBSQLServer
                TEXTBOX_CadenaConexion.Text = CadenaConexionDBSQLServer
                CHECK_MsgBoxes.Checked = MsgBoxes

                ProbarConexion()
            End If
        Catch ex As Exception
            If MsgBoxes = True Then
                MsgBox(ex.Message)
            End If

            ' Only runs that came from the command line end here. In interactive mode the form
            ' stays open after an error.
            If Not Command() = "" Then
                End
            End If
        End Try
    End Sub


    ''' <summary>
    ''' For each table that exists remotely, the four passes run in order. A pass returning "Nuez"
    ''' skips the later passes and starts the round again from Inserts. The loop exits only when all
    ''' four return something else in the same round.
    ''' </summary>
    Sub CicloLocalToRemote(ByVal TablaLocal As String, ByVal DtConsultaRegistro As DataTable, ByVal RutaDBLocal As String, ByVal IdDbLocal As Integer, ByVal UltimoIdRegRemote As Integer, ByVal AppIdLocal As String, ByVal Userlocal As String, ByVal IdRemoteDb As String)
        ' All four passes work through SQLServerCtrl, which here points at the remote database
        ' chosen during load.
        SQLServerCtrl.CadenaConeccion = CadenaConexionDBSQLServer

        For x As Integer = 0 To TablasLocalesXml.Tablas.Count - 1
            ' This overwrites the parameter, so each pass sees the current table name from the
            ' script, not the one passed in.
            TablaLocal = TablasLocalesXml.Tablas(x).TableName

            ' Tables the remote database lacks are skipped entirely, with no pass run for them.
            If SQLServerCtrl.TablaExiste(TablaLocal) = True Then
                Do

                    If Inserts(x, DtConsultaRegistro, TablaLocal, RutaDBLocal, IdDbLocal, UltimoIdRegRemote, AppIdLocal, Userlocal, IdRemoteDb) <> "Nuez" Then

                        If InsertsSpecials(x, DtConsultaRegistro, TablaLocal, RutaDBLocal, IdDbLocal, UltimoIdRegRemote, AppIdLocal, Userlocal, IdRemoteDb, 5, 6) <> "Nuez" Then

                            If Updates(x, DtConsultaRegistro, TablaLocal, RutaDBLocal, IdDbLocal, UltimoIdRegRemote, AppIdLocal, Userlocal, IdRemoteDb) <> "Nuez" Then

                                If UpdatesSpecials(x, DtConsultaRegistro, TablaLocal, RutaDBLocal, IdDbLocal, UltimoIdRegRemote, AppIdLocal, Userlocal, IdRemoteDb, 8, 9) <> "Nuez" Then

                                    Exit Do

                                End If
                            End If
                        End If
                    End If
                Loop
            End If
        Next
    End Sub

    Private Sub BOTON_Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BOTON_Guardar.Click
        IpDBSQLServer = TEXTBOX_IPServer.Text
        UsuarioDBSQLServer = TEXTBOX_Usuario.Text
        PasswordDBSQLServer = TEXTBOX_Password.Text
        ' The connection string is saved exactly as typed, even though editing the IP, user or
        ' password regenerates it.
        CadenaConexionDBSQLServer = TEXTBOX_CadenaConexion.Text
        MsgBoxes = CHECK_MsgBoxes.Checked

        GuardaConfiguracionConexion()
    End Sub

    Private Sub ActualizaCadenaConexion()
        ' The empty name builds the server-level string. It replaces any database-specific string
        ' set earlier.
        GeneraCadenaConexion("")

        TEXTBOX_CadenaConexion.Text = CadenaConexionDBSQLServer
    End Sub

    ''' <summary>
    ''' Matching ignores case and surrounding spaces. For example, " coredb " matches "CoreDB". When
    ''' the last check failed, the result is always False.
    ''' </summary>
    Private Function ExisteDB(ByVal DbName As String) As Boolean
        If PruebaConexion = True Then
            For x As Integer = 0 To DtDBs.Rows.Count - 1
                If Trim(DtDBs.Rows(x)(0)).ToUpper = DbName.ToUpper Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' Only starts the check. The work runs later in the chain of timers Conectando,
    ''' ValidandoConexion, AplicandoEstatusConexion and ValidandoCoreDB. Each timer turns itself off
    ''' and enables the next, so each step runs once per test.
    ''' </summary>
    Private Sub ProbarConexion()
        ActualizaCadenaConexion()

        LABEL_ProbandoConexion.Visible = True
        LABEL_ProbandoConexion.Text = "Probando..."
        LABEL_ProbandoConexion.BackColor = Color.Yellow

        TIMER_Conectando.Enabled = True
    End Sub

    Private Sub BOTON_ProbarConexion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BOTON_ProbarConexion.Click
        ProbarConexion()
    End Sub

    Private Sub TEXTBOX_IPServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TEXTBOX_IPServer.TextChanged
        IpDBSQLServer = TEXTBOX_IPServer.Text

        ActualizaCadenaConexion()
    End Sub

    Private Sub TEXTBOX_Usuario_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TEXTBOX_Usuario.TextChanged
        UsuarioDBSQLServer = TEXTBOX_Usuario.Text

        ActualizaCadenaConexion()
    End Sub

    Private Sub TEXTBOX_Password_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TEXTBOX_Password.TextChanged
        PasswordDBSQLServer = TEXTBOX_Password.Text

        ActualizaCadenaConexion()
    End Sub

    Sub VerificarDatos()
        ' SQLServerCtrl takes whatever string is current at this moment, and later queries through
        ' it use the same target until it is set again.
        SQLServerCtrl.CadenaConeccion = CadenaConexionDBSQLServer

        Try
            ' If this throws, DtDBs keeps its previous value. That is why the timer path clears it
            ' before calling.
            DtDBs = SQLServerCtrl.ListaBasesDatos(False)
        Catch ex As Exception
            If MsgBoxes = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        End Try

        If Not DtDBs Is Nothing Then
            PruebaConexion = True
        End If
    End Sub


    Private Sub TIMER_Conectando_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_Conectando.Tick
        TIMER_Conectando.Enabled = False

        ' Cleared so that an old list cannot make a failed test look successful.
        DtDBs = Nothing
        Try
            VerificarDatos()
        Catch ex As Exception
            DtDBs = Nothing
        End Try

        TIMER_ValidandoConexion.Enabled = True
    End Sub

    Private Sub TIMER_ValidandoConexion_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_ValidandoConexion.Tick
        TIMER_ValidandoConexion.Enabled = False

        ' PruebaConexion is recomputed from the DtDBs of this test, which Conectando cleared first.
        If Not DtDBs Is Nothing Then
            PruebaConexion = True
        Else
            PruebaConexion = False
        End If

        TIMER_AplicandoEstatusConexion.Enabled = True
    End Sub

    Private Sub TIMER_AplicandoEstatusConexion_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_AplicandoEstatusConexion.Tick
        TIMER_AplicandoEstatusConexion.Enabled = False

        If PruebaConexion = True Then
            LABEL_ProbandoConexion.Text = "Conectado"
            LABEL_ProbandoConexion.BackColor = Color.GreenYellow

            ' CoreDB is only checked after a successful connection test.
            TIMER_ValidandoCoreDB.Enabled = True
        Else
            LABEL_ProbandoConexion.Text = "Desconectado"
            LABEL_ProbandoConexion.BackColor = Color.Red
        End If
    End Sub

    Private Sub TIMER_ValidandoCoreDB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_ValidandoCoreDB.Tick
        TIMER_ValidandoCoreDB.Enabled = False

        Try
            If PruebaConexion = True Then

                Dim CrearTablas As EvvaRia.DbControlEBS.CreateTablesEBS


                If Not ExisteDB("CoreDB") Then
                    ' This runs on the server-level string that VerificarDatos gave SQLServerCtrl.
                    ' The database is created before the connection string is switched to it.
                    SQLServerCtrl.EjecutaQuery("CREATE DATABASE CoreDB")

                    Dim Usuarios As New TablesSqlServerEBS
                    ' The USUARIOS tables are built from this template file next to the
                    ' executable, only when CoreDB did not already exist.
                    Usuarios.CargaScriptXml(Application.StartupPath & "\DataTemplate\USUARIOS.xml")

                    CrearTablas = New EvvaRia.DbControlEBS.CreateTablesEBS(AppId, "Admin")

                    ' This leaves the shared connection string pointing at CoreDB until something
                    ' regenerates it.
                    GeneraCadenaConexion("CoreDB")
                    CrearTablas.CrearTablas(CadenaConexionDBSQLServer, Usuarios)
                End If
            End If
        Catch ex As Exception
            If MsgBoxes = True Then
                MsgBox(ex.Message)
            End If

            If Not Command() = "" Then
                End
            End If
        End Try


    End Sub

    Private Sub TIMER_ValidaComandos_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_ValidaComandos.Tick
        ' Turns itself off on the first tick and does nothing else.
        TIMER_ValidaComandos.Enabled = False
    End Sub

    Private Sub CHECK_MsgBoxes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHECK_MsgBoxes.CheckedChanged

    End Sub

    Private Sub TIMER_ComandosFileText_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_ComandosFileText.Tick
        Try
            If System.IO.File.Exists(RutaComandos) Then
                ' The file is deleted before CheckCommand runs, so the next tick does not process
                ' the same command again. If reading throws, the file stays and is tried again on
                ' a later tick.
                Comandos = Fc.AbrirFileTxt(RutaComandos, System.Text.Encoding.UTF8, False)
                System.IO.File.Delete(RutaComandos)
                CheckCommand()
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
