/*
 * Wraps one shared OleDbConnection to an Access database and builds SQL text to create, copy,
 * rename and drop tables and columns, to insert, update, delete and count rows, and to read schema
 * data. Most operations first call Access_TablaExiste or Access_CampoExiste, which open the
 * connection and leave it open, and then Access_QueryExe, which reuses it, runs the command and
 * closes it. Methods decide whether to open by the Access_ConexionAbierta flag, which
 * Access_AbrirConexion and Access_CerrarConexion keep, not by the connection's own state. Failures
 * return false, 0, null or an empty result, after optional logging and an optional modal error
 * box.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.OleDb;
using System.Data;

namespace EvvaRia
{
    public class AccessControl
    {

        /// <summary>
        /// Logger for this instance; its file name is set to the application's product name in both
        /// constructors and again whenever LogAccess is assigned.
        /// </summary>
        public LogEBS LogControl;
        /// <summary>
        /// Backing value for LogAccess; while it is false the catch blocks write nothing to
        /// LogControl.
        /// </summary>
        private bool _LoggesAccess = false;
        public int ContadorAccess = 0;
        /// <summary>
        /// When true, the catch blocks that report an error also show it in a modal MessageBox,
        /// which blocks the calling thread until it is dismissed.
        /// </summary>
        public bool MsgBoxesAccess = true;
        /// <summary>
        /// The single connection that all methods share; Access_AbrirConexion replaces its
        /// ConnectionString on each open, so an instance works against one database at a time.
        /// </summary>
        public OleDbConnection DBconect = new OleDbConnection();
        /// <summary>
        /// Whether this class believes DBconect is open; it is checked before each open so that an
        /// open connection, whose ConnectionString can't be changed, is reused instead of reopened.
        /// </summary>
        public bool Access_ConexionAbierta = false;

        /// <summary>
        /// Version passed to the log's opening entry; both constructors set it to 1.
        /// </summary>
        private readonly double _Version;

        /// <summary>
        /// Logging is not switched on here: _LoggesAccess stays false until LogAccess is set.
        /// </summary>
        public AccessControl()
        {
            _Version = 1;
            LogControl = new LogEBS();
            LogControl.NombreFileLog = System.Windows.Forms.Application.ProductName;
        }

        /// <summary>
        /// ActiveLog sets both the local flag and the logger's switch, and then the opening log
        /// entry is written with the version and the current time.
        /// </summary>
        public AccessControl(Boolean ActiveLog)
        {
            _Version = 1;
            LogControl = new LogEBS();
            LogControl.NombreFileLog = System.Windows.Forms.Application.ProductName;
            _LoggesAccess = ActiveLog;
            LogControl.LogEnable = ActiveLog;
            LogControl.LogInicio(Convert.ToString(_Version), Convert.ToString(DateTime.Now), "ALEX MORGAN", "EBS", "ALEX MORGAN", "ALEX MORGAN", "ALEX MORGAN");
        }

        /// <summary>
        /// The setter re-applies the product-name log file and keeps the local flag equal to the
        /// logger's LogEnable; the catch blocks read this property before they log.
        /// </summary>
        public Boolean LogAccess
        {
            set
            {
                LogControl.NombreFileLog = System.Windows.Forms.Application.ProductName;
                this._LoggesAccess = value;
                LogControl.LogEnable = value;
            }
            get
            {
                return this._LoggesAccess;
            }
        }

        #region FUNCIONES A TABLAS 

        /// <summary>
        /// Campos_y_Tipo holds full column definitions, which are joined with commas, and a
        /// ClavePrimaria that is neither null nor empty becomes a PRIMARY KEY clause. For {"Id
        /// INT","Nombre TEXT(50)"} and "Id" the command is CREATE TABLE T(Id INT,Nombre
        /// TEXT(50),PRIMARY KEY(Id)). Returns false if the table already exists, if the command
        /// fails, or if the table can't be found afterwards.
        /// </summary>
        public Boolean Access_CrearTabla(string Conexion, string Tabla, string[] Campos_y_Tipo, string ClavePrimaria)
        {
            Boolean NuevaTablaCreada;
            if (Access_TablaExiste(Conexion, Tabla))
                return false;

            if (ClavePrimaria == null)
                ClavePrimaria = "";

            // Campos_y_Tipo must hold at least one entry, because its first element is read
            // without a length check.
            string SubComandos = "(" + Campos_y_Tipo[0];
            for (int Incr = 1; Incr < Campos_y_Tipo.Length; Incr++)
            {
                SubComandos += "," + Campos_y_Tipo[Incr];
            }

            if (ClavePrimaria.Equals(string.Empty))
                SubComandos += ")";
            else
                SubComandos += ",PRIMARY KEY(" + ClavePrimaria + "))";

            string Comandos = "CREATE TABLE " + Tabla + SubComandos;
            // For a statement that returns no rows the adapter fills an empty table, so a non-null
            // result only means that no exception was thrown.
            DataTable NuevaTabla = Access_QueryExe(Conexion, Comandos);
            if (NuevaTabla != null)
            {
                // The schema check is repeated so that success is confirmed against the table
                // list. This reopens the connection that Access_QueryExe has just closed.
                if (Access_TablaExiste(Conexion, Tabla))
                    NuevaTablaCreada = true;
                else
                    NuevaTablaCreada = false;

            }
            else
                NuevaTablaCreada = false;

            return NuevaTablaCreada;
        }
        /// <summary>
        /// Drops the table only when the schema lists it; a missing table gives false and no SQL
        /// runs.
        /// </summary>
        public Boolean Access_BorrarTabla(string Conexion, string Tabla)
        {
            Boolean TablaBorrada;
            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            string Comandos = "DROP TABLE " + Tabla;
            if (Access_QueryExe(Conexion, Comandos) == null)
                TablaBorrada = false;
            else
                TablaBorrada = true;

            return TablaBorrada;
        }
        /// <summary>
        /// SELECT INTO builds TablaCopia from the rows of TablaFuente. The target must not exist
        /// yet and the source must exist; otherwise false is returned before any SQL runs.
        /// </summary>
        public Boolean Access_CopiarTabla(string Conexion, string TablaFuente, string TablaCopia)
        {
            Boolean TablaCopiada;
            if (Access_TablaExiste(Conexion, TablaCopia))
                return false;

            if (!Access_TablaExiste(Conexion, TablaFuente))
                return false;

            string Comandos = "SELECT * INTO " + TablaCopia + " FROM " + TablaFuente;

            if (Access_QueryExe(Conexion, Comandos) == null)
                TablaCopiada = false;
            else
                TablaCopiada = true;

            return TablaCopiada;
        }
        /// <summary>
        /// TipoDato is appended as written after the column name: Tabla T, CampoName Edad and
        /// TipoDato INTEGER give ALTER TABLE T ADD Edad INTEGER.
        /// </summary>
        public Boolean Access_AgregarCampoInTabla(string Conexion, string Tabla, string CampoName, string TipoDato)
        {
            Boolean CampoAgregar;
            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            string Comandos = "ALTER TABLE " + Tabla + " ADD " + CampoName + " " + TipoDato;
            if (Access_QueryExe(Conexion, Comandos) == null)
                CampoAgregar = false;
            else
                CampoAgregar = true;

            return CampoAgregar;
        }
        /// <summary>
        /// Renames by copying into NewTablaName and then dropping the original. If the copy
        /// succeeds but the drop fails, both tables remain and the result is false.
        /// </summary>
        public Boolean Access_RenombrarTabla(string Conexion, string Tabla, string NewTablaName)
        {
            Boolean CampoRenombrado;
            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            if (Access_CopiarTabla(Conexion, Tabla, NewTablaName))
            {
                if (Access_BorrarTabla(Conexion, Tabla))
                    CampoRenombrado = true;
                else
                    CampoRenombrado = false;
            }
            else
                CampoRenombrado = false;

            return CampoRenombrado;
        }

        /// <summary>
        /// Adds CampoCopia with type TipoDato, then copies CampoFuente into it for every row, since
        /// the UPDATE has no WHERE clause. Returns false when CampoCopia already exists;
        /// Access_AgregarCampoInTabla checks that Tabla exists. If the UPDATE fails, the new empty
        /// column stays.
        /// </summary>
        public Boolean Access_CopiarCampoInTabla(string Conexion, string Tabla, string CampoFuente, string CampoCopia, string TipoDato)
        {
            Boolean CampoCopiado;

            if (Access_CampoExiste(Conexion, Tabla, CampoCopia))
                return false;

            if (Access_AgregarCampoInTabla(Conexion, Tabla, CampoCopia, TipoDato))
            {
                string Comandos = "UPDATE " + Tabla + " SET " + CampoCopia + " = " + CampoFuente;
                if (Access_QueryExe(Conexion, Comandos) == null)
                    CampoCopiado = false;
                else
                    CampoCopiado = true;
            }
            else
                CampoCopiado = false;

            return CampoCopiado;
        }
        /// <summary>
        /// Renames a column by copying it and then dropping the original; when the drop fails, the
        /// copy stays next to the original and the result is false.
        /// </summary>
        public Boolean Access_RenombrarCampoInTabla(string Conexion, string Tabla, string CampoName, string NewCampoName, string TipoDato)
        {
            Boolean CampoRenombrado;

            if (Access_CopiarCampoInTabla(Conexion, Tabla, CampoName, NewCampoName, TipoDato))
            {
                if (Access_BorrarCampoInTabla(Conexion, Tabla, CampoName))
                    CampoRenombrado = true;
                else
                    CampoRenombrado = false;
            }
            else
                CampoRenombrado = false;

            return CampoRenombrado;
        }
        /// <summary>
        /// Both the table and the column must be listed in the schema, or the result is false and
        /// no SQL runs.
        /// </summary>
        public Boolean Access_BorrarCampoInTabla(string Conexion, string Tabla, string Campo)
        {
            Boolean CampoBorrado;
            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            if (Access_CampoExiste(Conexion, Tabla, Campo))
            {
                string Comandos = "ALTER TABLE " + Tabla + " DROP " + Campo;
                if (Access_QueryExe(Conexion, Comandos) == null)
                    CampoBorrado = false;
                else
                    CampoBorrado = true;
            }
            else
                CampoBorrado = false;

            return CampoBorrado;
        }

        /// <summary>
        /// Campos, Tipo and Valores are read in parallel by index, so Tipo and Valores need at
        /// least as many entries as Campos. Integer columns are sent as positional OleDb
        /// parameters. All other values are inlined as quoted literals with their single quotes
        /// doubled.
        /// </summary>
        public Boolean Access_InsertInTabla(string Conexion, string Tabla, string[] Campos, string[] Tipo, string[] Valores)
        {
            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            // The caller's values stay as given.
            Valores = (string[])Valores.Clone();
            try
            {
                String Comandos = "INSERT INTO " + Tabla + "(";

                String CamposAInsertar = "";
                String ValoresAInsertar = "";
                List<object> Parametros = new List<object>();

                int max = Campos.Count();
                for (int Incr = 0; Incr < max; Incr++)
                {
                    // Tipo is matched by prefix without regard to case, so "Int", "INTEGER" and
                    // "int32" all take this branch.
                    if (Tipo[Incr].ToUpper().StartsWith("INT"))
                    {
                        if (Valores[Incr] == null)
                        {
                            // A null integer value is sent as the string "-1".
                            Parametros.Add("-1");
                        }
                        else
                        {
                            Parametros.Add(Valores[Incr]);
                        }
                        // The ? keeps the value's place in VALUES while the value itself goes into
                        // Parametros. Only this branch adds parameters and the loop runs in field
                        // order, so the n-th ? lines up with the n-th parameter.
                        Valores[Incr] = "?";
                    }
                    else if (Tipo[Incr].ToUpper().StartsWith("DATE"))
                    {
                        // Doubling the quotes inside the value keeps the literal closed; a null
                        // value becomes ''.
                        Valores[Incr] = "'" + (Valores[Incr] ?? "").Replace("'", "''") + "'";
                        // These replacements run on the quoted text and turn "p. m." and "a. m."
                        // into "pm" and "am", so '3:15 p. m.' becomes '3:15 pm'.
                        Valores[Incr] = Valores[Incr].Replace("p. m.", "pm");
                        Valores[Incr] = Valores[Incr].Replace("a. m.", "am");
                    }
                    else
                    {
                        Valores[Incr] = "'" + (Valores[Incr] ?? "").Replace("'", "''") + "'";

                    }

                    CamposAInsertar += Campos[Incr] + ",";
                    ValoresAInsertar += Valores[Incr] + ",";

                }

                // Trims the trailing comma that the loop leaves. Campos {Id,Nombre}, Tipo
                // {INT,TEXT} and Valores {"5","a'b"} give INSERT INTO T(Id,Nombre)
                // VALUES(?,'a''b') with Parametros {"5"}. An empty Campos makes the Substring
                // length -1, which throws into the catch and returns false.
                CamposAInsertar = CamposAInsertar.Substring(0, CamposAInsertar.Length - 1) + ") VALUES(";
                ValoresAInsertar = ValoresAInsertar.Substring(0, ValoresAInsertar.Length - 1) + ")";


                Comandos = Comandos + CamposAInsertar + ValoresAInsertar;

                if (Access_QueryExe(Conexion, Comandos, Parametros.ToArray()) == null)
                    return false;

                return true;
            }
            catch (Exception ex)
            {
                // Errors caught here come from building the command, such as a Tipo or Valores
                // shorter than Campos, because Access_QueryExe reports its own failures and
                // returns null.
                if (LogAccess)
                    LogControl.Log(ex.Message, "ERROR");

                if (MsgBoxesAccess)
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                return false;
            }
        }
        /// <summary>
        /// Llave is placed after WHERE as raw SQL, such as "Id=5". An empty Llave returns false, so
        /// an UPDATE without a condition is never built. Values are encoded as in
        /// Access_InsertInTabla and written as Campo=value pairs.
        /// </summary>
        public Boolean Access_UpdateInTabla(string Conexion, string Tabla, string[] Campos, string[] Tipo, string[] Valores, string Llave)
        {
            DataTable TablaConsulta;
            if (Llave.Equals(string.Empty))
                return false;

            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            Valores = (string[])Valores.Clone();
            try
            {
                String Comandos = "UPDATE " + Tabla + " SET ";
                String ValoresAInsertar = "";
                List<object> Parametros = new List<object>();

                DataTable Tabla1 = new DataTable();

                int max = Campos.Count();
                for (int Incr = 0; Incr < max; Incr++)
                {
                    if (Tipo[Incr].ToUpper().StartsWith("INT"))
                    {
                        // A null integer is sent as "-1", and its place in the SET list becomes a
                        // ? placeholder.
                        Parametros.Add(Valores[Incr] ?? "-1");
                        Valores[Incr] = "?";
                    }
                    else if (Tipo[Incr].ToUpper().StartsWith("DATE"))
                    {
                        Valores[Incr] = "'" + (Valores[Incr] ?? "").Replace("'", "''") + "'";
                        Valores[Incr] = Valores[Incr].Replace("p. m.", "pm");
                        Valores[Incr] = Valores[Incr].Replace("a. m.", "am");
                    }
                    else
                    {
                        Valores[Incr] = "'" + (Valores[Incr] ?? "").Replace("'", "''") + "'";
                    }

                    // Campos {Edad,Nombre}, Tipo {INT,TEXT}, Valores {"30","x"} and Llave "Id=5"
                    // give UPDATE T SET Edad=?,Nombre='x' WHERE Id=5 with Parametros {"30"}.
                    ValoresAInsertar = ValoresAInsertar + Campos[Incr] + "=" + Valores[Incr] + ",";
                }

                ValoresAInsertar = ValoresAInsertar.Substring(0, ValoresAInsertar.Length - 1);

                TablaConsulta = Access_QueryExe(Conexion, "SELECT * FROM " + Tabla);

                ValoresAInsertar = ValoresAInsertar + " WHERE " + Llave;

                Comandos = Comandos + ValoresAInsertar;

                Tabla1 = Access_QueryExe(Conexion, Comandos, Parametros.ToArray());
                if (Tabla1 == null)
                    return false;

                return true;
            }
            catch (Exception ex)
            {
                if (LogAccess)
                    LogControl.Log(ex.Message, "ERROR");

                if (MsgBoxesAccess)
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                return false;
            }
        }
        /// <summary>
        /// Deletes the rows whose CampoLlave equals ValorLlave. The result is a boxed bool: false
        /// for an empty CampoLlave, a missing table or a failed command, and otherwise true, even
        /// when no row matched.
        /// </summary>
        public object Access_DeleteInTabla(string Conexion, string Tabla, string CampoLlave, string TipoLlave, string ValorLlave)
        {
            DataTable TablaConsulta;
            if (CampoLlave.Equals(string.Empty))
                return false;

            if (!Access_TablaExiste(Conexion, Tabla))
                return false;

            try
            {
                String Comandos = "DELETE FROM " + Tabla + " WHERE " + CampoLlave + "=";
                String ValoresAInsertar = "";
                // With a key that isn't an integer, this empty array adds no parameters in
                // Access_QueryExe.
                object[] Parametros = new object[0];
                // TipoLlave is compared exactly, so only "INT" and "DATE" in capitals select these
                // branches, and "Integer" is quoted as text. CampoLlave Id, TipoLlave INT and
                // ValorLlave "7" give DELETE FROM T WHERE Id=? with the parameter "7".
                if (TipoLlave == "INT")
                {
                    Parametros = new object[] { ValorLlave };
                    ValorLlave = "?";
                }
                else if (TipoLlave == "DATE")
                    ValorLlave = "'" + (ValorLlave ?? "").Replace("'", "''").Replace("p. m.", "pm").Replace("a. m.", "am") + "'";
                else
                    ValorLlave = "'" + (ValorLlave ?? "").Replace("'", "''") + "'";

                ValoresAInsertar = ValoresAInsertar + ValorLlave;

                Comandos = Comandos + ValoresAInsertar;
                TablaConsulta = Access_QueryExe(Conexion, Comandos, Parametros);
                if (TablaConsulta == null)
                    return false;

                return true;
            }
            catch (Exception ex)
            {
                if (LogAccess)
                    LogControl.Log(ex.Message, "ERROR");

                if (MsgBoxesAccess)
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                return false;
            }
        }

        /// <summary>
        /// Returns the COUNT(*) result, or 0 when the connection string yields no database name,
        /// the table is missing or the query fails. A failed query leaves TablaConsulta null, and
        /// the exception from reading its rows is caught here, so 0 does not tell an empty table
        /// apart from an error.
        /// </summary>
        public int Access_CountRegistros(string Conexion, string Tabla)
        {
            if (Access_DB(Conexion).Equals(string.Empty))
                return 0;

            if (!Access_TablaExiste(Conexion, Tabla))
                return 0;

            try
            {
                string Comandos = "SELECT COUNT(*) AS TOTAL FROM " + Tabla;
                DataTable TablaConsulta = Access_QueryExe(Conexion, Comandos);

                return Convert.ToInt32(TablaConsulta.Rows[0][0]);
            }
            catch
            {
                return 0;
            }
        }
        #endregion

        #region  OTRAS FUNCIONES
        //verifica una tabla existe
        public Boolean Access_TablaExiste(string Conexion, string Tabla)
        {
            // An empty Access_DB result, for example a data source with no dot in its file name,
            // stops here before any connection is opened.
            if (Access_DB(Conexion).Equals(string.Empty))
                return false;

            // This method doesn't close the connection it opens; a following Access_QueryExe finds
            // the flag set, reuses the connection and closes it.
            if (!Access_ConexionAbierta)
                Access_AbrirConexion(Conexion);

            if (Access_ConexionAbierta)
            {
                // The fourth restriction filters the schema by the table type "Table". Column 2 of
                // each row is TABLE_NAME, and it is compared with Tabla by exact, case-sensitive
                // equality.
                DataTable SchemaTables = DBconect.GetSchema("Tables", new string[4] { null, null, null, "Table" });
                foreach (DataRow row in SchemaTables.Rows)
                    if (row.ItemArray[2].Equals(Tabla))
                        return true;
                return false;
            }

            return false;
        }

        //verifica si un campo existe en una tabla
        public Boolean Access_CampoExiste(string Conexion, string Tabla, string Campo)
        {
            // Like Access_TablaExiste, this opens the connection if needed and leaves it open.
            if (Access_DB(Conexion).Equals(string.Empty))
                return false;

            if (!Access_ConexionAbierta)
                Access_AbrirConexion(Conexion);

            if (Access_ConexionAbierta)
            {
                DataTable cols = DBconect.GetSchema("Columns");
                // Reads the column schema of the whole database and filters it with a DataTable
                // expression that holds Tabla and Campo in single quotes. DataTable comparisons
                // ignore case by default, unlike the table check above. A missing table matches no
                // rows.
                DataRow[] ResultTable = cols.Select("TABLE_NAME='" + Tabla + "' AND COLUMN_NAME='" + Campo + "'");

                if (ResultTable.Length > 0)
                    return true;

                return false;
            }

            return false;
        }

        //verifica si llave (primary key) existe
        public Boolean Access_LlaveExiste(string Conexion, string Llave)
        {
            // Llave is a column name: the result is true if any table's primary key includes a
            // column of that name, ignoring case. Unlike the checks above, this method closes the
            // connection when done, both on success and on error.
            if (Access_DB(Conexion).Equals(string.Empty))
                return false;

            if (!Access_ConexionAbierta)
                Access_AbrirConexion(Conexion);

            if (Access_ConexionAbierta)
            {
                try
                {
                    Boolean LlaveExiste = false;

                    DataTable Llaves = DBconect.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Primary_Keys, null);

                    for (int Index = 0; Index < Llaves.Rows.Count; Index++)
                    {
                        // Column 3 of the Primary_Keys schema rowset is COLUMN_NAME.
                        if (Llaves.Rows[Index][3].ToString().ToUpper() == Llave.ToUpper())
                            LlaveExiste = true;
                    }

                    Access_CerrarConexion();
                    return LlaveExiste;
                }
                catch (Exception ex)
                {
                    Access_CerrarConexion();
                    if (LogAccess)
                        LogControl.Log(ex.Message, "ERROR");

                    if (MsgBoxesAccess)
                        System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    return false;
                }
            }

            return false;
        }

        //verifica el valor de una celda y si existe
        public Boolean Access_ValorCeldaExiste(string Conexion, string Tabla, string Campo, string Valor, Boolean Unico)
        {
            // Valor is used as a LIKE pattern after its quotes are doubled, so wildcard characters
            // in it widen the match. With Unico false, any match gives true; with Unico true, only
            // exactly one matching row does. A missing table or column, no match, or any exception
            // gives false; a failed query returns null, and reading its Rows throws into the
            // catch.
            DataTable Tabla1;
            Boolean ValorUnico = false;

            try
            {
                if (Access_TablaExiste(Conexion, Tabla))
                {
                    if (Access_CampoExiste(Conexion, Tabla, Campo))
                    {
                        Tabla1 = Access_QueryExe(Conexion, "SELECT " + Campo + " FROM " + Tabla + " WHERE " + Campo + " LIKE '" + (Valor ?? "").Replace("'", "''") + "' ORDER BY " + Campo);
                        if (Tabla1.Rows.Count < 1)
                            return false;
                        if (Tabla1.Rows.Count == 1)
                            ValorUnico = true;
                        else
                            ValorUnico = false;

                        if (Unico)
                            return ValorUnico;
                        else
                            return true;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
        //lista tablas existentes dentro de una base de datos
        public Array Access_ListaTablas(string Conexion)
        {
            // Returns an empty String[] when there is no database name or the connection can't be
            // opened, and otherwise an object[] of table names. The connection is closed only if
            // this call opened it.
            if (Access_DB(Conexion).Equals(string.Empty))
                return new String[0];

            Boolean Conectado = false;
            if (!Access_ConexionAbierta)
                Conectado = Access_AbrirConexion(Conexion);

            if (Access_ConexionAbierta)
            {
                System.Collections.ArrayList UserTables = new System.Collections.ArrayList();

                DataTable SchemaTables = DBconect.GetSchema("Tables", new string[4] { null, null, null, "Table" });

                if (SchemaTables.Rows.Count > 0)
                {
                    foreach (DataRow row in SchemaTables.Rows)
                        UserTables.Add(row.ItemArray[2]);
                }

                if (Conectado)
                    Access_CerrarConexion();

                return UserTables.ToArray();
            }

            return new String[] { };
        }
        //lista las llaves que existen (primary key)
        public DataTable Access_ListaLlaves(string Conexion, Boolean Detalle)
        {
            // With Detalle true, the columns left are TABLE_NAME, COLUMN_NAME and PK_NAME; with
            // Detalle false, only COLUMN_NAME is left. Any error gives null, including a failed
            // open, since the schema call then runs on a closed connection.
            DataTable Llaves;
            Boolean Conectado = false;

            try
            {
                if (!Access_ConexionAbierta)
                    Conectado = Access_AbrirConexion(Conexion);

                Llaves = DBconect.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Primary_Keys, null);

                // Closing before the columns are removed works because the returned DataTable is
                // already filled and separate from the connection.
                if (Conectado)
                    Access_CerrarConexion();

                if (Detalle)
                {
                    Llaves.Columns.Remove("TABLE_CATALOG");
                    Llaves.Columns.Remove("TABLE_SCHEMA");
                    Llaves.Columns.Remove("COLUMN_GUID");
                    Llaves.Columns.Remove("COLUMN_PROPID");
                    Llaves.Columns.Remove("ORDINAL");
                }
                else
                {
                    Llaves.Columns.Remove("TABLE_CATALOG");
                    Llaves.Columns.Remove("TABLE_SCHEMA");
                    Llaves.Columns.Remove("TABLE_NAME");
                    Llaves.Columns.Remove("COLUMN_GUID");
                    Llaves.Columns.Remove("COLUMN_PROPID");
                    Llaves.Columns.Remove("ORDINAL");
                    Llaves.Columns.Remove("PK_NAME");
                }

                return Llaves;
            }
            catch (Exception)
            {
                if (Conectado)
                    Access_CerrarConexion();

                return null;
            }
        }
        #endregion 

        #region  CONEXION A LA BASE DE DATOS

        /// <summary>
        /// Runs any SQL text through OleDbDataAdapter.Fill, so the same method serves queries and
        /// statements that return no rows (these give an empty table). Parameters are added in
        /// order, each named "?", because OleDb binds them by position. Returns null for an empty
        /// Conexion or on any error.
        /// </summary>
        public DataTable Access_QueryExe(string Conexion, string Comandos, params object[] Parametros)
        {
            DataTable Tabla;

            if (Conexion.Equals(string.Empty))
                return null;

            try
            {
                if (!Access_ConexionAbierta)
                    Access_AbrirConexion(Conexion);

                Tabla = new DataTable();
                OleDbDataAdapter Adap1 = new OleDbDataAdapter(Comandos, DBconect);
                foreach (object Parametro in Parametros)
                    Adap1.SelectCommand.Parameters.AddWithValue("?", Parametro);

                Adap1.Fill(Tabla);

                // After a successful call the flag is false again, so the next caller opens the
                // connection anew with its own connection string.
                if (Access_ConexionAbierta)
                    Access_CerrarConexion();

                return Tabla;
            }
            catch (Exception ex)
            {
                // Closing before the error is reported keeps the flag in step with the connection.
                if (Access_ConexionAbierta)
                    Access_CerrarConexion();

                if (LogAccess)
                    LogControl.Log(ex.Message, "ERROR");

                if (MsgBoxesAccess)
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                return null;
            }
        }

        /// <summary>
        /// Takes the value after "Source=" up to the next ';' and strips its directory and
        /// extension: "...;Data Source=C:\Datos\base.accdb;User Id=" gives "C:\Datos\base.accdb"
        /// and then "base".
        /// </summary>
        public string Access_DB(string Conexion)
        {
            return FileNameAccess(BusPalyDevPalSigcomTopeAccess(Conexion, "Source=", ';'));
        }
        /// <summary>
        /// The value after "User Id=" up to ';' or the end; "" when the key is absent or its value
        /// is empty.
        /// </summary>
        public string Access_User(string Conexion)
        {
            return BusPalyDevPalSigcomTopeAccess(Conexion, "User Id=", ';');
        }
        /// <summary>
        /// Same lookup for "Password=", returned as an object.
        /// </summary>
        public object Access_Password(string Conexion)
        {
            return BusPalyDevPalSigcomTopeAccess(Conexion, "Password=", ';');
        }

        /// <summary>
        /// Builds an ACE 12.0 OLE DB connection string whose keys are the ones Access_DB,
        /// Access_User and Access_Password look for; empty Usuario and Password leave "User
        /// Id=;Password=".
        /// </summary>
        public string Access_Conexion(string DataBaseDataSource, string Usuario = "", string Password = "")
        {
            string Conexion;

            Conexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + DataBaseDataSource + ";User Id=" + Usuario + ";Password=" + Password;

            return Conexion;
        }

        /// <summary>
        /// Replaces the connection string and opens the connection; any failure clears the flag and
        /// returns false without being reported. Callers run it only while the flag says the
        /// connection is closed.
        /// </summary>
        public Boolean Access_AbrirConexion(string Conexion)
        {
            try
            {
                DBconect.ConnectionString = Conexion;
                DBconect.Open();
                Access_ConexionAbierta = true;
                return true;
            }
            catch (Exception)
            {
                Access_ConexionAbierta = false;
                return false;
            }
        }

        /// <summary>
        /// Closes the connection and clears the flag, returning a boxed bool; errors are logged and
        /// shown like those of the other methods.
        /// </summary>
        public object Access_CerrarConexion()
        {
            try
            {
                DBconect.Close();
                Access_ConexionAbierta = false;
                return true;
            }
            catch (Exception ex)
            {
                if (LogAccess)
                    LogControl.Log(ex.Message, "ERROR");

                if (MsgBoxesAccess)
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                return false;
            }
        }
        #endregion

        #region  CADENAS Y RUTAS

        //busca una palabra y devuelve lo que sigue hasta el caracter tope
        public string BusPalyDevPalSigcomTopeAccess(string Cadena, string Palabra, char Tope)
        {
            // Searches Cadena for Palabra, matching case, and returns the text after it up to the
            // first Tope or the end of Cadena. "A=1;User Id=u;P=2" with "User Id=" and ';' gives
            // "u", and so does "User Id=u" at the end. A null or empty Cadena, or a Palabra that
            // isn't found, gives "". If Palabra occurs again before a Tope, the later occurrence
            // sets the start.
            int Inicio = 0;
            int Fin = 0;
            int Largo = 0;

            if (Cadena == null || Cadena.Equals(string.Empty))
                return "";

            for (int Incr = 0; Incr < Cadena.Length; Incr++)
            {
                // The length check keeps Substring(Incr, Palabra.Length) inside Cadena near its
                // end.
                if (Cadena.Substring(Incr, 1) == Palabra.Substring(0, 1) && Incr + Palabra.Length <= Cadena.Length)
                {
                    if (Cadena.Substring(Incr, Palabra.Length) == Palabra)
                        Inicio = Incr + Palabra.Length;
                }

                // A match always sets Inicio to at least Palabra.Length, so 0 can only mean no
                // match yet.
                if (Inicio != 0)
                {
                    if (Cadena[Incr] == Tope)
                    {
                        Fin = Incr;
                        Largo = Fin - Inicio;
                        break;
                    }
                }
            }

            if (Inicio == 0)
                return "";

            // Fin stays 0 when no Tope follows the value, which then runs to the end of Cadena.
            if (Fin == 0)
                Largo = Cadena.Length - Inicio;

            return Cadena.Substring(Inicio, Largo);
        }

        //nombre del archivo sin directorio ni extension
        public string FileNameAccess(string DirFile)
        {
            // Returns the file name between the last separator and the last dot:
            // "C:\Datos\base.v2.accdb" gives "base.v2", and a name with no dot gives "". The
            // separator is '/' when the text starts with lowercase "ftp" and '\' otherwise.
            // Non-empty input needs at least three characters, because the "ftp" tests read the
            // first three.
            string Extension = "";
            string NombreArchivo = "";
            char Caracter = '\0';
            string Directorio = DirectorioHostAccess(DirFile);
            char Separador = '\\';

            if (DirFile.Equals(string.Empty))
                return "";

            if (DirFile.Substring(0, 3) == "ftp")
                Separador = '/';

            // The scan starts after the directory part, so dots in folder names are ignored; each
            // dot found recomputes Extension and NombreArchivo, so the last dot wins.
            for (int Incr = Directorio.Length; Incr < DirFile.Length; Incr++)
            {
                if (DirFile[Incr] == '.')
                {
                    Extension = DirFile.Substring(Incr + 1, DirFile.Length - Incr - 1);

                    int Pos = Incr;
                    // Walks left from the dot to the separator that starts the file name.
                    do
                    {
                        Pos--;
                        if (Pos == 0)
                            break;
                        Caracter = DirFile[Pos];
                    } while (Caracter != Separador);

                    NombreArchivo = DirFile.Substring(Pos + 1, DirFile.Length - Pos - 1);
                    NombreArchivo = NombreArchivo.Substring(0, NombreArchivo.Length - Extension.Length - 1);
                }
            }

            return NombreArchivo;
        }

        //directorio del archivo incluyendo el separador final
        public string DirectorioHostAccess(string DirFile)
        {
            // Keeps every part except the last, each followed by the separator, so
            // "C:\Datos\base.accdb" gives "C:\Datos\" and input with no separator gives "".
            string[] Partes;
            char Separador = '\\';
            string Directorio = "";

            if (DirFile.Equals(string.Empty))
                return "";

            if (DirFile.Substring(0, 3) == "ftp")
                Separador = '/';

            Partes = DirFile.Split(Separador);
            for (int Incr = 0; Incr <= Partes.Count() - 2; Incr++)
            {
                Directorio = Directorio + Partes[Incr] + Separador;
            }

            return Directorio;
        }
        #endregion

    }
}
