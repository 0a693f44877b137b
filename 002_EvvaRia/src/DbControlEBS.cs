/*
 * Reads table definitions (table names with parallel lists of field names and field types) from an
 * XML script and writes them back in the same shape. CreateTablesEBS uses those definitions to
 * create tables and to insert or update rows, either in an Access file through AccessControl or in
 * SQL Server through SQLServerControl. Every table gets ten system columns placed ahead of its own
 * fields, both in the CREATE column list and in the set of names a Registro accepts. A caller
 * loads a script, calls CrearTablas, fills a Registro (or a RegistroUpdate carrying a WHERE
 * filter), then calls Insert or Update. Insert and Update stamp the audit fields before they
 * write.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Linq;

namespace EvvaRia.DbControlEBS
{
    /// <summary>
    /// Tablas leídas de un script XML: &lt;Tablas&gt;&lt;Tabla Nombre=".."&gt;&lt;Campo Nombre=".." Tipo=".."/&gt;..
    /// Los tipos son los de Access (AUTOINCREMENT, INT, DOUBLE, DATE, TEXT(n)).
    /// </summary>
    public class TablesEBS
    {
        public class TableEBS
        {
            /// <summary>
            /// The table name is compared case-sensitively by the indexer. A missing Nombre
            /// attribute leaves it null, and GeneraScriptXml then throws, because an XAttribute
            /// cannot hold a null value.
            /// </summary>
            public string TableName;
            /// <summary>
            /// Campos and Tipos are parallel lists: Tipos[i] is the type of Campos[i].
            /// GeneraScriptXml indexes Tipos by the position in Campos, so Tipos must be at least
            /// as long as Campos.
            /// </summary>
            public List<string> Campos = new List<string>();
            public List<string> Tipos = new List<string>();
        }

        public List<TableEBS> Tablas = new List<TableEBS>();

        public TableEBS this[string nombreTabla]
        {
            // This is a linear search with ordinal, case-sensitive equality. It returns the first
            // table with the name, or null when no table has it.
            get { return Tablas.Find(t => t.TableName == nombreTabla); }
        }

        /// <summary>
        /// Factory hook: TablesSqlServerEBS overrides it, so a script loaded through that class
        /// yields TableSqlServerEBS instances.
        /// </summary>
        protected virtual TableEBS NuevaTabla()
        {
            return new TableEBS();
        }

        public bool CargaScriptXml(string rutaScript)
        {
            // Clearing first makes a second load replace the earlier tables instead of appending
            // to them.
            Tablas.Clear();
            // A missing file or malformed XML makes Load throw, and the exception propagates. The
            // method therefore either throws or returns true. Only direct children of the root
            // named Tabla are read, and the root's own name is not checked.
            foreach (XElement tabla in XDocument.Load(rutaScript).Root.Elements("Tabla"))
            {
                TableEBS nueva = NuevaTabla();
                nueva.TableName = (string)tabla.Attribute("Nombre");
                foreach (XElement campo in tabla.Elements("Campo"))
                {
                    // Casting a missing attribute to string gives null. A Campo without Tipo
                    // therefore still adds an entry to both lists, which keeps them aligned.
                    nueva.Campos.Add((string)campo.Attribute("Nombre"));
                    nueva.Tipos.Add((string)campo.Attribute("Tipo"));
                }
                Tablas.Add(nueva);
            }
            return true;
        }

        public string GeneraScriptXml()
        {
            // Builds Tablas/Tabla[Nombre]/Campo[Nombre,Tipo], which is exactly the shape
            // CargaScriptXml reads, so the output can be loaded again with the same tables and
            // field order.
            return new XElement("Tablas", Tablas.Select(t => new XElement("Tabla", new XAttribute("Nombre", t.TableName),
                t.Campos.Select((c, i) => new XElement("Campo", new XAttribute("Nombre", c), new XAttribute("Tipo", t.Tipos[i])))))).ToString();
        }
    }

    /// <summary>
    /// Las mismas tablas y el mismo XML, para crearlas en SQL Server.
    /// </summary>
    public class TablesSqlServerEBS : TablesEBS
    {
        /// <summary>
        /// Adds no members. Only the runtime type of each loaded table differs.
        /// </summary>
        public class TableSqlServerEBS : TableEBS
        {
        }

        protected override TableEBS NuevaTabla()
        {
            return new TableSqlServerEBS();
        }
    }

    /// <summary>
    /// Crea las tablas de un script e inserta y actualiza sus registros, en Access o en SQL Server.
    /// Toda tabla empieza con los diez campos del sistema, que Insert y Update sellan.
    /// </summary>
    public class CreateTablesEBS
    {
        /// <summary>
        /// CamposSistema and TiposSistema are parallel, position for position. They are
        /// concatenated ahead of each table's own fields, so a created table always begins with
        /// these ten columns in this order. RowId, typed AUTOINCREMENT, is the key passed to table
        /// creation.
        /// </summary>
        public static readonly string[] CamposSistema = { "RowId", "RemoteId", "EstatusSystem", "Modificado", "CreatedBy", "CreatedAppId", "CreatedDate", "LastUpdateBy", "LastUpdateAppId", "LastUpdateDate" };
        public static readonly string[] TiposSistema = { "AUTOINCREMENT", "TEXT(20)", "INT", "INT", "TEXT(50)", "TEXT(50)", "DATE", "TEXT(50)", "TEXT(50)", "DATE" };

        public string AppId;
        public string User;
        /// <summary>
        /// Insert sets this to 0 before it writes and sets MAX(RowId) after it succeeds, so a
        /// failed insert leaves 0.
        /// </summary>
        public int UltimoIdReg = 0;

        public CreateTablesEBS(string appId, string user)
        {
            AppId = appId;
            User = user;
        }

        public class Registro
        {
            public string TableName;
            public List<string> Campos = new List<string>();
            public List<string> Tipos = new List<string>();
            public List<string> Valores = new List<string>();
            /// <summary>
            /// ColumnasTabla and TiposTabla hold the table's full column list, system columns
            /// first. The setter uses them to reject unknown names and to look up each field's
            /// type. Campos, Tipos and Valores hold only the fields actually assigned, in the order
            /// they were first set.
            /// </summary>
            readonly List<string> ColumnasTabla;
            readonly List<string> TiposTabla;

            public Registro(TablesEBS.TableEBS tabla)
            {
                TableName = tabla.TableName;
                ColumnasTabla = CamposSistema.Concat(tabla.Campos).ToList();
                TiposTabla = TiposSistema.Concat(tabla.Tipos).ToList();
            }

            public object this[string campo]
            {
                get
                {
                    // Returns the stored string, not the object that was assigned. It returns null
                    // both for a field never set and for one set to null.
                    int i = Campos.IndexOf(campo);
                    return i < 0 ? null : Valores[i];
                }
                set
                {
                    // The lookup is case-sensitive: "tipo" throws on a table whose field is TIPO.
                    int columna = ColumnasTabla.IndexOf(campo);
                    if (columna < 0)
                        throw new ArgumentException("La tabla " + TableName + " no tiene el campo " + campo + ".");
                    // Convert.ToString formats with the current culture. A DateTime or a double
                    // therefore reaches the database layer as culture-dependent text.
                    string valor = value == null ? null : Convert.ToString(value);
                    int i = Campos.IndexOf(campo);
                    // On the first assignment the field is appended with its type. Later
                    // assignments overwrite only the value. For example, setting TIPO and then
                    // running SellaInsert gives the field order TIPO, RemoteId, EstatusSystem, and
                    // so on. Reusing the record for a second Insert replaces those values in
                    // place. RowId is never set, so the database numbers it.
                    if (i < 0)
                    {
                        Campos.Add(campo);
                        Tipos.Add(TiposTabla[columna]);
                        Valores.Add(valor);
                    }
                    else
                        Valores[i] = valor;
                }
            }
        }

        public class RegistroUpdate : Registro
        {
            /// <summary>
            /// The WHERE condition text, for example "RowId=1", is handed unchanged to the update
            /// call.
            /// </summary>
            public string FiltroLlaveUpdate;

            public RegistroUpdate(TablesEBS.TableEBS tabla, string filtroLlave) : base(tabla)
            {
                FiltroLlaveUpdate = filtroLlave;
            }

            /// <summary>
            /// Each get copies the lists into a new array.
            /// </summary>
            public string[] CamposUpdate { get { return Campos.ToArray(); } }
            public string[] TiposUpdate { get { return Tipos.ToArray(); } }
            public string[] ValoresUpdate { get { return Valores.ToArray(); } }
        }

        static string[] CamposYTipos(TablesEBS.TableEBS tabla)
        {
            // Pairs each name with its type as "Name TYPE", system columns first: "RowId
            // AUTOINCREMENT", …, "LastUpdateDate DATE", then one entry per script field. Zip stops
            // at the shorter sequence, so fields that have no type are dropped.
            return CamposSistema.Concat(tabla.Campos).Zip(TiposSistema.Concat(tabla.Tipos), (c, t) => c + " " + t).ToArray();
        }

        void SellaInsert(Registro registro)
        {
            // RemoteId gets the string "0" because its column type is TEXT(20).
            registro["RemoteId"] = "0";
            registro["EstatusSystem"] = 0;
            registro["Modificado"] = 0;
            registro["CreatedBy"] = User;
            registro["CreatedAppId"] = AppId;
            registro["CreatedDate"] = DateTime.Now;
            // Creation also sets the LastUpdate fields. They read DateTime.Now again, so
            // LastUpdateDate is never earlier than CreatedDate.
            SellaUpdate(registro);
        }

        /// <summary>
        /// Only the LastUpdate fields are stamped here. A RegistroUpdate never sets the Created
        /// fields, so the row keeps its original ones.
        /// </summary>
        void SellaUpdate(Registro registro)
        {
            registro["LastUpdateBy"] = User;
            registro["LastUpdateAppId"] = AppId;
            registro["LastUpdateDate"] = DateTime.Now;
        }

        // Access
        public bool CrearTablas(string rutaArchivo, TablesEBS tablas)
        {
            AccessControl ac = new AccessControl { MsgBoxesAccess = false };
            // Tables are created with an empty user and password.
            string conexion = ac.Access_Conexion(rutaArchivo, "", "");
            bool creadas = true;
            foreach (TablesEBS.TableEBS tabla in tablas.Tablas)
                creadas &= ac.Access_TablaExiste(conexion, tabla.TableName) || ac.Access_CrearTabla(conexion, tabla.TableName, CamposYTipos(tabla), "RowId");
            return creadas;
        }

        public bool Insert(Registro registro, string rutaArchivo, string usuario, string contraseña)
        {
            UltimoIdReg = 0;
            SellaInsert(registro);
            AccessControl ac = new AccessControl { MsgBoxesAccess = false };
            string conexion = ac.Access_Conexion(rutaArchivo, usuario, contraseña);
            if (!ac.Access_InsertInTabla(conexion, registro.TableName, registro.Campos.ToArray(), registro.Tipos.ToArray(), registro.Valores.ToArray()))
                return false;
            // This is a separate query after the insert. It returns the highest RowId in the
            // table, which is the new row's id only if nobody else inserted in between.
            UltimoIdReg = Convert.ToInt32(ac.Access_QueryExe(conexion, "SELECT MAX(RowId) FROM " + registro.TableName).Rows[0][0]);
            return true;
        }

        public bool Update(RegistroUpdate registro, string rutaArchivo, string usuario, string contraseña)
        {
            // Update leaves UltimoIdReg as it was.
            SellaUpdate(registro);
            AccessControl ac = new AccessControl { MsgBoxesAccess = false };
            return ac.Access_UpdateInTabla(ac.Access_Conexion(rutaArchivo, usuario, contraseña), registro.TableName, registro.CamposUpdate, registro.TiposUpdate, registro.ValoresUpdate, registro.FiltroLlaveUpdate);
        }

        // SQL Server
        public bool CrearTablas(string cadenaConexion, TablesSqlServerEBS tablas)
        {
            // This overload is chosen only when the argument's static type is TablesSqlServerEBS.
            // A TablesEBS variable selects the Access overload, whatever object it holds. The same
            // script type strings, such as AUTOINCREMENT and TEXT(n), are passed to
            // CrearTablaSQLServer.
            SQLServerControl sc = new SQLServerControl { CadenaConeccion = cadenaConexion, MostrarErrores = false };
            bool creadas = true;
            foreach (TablesEBS.TableEBS tabla in tablas.Tablas)
                creadas &= sc.TablaExiste(tabla.TableName) || sc.CrearTablaSQLServer(tabla.TableName, CamposYTipos(tabla), "RowId");
            return creadas;
        }

        public bool Insert(string cadenaConexion, Registro registro)
        {
            UltimoIdReg = 0;
            SellaInsert(registro);
            SQLServerControl sc = new SQLServerControl { CadenaConeccion = cadenaConexion, MostrarErrores = false };
            if (!sc.InsertaEnTabla(registro.TableName, registro.Campos.ToArray(), registro.Tipos.ToArray(), registro.Valores.ToArray()))
                return false;
            // EjecutaQuery returns a DataSet, so the maximum is read from its first table.
            UltimoIdReg = Convert.ToInt32(sc.EjecutaQuery("SELECT MAX(RowId) FROM " + registro.TableName).Tables[0].Rows[0][0]);
            return true;
        }

        public bool Update(string cadenaConexion, RegistroUpdate registro)
        {
            SellaUpdate(registro);
            SQLServerControl sc = new SQLServerControl { CadenaConeccion = cadenaConexion, MostrarErrores = false };
            return sc.ActualizaEnTabla(registro.TableName, registro.CamposUpdate, registro.TiposUpdate, registro.ValoresUpdate, registro.FiltroLlaveUpdate);
        }
    }
}
