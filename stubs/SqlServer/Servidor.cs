// Stand-in for Microsoft SQL Server: a small TDS 7.2 server on 127.0.0.1 that Mono's real SqlClient
// talks to, without encryption. Each database is an SQLite file (Debian's Mono.Data.Sqlite) in the data
// folder. It knows just the statement forms that EvvaRia's SQLServerControl and CreateTablesEBS and
// 003 DBRemoteServiceSQLServer send, and procedures created on it.
// Settings: SqlServer.exe <port> <user> <password> <data folder>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Data.Sqlite;

static class Programa
{
    internal static string Usuario, Contraseña, Carpeta;

    static void Main(string[] args)
    {
        int puerto = int.Parse(args[0]);
        Usuario = args[1];
        Contraseña = args[2];
        Carpeta = Path.GetFullPath(args[3]);
        Directory.CreateDirectory(Carpeta);
        if (!File.Exists(Sesion.Archivo("master")))
            Sesion.CreaBase("master");
        TcpListener escucha = new TcpListener(IPAddress.Loopback, puerto);
        escucha.Start();
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" + puerto + ", data in " + Carpeta);
        while (true)
        {
            TcpClient cliente = escucha.AcceptTcpClient();
            new Thread(() => new Sesion(cliente).Atiende()) { IsBackground = true }.Start();
        }
    }
}

class Sesion
{
    const int DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

    readonly TcpClient Cliente;
    readonly Stream Red;
    readonly MemoryStream Salida = new MemoryStream();
    readonly HashSet<string> Adjuntas = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
    SqliteConnection Bd;
    string BaseActual;
    string UsuarioSesion;

    public Sesion(TcpClient cliente)
    {
        Cliente = cliente;
        Red = cliente.GetStream();
    }

    public static string Archivo(string baseDatos)
    {
        return Path.Combine(Programa.Carpeta, baseDatos + ".sqlite");
    }

    public static void CreaBase(string nombre)
    {
        using (SqliteConnection nueva = new SqliteConnection("Data Source=" + Archivo(nombre)))
        {
            nueva.Open();
            new SqliteCommand("CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)", nueva).ExecuteNonQuery();
        }
    }

    public void Atiende()
    {
        try
        {
            byte tipo;
            byte[] datos;
            while ((datos = LeeMensaje(out tipo)) != null)
            {
                if (tipo == 0x12)
                    Prelogin();
                else if (tipo == 0x10)
                {
                    if (!Login(datos))
                        break;
                }
                else if (tipo == 0x01)
                    Ejecuta(Encoding.Unicode.GetString(datos, Encabezados(datos), datos.Length - Encabezados(datos)), new Dictionary<string, object>(), false);
                else if (tipo == 0x03)
                    Rpc(datos);
                else if (tipo == 0x0E)
                    Transaccion(datos);
                else if (tipo == 0x06)
                    Done(0x20, 0);
                Envia();
            }
        }
        catch (Exception ex)
        {
            if (!(ex is IOException))
                Console.WriteLine(ex);
        }
        finally
        {
            Bd?.Dispose();
            Cliente.Close();
        }
    }

    // ---------- Packets ----------

    byte[] LeeMensaje(out byte tipo)
    {
        MemoryStream mensaje = new MemoryStream();
        byte[] encabezado = new byte[8];
        tipo = 0;
        do
        {
            if (!Lee(encabezado, 8))
                return null;
            tipo = encabezado[0];
            byte[] cuerpo = new byte[((encabezado[2] << 8) | encabezado[3]) - 8];
            if (!Lee(cuerpo, cuerpo.Length))
                return null;
            mensaje.Write(cuerpo, 0, cuerpo.Length);
        } while ((encabezado[1] & 0x01) == 0);
        return mensaje.ToArray();
    }

    bool Lee(byte[] buffer, int cuantos)
    {
        for (int leidos = 0, n; leidos < cuantos; leidos += n)
            if ((n = Red.Read(buffer, leidos, cuantos - leidos)) == 0)
                return false;
        return true;
    }

