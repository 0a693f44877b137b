// Stand-in for the Access database engine (ACE OLE DB provider) behind System.Data.OleDb, which Mono
// does not implement. Only the members that EvvaRia's AccessControl calls, compiled into EvvaRia; the
// work is handed on to SQLite (Debian's Mono.Data.Sqlite). The database file is the connection's
// Data Source, with its separators normalised.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public static class OleDbSchemaGuid
    {
        public static readonly Guid Primary_Keys = new Guid("c8b522ff-5cf3-11ce-ade5-00aa0044773d");
    }

    public sealed class OleDbConnection : IDisposable
    {
        SqliteConnection Sqlite;

        public string ConnectionString { get; set; } = "";

        public void Open()
        {
            string archivo = (string)new DbConnectionStringBuilder { ConnectionString = ConnectionString }["Data Source"];
            Sqlite = new SqliteConnection("Data Source=" + archivo.Replace('\\', Path.DirectorySeparatorChar));
            Sqlite.Open();
        }

        public void Close()
        {
            Sqlite?.Dispose();
            Sqlite = null;
        }

        public void Dispose()
        {
            Close();
        }

        public DataTable GetSchema(string coleccion)
        {
            return GetSchema(coleccion, null);
        }

        // "Tables" lists the user tables; any other collection is "Columns".
        public DataTable GetSchema(string coleccion, string[] restricciones)
        {
            // Restrictions are ignored here, so every table, or every column of every table, comes
            // back; OleDbConnection filters the rows by them.
            if (coleccion == "Tables")
                return Ejecuta("SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%'");
            return Ejecuta("SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.type AS DATA_TYPE FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type='table'");
        }

        public DataTable GetOleDbSchemaTable(Guid esquema, object[] restricciones)
        {
            // The Guid and restrictions are ignored, so primary-key columns of all tables come
            // back for any schema Guid; OleDbConnection returns the schema the Guid names,
            // filtered by the restrictions.
            return Ejecuta("SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME, NULL AS COLUMN_GUID, NULL AS COLUMN_PROPID, p.pk AS ORDINAL, 'PrimaryKey' AS PK_NAME FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type='table' AND p.pk > 0");
        }

        // Access SQL that SQLite reads otherwise: AUTOINCREMENT as a column type, and SELECT ... INTO.
        internal DataTable Ejecuta(string sql, params object[] parametros)
        {
            sql = Regex.Replace(sql, @"\bAUTOINCREMENT\b", "INTEGER", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"^\s*SELECT\s+(.+?)\s+INTO\s+(\S+)\s+FROM\s", "CREATE TABLE $2 AS SELECT $1 FROM ", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            DataTable tabla = new DataTable();
            using (SqliteCommand comando = new SqliteCommand(sql, Sqlite))
            {
                // The ? marks take the values in order.
                foreach (object valor in parametros)
                    comando.Parameters.Add(new SqliteParameter { Value = valor ?? DBNull.Value });
                using (SqliteDataReader lector = comando.ExecuteReader())
                {
                    for (int i = 0; i < lector.FieldCount; i++)
                        tabla.Columns.Add(lector.GetName(i), lector.GetFieldType(i));
                    while (lector.Read())
                    {
                        object[] valores = new object[lector.FieldCount];
                        for (int i = 0; i < valores.Length; i++)
                        {
                            try
                            {
                                valores[i] = lector.GetValue(i);
                            }
                            catch (FormatException)
                            {
                                // Access keeps dates as dates; here they are text in this machine's format.
                                DateTime fecha;
                                valores[i] = DateTime.TryParse(lector.GetString(i), out fecha) ? (object)fecha : DBNull.Value;
                            }
                        }
                        tabla.Rows.Add(valores);
                    }
                }
            }
            return tabla;
        }
    }

    public class OleDbParameterCollection
    {
        internal readonly List<object> Valores = new List<object>();

        public void AddWithValue(string nombre, object valor)
        {
            Valores.Add(valor);
        }
    }

    public class OleDbCommand
    {
        public OleDbParameterCollection Parameters { get; } = new OleDbParameterCollection();
    }

    public class OleDbDataAdapter
    {
        readonly string Sql;
        readonly OleDbConnection Conexion;

        public OleDbCommand SelectCommand { get; } = new OleDbCommand();

        public OleDbDataAdapter(string sql, OleDbConnection conexion)
        {
            Sql = sql;
            Conexion = conexion;
        }

        public int Fill(DataTable tabla)
        {
            tabla.Merge(Conexion.Ejecuta(Sql, SelectCommand.Parameters.Valores.ToArray()));
            // Returns every row now in the table, unlike DbDataAdapter.Fill, which counts only the
            // rows this call added or refreshed.
            return tabla.Rows.Count;
        }
    }
}
