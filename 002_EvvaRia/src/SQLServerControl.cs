/*
 * Wraps a single SqlConnection to run SQL Server work. It covers opening and closing the
 * connection, local transactions with savepoints, plain scripts, batches, queries and
 * parameterized commands, stored procedures and catalog listings. It also has helpers that build
 * CREATE, ALTER, DROP, INSERT and UPDATE statements from string arrays. The methods that run SQL
 * open the connection themselves when it is closed and close it again afterwards, but leave it
 * open when it was already open. That is how a transaction started by IniciarTransaccion keeps
 * using one connection across calls. Shared state is conn, the transaction and its command,
 * FilasAfectadas and the error fields. The usual failure path stores the message and stack trace,
 * then throws a new exception when MostrarErrores is true or returns false or null otherwise;
 * InsertaEnTabla and ActualizaEnTabla instead just return false.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace EvvaRia
{
    public class SQLServerControl
    {
        /// <summary>
        /// When true, a failure throws a new exception whose text joins a Spanish prefix with the
        /// original message. When false, the method returns false or null and the caller must read
        /// Error, MensajeError and MensajeStackTrace. EjecutaScriptPorLotes switches it off for the
        /// length of a batch.
        /// </summary>
        public bool MostrarErrores = true;
        /// <summary>
        /// Failure paths set this to true, and nothing in this class sets it back to false. So it
        /// reports that some call has failed since the object was created, not that the last call
        /// did.
        /// </summary>
        public bool Error;
        public string MensajeError;
        public string MensajeStackTrace;

        /// <summary>
        /// The one connection every method of this object uses. Conectar assigns its connection
        /// string and opens it, and Desconectar closes it.
        /// </summary>
        private SqlConnection conn = new SqlConnection();
        /// <summary>
        /// Must be set before the first connection, because an empty string makes Conectar fail. It
        /// is copied into conn on every Conectar call, so a change takes effect at the next open.
        /// </summary>
        public string CadenaConeccion = "";
        /// <summary>
        /// Changed only by Conectar and Desconectar. Most SQL methods read it on entry to decide
        /// whether they must open, and later close, the connection themselves.
        /// </summary>
        private bool _Conectado;
        public bool Conectado
        {
            get
            {
                return _Conectado;
            }
        }
        /// <summary>
        /// True from IniciarTransaccion until a commit or a full rollback. While it is true, the
        /// SQL methods attach SQLTransaccion to their commands.
        /// </summary>
        private bool _Transaccion;
        public bool Transaccion
        {
            get
            {
                return _Transaccion;
            }
        }
        private SqlTransaction SQLTransaccion;
        /// <summary>
        /// Inside a transaction this holds the command built by IniciarTransaccion, which
        /// EjecutaScript reuses. Outside one, EjecutaScript replaces it with a new command on conn.
        /// </summary>
        private SqlCommand cm;
        /// <summary>
        /// Holds the row count from the last successful EjecutaScript, and failure paths across the
        /// class reset it to 0. EjecutaQuery and EjecutaQueryWithParameters leave it unchanged on
        /// success.
        /// </summary>
        public int FilasAfectadas;

        public SQLServerControl()
        {
        }

        #region "Conexiones"
        /// <summary>
        /// Opens conn with CadenaConeccion and returns true on success. Opening an already open
        /// SqlConnection throws, so callers here check the connection state before calling it.
        /// </summary>
        public bool Conectar()
        {
            //Conectando
            if (CadenaConeccion == "")
            {
                this.Error = true;
                this.MensajeError = "No cuenta con una conexion disponible para conectar con SQLServer.";
                this.MensajeStackTrace = "No cuenta con una conexion disponible para conectar con SQLServer.";
                if (MostrarErrores)
                    throw new Exception("No cuenta con una conexion disponible para conectar con SQLServer.");
                return false;
            }
            else
            {
                conn.ConnectionString = CadenaConeccion;
                try
                {
                    //Intentar conectar
                    conn.Open();
                    _Conectado = true; //Conectado
                }
                catch (Exception ex)
                {
                    this.Error = true;
                    this.MensajeError = ex.Message;
                    this.MensajeStackTrace = ex.StackTrace;
                    if (MostrarErrores)
                        throw new Exception("Error al conectar con SQLServer." + ex.Message);
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Closing conn while a transaction is pending rolls that transaction back on the server.
        /// Inside a transaction, call this only after FinalizaTransaccion.
        /// </summary>
        public bool Desconectar()
        {
            try
            {
                //Desconectando
                conn.Close();
                _Conectado = false; //Desconectado
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                if (MostrarErrores)
                    throw new Exception("Error al desconectar con SQLServer." + ex.Message);
                return false;
            }
        }
        #endregion

        #region "Transacciones"

        /// <summary>
        /// Opens the connection if needed and starts a local transaction, named only when
        /// NombreTransaccion is not empty. It also builds cm bound to the transaction for
        /// EjecutaScript to reuse. The connection stays open until Desconectar, since the
        /// transaction lives on it. Call this before GuardaTransaccion or FinalizaTransaccion.
        /// </summary>
        public bool IniciarTransaccion(string NombreTransaccion="")
        {
            try
            {
                // The result of Conectar is not checked here. If it fails without throwing,
                // BeginTransaction on the closed connection throws and the catch below handles it.
                if (!this.Conectado)
                    this.Conectar();
                if (NombreTransaccion == "")
                    SQLTransaccion = conn.BeginTransaction();
                else
                    SQLTransaccion = conn.BeginTransaction(NombreTransaccion);
                cm = conn.CreateCommand();
                // SqlClient rejects a command on a connection with a pending local transaction
                // unless the command's Transaction is set. For that reason, every command used
                // while _Transaccion is true gets it.
                cm.Transaction = SQLTransaccion;
                _Transaccion = true;
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                if (MostrarErrores)
                    throw new Exception("Error al iniciar BeginTransaction en SQLServer." + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Creates a named savepoint inside the current transaction, which FinalizaTransaccion can
        /// later roll back to. If called before IniciarTransaccion, SQLTransaccion is null and the
        /// resulting exception takes the usual failure path.
        /// </summary>
        public bool GuardaTransaccion(string PuntoAlmacenamiento)
        {
            try
            {
                SQLTransaccion.Save(PuntoAlmacenamiento);
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                if (MostrarErrores)
                    throw new Exception("Error al finalizar BeginTransaction en SQLServer." + ex.Message);
                return false;
            }
        }

        public enum TypeFinishedTransaction
        {
            Commit,Rollback
        }
        /// <summary>
        /// A Commit ends the whole transaction, and a Rollback with an empty name undoes all of it.
        /// Example: IniciarTransaccion, EjecutaScript(A), GuardaTransaccion("p1"),
        /// EjecutaScript(B), then Rollback with "p1" undoes only B and Transaccion stays true; a
        /// later Commit keeps A. conn is left open in every case.
        /// </summary>
        public bool FinalizaTransaccion(TypeFinishedTransaction TipoTermino , string TransaccionOPuntoAlmacenamiento="")
        {
            try
            {
                switch (TipoTermino)
                {
                    case TypeFinishedTransaction.Commit:
                        SQLTransaccion.Commit();
                        break;
                    case TypeFinishedTransaction.Rollback:
                        if(TransaccionOPuntoAlmacenamiento!="")
                            SQLTransaccion.Rollback(TransaccionOPuntoAlmacenamiento);
                        else
                            SQLTransaccion.Rollback();
                        break;
                }
                // A rollback to a save point keeps the transaction open.
                _Transaccion = TipoTermino == TypeFinishedTransaction.Rollback && TransaccionOPuntoAlmacenamiento != "";
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                if (MostrarErrores)
                    throw new Exception("Error al finalizar BeginTransaction en SQLServer." + ex.Message);
                return false;
            }
        }
        #endregion

        #region "SQL"
        /// <summary>
        /// Runs a statement that returns no rows and stores its row count in FilasAfectadas.
        /// ConectarSW records whether the connection was closed on entry, and only then does this
        /// method open and close it. Inside a transaction, or after an explicit Conectar, the
        /// connection therefore stays open.
        /// </summary>
        public bool EjecutaScript(string ScriptSQL)
        {
            bool ConectarSW = !this.Conectado;
            try
            {
                // Reusing the transaction's command makes the statement run inside that
                // transaction.
                if (Transaccion)
                {
                    cm.CommandText = ScriptSQL;
                }
                else
                {
                    cm = new SqlCommand(ScriptSQL, conn);
                }
                if (ConectarSW)
                    this.Conectar();
                
                // ExecuteNonQuery gives -1 for statements that report no row count, such as CREATE
                // TABLE.
                FilasAfectadas = cm.ExecuteNonQuery();
                
                if (ConectarSW)
                    this.Desconectar();
            }
            catch (Exception ex)
            {
                // A connection opened here is closed on an error too.
                if (ConectarSW && this.Conectado)
                    this.Desconectar();
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al ejecutar el scriptSQL." + ex.Message);
                return false;
            }
            return true;
        }
        /// <summary>
        /// Splits ScriptSQL at the control character with code 1 and runs each non-empty piece
        /// through EjecutaScript. Error throwing is turned off so that one failing piece does not
        /// stop the rest. Each failure's message and stack trace are appended to LogErroresTemp,
        /// which starts over on every call. The method returns true even when pieces fail: with
        /// three pieces where the second fails, the first and third still run and the log holds one
        /// entry.
        /// </summary>
        public bool EjecutaScriptPorLotes(string ScriptSQL)
        {
            try
            {
                string[] Sentencias;
                Sentencias = ScriptSQL.Split(Convert.ToChar(1));
                LogErroresTemp = "-------------------";

                // The caller's setting is restored after the loop.
                bool MostrarErroresAnterior = MostrarErrores;
                MostrarErrores = false;
                for (int cnt = 0; cnt < Sentencias.Length; cnt++)
                {
                    // Empty pieces, such as the one after a trailing separator, are skipped.
                    if (Sentencias[cnt] != "")
                    {
                        if (EjecutaScript(Sentencias[cnt]) == false)
                        {
                            LogErroresTemp = LogErroresTemp + "\r\n-------------------\r\n" + MensajeError + "\r\n" + MensajeStackTrace;
                        }
                    }
                }
                MostrarErrores = MostrarErroresAnterior;
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al ejecutar el scriptSQL." + ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Fills a DataSet with one table per result set. Statements without a result set, such as
        /// the DROP, ALTER, CREATE and INSERT built elsewhere in this class, give an empty DataSet,
        /// which those callers treat as success. The method returns null on failure when
        /// MostrarErrores is false.
        /// </summary>
        public DataSet EjecutaQuery(string ScriptSQL)
        {
            bool ConectarSW = !this.Conectado;
            try
            {
                // Access type names become SQL Server's; quoted text and other words stay as they are.
                ScriptSQL = Regex.Replace(ScriptSQL, @"'[^']*'|\b(AUTOINCREMENT|DOUBLE|DATE)\b", m => m.Value == "AUTOINCREMENT" ? "INT" : m.Value == "DOUBLE" ? "FLOAT" : m.Value == "DATE" ? "DATETIME" : m.Value);
                DataSet ds = new DataSet();

                if (ConectarSW)
                    this.Conectar();

                SqlDataAdapter da = new SqlDataAdapter(ScriptSQL, conn);
                // Without this, the adapter's command would be rejected while a transaction is
                // pending on conn.
                if (Transaccion)
                    da.SelectCommand.Transaction = SQLTransaccion;
                da.Fill(ds);

                if (ConectarSW)
                    this.Desconectar();

                return ds;
            }
            catch (Exception ex)
            {
                if (ConectarSW && this.Conectado)
                    this.Desconectar();
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al ejecutar el scriptSQL." + ex.Message);
                return null;
            }
        }

        public bool EjecutaQueryWithParameters(string ScriptSQL, string[] Campos, string[] Tipo, object[] Valores)
        {
            bool Resultado = false;
            // Decides whether to open and close the connection by its actual state rather than by
            // Conectado.
            bool ConectarSW = conn.State == ConnectionState.Closed;
            {
                using (SqlCommand cmd = new SqlCommand(ScriptSQL, conn))
                {
                    cmd.CommandType = System.Data.CommandType.Text;
                    if (Transaccion)
                        cmd.Transaction = SQLTransaccion;
                    // Binding happens before the try block. If Valores is shorter than Campos, the
                    // exception reaches the caller without being recorded.
                    for (int i = 0; i < Campos.Count(); i++)
                    {
                        cmd.Parameters.AddWithValue("@" + Campos[i], Valores[i]);
                    }
                    try
                    {
                        if (ConectarSW)
                            Conectar();
                        Resultado = (cmd.ExecuteNonQuery() > 0);
                    }
                    catch (Exception ex)
                    {
                        this.Error = true;
                        this.MensajeError = ex.Message;
                        this.MensajeStackTrace = ex.StackTrace;
                        FilasAfectadas = 0;
                        if (MostrarErrores)
                            throw new Exception("Error al ejecutar el scriptSQL." + ex.Message);
                        Resultado = false;
                    }
                    finally
                    {
                        // Closes the connection only when this call opened it, whether the command
                        // succeeded, returned false or threw.
                        if (ConectarSW && conn.State == ConnectionState.Open)
                            Desconectar();
                    }
                }
            }
            return Resultado;
        }
        /// <summary>
        /// Lists the server's logins of kinds SQL_LOGIN, WINDOWS_LOGIN and WINDOWS_GROUP. Each row
        /// has the name, kind, disabled flag and default database, sorted by default database.
        /// </summary>
        public DataTable ListUserLogin()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("SELECT name,type_desc,is_disabled,default_database_name  FROM sys.server_principals WHERE type_desc IN ('SQL_LOGIN','WINDOWS_LOGIN','WINDOWS_GROUP') order by default_database_name");
                // If EjecutaQuery returned null, reading Tables[0] throws, and the catch below
                // records the error again under its own message. The other listing methods follow
                // the same pattern.
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de tablas." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns a one-row, one-column table holding SUSER_SNAME(), the login the connection runs
        /// under.
        /// </summary>
        public DataTable UserLogged()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select SUSER_SNAME()");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de tablas." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Reads database names from master.dbo.sysdatabases. With AllSystem false, master, model,
        /// msdb and tempdb are left out.
        /// </summary>
        public DataTable ListaBasesDatos(bool AllSystem=false)
        {
            DataSet ds= new DataSet();
            try
            {
                if(AllSystem)
                    ds = EjecutaQuery("SELECT name FROM master.dbo.sysdatabases");
                else
                    ds = EjecutaQuery("SELECT name FROM master.dbo.sysdatabases WHERE name NOT IN ('master','model','msdb','tempdb')");
                    
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de tablas." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns one column, name, holding the user tables (type 'U') of the connection's current
        /// database. TablaExiste reads that column by index 0.
        /// </summary>
        public DataTable ListaTablas()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("SELECT name from sysobjects where type='U'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de tablas." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns the names of the stored procedures (type 'P') in the current database, in one
        /// column.
        /// </summary>
        public DataTable ListaProcedimientos()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select name from sysobjects where type='P'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de procedimientos." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns the names of the views (type 'V') in the current database.
        /// </summary>
        public DataTable ListaVistas()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select name from sysobjects where type='V'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de vistas." + ex.Message);
                return null;
            }
        }
        public DataTable ListaTriggers()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select name from sysobjects where type='T'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de Triggers." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns the names of the foreign-key constraints (type 'F'), not the names of the tables
        /// that hold them.
        /// </summary>
        public DataTable ListaLlavesForaneas()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select name from sysobjects where type='F'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de Llaves Foraneas." + ex.Message);
                return null;
            }
        }
        public DataTable ListaLlavesPrimarias()
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("select name from sysobjects where type='K'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de Llaves Primarias." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Returns the name, type, maximum character length and nullability of each column of every
        /// table named Tabla, in any schema. CHARACTER_MAXIMUM_LENGTH is -1 for (max) types and
        /// null for non-character types. Quotes are doubled so the name stays one literal, so A'B
        /// becomes 'A''B'. A null Tabla becomes empty and matches nothing.
        /// </summary>
        public DataTable ListaCampos(string Tabla)
        {
            DataSet ds = new DataSet();
            try
            {
                ds = EjecutaQuery("SELECT TABLE_NAME,COLUMN_NAME,DATA_TYPE,CHARACTER_MAXIMUM_LENGTH,IS_NULLABLE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='" + (Tabla ?? "").Replace("'", "''") + "'");
                return ds.Tables[0];
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al crear la lista de Llaves Primarias." + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Compares Tabla case-insensitively with each name from ListaTablas, so "clientes" matches
        /// a table named Clientes. Those names carry no schema, so "dbo.Clientes" never matches.
        /// The loop keeps going after a match, which does not change the result.
        /// </summary>
        public bool TablaExiste(string Tabla)
        {
            bool Existe = false;
            int col = 0;

            DataTable dt = ListaTablas();
            if (dt.Rows.Count < 1)
                return false;

            for (int fil = 0; fil < dt.Rows.Count; fil++)
            {
                col = 0;
                if (dt.Rows[fil][col].ToString().ToUpper() == Tabla.ToUpper())
                {
                    Existe = true;
                }
                else
                {
                    // No existe
                }
            }

            return Existe;
        }
        /// <summary>
        /// Reads the Columns schema collection for the current database and filters it in memory by
        /// table and column name. The connection is opened just for GetSchema when it was closed.
        /// Doubling the quotes keeps both names as literals inside the DataTable.Select filter.
        /// There is no try block, so a GetSchema failure reaches the caller as is.
        /// </summary>
        public bool CampoExiste(string Tabla, string Campo)
        {
            bool ConectarSW = !this.Conectado;
            if (ConectarSW)
                this.Conectar();
            DataTable dt = conn.GetSchema("Columns");
            if (ConectarSW)
                this.Desconectar();
            DataRow[] rows = dt.Select("TABLE_NAME='" + (Tabla ?? "").Replace("'", "''") + "' AND COLUMN_NAME='" + (Campo ?? "").Replace("'", "''") + "'");
            if (rows.Length > 0) return true;
            else return false;
        }

        /// <summary>
        /// Builds and runs CREATE TABLE from column definitions. With Tabla "Clientes",
        /// Campos_y_Tipo {"Id INT","Nombre VARCHAR(50)"} and ClavePrimaria "Id", the statement is
        /// CREATE TABLE Clientes(Id INT IDENTITY(1,1),Nombre VARCHAR(50),PRIMARY KEY(Id)). An empty
        /// ClavePrimaria adds neither IDENTITY nor PRIMARY KEY.
        /// </summary>
        public bool CrearTablaSQLServer(string Tabla, string[] Campos_y_Tipo, string ClavePrimaria)
        {
            string CamposTipo = "";

            // IDENTITY is added only when the first definition contains the key name anywhere in
            // it, compared in upper case; "IdCliente INT" also contains "Id". A key on any other
            // column gets PRIMARY KEY without IDENTITY. Campos_y_Tipo needs at least one entry.
            if (ClavePrimaria != "" && Campos_y_Tipo[0].ToUpper().Contains(ClavePrimaria.ToUpper()))
            {
                CamposTipo = "(" + Campos_y_Tipo[0] + " IDENTITY(1,1)";
            }
            else
            {
                CamposTipo = "(" + Campos_y_Tipo[0];
            }

            for (int i = 1; i < Campos_y_Tipo.Length; i++)
            {
                CamposTipo += "," + Campos_y_Tipo[i];
            }

            if (ClavePrimaria == "")
                CamposTipo = CamposTipo + ")";
            else
            {
                CamposTipo = CamposTipo + ",PRIMARY KEY(" + ClavePrimaria + "))";
            }

            // An existing table is reported as a failure and is left as it is.
            if (TablaExiste(Tabla))
            {
                this.Error = true;
                this.MensajeError = "La tabla ya existe.";
                this.MensajeStackTrace = "La tabla ya existe.";
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("La tabla ya existe.");
                return false;
            }
            else
            {
                // This runs through EjecutaQuery, so AUTOINCREMENT, DOUBLE and DATE in the
                // definitions become INT, FLOAT and DATETIME. Success is judged by the TablaExiste
                // check that follows, not by this call's return value.
                EjecutaQuery("CREATE TABLE " + Tabla + CamposTipo);
                if (TablaExiste(Tabla))
                    return true;
                else
                {
                    this.Error = true;
                    this.MensajeError = "Error al crear la tabla.";
                    this.MensajeStackTrace = "Error al crear la tabla.";
                    FilasAfectadas = 0;
                    if (MostrarErrores)
                        throw new Exception("Error al crear la tabla.");
                    return false;
                }
            }
        }

        /// <summary>
        /// Drops Tabla through EjecutaQuery, where an empty DataSet means success and null means
        /// failure. When MostrarErrores is true, the exception from EjecutaQuery lands in the catch
        /// below, which overwrites MensajeError and throws again with the drop message.
        /// </summary>
        public bool BorrarTabla(string Tabla)
        {
            string Script = "DROP TABLE " + Tabla ;
            try
            {
                if (EjecutaQuery(Script) == null) return false;
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al borrar la tabla." + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Runs ALTER TABLE Tabla ADD CampoName TipoDato, for example ALTER TABLE Clientes ADD
        /// Email VARCHAR(100). Because it passes through EjecutaQuery, a TipoDato of DOUBLE becomes
        /// FLOAT.
        /// </summary>
        public bool AgregarCampoInTabla(string Tabla,string CampoName,string TipoDato)
        {
            try
            {
                if (EjecutaQuery("ALTER TABLE " + Tabla + " ADD " + CampoName + " " + TipoDato) == null) return false;
                return true;
            }
            catch (Exception ex)
            {
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al agragar el Campo '" + CampoName + "' en la tabla." + ex.Message);
                return false;
            }
        }
        #endregion

        #region "Procedimientos Almacenados"
        /// <summary>
        /// Calls the stored procedure Sp with clones of the parameters in SpParameters. It returns
        /// the command's own collection, where output and return-value parameters hold their
        /// results. Clones are needed because a SqlParameter can belong to only one collection, so
        /// the caller's parameter objects are never added to this command. Any result rows are
        /// discarded. The method returns null on failure when MostrarErrores is false.
        /// </summary>
        public SqlParameterCollection EjecutaProcedimientoAlmacenado(string Sp, SqlParameterCollection SpParameters)
        {
            bool ConectarSW = !this.Conectado;
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = Sp;
                foreach (SqlParameter par in SpParameters)
                {
                    cmd.Parameters.Add(((ICloneable)par).Clone());
                }
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = conn;
                if (Transaccion)
                    cmd.Transaction = SQLTransaccion;
                if (ConectarSW)
                    this.Conectar();

                SqlDataReader lector = cmd.ExecuteReader();
                // Closing the reader frees the connection and fills the output parameters.
                lector.Close();

                if (ConectarSW)
                    this.Desconectar();

                return cmd.Parameters;
            }
            catch (Exception ex)
            {
                if (ConectarSW && this.Conectado)
                    this.Desconectar();
                this.Error = true;
                this.MensajeError = ex.Message;
                this.MensajeStackTrace = ex.StackTrace;
                FilasAfectadas = 0;
                if (MostrarErrores)
                    throw new Exception("Error al ejecutar el procedimiento almacenado." + ex.Message);
                return null;

            }
        }

        public SqlParameter ConvertStringParameterEbsToSQLParameter(string ParameterStr,int ParSize=0)
        {
            SqlDbType sqlTipo;
            // Empty entries are dropped, so "@x=varchar=" yields no value, and "@f=varchar=a=b"
            // keeps only "a". At least a name and a type are required, or the indexing below
            // throws.
            string[] NombreParToValue = ParameterStr.Split(new string[] { "=" }, StringSplitOptions.RemoveEmptyEntries);
            string Nombre = NombreParToValue[0];
            string tipo = NombreParToValue[1];
            switch (tipo.ToUpper())
            {
                case "BIGINT":
                    sqlTipo = SqlDbType.BigInt;
                    break;
                case "BINARY":
                    sqlTipo = SqlDbType.Binary;
                    break;
                case "BIT":
                    sqlTipo = SqlDbType.Bit;
                    break;
                case "CHAR":
                    sqlTipo = SqlDbType.Char;
                    break;
                case "DATE":
                    sqlTipo = SqlDbType.Date;
                    break;
                case "DATETIME":
                    sqlTipo = SqlDbType.DateTime;
                    break;
                case "DATETIME2":
                    sqlTipo = SqlDbType.DateTime2;
                    break;
                case "DATETIMEOFFSET":
                    sqlTipo = SqlDbType.DateTimeOffset;
                    break;
                case "DECIMAL":
                    sqlTipo = SqlDbType.Decimal;
                    break;
                case "FLOAT":
                    sqlTipo = SqlDbType.Float;
                    break;
                case "IMAGE":
                    sqlTipo = SqlDbType.Image;
                    break;
                case "INT":
                    sqlTipo = SqlDbType.Int;
                    break;
                case "MONEY":
                    sqlTipo = SqlDbType.Money;
                    break;
                case "NCHAR":
                    sqlTipo = SqlDbType.NChar;
                    break;
                case "NTEXT":
                    sqlTipo = SqlDbType.NText;
                    break;
                case "NVARCHAR":
                    sqlTipo = SqlDbType.NVarChar;
                    break;
                case "REAL":
                    sqlTipo = SqlDbType.Real;
                    break;
                case "SMALLDATETIME":
                    sqlTipo = SqlDbType.SmallDateTime;
                    break;
                case "SMALLINT":
                    sqlTipo = SqlDbType.SmallInt;
                    break;
                case "SMALLMONEY":
                    sqlTipo = SqlDbType.SmallMoney;
                    break;
                case "STRUCTURED":
                    sqlTipo = SqlDbType.Structured;
                    break;
                case "TEXT":
                    sqlTipo = SqlDbType.Text;
                    break;
                case "TIME":
                    sqlTipo = SqlDbType.Time;
                    break;
                case "TIMESTAMP":
                    sqlTipo = SqlDbType.Timestamp;
                    break;
                case "TINYINT":
                    sqlTipo = SqlDbType.TinyInt;
                    break;
                case "UDT":
                    sqlTipo = SqlDbType.Udt;
                    break;
                case "UNIQUEIDENTIFIER":
                    sqlTipo = SqlDbType.UniqueIdentifier;
                    break;
                case "VARBINARY":
                    sqlTipo = SqlDbType.VarBinary;
                    break;
                case "VARCHAR":
                    sqlTipo = SqlDbType.VarChar;
                    break;
                case "VARIANT":
                    sqlTipo = SqlDbType.Variant;
                    break;
                case "XML":
                    sqlTipo = SqlDbType.Xml;
                    break;
                default:
                    sqlTipo = SqlDbType.VarChar;
                    break;
            }
            SqlParameter parRet;
            if (ParSize==0)
                parRet = new SqlParameter(Nombre, sqlTipo);
            else
                parRet = new SqlParameter(Nombre, sqlTipo, ParSize);
            // "Nombre=Tipo=Valor": the value follows the type.
            if (NombreParToValue.Length > 2)
                parRet.Value = NombreParToValue[2];
            return parRet;
        }

        /// <summary>
        /// Builds an INSERT from the parallel arrays Campos, Tipo and Valores and runs it through
        /// EjecutaQuery. Example: Campos {"Id","Nombre"}, Tipo {"INT","VARCHAR"} and Valores
        /// {7,"D'Ar"} give INSERT INTO T(Id,Nombre) VALUES(7,'D''Ar'). It returns false when the
        /// table is not found or when anything after that check fails, and it does not throw in
        /// those cases.
        /// </summary>
        public bool InsertaEnTabla(string Tabla, string[] Campos, string[] Tipo, object[] Valores)
        {
            if (!TablaExiste(Tabla))
                return false;
            // Works on a copy so the formatted strings do not overwrite the caller's array.
            Valores = (object[])Valores.Clone();
            try
            {
                string SQL = "INSERT INTO " + Tabla + "(";
                string CamposSQL = "";
                string ValoresSQL = "";
                for (int i = 0; i < Campos.Count(); i++)
                {
                    // StartsWith means INT and INTEGER take the numeric path, while BIGINT,
                    // SMALLINT and TINYINT are quoted as text. The same holds for DATE: DATE,
                    // DATETIME and DATETIME2 are formatted as dates, but SMALLDATETIME is not. In
                    // the numeric path a null becomes -1.
                    if (Tipo[i].ToUpper().StartsWith("INT"))
                    {
                        if (Valores[i] == null)
                            Valores[i] = "-1";
                        else
                            Valores[i] = ValorNumericoSQL(Valores[i]);
                    }
                    else if (Tipo[i].ToUpper().StartsWith("DATE"))
                    {
                        // A value that is not a date fails the insert.
                        try { Valores[i] = "'" + FechaSQLServer(Convert.ToDateTime(Valores[i])) + "'"; }
                        catch { return false; }
                    }
                    else
                        Valores[i] = "'" + Convert.ToString(Valores[i]).Replace("'", "''") + "'";

                    // Each field and value gets a trailing comma, which the Substring calls below
                    // remove. With an empty Campos the Substring throws and the catch returns
                    // false.
                    CamposSQL = CamposSQL + Campos[i] + ",";
                    ValoresSQL = ValoresSQL + Valores[i] + ",";
                }
                CamposSQL = CamposSQL.Substring(0, CamposSQL.Length - 1) + ") VALUES(";
                ValoresSQL = ValoresSQL.Substring(0, ValoresSQL.Length - 1) + ")";
                SQL = SQL + CamposSQL + ValoresSQL;
                if (EjecutaQuery(SQL) == null)
                    return false;
                return true;
            }
            catch
            {
                return false;
            }

        }

        /// <summary>
        /// Parses with the current culture and prints with the invariant one. Under a culture that
        /// uses a decimal comma, "1234,5" becomes "1234.5", the form SQL expects. A non-numeric
        /// value throws, and the callers catch it.
        /// </summary>
        private static string ValorNumericoSQL(object Valor)
        {
            return Convert.ToDecimal(Valor, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Produces yyyy-MM-ddTHH:mm:ss, the ISO 8601 form SQL Server reads the same way whatever
        /// its language and date-format settings. Fractions of a second are dropped, and the year
        /// is written without padding.
        /// </summary>
        public string FechaSQLServer(DateTime FechaDataTime)
        {
            string Anio = FechaDataTime.Year.ToString();
            string Mes = ConvertNumTo2Dig(FechaDataTime.Month);
            string Dia = ConvertNumTo2Dig(FechaDataTime.Day);
            string Hora = ConvertNumTo2Dig(FechaDataTime.Hour);
            string Minuto = ConvertNumTo2Dig(FechaDataTime.Minute);
            string Segundo = ConvertNumTo2Dig(FechaDataTime.Second);

            return Anio + "-" + Mes + "-" + Dia + "T" + Hora + ":" + Minuto + ":" + Segundo;
        }

        /// <summary>
        /// Pads 0 to 9 with a leading zero (7 gives "07") and keeps 10 to 99 as they are. For 100
        /// or more it returns the second and third digits (123 gives "23"). Month, day and time
        /// parts never exceed 59, so FechaSQLServer only reaches the first two branches.
        /// </summary>
        public string ConvertNumTo2Dig(int NumeroConvert)
        {
            string NumeroConvertido = null;
            if (NumeroConvert < 10)
            {
                NumeroConvertido = "0" + Convert.ToString(NumeroConvert);               
            }
            else
            {
                if (NumeroConvert < 100)
                {
                    NumeroConvertido = Convert.ToString(NumeroConvert);

                }
                else
                {
                    NumeroConvertido = Convert.ToString(NumeroConvert).Substring(1, 2);
                }
            }
            return NumeroConvertido;
        }

        /// <summary>
        /// Builds UPDATE Tabla SET ... WHERE Llave from the same arrays as InsertaEnTabla,
        /// inserting Llave as raw SQL such as "Id=7". With Campos {"Nombre","Edad"}, Tipo
        /// {"VARCHAR","INT"} and Valores {"x",30}, the statement is UPDATE T SET Nombre='x',Edad=30
        /// WHERE Id=7. It runs through EjecutaScript, so FilasAfectadas is set, type names are not
        /// rewritten, and inside a transaction it reuses cm.
        /// </summary>
        public bool ActualizaEnTabla(string Tabla, string[] Campos, string[] Tipo, object[] Valores,string Llave)
        {
            if (Llave.Equals(string.Empty))
                return false;
            if (!TablaExiste(Tabla))
                return false;
            Valores = (object[])Valores.Clone();
            try
            {
                string SQL = "UPDATE " + Tabla + " SET ";
                string CamposSQL = "";
                for (int i = 0; i < Campos.Count(); i++)
                {
                    if (Tipo[i].ToUpper().StartsWith("INT"))
                    {
                        if (Valores[i] == null)
                            Valores[i] = "-1";
                        else
                            Valores[i] = ValorNumericoSQL(Valores[i]);
                    }
                    else if (Tipo[i].ToUpper().StartsWith("DATE"))
                    {
                        // A value that is not a date throws here, and the catch below then returns
                        // false.
                        Valores[i] = "'" + FechaSQLServer(Convert.ToDateTime(Valores[i])) + "'";
                    }
                    else
                        Valores[i] = "'" + Convert.ToString(Valores[i]).Replace("'", "''") + "'";
                    CamposSQL = CamposSQL + Campos[i] + "=" + Valores[i] + ",";
                    
                }
                CamposSQL = CamposSQL.Substring(0, CamposSQL.Length -1);
                CamposSQL = CamposSQL + " WHERE " + Llave;

                SQL = SQL + CamposSQL;
                // The update counts only when the key finds its row.
                if (!EjecutaScript(SQL))
                    return false;
                return FilasAfectadas > 0;
            }
            catch (Exception ex)
            {
                // When MostrarErrores is true, the exception from EjecutaScript also ends up here
                // and is turned into false. It can be written to LogControl and shown in a message
                // box, depending on the two flags.
                if (LogSQLServer)
                    LogControl.Log(ex.Message, "ERROR");
                if (MsgBoxSQLServer)
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }
        #endregion

        /// <summary>
        /// Of the methods here, only ActualizaEnTabla reads this flag, MsgBoxSQLServer and
        /// LogControl.
        /// </summary>
        public bool LogSQLServer = false;
        public bool MsgBoxSQLServer = false;
        public LogEBS LogControl = new LogEBS();
        /// <summary>
        /// EjecutaScriptPorLotes fills this with one block per failing statement and resets it at
        /// the start of each batch.
        /// </summary>
        public string LogErroresTemp = "-------------------";
    }
}