    void Envia()
    {
        byte[] datos = Salida.ToArray();
        Salida.SetLength(0);
        byte paquete = 1;
        // Responses go out in packets of at most 4088 data bytes plus the 8-byte header, whatever
        // packet size the client asked for at login, and with a SPID of 0.
        for (int inicio = 0; inicio < datos.Length || inicio == 0; inicio += 4088)
        {
            int largo = Math.Min(4088, datos.Length - inicio);
            bool ultimo = inicio + largo >= datos.Length;
            byte[] encabezado = { 0x04, (byte)(ultimo ? 1 : 0), (byte)((largo + 8) >> 8), (byte)(largo + 8), 0, 0, paquete++, 0 };
            Red.Write(encabezado, 0, 8);
            Red.Write(datos, inicio, largo);
            if (ultimo)
                break;
        }
        Red.Flush();
    }

    static int Encabezados(byte[] datos)
    {
        return BitConverter.ToInt32(datos, 0);
    }

    // ---------- Tokens ----------

    void W(params byte[] b) { Salida.Write(b, 0, b.Length); }
    void W16(int v) { W((byte)v, (byte)(v >> 8)); }
    void W32(int v) { W(BitConverter.GetBytes(v)); }
    void BVarchar(string s) { W((byte)s.Length); W(Encoding.Unicode.GetBytes(s)); }
    void UsVarchar(string s) { W16(s.Length); W(Encoding.Unicode.GetBytes(s)); }

    void Done(int estado, long filas, byte token = 0xFD)
    {
        W(token);
        W16(estado);
        W16(0);
        W(BitConverter.GetBytes(filas));
    }

    void Error(int numero, string mensaje, byte clase = 16)
    {
        MemoryStream cuerpo = new MemoryStream();
        cuerpo.Write(BitConverter.GetBytes(numero), 0, 4);
        cuerpo.WriteByte(1);
        cuerpo.WriteByte(clase);
        byte[] texto = Encoding.Unicode.GetBytes(mensaje);
        cuerpo.Write(BitConverter.GetBytes((ushort)mensaje.Length), 0, 2);
        cuerpo.Write(texto, 0, texto.Length);
        cuerpo.WriteByte(0);
        cuerpo.WriteByte(0);
        cuerpo.Write(BitConverter.GetBytes(1), 0, 4);
        W(0xAA);
        W16((int)cuerpo.Length);
        W(cuerpo.ToArray());
    }

    // ENVCHANGE with B_VARCHAR values (database) or B_VARBYTE values (collation, transactions).
    void EnvChange(byte tipo, byte[] nuevo, byte[] anterior, bool texto)
    {
        W(0xE3);
        W16(3 + nuevo.Length + anterior.Length);
        W(tipo, (byte)(texto ? nuevo.Length / 2 : nuevo.Length));
        W(nuevo);
        W((byte)(texto ? anterior.Length / 2 : anterior.Length));
        W(anterior);
    }

    // ---------- Login ----------

    void Prelogin()
    {
        // VERSION 9.0, ENCRYPTION not supported, INSTOPT matches, MARS off.
        W(0x00, 0, 21, 0, 6, 0x01, 0, 27, 0, 1, 0x02, 0, 28, 0, 1, 0x04, 0, 29, 0, 1, 0xFF);
        W(9, 0, 0x05, 0x77, 0, 0, 0x02, 0x00, 0x00);
    }

