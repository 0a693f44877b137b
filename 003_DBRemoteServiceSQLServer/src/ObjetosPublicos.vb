' Pushes rows from a local database file to a SQL Server database and writes the result back to
' each local row. CargaConfiguracionConexion and GuardaConfiguracionConexion read and write the
' server address, credentials, connection string and message-box flag as five encrypted lines of a
' .cfg file. Either the loader or GeneraCadenaConexion must set CadenaConexionDBSQLServer before
' any remote call. Inserts, Updates and their Specials variants pick local rows by RemoteId and
' EstatusSystem and hand each row to InsertarSQLServerRemote or ActualizarSQLServerRemote.
' ActualizaAcDBLocal then stamps the local row with the new status, a bumped Modificado counter
' and last-update fields. CountPrev and CountPost are shared by all four sync functions.
Imports EvvaRia
Imports EvvaRia.DbControlEBS

Module ObjetosPublicos
    Public AppId As String = Application.ProductName
    Public IpDBSQLServer As String = ""
    Public UsuarioDBSQLServer As String = ""
    Public PasswordDBSQLServer As String = ""
    ''' <summary>
    ''' Read by InsertarSQLServerRemote, ActualizarSQLServerRemote and Consultas. It is set either
    ''' straight from the fourth config line or rebuilt by GeneraCadenaConexion, and whichever runs
    ''' last wins.
    ''' </summary>
    Public CadenaConexionDBSQLServer As String = ""
    Public Cripta As FileControl
    Public Fc As FileControl = New FileControl
    Public Ac As AccessControl = New AccessControl
    Public SQLServerCtrl As SQLServerControl = New SQLServerControl
    ''' <summary>
    ''' Decides whether caught exceptions in the copy loops are shown, and is forwarded to
    ''' Ac.MsgBoxesAccess. The "Error al insertar" and "No se actualizo" boxes ignore it and always
    ''' appear.
    ''' </summary>
    Public MsgBoxes As Boolean = False
    ''' <summary>
    ''' Tablas is indexed by IndexFor in the sync functions and by position in Consultas, so its
    ''' order must match the order of the result sets.
    ''' </summary>
    Public TablasLocalesXml As TablesSqlServerEBS = New TablesSqlServerEBS
    Public Comandos As String = Command()
    Public RutaComandos As String = Application.StartupPath & "\" & AppId & ".command"
    ''' <summary>
    ''' These hold the row counts of the first and second query of whichever sync function ran last.
    ''' Each call overwrites them.
    ''' </summary>
    Public CountPrev As Integer = 0
    Public CountPost As Integer = 0
    Public Sc As SQLServerControl = New SQLServerControl

    ''' <summary>
    ''' Compared case-sensitively under the default Option Compare Binary. End stops the whole
    ''' process at once when the command line is exactly VERSION; any other value just returns.
    ''' </summary>
    Public Sub CheckCommand()
        If Comandos = "VERSION" Then
            End
        End If
        Return
    End Sub

    ''' <summary>
    ''' Settings are positional: line order decides the field, and the key before "=" is ignored. A
    ''' file of three lines or fewer leaves every global unchanged.
    ''' </summary>
    Public Sub CargaConfiguracionConexion()
        Dim Texto As String
        Texto = Fc.AbrirFileTxt(Application.StartupPath & "\DBRemoteServiceSQLServer.cfg", System.Text.Encoding.UTF8, False)
        Dim Vars() As String
        Vars = Split(Texto, vbCrLf)
        If Vars.Count > 3 Then
            ' Splitting with a limit of 2 keeps everything after the first "=". For example,
            ' "CadenaConexionDBSQLServer=Data Source=srv;User Id=u" yields "Data Source=srv;User
            ' Id=u". A line without "=" makes index (1) throw, and the exception leaves this
            ' method.
            Vars(0) = Split(Dencriptar(Vars(0), 5), "=", 2)(1)
            Vars(1) = Split(Dencriptar(Vars(1), 5), "=", 2)(1)
            Vars(2) = Split(Dencriptar(Vars(2), 5), "=", 2)(1)
            Vars(3) = Split(Dencriptar(Vars(3), 5), "=", 2)(1)
            Try
                ' A four-line file has no Vars(4). The catch grows the array to five entries and
                ' defaults the flag to "False".
                Vars(4) = Split(Dencriptar(Vars(4), 5), "=", 2)(1)
            Catch ex As Exception
                ReDim Preserve Vars(4)
                Vars(4) = "False"
            End Try
            IpDBSQLServer = Vars(0)
            UsuarioDBSQLServer = Vars(1)
            PasswordDBSQLServer = Vars(2)
            CadenaConexionDBSQLServer = Vars(3)
            ' Convert.ToBoolean accepts "True" or "False" in any letter case, which matches what
            ' the saver writes by concatenating a Boolean.
            MsgBoxes = Convert.ToBoolean(Vars(4))
        End If
    End Sub

    ''' <summary>
    ''' Writes the same five keys in the order the loader reads them, joined by vbCrLf to match its
    ''' Split. Each line is encrypted on its own with the same second argument, 5, that the loader
    ''' passes to Dencriptar.
    ''' </summary>
    Public Sub GuardaConfiguracionConexion()
        Dim Texto As String
        Texto = Encriptar("IpDBSQLServer=" & IpDBSQLServer, 5)
        Texto = Texto & vbCrLf & Encriptar("UsuarioDBSQLServer=" & UsuarioDBSQLServer, 5)
        Texto = Texto & vbCrLf & Encriptar("PasswordDBSQLServer=" & PasswordDBSQLServer, 5)
        Texto = Texto & vbCrLf & Encriptar("CadenaConexionDBSQLServer=" & CadenaConexionDBSQLServer, 5)
        Texto = Texto & vbCrLf & Encriptar("MsgBoxes=" & MsgBoxes, 5)
        Fc.CreaArchivo(Application.StartupPath & "\DBRemoteServiceSQLServer.cfg", Texto, False, False)
    End Sub

    ''' <summary>
    ''' Values are joined as given, with no escaping. An empty Catalogo drops Initial Catalog. For
    ''' example, ("srv","Ventas","u","p") gives "Data Source=srv;Initial Catalog=Ventas;User
    ''' Id=u;Password=p".
    ''' </summary>
    Public Function SQLServer_Conexion(DataBaseDataSource As String, Catalogo As String, Usuario As String, Password As String) As String
        Dim CadenaConexion As String
        If Catalogo = "" Then
            CadenaConexion = "Data Source=" & DataBaseDataSource & ";User Id=" & Usuario & ";Password=" & Password
        Else
            CadenaConexion = "Data Source=" & DataBaseDataSource & ";Initial Catalog=" & Catalogo & ";User Id=" & Usuario & ";Password=" & Password
        End If
        Return CadenaConexion
    End Function

    ''' <summary>
    ''' DBInitial has no type, so it is Object. This replaces any connection string the loader read
    ''' with one built from the three stored fields.
    ''' </summary>
    Public Sub GeneraCadenaConexion(Optional DBInitial = "")
        CadenaConexionDBSQLServer = SQLServer_Conexion(IpDBSQLServer, DBInitial, UsuarioDBSQLServer, PasswordDBSQLServer)
    End Sub

    ''' <summary>
    ''' Selects local rows never sent (trimmed RemoteId '0') with EstatusSystem 0. It counts them,
    ''' waits five seconds and counts again, and sends only if both counts match and are non-zero.
    ''' Example: counts 3 then 4 return "Nuez" and send nothing this pass; 3 then 0 return ""; 0 at
    ''' first, or a finished loop, return "OK". The values passed in for DtConsultaRegistro,
    ''' IdDbLocal and UltimoIdRegRemote are replaced before use.
    ''' </summary>
    Public Function Inserts(IndexFor As Integer, DtConsultaRegistro As DataTable, TablaLocal As String, RutaDBLocal As String, IdDbLocal As Integer, UltimoIdRegRemote As Integer, AppIdLocal As String, Userlocal As String, IdRemoteDb As String) As String
        DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)='0' AND EstatusSystem=0")
        CountPrev = DtConsultaRegistro.Rows.Count
        If CountPrev > 0 Then
            ' Blocks the calling thread for 5000 ms between the two counts.
            Threading.Thread.Sleep(5000)
            DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)='0' AND EstatusSystem=0")
            CountPost = DtConsultaRegistro.Rows.Count
            If CountPrev = CountPost And CountPost <> 0 Then
                Dim DtConsultaRegistroInsert As DataTable
                For J As Integer = 0 To DtConsultaRegistro.Rows.Count - 1 Step 1
                    ' Each row goes into its own one-row table with the same columns, because
                    ' InsertarSQLServerRemote and ActualizarSQLServerRemote read only Rows(0).
                    DtConsultaRegistroInsert = DtConsultaRegistro.Clone
                    DtConsultaRegistroInsert.ImportRow(DtConsultaRegistro.Rows(J))
                    IdDbLocal = DtConsultaRegistroInsert.Rows(0)("RowId")
                    UltimoIdRegRemote = InsertarSQLServerRemote(AppIdLocal, Userlocal, DtConsultaRegistroInsert, TablasLocalesXml.Tablas(IndexFor))
                    ' A remote id of 0 counts as failure. The local row keeps RemoteId '0', so a
                    ' later pass selects it again.
                    If UltimoIdRegRemote = 0 Then
                        MsgBox("Error al insertar registro", MsgBoxStyle.Critical)
                    Else
                        ' Uses the default EstatusSystem of 1, which moves the row out of this
                        ' function's filter.
                        ActualizaRemoteIdLocal(AppIdLocal, Userlocal, UltimoIdRegRemote, TablasLocalesXml.Tablas(IndexFor), IdDbLocal, RutaDBLocal)
                    End If
                    DtConsultaRegistroInsert.Clear()
                    DtConsultaRegistroInsert = Nothing
                Next
            Else
                If CountPost = 0 Then
                    Return ""
                Else
                    Return "Nuez"
                End If
            End If
        End If
        Inserts = "OK"
    End Function

    ''' <summary>
    ''' Works like Inserts, but EstatusSystemFilter chooses the rows and EstatusSystemValue is
    ''' written on success. Filter 0 with value 1 reproduces Inserts.
    ''' </summary>
    Public Function InsertsSpecials(IndexFor As Integer, DtConsultaRegistro As DataTable, TablaLocal As String, RutaDBLocal As String, IdDbLocal As Integer, UltimoIdRegRemote As Integer, AppIdLocal As String, Userlocal As String, IdRemoteDb As String, EstatusSystemFilter As Integer, EstatusSystemValue As Integer) As String
        DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)='0' AND EstatusSystem=" & EstatusSystemFilter)
        CountPrev = DtConsultaRegistro.Rows.Count
        If CountPrev > 0 Then
            Threading.Thread.Sleep(5000)
            DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)='0' AND EstatusSystem=" & EstatusSystemFilter)
            CountPost = DtConsultaRegistro.Rows.Count
            If CountPrev = CountPost And CountPost <> 0 Then
                Dim DtConsultaRegistroInsert As DataTable
                For J As Integer = 0 To DtConsultaRegistro.Rows.Count - 1 Step 1
                    DtConsultaRegistroInsert = DtConsultaRegistro.Clone
                    DtConsultaRegistroInsert.ImportRow(DtConsultaRegistro.Rows(J))
                    IdDbLocal = DtConsultaRegistroInsert.Rows(0)("RowId")
                    UltimoIdRegRemote = InsertarSQLServerRemote(AppIdLocal, Userlocal, DtConsultaRegistroInsert, TablasLocalesXml.Tablas(IndexFor))
                    If UltimoIdRegRemote = 0 Then
                        MsgBox("Error al insertar registro", MsgBoxStyle.Critical)
                    Else
                        ActualizaRemoteIdLocal(AppIdLocal, Userlocal, UltimoIdRegRemote, TablasLocalesXml.Tablas(IndexFor), IdDbLocal, RutaDBLocal, EstatusSystemValue)
                    End If
                    DtConsultaRegistroInsert.Clear()
                    DtConsultaRegistroInsert = Nothing
                Next
                Return "OK"
            Else
                If CountPost = 0 Then
                    Return ""
                Else
                    Return "Nuez"
                End If
            End If
        Else
            Return "OK"
        End If
    End Function

    ''' <summary>
    ''' Selects rows already linked to a remote row (trimmed RemoteId not '0') with EstatusSystem 2.
    ''' It uses the same two-count check and return values as Inserts. After each successful remote
    ''' update, the local status becomes 3, the default in ActualizarSQLServerRemote.
    ''' </summary>
    Public Function Updates(IndexFor As Integer, DtConsultaRegistro As DataTable, TablaLocal As String, RutaDBLocal As String, IdDbLocal As Integer, UltimoIdRegRemote As Integer, AppIdLocal As String, Userlocal As String, IdRemoteDb As String) As String
        DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)<>'0' AND EstatusSystem=2")
        CountPrev = DtConsultaRegistro.Rows.Count
        If CountPrev > 0 Then
            Threading.Thread.Sleep(5000)
            DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)<>'0' AND EstatusSystem=2")
            CountPost = DtConsultaRegistro.Rows.Count
            If CountPrev = CountPost And CountPost <> 0 Then
                Dim DtConsultaRegistroUpdate As DataTable
                For J As Integer = 0 To DtConsultaRegistro.Rows.Count - 1 Step 1
                    DtConsultaRegistroUpdate = DtConsultaRegistro.Clone
                    DtConsultaRegistroUpdate.ImportRow(DtConsultaRegistro.Rows(J))
                    IdDbLocal = DtConsultaRegistroUpdate.Rows(0)("RowId")
                    ' RemoteId is read as text, then converted implicitly to the Integer parameter
                    ' of ActualizarSQLServerRemote. A non-numeric value throws there.
                    IdRemoteDb = DtConsultaRegistroUpdate.Rows(0)("RemoteId")
                    ActualizarSQLServerRemote(AppIdLocal, Userlocal, DtConsultaRegistroUpdate, TablasLocalesXml.Tablas(IndexFor), IdRemoteDb, IdDbLocal, RutaDBLocal)
                    DtConsultaRegistroUpdate.Clear()
                    DtConsultaRegistroUpdate = Nothing
                Next
                Return "OK"
            Else
                If CountPost = 0 Then
                    Return ""
                Else
                    Return "Nuez"
                End If
            End If
        Else
            Return "OK"
        End If
    End Function

    ''' <summary>
    ''' Works like Updates, with EstatusSystemFilter choosing the rows and EstatusSystemValue
    ''' written locally after a successful remote update.
    ''' </summary>
    Public Function UpdatesSpecials(IndexFor As Integer, DtConsultaRegistro As DataTable, TablaLocal As String, RutaDBLocal As String, IdDbLocal As Integer, UltimoIdRegRemote As Integer, AppIdLocal As String, Userlocal As String, IdRemoteDb As String, EstatusSystemFilter As Integer, EstatusSystemValue As Integer) As String
        DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)<>'0' AND EstatusSystem=" & EstatusSystemFilter)
        CountPrev = DtConsultaRegistro.Rows.Count
        If CountPrev > 0 Then
            Threading.Thread.Sleep(5000)
            DtConsultaRegistro = Ac.Access_QueryExe(Ac.Access_Conexion(RutaDBLocal, "", ""), "SELECT * FROM " & TablaLocal & " WHERE trim(RemoteId)<>'0' AND EstatusSystem=" & EstatusSystemFilter)
            CountPost = DtConsultaRegistro.Rows.Count
            If CountPrev = CountPost And CountPost <> 0 Then
                Dim DtConsultaRegistroUpdate As DataTable
                For J As Integer = 0 To DtConsultaRegistro.Rows.Count - 1 Step 1
                    DtConsultaRegistroUpdate = DtConsultaRegistro.Clone
                    DtConsultaRegistroUpdate.ImportRow(DtConsultaRegistro.Rows(J))
                    IdDbLocal = DtConsultaRegistroUpdate.Rows(0)("RowId")
                    IdRemoteDb = DtConsultaRegistroUpdate.Rows(0)("RemoteId")
                    ActualizarSQLServerRemote(AppIdLocal, Userlocal, DtConsultaRegistroUpdate, TablasLocalesXml.Tablas(IndexFor), IdRemoteDb, IdDbLocal, RutaDBLocal, EstatusSystemValue)
                    DtConsultaRegistroUpdate.Clear()
                    DtConsultaRegistroUpdate = Nothing
                Next
                Return "OK"
            Else
                If CountPost = 0 Then
                    Return ""
                Else
                    Return "Nuez"
                End If
            End If
        Else
            Return "OK"
        End If
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is Object, and callers convert it to Integer.
    ''' Ct.UltimoIdReg is returned after Insert, and callers treat 0 as failure.
    ''' </summary>
    Public Function InsertarSQLServerRemote(AppIdLocal As String, Userlocal As String, DtConsultaRegistro As DataTable, TablaLocal As TablesSqlServerEBS.TableSqlServerEBS)
        Dim Reg As DbControlEBS.CreateTablesEBS.Registro = New DbControlEBS.CreateTablesEBS.Registro(TablaLocal)
        Try
            ' Copying starts at column index 10, so columns 0 to 9 of the local row are never
            ' sent.
            For qy As Integer = 10 To DtConsultaRegistro.Columns.Count - 1
                ' Nulls are replaced in the one-row copy only, never in the caller's table. A text
                ' column gets "", and a column that refuses text gets 0.
                If DtConsultaRegistro.Rows(0)(qy) Is DBNull.Value Then
                    Try
                        DtConsultaRegistro.Rows(0)(qy) = ""
                    Catch ex As Exception
                        ' A column that takes neither, such as a date, stays null and is skipped
                        ' below.
                        Try
                            DtConsultaRegistro.Rows(0)(qy) = 0
                        Catch ex2 As Exception
                        End Try
                    End Try
                End If
                Try
                    ' Trim turns every value into a String before it reaches Reg. A column that
                    ' Reg rejects is skipped without notice.
                    Reg(DtConsultaRegistro.Columns(qy).ColumnName) = Trim(DtConsultaRegistro.Rows(0)(qy))
                Catch ez As Exception
                End Try
            Next
        Catch ex As Exception
            If MsgBoxes = True Then
                MsgBox(ex.Message)
            End If
        End Try
        Dim Ct As DbControlEBS.CreateTablesEBS = New DbControlEBS.CreateTablesEBS(AppIdLocal, Userlocal)
        Ct.Insert(CadenaConexionDBSQLServer, Reg)
        Return Ct.UltimoIdReg
    End Function

    ''' <summary>
    ''' Builds one batch of SELECT statements, one per table in Tablas order, and runs it in a
    ''' single call. Example: database "Ventas" with tables A and B gives "SELECT * FROM
    ''' Ventas.dbo.A; SELECT * FROM Ventas.dbo.B", and the result tables are then renamed A and B by
    ''' position. Tablas must hold at least one entry.
    ''' </summary>
    Public Function Consultas(NombreDBRemote As String, RutaDBLocal As String, AppIdLocal As String, Userlocal As String) As DataSet
        Dim DsConsulta As DataSet = New DataSet
        Sc.CadenaConeccion = CadenaConexionDBSQLServer
        Dim Consulta As String = "SELECT * FROM " & NombreDBRemote & ".dbo." & TablasLocalesXml.Tablas(0).TableName
        For tbls As Integer = 1 To TablasLocalesXml.Tablas.Count - 1
            Consulta = Consulta & "; SELECT * FROM " & NombreDBRemote & ".dbo." & TablasLocalesXml.Tablas(tbls).TableName
        Next
        DsConsulta = Sc.EjecutaQuery(Consulta)
        For tbl As Integer = 0 To TablasLocalesXml.Tablas.Count - 1
            DsConsulta.Tables(tbl).TableName = TablasLocalesXml.Tablas(tbl).TableName
        Next
        Return DsConsulta
    End Function

    ''' <summary>
    ''' Returns the result of Ac.Access_UpdateInTabla as Object. Modificado is read from the row
    ''' matching FiltroLlaveUpdate and increased by one, so 4 becomes 5. It is set to 0 when no row
    ''' matches or the value can't convert; Convert.ToInt32 on DBNull throws, which also gives 0.
    ''' </summary>
    Public Function ActualizaAcDBLocal(RegUpdate As DbControlEBS.CreateTablesEBS.RegistroUpdate, AppIdLocal As String, Userlocal As String, TablaLocal As DbControlEBS.TablesSqlServerEBS.TableSqlServerEBS, IdDbLocal As String, RutaDBLocal As String)
        Ac.MsgBoxesAccess = MsgBoxes
        Dim Cadena As String = Ac.Access_Conexion(RutaDBLocal, "", "")
        Dim ConsultaModificado As DataTable = Ac.Access_QueryExe(Cadena, "SELECT Modificado FROM " & TablaLocal.TableName & " WHERE " & RegUpdate.FiltroLlaveUpdate)
        If ConsultaModificado.Rows.Count > 0 Then
            Try
                RegUpdate("Modificado") = Convert.ToInt32(ConsultaModificado.Rows(0)("Modificado")) + 1
            Catch ex As Exception
                RegUpdate("Modificado") = 0
            End Try
        Else
            RegUpdate("Modificado") = 0
        End If
        RegUpdate("LastUpdateBy") = Userlocal
        RegUpdate("LastUpdateAppId") = AppIdLocal
        ' DateTime.Now gives local machine time.
        RegUpdate("LastUpdateDate") = DateTime.Now
        Return Ac.Access_UpdateInTabla(Cadena, RegUpdate.TableName, RegUpdate.CamposUpdate, RegUpdate.TiposUpdate, RegUpdate.ValoresUpdate, RegUpdate.FiltroLlaveUpdate)
    End Function

    ''' <summary>
    ''' Links the local row to its remote id and sets its status, 1 by default. The filter is built
    ''' by concatenation: IdDbLocal "42" gives "RowId=42".
    ''' </summary>
    Public Sub ActualizaRemoteIdLocal(AppIdLocal As String, Userlocal As String, UltimoIdReg As Integer, TablaLocal As TablesSqlServerEBS.TableSqlServerEBS, IdDbLocal As String, RutaDBLocal As String, Optional EstatusSystem As Integer = 1)
        Dim RegUpdate As DbControlEBS.CreateTablesEBS.RegistroUpdate = New DbControlEBS.CreateTablesEBS.RegistroUpdate(TablaLocal, "RowId=" & IdDbLocal)
        RegUpdate("RemoteId") = UltimoIdReg
        RegUpdate("EstatusSystem") = EstatusSystem
        ActualizaAcDBLocal(RegUpdate, AppIdLocal, Userlocal, TablaLocal, IdDbLocal, RutaDBLocal)
    End Sub

    ''' <summary>
    ''' The remote row is matched by comparing its RowId with the local RemoteId. Columns are copied
    ''' from index 10 on, with the same null handling as InsertarSQLServerRemote.
    ''' </summary>
    Public Sub ActualizarSQLServerRemote(AppIdLocal As String, Userlocal As String, DtConsultaRegistro As DataTable, TablaLocal As TablesSqlServerEBS.TableSqlServerEBS, IdRemoteDb As Integer, IdDbLocal As Integer, RutaDBLocal As String, Optional EstatusSystemValue As Integer = 3)
        Dim RegUpdate As DbControlEBS.CreateTablesEBS.RegistroUpdate = New DbControlEBS.CreateTablesEBS.RegistroUpdate(TablaLocal, "RowId=" & IdRemoteDb)
        Try
            For qy As Integer = 10 To DtConsultaRegistro.Columns.Count - 1
                If DtConsultaRegistro.Rows(0)(qy) Is DBNull.Value Then
                    Try
                        DtConsultaRegistro.Rows(0)(qy) = ""
                    Catch ex As Exception
                        Try
                            DtConsultaRegistro.Rows(0)(qy) = 0
                        Catch ex2 As Exception
                        End Try
                    End Try
                End If
                Try
                    RegUpdate(DtConsultaRegistro.Columns(qy).ColumnName) = Trim(DtConsultaRegistro.Rows(0)(qy))
                Catch ez As Exception

                End Try
            Next
        Catch ex As Exception
            If MsgBoxes = True Then
                MsgBox(ex.Message)
            End If
        End Try
        Dim Ct As DbControlEBS.CreateTablesEBS = New DbControlEBS.CreateTablesEBS(AppIdLocal, Userlocal)
        Dim Rt As Boolean = Ct.Update(CadenaConexionDBSQLServer, RegUpdate)
        If Rt = False Then
            MsgBox("No se actualizo el registro en SQLServer")
            ' The local row keeps its status, so a later pass sends the change again.
            Exit Sub
        End If
        ' This second update targets the local row by its own RowId, not the remote id. It writes
        ' EstatusSystemValue through ActualizaAcDBLocal, which also bumps Modificado.
        Dim RegUpdate2 As DbControlEBS.CreateTablesEBS.RegistroUpdate
        RegUpdate2 = New DbControlEBS.CreateTablesEBS.RegistroUpdate(TablaLocal, "RowId=" & IdDbLocal)
        RegUpdate2("EstatusSystem") = EstatusSystemValue
        ActualizaAcDBLocal(RegUpdate2, AppIdLocal, Userlocal, TablaLocal, IdDbLocal, RutaDBLocal)
    End Sub
End Module