    bool Login(byte[] d)
    {
        Func<int, string> campo = pos => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, pos), BitConverter.ToUInt16(d, pos + 2) * 2);
        byte[] clave = new byte[BitConverter.ToUInt16(d, 46) * 2];
        for (int i = 0; i < clave.Length; i++)
        {
            byte b = (byte)(d[BitConverter.ToUInt16(d, 44) + i] ^ 0xA5);
            clave[i] = (byte)((b << 4) | (b >> 4));
        }
        UsuarioSesion = campo(40);
        BaseActual = campo(68) == "" ? "master" : campo(68);
        // Only the single user and password given on the command line can log in; there are no
        // other logins and no permission checks.
        if (UsuarioSesion != Programa.Usuario || Encoding.Unicode.GetString(clave) != Programa.Contraseña)
            Error(18456, "Login failed for user '" + UsuarioSesion + "'.", 14);
        else if (!File.Exists(Archivo(BaseActual)))
            Error(4060, "Cannot open database \"" + BaseActual + "\" requested by the login. The login failed.", 11);
        else
        {
            Bd = new SqliteConnection("Data Source=" + Archivo(BaseActual));
            Bd.Open();
            // System catalogs are imitated per connection by temporary tables and views.
            // sysobjects only knows types U, V and P, and INFORMATION_SCHEMA.COLUMNS leaves
            // lengths and precisions null and gives types as SQLite declared them, unlike SQL
            // Server.
            new SqliteCommand(@"CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT);
                CREATE TEMP TABLE sysdatabases(name TEXT);
                CREATE TEMP TABLE server_principals(name TEXT, type_desc TEXT, is_disabled INT, default_database_name TEXT, base_actual TEXT);
                CREATE TEMP VIEW sysobjects AS SELECT name, 'U' AS type FROM main.sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' AND name<>'__procs'
                    UNION ALL SELECT name, 'V' FROM main.sqlite_master WHERE type='view' UNION ALL SELECT name, 'P' FROM main.__procs;
                CREATE TEMP VIEW INFORMATION_SCHEMA_COLUMNS AS SELECT (SELECT base_actual FROM server_principals) AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME,
                    p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, CASE p.""notnull"" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE,
                    lower(p.type) AS DATA_TYPE, NULL AS CHARACTER_MAXIMUM_LENGTH, NULL AS CHARACTER_OCTET_LENGTH, NULL AS NUMERIC_PRECISION,
                    NULL AS NUMERIC_PRECISION_RADIX, NULL AS NUMERIC_SCALE, NULL AS DATETIME_PRECISION, NULL AS CHARACTER_SET_CATALOG,
                    NULL AS CHARACTER_SET_SCHEMA, NULL AS CHARACTER_SET_NAME, NULL AS COLLATION_CATALOG
                    FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type='table' AND m.name<>'__procs'", Bd).ExecuteNonQuery();
            // The session's login, the only row, also keeps the database it is using.
            SqliteCommand sesion = new SqliteCommand("INSERT INTO server_principals VALUES(@usuario, 'SQL_LOGIN', 0, 'master', @base)", Bd);
            sesion.Parameters.AddWithValue("@usuario", UsuarioSesion);
            sesion.Parameters.AddWithValue("@base", BaseActual);
            sesion.ExecuteNonQuery();
            EnvChange(1, Encoding.Unicode.GetBytes(BaseActual), Encoding.Unicode.GetBytes("master"), true);
            EnvChange(7, Collation, new byte[0], false);
            byte[] programa = Encoding.Unicode.GetBytes("Microsoft SQL Server");
            W(0xAD);
            W16(10 + programa.Length);
            W(1, 0x72, 0x09, 0x00, 0x02, (byte)(programa.Length / 2));
            W(programa);
            W(9, 0, 0x05, 0x77);
            Done(0, 0);
            return true;
        }
        Done(DoneError, 0);
        Envia();
        return false;
    }

    // ---------- Requests ----------

    void Transaccion(byte[] d)
    {
        int p = Encabezados(d);
        int solicitud = BitConverter.ToUInt16(d, p);
        string nombre = solicitud == 5 ? "" : Encoding.Unicode.GetString(d, p + 3, d[p + 2]);
        // Every transaction gets descriptor 1 and the requested isolation level is not read,
        // unlike SQL Server, which gives each transaction its own descriptor.
        byte[] descriptor = BitConverter.GetBytes(1L);
        try
        {
            if (solicitud == 5)
            {
                new SqliteCommand("BEGIN", Bd).ExecuteNonQuery();
                EnvChange(8, descriptor, new byte[0], false);
            }
            else if (solicitud == 7)
            {
                new SqliteCommand("COMMIT", Bd).ExecuteNonQuery();
                EnvChange(9, new byte[0], descriptor, false);
            }
            else if (solicitud == 8 && nombre != "")
                new SqliteCommand("ROLLBACK TO \"" + nombre + "\"", Bd).ExecuteNonQuery();
            else if (solicitud == 8)
            {
                new SqliteCommand("ROLLBACK", Bd).ExecuteNonQuery();
                EnvChange(10, new byte[0], descriptor, false);
            }
            else if (solicitud == 9)
                new SqliteCommand("SAVEPOINT \"" + nombre + "\"", Bd).ExecuteNonQuery();
        }
        catch (SqliteException ex)
        {
            Error(50000, ex.Message);
            Done(DoneError, 0);
            return;
        }
        Done(0, 0);
    }

    void Rpc(byte[] d)
    {
        int p = Encabezados(d);
        int largo = BitConverter.ToUInt16(d, p);
        p += 2;
        string procedimiento = null;
        int id = 0;
        if (largo == 0xFFFF)
            id = BitConverter.ToUInt16(d, p);
        else
            procedimiento = Encoding.Unicode.GetString(d, p, largo * 2);
        p += (largo == 0xFFFF ? 2 : largo * 2) + 2;
        List<object> sinNombre = new List<object>();
        Dictionary<string, object> parametros = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        while (p < d.Length && d[p] != 0x80 && d[p] != 0xFF)
        {
            string nombre = Encoding.Unicode.GetString(d, p + 1, d[p] * 2);
            p += 1 + d[p] * 2 + 1;
            object valor = LeeValor(d, ref p);
            if (nombre == "")
                sinNombre.Add(valor);
            else
                parametros[nombre] = valor;
        }
        string cuerpo = null;
        // Of the procedures called by number only 10 is run, taking its first unnamed parameter as
        // the statement text; any other number is reported as not found, unlike SQL Server.
        if (id == 10)
            cuerpo = (string)sinNombre[0];
        else if (procedimiento != null)
        {
            SqliteCommand busca = new SqliteCommand("SELECT body FROM __procs WHERE name=@n", Bd);
            busca.Parameters.AddWithValue("@n", procedimiento.Replace("dbo.", "").Trim('[', ']'));
            cuerpo = busca.ExecuteScalar() as string;
        }
        if (cuerpo == null)
        {
            Error(2812, "Could not find stored procedure '" + (procedimiento ?? id.ToString()) + "'.");
            Done(DoneError, 0, 0xFE);
            return;
        }
        if (Ejecuta(cuerpo, parametros, true))
        {
            // The return status is always 0 and output parameters are never sent back, unlike SQL
            // Server.
            W(0x79);
            W32(0);
            Done(0, 0, 0xFE);
        }
    }

    static object LeeValor(byte[] d, ref int p)
    {
        byte tipo = d[p++];
        if (tipo == 0xE7 || tipo == 0xA7 || tipo == 0xA5)
        {
            int maximo = BitConverter.ToUInt16(d, p);
            p += tipo == 0xA5 ? 2 : 7;
            byte[] bytes;
            if (maximo == 0xFFFF)
            {
                if (BitConverter.ToInt64(d, p) == -1)
                {
                    p += 8;
                    return null;
                }
                MemoryStream partes = new MemoryStream();
                int parte;
                for (p += 8; (parte = BitConverter.ToInt32(d, p)) > 0; p += 4 + parte)
                    partes.Write(d, p + 4, parte);
                p += 4;
                bytes = partes.ToArray();
            }
            else
            {
                int n = BitConverter.ToUInt16(d, p);
                p += 2;
                if (n == 0xFFFF)
                    return null;
                bytes = new byte[n];
                Array.Copy(d, p, bytes, 0, n);
                p += n;
            }
            // varchar values are decoded with code page 1252 whatever collation the client sent.
            return tipo == 0xA5 ? bytes : (object)(tipo == 0xE7 ? Encoding.Unicode : Encoding.GetEncoding(1252)).GetString(bytes);
        }
        if (tipo == 0x63 || tipo == 0x23)
        {
            p += 9;
            int n = BitConverter.ToInt32(d, p);
            p += 4;
            if (n < 0)
                return null;
            p += n;
            return (tipo == 0x63 ? Encoding.Unicode : Encoding.GetEncoding(1252)).GetString(d, p - n, n);
        }
        int escala = 0;
        if (tipo == 0x6A || tipo == 0x6C)
        {
            escala = d[p + 2];
            p += 3;
        }
        else
            p++;
        int largo = d[p++];
        p += largo;
        int i = p - largo;
        if (largo == 0)
            return null;
        switch (tipo)
        {
            case 0x26:
                return largo == 1 ? d[i] : largo == 2 ? BitConverter.ToInt16(d, i) : largo == 4 ? BitConverter.ToInt32(d, i) : BitConverter.ToInt64(d, i);
            case 0x68:
                return d[i] != 0;
            case 0x6D:
                return largo == 4 ? BitConverter.ToSingle(d, i) : BitConverter.ToDouble(d, i);
            case 0x6A:
            case 0x6C:
                byte[] mantisa = new byte[12];
                Array.Copy(d, i + 1, mantisa, 0, Math.Min(12, largo - 1));
                return new decimal(BitConverter.ToInt32(mantisa, 0), BitConverter.ToInt32(mantisa, 4), BitConverter.ToInt32(mantisa, 8), d[i] == 0, (byte)escala);
            case 0x6F:
                return largo == 4 ? Base1900.AddDays(BitConverter.ToUInt16(d, i)).AddMinutes(BitConverter.ToUInt16(d, i + 2))
                    : Base1900.AddDays(BitConverter.ToInt32(d, i)).AddMilliseconds(BitConverter.ToUInt32(d, i + 4) * 10 / 3.0);
            case 0x24:
                byte[] guid = new byte[16];
                Array.Copy(d, i, guid, 0, 16);
                return new Guid(guid).ToString();
        }
        throw new NotSupportedException("Parameter type 0x" + tipo.ToString("X2"));
    }

    // ---------- Statements ----------

    // Runs each statement of a batch or procedure; false after an error, which ends the request.
    bool Ejecuta(string lote, Dictionary<string, object> parametros, bool enProcedimiento)
    {
        byte token = enProcedimiento ? (byte)0xFF : (byte)0xFD;
        // A procedure takes the rest of its batch, as in T-SQL.
        foreach (string sentencia in Regex.IsMatch(lote, @"^\s*CREATE\s+PROC", RegexOptions.IgnoreCase) ? new[] { lote } : Divide(lote))
        {
            try
            {
                string sql = Traduce(sentencia);
                if (sql == null)
                {
                    Done(DoneMore, 0, token);
                    continue;
                }
                using (SqliteCommand comando = new SqliteCommand(sql, Bd))
                {
                    // A value is bound only when its name appears in the statement text; declared
                    // parameter types are not checked here.
                    foreach (KeyValuePair<string, object> parametro in parametros)
                        if (Regex.IsMatch(sql, Regex.Escape(parametro.Key) + @"\b", RegexOptions.IgnoreCase))
                            comando.Parameters.AddWithValue(parametro.Key, parametro.Value ?? DBNull.Value);
                    using (SqliteDataReader lector = comando.ExecuteReader())
                    {
                        if (lector.FieldCount > 0)
                            Done(DoneMore | DoneCount, Resultado(lector), token);
                        else if (Regex.IsMatch(sql, @"^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase))
                            Done(DoneMore | DoneCount, lector.RecordsAffected, token);
                        else
                            Done(DoneMore, 0, token);
                    }
                }
            }
            catch (Exception ex)
            {
                Error(50000, ex.Message);
                Done(DoneError, 0, enProcedimiento ? (byte)0xFE : (byte)0xFD);
                return false;
            }
        }
        if (!enProcedimiento)
            Done(0, 0);
        return true;
    }

    static IEnumerable<string> Divide(string lote)
    {
        StringBuilder actual = new StringBuilder();
        char cierre = '\0';
        foreach (char c in lote)
        {
            if (cierre != '\0')
                cierre = c == cierre ? '\0' : cierre;
            else if (c == '\'' || c == '"')
                cierre = c;
            else if (c == '[')
                cierre = ']';
            else if (c == ';')
            {
                if (actual.ToString().Trim() != "")
                    yield return actual.ToString();
                actual.Clear();
                continue;
            }
            actual.Append(c);
        }
        if (actual.ToString().Trim() != "")
            yield return actual.ToString();
    }

    // T-SQL forms into SQLite; null when the statement was carried out here.
    string Traduce(string s)
    {
        // Only the bare CREATE DATABASE form is recognised; it makes an empty SQLite file in the
        // data folder with no file or collation options.
        Match m = Regex.Match(s, @"^\s*CREATE\s+DATABASE\s+\[?([^\]\s]+)\]?\s*$", RegexOptions.IgnoreCase);
        if (m.Success)
        {
            if (File.Exists(Archivo(m.Groups[1].Value)))
                throw new InvalidOperationException("Database '" + m.Groups[1].Value + "' already exists. Choose a different database name.");
            CreaBase(m.Groups[1].Value);
            return null;
        }
        // Parameters declared before AS are dropped; the body is kept as text and later run with
        // the caller's named values, so only the @names it uses matter.
        m = Regex.Match(s, @"^\s*CREATE\s+PROC(?:EDURE)?\s+(?:dbo\.)?\[?(\w+)\]?.*?\bAS\b(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        if (m.Success)
        {
            SqliteCommand guarda = new SqliteCommand("INSERT INTO __procs(name, body) VALUES(@n, @b)", Bd);
            guarda.Parameters.AddWithValue("@n", m.Groups[1].Value);
            guarda.Parameters.AddWithValue("@b", m.Groups[2].Value);
            guarda.ExecuteNonQuery();
            return null;
        }
        if (Regex.IsMatch(s, @"\bsysdatabases\b", RegexOptions.IgnoreCase))
        {
            new SqliteCommand("DELETE FROM temp.sysdatabases", Bd).ExecuteNonQuery();
            foreach (string archivo in Directory.GetFiles(Programa.Carpeta, "*.sqlite"))
            {
                SqliteCommand agrega = new SqliteCommand("INSERT INTO temp.sysdatabases VALUES(@n)", Bd);
                agrega.Parameters.AddWithValue("@n", Path.GetFileNameWithoutExtension(archivo));
                agrega.ExecuteNonQuery();
            }
        }
        // A database prefix such as ventas.dbo. becomes a schema name; master maps to the current
        // database, so master.dbo.X reads X there, unlike SQL Server, where master is a database
        // of its own.
        s = Regex.Replace(s, @"(\w+|\[[^\]]+\])\.dbo\.", m2 => Califica(m2.Groups[1].Value.Trim('[', ']')));
        s = Regex.Replace(s, @"\bsys\.server_principals\b", "server_principals", RegexOptions.IgnoreCase);
        s = Regex.Replace(s, @"\bINFORMATION_SCHEMA\.COLUMNS\b", "INFORMATION_SCHEMA_COLUMNS", RegexOptions.IgnoreCase);
        s = Regex.Replace(s, @"\bSUSER_SNAME\s*\(\s*\)", "(SELECT name FROM server_principals)", RegexOptions.IgnoreCase);
        // IDENTITY(seed, step) becomes plain INTEGER, so seed and step are ignored; a value is
        // generated only when the column is also the table's INTEGER PRIMARY KEY, as SQLite does
        // for its rowid alias.
        return Regex.Replace(s, @"\s\w+\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", " INTEGER", RegexOptions.IgnoreCase);
    }

    string Califica(string baseDatos)
    {
        if (baseDatos.Equals("master", StringComparison.OrdinalIgnoreCase))
            return "";
        if (baseDatos.Equals(BaseActual, StringComparison.OrdinalIgnoreCase))
            return "main.";
        if (!Adjuntas.Contains(baseDatos) && File.Exists(Archivo(baseDatos)))
        {
            SqliteCommand adjunta = new SqliteCommand("ATTACH DATABASE @f AS \"" + baseDatos + "\"", Bd);
            adjunta.Parameters.AddWithValue("@f", Archivo(baseDatos));
            adjunta.ExecuteNonQuery();
            Adjuntas.Add(baseDatos);
        }
        return "\"" + baseDatos + "\".";
    }

    // Sends the rows with the types SqlClient reads: bigint, float, datetime, or nvarchar for the rest.
    long Resultado(SqliteDataReader lector)
    {
        List<object[]> filas = new List<object[]>();
        while (lector.Read())
        {
            object[] fila = new object[lector.FieldCount];
            for (int i = 0; i < fila.Length; i++)
            {
                try { fila[i] = lector.GetValue(i); }
                catch (FormatException) { fila[i] = lector.GetString(i); }
                if (fila[i] is DBNull)
                    fila[i] = null;
                else if (fila[i] is int || fila[i] is short || fila[i] is byte || fila[i] is bool)
                    fila[i] = Convert.ToInt64(fila[i]);
                else if (fila[i] is float || fila[i] is decimal)
                    fila[i] = Convert.ToDouble(fila[i]);
                else if (!(fila[i] is long || fila[i] is double || fila[i] is DateTime))
                    fila[i] = Convert.ToString(fila[i]);
            }
            filas.Add(fila);
        }
        Type[] tipos = new Type[lector.FieldCount];
        for (int i = 0; i < tipos.Length; i++)
        {
            // Column types come from the values, not from declarations: a column with no non-null
            // values, or with values of more than one type, is sent as nvarchar, unlike SQL
            // Server, which sends the declared type.
            Type[] distintos = filas.Where(f => f[i] != null).Select(f => f[i].GetType()).Distinct().ToArray();
            tipos[i] = distintos.Length == 1 ? distintos[0] : typeof(string);
        }
        W(0x81);
        W16(tipos.Length);
        for (int i = 0; i < tipos.Length; i++)
        {
            W32(0);
            W16(1);
            if (tipos[i] == typeof(string))
            {
                W(0xE7);
                W16(8000);
                W(Collation);
            }
            else
                W(tipos[i] == typeof(long) ? (byte)0x26 : tipos[i] == typeof(double) ? (byte)0x6D : (byte)0x6F, 8);
            BVarchar(lector.GetName(i));
        }
        foreach (object[] fila in filas)
        {
            W(0xD1);
            for (int i = 0; i < fila.Length; i++)
            {
                object v = tipos[i] == typeof(string) && fila[i] != null ? Convert.ToString(fila[i]) : fila[i];
                if (tipos[i] == typeof(string))
                {
                    if (v == null)
                        W16(0xFFFF);
                    else
                    {
                        byte[] texto = Encoding.Unicode.GetBytes((string)v);
                        W16(texto.Length);
                        W(texto);
                    }
                }
                else if (v == null)
                    W(0);
                else if (v is DateTime)
                {
                    TimeSpan desde1900 = (DateTime)v - Base1900;
                    W(8);
                    W32(desde1900.Days);
                    W32((int)Math.Round((desde1900 - TimeSpan.FromDays(desde1900.Days)).TotalMilliseconds * 0.3));
                }
                else
                {
                    W(8);
                    W(v is long ? BitConverter.GetBytes((long)v) : BitConverter.GetBytes((double)v));
                }
            }
        }
        return filas.Count;
    }
}
