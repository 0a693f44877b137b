/*
 * Keeps application users and a catalog of persons in two local database files, with the table
 * layouts loaded from XML template files. AccesoEBS builds UV.ebsdb from USUARIOS.xml when the
 * file is missing. It then reads every USUARIO row into the Users array and seeds an Admin user
 * when the table is empty; password checks compare against that array. PersonsEBS does the same
 * for PV.ebsdb and PERSONA.xml, then loads person types, group types, groups, persons and
 * credentials in that order, seeding defaults that later steps look up by name. Each lookup opens
 * its own connection and builds its query text with SqlTexto and SqlNumero; each Nuevo* method
 * looks up first and inserts only when nothing matched. Most methods swallow exceptions and report
 * failure as null, 0 or false instead of throwing.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using static EvvaRia.PersonInfoEBS;
using static EvvaRia.EvvaRia;
using EvvaRia.DbControlEBS;

namespace EvvaRia
{
    /// <summary>
    /// Shared static helpers; the "using static EvvaRia.EvvaRia" directive above lets the classes
    /// below call SqlTexto and SqlNumero without a class prefix.
    /// </summary>
    public class EvvaRia
    {
        /// <summary>
        /// Treats Code as a UTF-16 code unit. Convert.ToChar throws OverflowException outside
        /// 0..65535. Non-letters come back unchanged, so 97 gives 'A' while 49 stays '1'.
        /// </summary>
        public static Char UCaseChr(int Code)
        {
            Char Ch = Convert.ToChar(Code);
            // Char.ToUpper uses the current culture, so the result for some letters can depend on
            // the machine's culture setting.
            if (Char.IsLetter(Ch)) Ch = Char.ToUpper(Ch);
            return Ch;
        }

        /// <summary>
        /// Lower-case mirror of UCaseChr: 65 gives 'a', 32 stays a space. It has the same
        /// OverflowException range limit.
        /// </summary>
        public static Char LCaseChr(int Code)
        {
            Char Ch = Convert.ToChar(Code);
            if (Char.IsLetter(Ch)) Ch = Char.ToLower(Ch);
            return Ch;
        }

        public static string Space(int count)
        {
            
            // Padding an empty string to the left yields exactly count spaces; 0 gives an empty
            // string, and a negative count makes PadLeft throw ArgumentOutOfRangeException.
            return "".PadLeft(count);
        }

        // Escapa un valor de texto para usarlo dentro de comillas en una consulta.
        internal static string SqlTexto(string valor)
        {
            // Doubling each quote keeps the value inside the surrounding quotes, e.g. O'Neil
            // becomes O''Neil. A null value becomes an empty string, so it compares against empty
            // text rather than NULL.
            return valor == null ? "" : valor.Replace("'", "''");
        }

        // Regresa el valor numérico de un Id para una consulta, o NULL si no es un número.
        internal static string SqlNumero(string valor)
        {
            long numero;
            // long.TryParse accepts surrounding whitespace and a sign, so " 42 " is written as 42
            // and "+7" as 7. Null, empty or non-numeric text such as "abc" is written as the
            // literal NULL, so the query text stays well formed.
            return long.TryParse(valor, out numero) ? numero.ToString() : "NULL";
        }
    }

    /// <summary>
    /// Punto de entrada principal para el cotrol de acceso a la aplicación.
    /// </summary>
    public class AccesoEBS
    {
        // Properti Variables
        #region "EvvaRia"
        public TablesEBS.TableEBS TablaUsuario;
        /// <summary>
        /// Folder holding the user database; the constructor creates it when absent.
        /// </summary>
        public string RutaData;
        /// <summary>
        /// Set by the constructor to RutaData plus \UV.ebsdb; every query and insert in this class
        /// opens this file.
        /// </summary>
        public string RutaDB = "";
        public string RutaDataTemplate;
        /// <summary>
        /// In-memory copy of the users; it stays null until CargaUsuarios or AgregaUsuario fills
        /// it. ValidaUsuario and CambiaContraseña search only this array, not the database.
        /// </summary>
        public Usuario[] Users;
        /// <summary>
        /// The constructor overwrites both defaults. Note that the inserts below pass the literal
        /// "Core" and "Admin" to CreateTablesEBS instead of these fields.
        /// </summary>
        public string AppId = "Core";
        public string User = "Admin";
        /// <summary>
        /// Table definitions read from USUARIOS.xml, indexed by table name ("USUARIO", "APP",
        /// "PERMISOS_EBS", "ROL_EBS") to build the records handed to CreateTablesEBS.Insert.
        /// </summary>
        TablesEBS TablasUsuarios = new TablesEBS();
        /// <summary>
        /// CargaUsuarios uses this query to read every user row.
        /// </summary>
        string QueryUser = "SELECT * FROM USUARIO";
        /// <summary>
        /// Receives the exception message when CargaUsuarios fails; otherwise it stays empty.
        /// </summary>
        public String MsjErrorCargaUsuarios = "";
        /// <summary>
        /// Connection value produced by CargaUsuarios. Other methods build their own connection
        /// instead of reading it.
        /// </summary>
        public string ConUserDB = "";
        /// <summary>
        /// Copied from CreateTablesEBS after NuevoUsuario inserts a row; when the user already
        /// existed it keeps its previous value.
        /// </summary>
        public int UltimoIdReg = 0;

        /// <summary>
        /// Holder for one user. Rows read by ConsultaUsuario fill only UserId, UserName, Password
        /// and Email. Rol, UserInfo and Puesto are set only when the object comes from
        /// NuevoUsuario.
        /// </summary>
        public class Usuario
        {
            public string UserId;
            public string UserName;
            public string Password;
            public string Email;
            public PuestoEBS Puesto;
            public RolEBS Rol;
            public ContactoEBS UserInfo;
        }

        /// <summary>
        /// Role holder with an Id, a name and a permission set; the role rows in the database are
        /// created separately through NuevoRol.
        /// </summary>
        public class RolEBS
        {
            public string Id;
            public string RolName;
            public PermisosEBS Permisos;
        }

        /// <summary>
        /// In-memory permission list held in a private DataTable; a permission is granted only when
        /// all nine text values match a stored row.
        /// </summary>
        public class PermisosEBS
        {
            /// <summary>
            /// Only AgregarPermiso writes to this table; ConsultaPermiso reads it through a copy.
            /// </summary>
            DataTable DtPermisos = new DataTable();

            /// <summary>
            /// Columns.Add(name) creates string-typed columns. These nine names must match the ones
            /// AgregarPermiso writes, ConsultaPermiso filters on and AgregaPermisoDt reads from its
            /// source table.
            /// </summary>
            public PermisosEBS()
            {
                DtPermisos.Columns.Add("Id");
                DtPermisos.Columns.Add("AppId");
                DtPermisos.Columns.Add("App_Name");
                DtPermisos.Columns.Add("Modulo");
                DtPermisos.Columns.Add("Seccion");
                DtPermisos.Columns.Add("Objeto");
                DtPermisos.Columns.Add("Propiedad");
                DtPermisos.Columns.Add("Evento");
                DtPermisos.Columns.Add("Accion");
            }

            /// <summary>
            /// Appends one row without checking for duplicates; a repeated permission does not
            /// change ConsultaPermiso's answer, which only tests for at least one match.
            /// </summary>
            public void AgregarPermiso(string iD, string appId, string appName, string modulo, string seccion, string objeto, string propiedad, string evento, string accion)
            {
                // Create new DataRow objects and add to DataTable.
                DataRow workRow = DtPermisos.NewRow();
                workRow["Id"] = iD;
                workRow["AppId"] = appId;
                workRow["App_Name"] = appName;
                workRow["Modulo"] = modulo;
                workRow["Seccion"] = seccion;
                workRow["Objeto"] = objeto;
                workRow["Propiedad"] = propiedad;
                workRow["Evento"] = evento;
                workRow["Accion"] = accion;
                DtPermisos.Rows.Add(workRow);
            }

            public void AgregaPermisoDt(DataTable dTPermiso)
            {
                for (int i = 0; i < dTPermiso.Rows.Count; i++)
                {
                    // Each cell is cast with (string), so the source table needs all nine columns
                    // holding text. A DBNull or non-string cell throws InvalidCastException, and
                    // any rows copied before it stay added.
                    AgregarPermiso((string)dTPermiso.Rows[i]["Id"], (string)dTPermiso.Rows[i]["AppId"], (string)dTPermiso.Rows[i]["App_Name"], (string)dTPermiso.Rows[i]["Modulo"], (string)dTPermiso.Rows[i]["Seccion"], (string)dTPermiso.Rows[i]["Objeto"], (string)dTPermiso.Rows[i]["Propiedad"], (string)dTPermiso.Rows[i]["Evento"], (string)dTPermiso.Rows[i]["Accion"]);
                }
            }

            /// <summary>
            /// Returns true only when some row matches all nine arguments exactly. Each value is
            /// escaped with SqlTexto before being placed in the quoted filter text.
            /// </summary>
            public Boolean ConsultaPermiso(string iD, string appId, string appName, string modulo, string seccion, string objeto, string propiedad, string evento, string accion)
            {
                DataSetControl dSc = new DataSetControl();
                // The filter runs on a Copy() of the table, so nothing SelectWhere does to its
                // input can change DtPermisos.
                DataTable dTPermiso = dSc.SelectWhere(this.DtPermisos.Copy(), "Id='" + SqlTexto(iD) + "' and AppId='" + SqlTexto(appId) + "' and App_Name='" + SqlTexto(appName) + "' and Modulo='" + SqlTexto(modulo) + "' and Seccion='" + SqlTexto(seccion) + "' and Objeto='" + SqlTexto(objeto) + "' and Propiedad='" + SqlTexto(propiedad) + "' and Evento='" + SqlTexto(evento) + "' and Accion='" + SqlTexto(accion) + "'");

                // A null result from SelectWhere counts the same as no match.
                return dTPermiso != null && dTPermiso.Rows.Count > 0;

            }
        }
        #endregion

        // Eventos Principales
        /// <summary>
        /// Constructor de la clase, crea las rutas de la aplicación y las tablas usuario por defecto.
        /// </summary>
        /// <param name="appId">Nombre de la Aplicación a la que pertenece (Core, Finanzas, etc).</param>
        /// <param name="usuario">Nombre del usuario</param>
        /// <param name="rutaData">Ruta a los datos compartidos.</param>
        /// <param name="rutaDataTemplate">Ruta a los datos de plantilla.</param>
        public AccesoEBS(string appId, string usuario, string rutaData, string rutaDataTemplate)
        {

            //Propiedades
            AppId = appId;
            // usuario is kept in User and passed, together with AppId, to CreateTablesEBS when
            // tables are created.
            User = usuario;
            RutaData = rutaData;
            RutaDataTemplate = rutaDataTemplate;
            // The user database always sits directly inside RutaData under the fixed name
            // UV.ebsdb.
            RutaDB = RutaData + @"\UV.ebsdb";

            // CreateDirectory also creates any missing parent folders, so a deep path works on
            // first run.
            if (!System.IO.Directory.Exists(RutaData))
                System.IO.Directory.CreateDirectory(RutaData);

            if (!System.IO.Directory.Exists(RutaDataTemplate))
                System.IO.Directory.CreateDirectory(RutaDataTemplate);

            // Without USUARIOS.xml the table layout is unknown. The constructor shows an error and
            // ends the whole process with exit code 0, so nothing after this runs.
            if (!System.IO.File.Exists(RutaDataTemplate + @"\USUARIOS.xml"))
            {
                MessageBox.Show("El sistema no se ha instalado correctamente.", "Error Core",
                                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(0);
            }
            else
            {
                // Definitions load even when the database already exists, because TablaUsuario and
                // the later inserts take their layout from TablasUsuarios.
                TablasUsuarios.CargaScriptXml(RutaDataTemplate + @"\USUARIOS.xml");
                // Tables are created only when the database file is absent; an existing file is
                // used as it is, without comparing it to the template.
                if (!System.IO.File.Exists(RutaDB))
                {
                    CreateTablesEBS cSql = new CreateTablesEBS(AppId, User);
                    // When creation fails, the error is shown and logged, but construction goes on
                    // to TablaUsuario and CargaUsuarios below.
                    if (!cSql.CrearTablas(RutaData + @"\UV.ebsdb", TablasUsuarios))
                    {
                        MessageBox.Show("El sistema no se ha instalado correctamente. Error al crear las tablas. Para más información revisar el log de errores.", "Error Core", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        LogEBS log = new LogEBS();
                        // Cabecera del log de errores del Core
                        log.LogInicio("1.0", "18/12/2014", "HORA", "HORA", "HORA", "HORA", "HORA");
                        log.NombreFileLog = Application.ProductName;
                        log.LogEnable = true;
                        log.Log("El sistema no se ha instalado correctamente. Error al crear las tablas.", "ERROR");
                        log.Log("USUARIOS.xml", "ERROR");
                        // The log receives the script generated from the loaded definitions, so
                        // the layout that failed to create can be inspected.
                        log.Log(TablasUsuarios.GeneraScriptXml(), "ERROR");
                        log = null;
                    }

                }
            }

            // TablaUsuario serves as the template for the Registro built in NuevoUsuario and the
            // RegistroUpdate built in CambiaContraseña.
            TablaUsuario = TablasUsuarios["USUARIO"];
            // Users load last, after the database has been found or its creation attempted.
            CargaUsuarios();
        }


        // Login de Usuarios
        /// <summary>
        /// Obtiene la ruta a los datos de plantilla y los datos compartidos para crear la conexión con la tabla de Usuarios.
        /// </summary>
        public Usuario Login(string appId, string rutaData, string rutaDataTemplate)
        {
            try
            {
                // The arguments go to the form, not to this instance's paths. The form is shown
                // modally and disposed by the using block after UsuarioPublico is read.
                using (FORM_Login fLogin = new FORM_Login(appId, rutaData, rutaDataTemplate))
                {
                    fLogin.ShowDialog();
                    return fLogin.UsuarioPublico;
                }
            }
            catch { }

            // Any exception from building or showing the form yields null, the same result as a
            // form that returns no user.
            return null;
        }

        /// <summary>
        /// Valida el nombre de usuario y su contraseña y regresa el id del usuario.
        /// </summary>
        /// <param name="userName">El nombre del usuario a validar.</param>
        /// <param name="userPass">La contraseña del Usuario.</param>
        public Usuario Login(string userName, string userPass)
        {
            try
            {
                // ValidaUsuario checks the in-memory array. The user is then read again from the
                // database by name and RowId, so the returned object has no Rol, Puesto or
                // UserInfo. Returns null on a mismatch or on any error.
                if (ValidaUsuario(userName, userPass))
                    return ConsultaUsuario(UsuarioId(userName));
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Obtiene el id del usuario.
        /// </summary>
        public string UsuarioId(string userName)
        {
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                // Each call opens its own connection from RutaDB with empty second and third
                // arguments.
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM USUARIO WHERE USER_NAME='" + SqlTexto(userName) + "'");
                // With duplicate names, the RowId of the first returned row is used. NuevoUsuario
                // relies on a null result meaning the name is not stored yet.
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Valida un nombre y contraseña de usuario.
        /// </summary>
        /// <param name="Usuario">Nombre del usuario a verificar.</param>
        /// <param name="Contraseña">Contraseña del usuario a verificar.</param>

        public bool ValidaUsuario(string Usuario, string Contraseña)
        {
            // A null array means no users were loaded; the method shows a message box and returns
            // false.
            if (Users != null)
            {
                // For the name Admin, before the password is checked, the Core application, then
                // an Administrador permission set, then an Administrador role are ensured to
                // exist; each Id feeds the next call. Each Nuevo* inserts only when its lookup
                // finds nothing, so repeated Admin logins add no rows.
                if (Usuario == "Admin")
                    NuevoRol(NuevoPermiso(NuevoAppId("Core"), "Administrador"), "Administrador");

                for (int i = 0; i < Users.Length; i++)
                {
                    // Plain string equality is ordinal and case-sensitive. Values were trimmed
                    // when loaded, so trailing spaces in stored names and passwords are ignored.
                    if (Users[i].UserName == Usuario && Users[i].Password == Contraseña)
                    {
                        return true;
                    }
                }
            }
            else
                MessageBox.Show("No se encontraron usuarios registrados.", "Error de usuarios",
                                            MessageBoxButtons.OK, MessageBoxIcon.Error);

            return false;
        }

        /// <summary>
        /// Cambia la contraseña del usuario.
        /// </summary>
        /// <param name="ModUsuario">Nombre del usuario al que se le cambiará la contraseña.</param>
        /// <param name="ContraseñaNueva">Nnueva contraseña.</param>
        public bool CambiaContraseña(string ModUsuario, string ContraseñaNueva)
        {
            // Users must be non-null before this is called, since its Length is read directly.
            for (int i = 0; i < Users.Length; i++)
            {
                if (Users[i].UserName == ModUsuario)
                {
                    // The update is keyed on USER_NAME rather than RowId.
                    CreateTablesEBS.RegistroUpdate regUpd = new CreateTablesEBS.RegistroUpdate(this.TablaUsuario, "USER_NAME='" + SqlTexto(ModUsuario) + "'");
                    CreateTablesEBS cSql = new CreateTablesEBS(AppId, User);
                    regUpd["USER_PASSWORD"] = ContraseñaNueva;

                    // The cached password changes only after the database update reports success,
                    // keeping the array and the table in step. A failed update lets the loop
                    // continue to any later entry with the same name.
                    if (cSql.Update(regUpd, RutaDB, "", ""))
                    {
                        Users[i].Password = ContraseñaNueva;
                        return true;
                    }
                }
            }

            // False means no entry had that name or every matching update failed.
            return false;
        }

        /// <summary>
        /// Carga los usuarios de la aplicación en un array.
        /// </summary>
        private bool CargaUsuarios()
        {

            try
            {
                AccessControl acceso = new AccessControl();
                // The connection value is kept in ConUserDB, but the users below are read through
                // ConsultaUsuario, which opens its own connection.
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryUser);

                // Array.Resize on a null array creates one of the requested size; with 3 rows,
                // Users becomes a 3-slot array filled by index. An empty table instead seeds an
                // Admin user with a fixed password and no role, contact or position, which
                // NuevoUsuario inserts and appends.
                if (dt.Rows.Count > 0)
                {
                    // Inicializando dimensiones del array Users.
                    Array.Resize(ref Users, dt.Rows.Count);
                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        // Each row is read again by its RowId; a row that fails to load leaves a
                        // null slot in Users.
                        Users[i] = ConsultaUsuario(Convert.ToString(dt.Rows[i]["RowId"]).Trim());
                    }
                }
                else
                    NuevoUsuario("Admin", "Admin2014", "", null, null, null);

                // True is returned even if seeding the Admin user failed, because NuevoUsuario's
                // result is not checked.
                return true;
            }
            catch (Exception ex)
            {
                // Any exception stops loading; Users may be left partly filled, and the message is
                // kept for the caller.
                this.MsjErrorCargaUsuarios = ex.Message;
                return false;
            }
        }

        public Usuario ConsultaUsuario(string userId)
        {
            Usuario user = null;
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                // SqlNumero turns a non-numeric userId into NULL, so the query still runs, and an
                // empty result gives null.
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM USUARIO WHERE RowId=" + SqlNumero(userId));

                if (dt.Rows.Count > 0)
                {
                    user = new Usuario();
                    // Convert.ToString turns DBNull into an empty string, so null columns arrive
                    // as "" after Trim.
                    user.UserId = Convert.ToString(dt.Rows[0]["RowId"]).Trim();
                    user.UserName = Convert.ToString(dt.Rows[0]["USER_NAME"]).Trim();
                    user.Password = Convert.ToString(dt.Rows[0]["USER_PASSWORD"]).Trim();
                    user.Email = Convert.ToString(dt.Rows[0]["EMAIL"]).Trim();
                    return user;
                }
            }
            catch { }

            // Null covers both "no such RowId" and any error during the query.
            return null;
        }

        public bool AgregaUsuario(Usuario usuario)
        {
            // Grows the array by one slot and copies it on each call, so adding n users one by one
            // costs n copies. A null argument is stored as a null entry.
            try
            {
                if (Users == null)
                {
                    Array.Resize(ref Users, 1);
                }
                else
                {
                    Array.Resize(ref Users, Users.Length + 1);
                }
                Users[Users.Length - 1] = usuario;
                return true;
            }
            catch { }
            return false;
        }

        public bool NuevoUsuario(string userName, string contraseña, string email, RolEBS rol, PersonInfoEBS.ContactoEBS contacto, PersonInfoEBS.PuestoEBS puesto)
        {
            try
            {
                // A row is inserted only when no user has this name.
                string Id = UsuarioId(userName);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(this.TablaUsuario);
                    // Only name, password and email are written to the table. Rol, contacto and
                    // puesto live only on the in-memory object.
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");

                    dr["USER_NAME"] = userName;
                    dr["USER_PASSWORD"] = contraseña;
                    dr["EMAIL"] = email;
                    cSql.Insert(dr, RutaDB, "", "");
                    // UltimoIdReg is updated only on this insert path.
                    UltimoIdReg = cSql.UltimoIdReg;
                }
                // In both branches UserId comes from this second lookup, which reads the stored
                // row's RowId.
                Id = UsuarioId(userName);

                Usuario user = new Usuario();
                user.UserId = Id;
                user.UserName = userName;
                user.Password = contraseña;
                user.Email = email;
                user.Rol = rol;
                user.UserInfo = contacto;
                user.Puesto = puesto;

                // The object is appended even when the name already existed, so calling this twice
                // with one name adds two entries to Users.
                AgregaUsuario(user);

                return true;
            }
            catch { }

            return false;
        }

        /// <summary>
        /// Returns the APP RowId for the name, inserting a row first when none exists. On an empty
        /// table, "Core" is inserted and the id reported by the insert is returned; a second call
        /// finds the row and returns its RowId without inserting. 0 means failure.
        /// </summary>
        public int NuevoAppId(string ApplicationNameId)
        {
            int Id = 0;
            try
            {
                Id = ApplicationId(ApplicationNameId);
                if (Id == 0)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(TablasUsuarios["APP"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["APP_NAME"] = ApplicationNameId;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = cSql.UltimoIdReg;
                }
            }
            catch { }

            return Id;
        }

        /// <summary>
        /// Uses 0 as its "not found" result, which NuevoAppId relies on. Any error, including a
        /// RowId too large for Int32, also gives 0.
        /// </summary>
        public int ApplicationId(string ApplicationNameId)
        {
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM APP WHERE APP_NAME='" + SqlTexto(ApplicationNameId) + "'");
                if (dt.Rows.Count > 0) return Convert.ToInt32(dt.Rows[0]["RowId"]);
            }
            catch { }

            return 0;
        }

        /// <summary>
        /// Same find-or-insert pattern, keyed by application Id and name. Inside this method the
        /// int parameter AppId hides the string field of the same name.
        /// </summary>
        public int NuevoPermiso(int AppId, string PermisosName)
        {
            int Id = 0;
            try
            {
                Id = PermisosId(AppId, PermisosName);
                if (Id == 0)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(TablasUsuarios["PERMISOS_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["AppId"] = AppId;
                    dr["PERMISOS_NAME"] = PermisosName;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = cSql.UltimoIdReg;
                }
            }
            catch { }

            return Id;
        }

        /// <summary>
        /// The int IdApp is placed in the query as a number, without quotes or escaping.
        /// </summary>
        public int PermisosId(int IdApp, string PermisosName)
        {
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM PERMISOS_EBS WHERE AppId=" + IdApp + " AND PERMISOS_NAME='" + SqlTexto(PermisosName) + "'");
                if (dt.Rows.Count > 0) return Convert.ToInt32(dt.Rows[0]["RowId"]);
            }
            catch { }

            return 0;
        }

        /// <summary>
        /// Last link in the chain ValidaUsuario uses: the application Id leads to a permission Id,
        /// which leads to this role. It finds or inserts by (permission Id, role name) and returns
        /// 0 on failure.
        /// </summary>
        public int NuevoRol(int IdPermisos, string RolName)
        {
            int Id = 0;
            try
            {
                Id = RolId(IdPermisos, RolName);
                if (Id == 0)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(TablasUsuarios["ROL_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["PERMISOS_ID"] = IdPermisos;
                    dr["ROL_NAME"] = RolName;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = cSql.UltimoIdReg;
                }
            }
            catch { }

            return Id;
        }

        /// <summary>
        /// Returns the first matching ROL_EBS RowId, or 0 when nothing matches or the query fails.
        /// </summary>
        public int RolId(int IdPermisos, string RolName)
        {
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM ROL_EBS WHERE PERMISOS_ID=" + IdPermisos + " AND ROL_NAME='" + SqlTexto(RolName) + "'");
                if (dt.Rows.Count > 0) return Convert.ToInt32(dt.Rows[0]["RowId"]);
            }
            catch { }

            return 0;
        }
    }


    /// <summary>
    /// Person catalog. Each cached array mirrors a table in PV.ebsdb and grows by one slot for each
    /// loaded or newly inserted record.
    /// </summary>
    public class PersonsEBS
    {
        // Properti Variables
        #region "PersonsEBS"
        public string RutaData;
        /// <summary>
        /// Folder checked for PERSONA.xml; the constructor creates it when missing.
        /// </summary>
        public string RutaDataTemplate;

        /// <summary>
        /// Filled by CargaPersonas at construction and extended by NuevaPersona.
        /// </summary>
        public PersonaEBS[] Persons;
        /// <summary>
        /// Only NuevoNombre adds to this array; none of the constructor's loaders fills it, so it
        /// holds only names inserted through this instance.
        /// </summary>
        public NombrePersonaEBS[] Nombres;
        /// <summary>
        /// Holds every credential row loaded at construction plus those added by NuevaCredencial.
        /// </summary>
        public CredencialPersonaEBS[] Credenciales;
        /// <summary>
        /// Person types (seeded as FISICA and MORAL), kept in load order.
        /// </summary>
        public TipoPersonaEBS[] PersonsType;
        /// <summary>
        /// Group types (seeded as CLIENTE and PROVEEDOR), kept in load order.
        /// </summary>
        public TipoGrupoEBS[] GroupType;
        /// <summary>
        /// Person groups, each carrying its resolved person type and group type.
        /// </summary>
        public GrupoPersonaEBS[] GroupsPersons;

        /// <summary>
        /// Set by the constructor to RutaData plus \PV.ebsdb; every query in this class uses it.
        /// </summary>
        public string RutaDB = "";
        /// <summary>
        /// Path of PERSONA.xml, the definition file for every table used here.
        /// </summary>
        public string RutaTemplate = "";
        public string AppId = "Core";
        public string User = "Admin";

        string QueryPersona = "SELECT * FROM PERSONA_EBS";
        string QueryGrupoPersona = "SELECT * FROM GRUPO_PERSONA_EBS";
        string QueryTipoPersona = "SELECT * FROM TIPO_PERSONA";
        string QueryTipoGrupo = "SELECT * FROM TIPO_GRUPO";
        string QueryNombrePersona = "SELECT * FROM  NOMBRE_PERSONA_EBS";
        string QueryCredencialPersona = "SELECT * FROM CREDENCIAL_PERSONA_EBS";

        /// <summary>
        /// Definitions from PERSONA.xml, indexed by table name to build the records passed to
        /// CreateTablesEBS.Insert.
        /// </summary>
        TablesEBS Tablas = new TablesEBS();
        /// <summary>
        /// Any Carga* method that fails writes its exception message here, so a later failure
        /// replaces an earlier one.
        /// </summary>
        public String MsjErrorCargaUsuarios = "";
        /// <summary>
        /// Each loader overwrites this with its own connection value.
        /// </summary>
        public string ConUserDB = "";

        #endregion

        // Eventos Principales 
        /// <summary>
        /// Constructor de la clase, crea las rutas de la aplicación y las tablas de personas por defecto.
        /// </summary>
        /// <param name="appId">Nombre de la Aplicación a la que pertenece (Core, Finanzas, etc).</param>
        /// <param name="usuario">Nombre del usuario</param>
        /// <param name="rutaData">Ruta a los datos compartidos.</param>
        /// <param name="rutaDataTemplate">Ruta a los datos de plantilla.</param>
        public PersonsEBS(string appId, string usuario, string rutaData, string rutaDataTemplate)
        {

            //Propiedades
            AppId = appId;
            User = usuario;
            RutaData = rutaData;
            RutaDataTemplate = rutaDataTemplate;
            // The person database sits directly inside RutaData under the fixed name PV.ebsdb.
            RutaDB = RutaData + @"\PV.ebsdb";
            RutaTemplate = RutaDataTemplate + @"\PERSONA.xml";

            // Si no existe lo crea en la ruta indicada.
            if (!System.IO.Directory.Exists(RutaData))
                System.IO.Directory.CreateDirectory(RutaData);

            if (!System.IO.Directory.Exists(RutaDataTemplate))
                System.IO.Directory.CreateDirectory(RutaDataTemplate);

            // Carga la plantilla si esta exite.
            if (!System.IO.File.Exists(RutaTemplate))
            {
                MessageBox.Show("El sistema no se ha instalado correctamente.", "Error Core",
                                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Without the template, the process shows an error and ends with exit code 0.
                Environment.Exit(0);
            }
            else
            {
                Tablas.CargaScriptXml(RutaTemplate);
                // Si la Base de Datos no existe, la crea.
                if (!System.IO.File.Exists(RutaDB))
                {
                    CreateTablesEBS cSql = new CreateTablesEBS(AppId, User);
                    // Unlike AccesoEBS, the result of CrearTablas is not checked here.
                    cSql.CrearTablas(RutaDB, Tablas);
                }
            }

            // Se cargan algunas tablas del catalogo de personas.
            CargaTipoPersonas();
            // The type tables load, and are seeded when empty, before groups, because
            // CargaGrupoPersonas seeds its default groups using Ids looked up by the names FISICA,
            // CLIENTE and PROVEEDOR.
            CargaTipoGrupos();
            CargaGrupoPersonas();
            // Each person is built by ConsultaPersona, which also reads its group, names and
            // credentials from the database.
            CargaPersonas();
            // Loads every credential row into the flat Credenciales array, separately from the
            // per-person arrays built above.
            CargaCredenciales();
        }


        // Obteniz los datos de las personas
        // Obteniendo Id del registro.
        // Id del tipo de persona (Física o Moral)
        public string TipoPersonaId(string tipo)
        {
            // Exact match on TIPO. It returns the first RowId as text, or null when nothing
            // matches or the query fails.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM TIPO_PERSONA WHERE TIPO='" + SqlTexto(tipo) + "'");
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }
            return null;
        }

        // Obteniendo Id del registro.
        // Id del tipo de grupo (CLIENTE, PROVEEDOR, INVESTIGADOR, etc)
        public string TipoGrupoId(string tipo)
        {
            // Same lookup against TIPO_GRUPO; NuevoTipoGrupo uses a null result as the signal to
            // insert.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM TIPO_GRUPO WHERE TIPO='" + SqlTexto(tipo) + "'");
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }


            return null;
        }

        // Obteniendo Id del registro.
        // Id del grupo de persona (CLIENTE PUBLICO EN GENERAL, PROVEEDOR PUBLICO EN GENERAL, etc)
        public string GrupoPersonaId(string grupoPersona, string TipoPersonaId, string TipoGrupoId)
        {
            // A group is identified by its name and both type Ids together. A null or non-numeric
            // type Id is written as NULL in the query text.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM GRUPO_PERSONA_EBS WHERE GRUPO_NAME='" + SqlTexto(grupoPersona) + "' AND TIPO_PERSONA_ID=" + SqlNumero(TipoPersonaId) + " AND TIPO_GRUPO_ID=" + SqlNumero(TipoGrupoId));
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }

            return null;
        }

        // Obteniendo Id del registro.
        // Id de la persona (el nombre de quien es esta persona, las personas pueden ser Físicas o Morales)
        public string PersonaId(string nombrePersona, string grupoPersonaId)
        {
            // Persons are told apart by name within a group, so one name can appear under several
            // groups.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM PERSONA_EBS WHERE PERSONA_NAME='" + SqlTexto(nombrePersona) + "' AND GRUPO_PERSONA_ID=" + SqlNumero(grupoPersonaId));
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }

            return null;
        }

        // Obteniendo Id del registro.
        // Id del nombre de la persona (Nombre de la persona con un determinado uso #, nombre de la compañia, etc)
        public string NombreId(string tipoNombre, string nombre, string personaId)
        {
            // A name row is identified by its type, text and person together, so one person can
            // hold several names of different types.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM NOMBRE_PERSONA_EBS WHERE TIPO_NOMBRE='" + SqlTexto(tipoNombre) + "' AND NOMBRE='" + SqlTexto(nombre) + "' AND PERSONA_ID=" + SqlNumero(personaId));
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }

            return null;
        }

        // Obteniendo Id del registro.
        // Id de la credencial de la persona
        public string CredencialId(string nombreCredencial, string clave, string personaId)
        {
            // The clave is part of the key, so one credential name with a new clave counts as a
            // different record.
            try
            {
                // Inicializando Control de Acceso.
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM CREDENCIAL_PERSONA_EBS WHERE NOMBRE_CREDENCIAL='" + SqlTexto(nombreCredencial) + "' AND CLAVE='" + SqlTexto(clave) + "' AND PERSONA_ID=" + SqlNumero(personaId));
                if (dt.Rows.Count > 0) return Convert.ToString(dt.Rows[0]["RowId"]);
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Appends one person, growing the array by one slot. A null argument becomes a null entry,
        /// and false is returned only if Resize throws.
        /// </summary>
        public bool AgregaPersona(PersonaEBS Persona)
        {
            try
            {
                if (Persons == null)
                {
                    Array.Resize(ref Persons, 1);
                }
                else
                {
                    Array.Resize(ref Persons, Persons.Length + 1);
                }
                Persons[Persons.Length - 1] = Persona;
                return true;
            }
            catch { }
            return false;
        }

        /// <summary>
        /// Appends to the same Credenciales array that CargaCredenciales and NuevaCredencial fill.
        /// </summary>
        public bool AgregaCredencial(CredencialPersonaEBS Credencial)
        {
            try
            {
                if (Credenciales == null)
                {
                    Array.Resize(ref Credenciales, 1);
                }
                else
                {
                    Array.Resize(ref Credenciales, Credenciales.Length + 1);
                }
                Credenciales[Credenciales.Length - 1] = Credencial;
                return true;
            }
            catch { }
            return false;
        }

        /// <summary>
        /// Agrega a un array existente un tipo de persona encontrado.
        /// </summary>
        public bool AgregaTipoPersona(TipoPersonaEBS tipoPersona)
        {
            try
            {
                // A null array is first created with a single slot, then the new item goes into
                // the last index.
                if (PersonsType == null)
                {
                    Array.Resize(ref PersonsType, 1);
                }
                else
                {
                    Array.Resize(ref PersonsType, PersonsType.Length + 1);
                }
                PersonsType[PersonsType.Length - 1] = tipoPersona;
                return true;
            }
            catch { }

            return false;
        }

        /// <summary>
        /// Agrega a un array existente un tipo de grupo encontrado.
        /// </summary>
        public bool AgregaTipoGrupo(TipoGrupoEBS tipoGrupo)
        {
            try
            {
                // Same append pattern for group types; NuevoTipoGrupo and CargaTipoGrupos use it.
                if (GroupType == null)
                {
                    Array.Resize(ref GroupType, 1);
                }
                else
                {
                    Array.Resize(ref GroupType, GroupType.Length + 1);
                }
                GroupType[GroupType.Length - 1] = tipoGrupo;
                return true;
            }
            catch { }

            return false;
        }

        /// <summary>
        /// Agrega a un array existente un grupo de persona encontrado.
        /// </summary>
        public bool AgregaGrupoPersona(GrupoPersonaEBS grupoPersona)
        {
            try
            {
                // Same append pattern for groups; NuevoGrupo and CargaGrupoPersonas use it.
                if (GroupsPersons == null)
                {
                    Array.Resize(ref GroupsPersons, 1);
                }
                else
                {
                    Array.Resize(ref GroupsPersons, GroupsPersons.Length + 1);
                }
                GroupsPersons[GroupsPersons.Length - 1] = grupoPersona;
                return true;
            }
            catch { }

            return false;
        }

        /// <summary>
        /// Genera un array de nombre de persona.
        /// </summary>
        public bool GeneraNombreArray(ref NombrePersonaEBS[] NombresArray, string tipoNombre, string nombre, string personaId, string id = null)
        {
            // NombresArray is passed by ref, so the caller's variable ends up pointing to the
            // resized array. For ConsultaNombres with three rows, it goes null → [n1] → [n1,n2] →
            // [n1,n2,n3]. The method always returns true.
            if (NombresArray == null)
            {
                Array.Resize(ref NombresArray, 1);
            }
            else
            {
                Array.Resize(ref NombresArray, NombresArray.Length + 1);
            }
            NombresArray[NombresArray.Length - 1] = GeneraNombre(tipoNombre, nombre, personaId, id);
            return true;
        }

        /// <summary>
        /// Genera un array de credencial de personas.
        /// </summary>
        public bool GeneraCredencialArray(ref CredencialPersonaEBS[] CredencialesArray, string nombreCredencial, string clave, string personaId, string id = null)
        {
            // Same growth as GeneraNombreArray, but for credentials; ConsultaCredenciales uses it.
            if (CredencialesArray == null)
            {
                Array.Resize(ref CredencialesArray, 1);
            }
            else
            {
                Array.Resize(ref CredencialesArray, CredencialesArray.Length + 1);
            }
            CredencialesArray[CredencialesArray.Length - 1] = GeneraCredencial(nombreCredencial, clave, personaId, id);
         
            return true;
        }

        /// <summary>
        /// Genera un nuevo nombre de persona.
        /// </summary>
        public NombrePersonaEBS GeneraNombre(string tipoNombre, string nombre, string personaId, string id = null)
        {
            // Builds the object without touching the database; id stays null for names not yet
            // stored.
            NombrePersonaEBS nombrePersona = new NombrePersonaEBS();
            nombrePersona.TipoNombre = tipoNombre;
            nombrePersona.Nombre = nombre;
            nombrePersona.PersonaId = personaId;
            nombrePersona.Id = id;


            return nombrePersona;
        }

        /// <summary>
        /// Genera una nueva credencial de persona.
        /// </summary>
        public CredencialPersonaEBS GeneraCredencial(string nombreCredencial, string clave, string personaId, string id = null)
        {
            // Builds the object only, without touching the database; NuevaCredencial is the method
            // that stores one.
            CredencialPersonaEBS credencial = new CredencialPersonaEBS();
            credencial.Id = id;
            credencial.NombreCredencial = nombreCredencial;
            credencial.Clave = clave;
            credencial.PersonaId = personaId;
            return credencial;
        }

        /// <summary>
        /// Agrega un nuevo tipo de persona, si ya existe no hace la inserción.
        /// </summary>
        public bool NuevoTipoPersona(string tipoPersona)
        {
            try
            {
                // A row is inserted only when the lookup finds nothing. The new row is then read
                // back by its Id and appended to PersonsType. An existing type returns true
                // without touching the array.
                string Id = TipoPersonaId(tipoPersona);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["TIPO_PERSONA"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["TIPO"] = tipoPersona;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = TipoPersonaId(tipoPersona);
                    AgregaTipoPersona(ConsultaTipoPersona(Id));
                }
                return true;
            }
            catch { }

            return false;
        }

        /// <summary>
        /// Agrega un nuevo tipo de grupo, si ya existe no hace la inserción.
        /// </summary>
        public bool NuevoTipoGrupo(string tipoGrupo)
        {
            try
            {
                // Same as NuevoTipoPersona for group types: the new row is read back and appended
                // to GroupType. True is also returned when the type already existed.
                string Id = TipoGrupoId(tipoGrupo);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["TIPO_GRUPO"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["TIPO"] = tipoGrupo;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = TipoGrupoId(tipoGrupo);
                    AgregaTipoGrupo(ConsultaTipoGrupo(Id));
                }
                return true;

            }
            catch { }

            return false;
        }

        /// <summary>
        /// Agrega un nuevo grupo de personas, si ya existe no hace la inserción.
        /// </summary>
        public bool NuevoGrupo(string grupoName, string tipoPersonaId, string tipoGrupoId)
        {
            try
            {
                // When the group is new, it is inserted with the given type Id strings, read back
                // through ConsultaGrupo with its types resolved, and appended to GroupsPersons.
                string Id = GrupoPersonaId(grupoName, tipoPersonaId, tipoGrupoId);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["GRUPO_PERSONA_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["GRUPO_NAME"] = grupoName;
                    dr["TIPO_PERSONA_ID"] = tipoPersonaId;
                    dr["TIPO_GRUPO_ID"] = tipoGrupoId;
                    
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = GrupoPersonaId(grupoName, tipoPersonaId, tipoGrupoId);
                    AgregaGrupoPersona(ConsultaGrupo(Id));
                }
                return true;

            }
            catch { }

            return false;
        }

        /// <summary>
        /// Step messages from NuevaPersona pile up here with a CRLF before each one. Nothing in
        /// this class resets it, so the text covers every call so far.
        /// </summary>
        string LogNuevaPersona = "";
        public void Log(string log)
        {
            LogNuevaPersona += "\r\n" + log;
        }

        /// <summary>
        /// Agrega una nueva persona validando primero que no exista, si existe no hace la inserción.
        /// </summary>
        public bool NuevaPersona(string PersonName, string GroupPersonId, NombrePersonaEBS[] PersonNames, CredencialPersonaEBS[] PersonCredencials)
        {
            try
            {
                // The person row is inserted only when no person with this name exists in the
                // group. The Id is then looked up again, so both paths end with the stored RowId.
                string Id = PersonaId(PersonName, GroupPersonId);
                if (Id == null)
                {
                    Log("Insertando Persona");
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["PERSONA_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["PERSONA_NAME"] = PersonName;
                    dr["GRUPO_PERSONA_ID"] = GroupPersonId;
                    
                    cSql.Insert(dr, RutaDB, "", "");
                }
                Id = PersonaId(PersonName, GroupPersonId);

                PersonaEBS persona = new PersonaEBS();
                persona.Name = PersonName;
                // The group comes from the database by Id, not from the GroupsPersons array.
                persona.GrupoPersona = ConsultaGrupo(GroupPersonId);
                persona.Id = Id;

                Log("Insertando Nombres");
                //Agregar Nombres que se reciben
                if (PersonNames != null)
                {
                    // NuevoNombre skips names that already exist for this person, so repeating a
                    // call adds no duplicate rows.
                    for (int i = 0; i < PersonNames.Length; i++)
                        NuevoNombre(PersonNames[i].TipoNombre, PersonNames[i].Nombre, Id);
                }
                Log("Insertando Credenciales");
                //Agregar Credenciales que se reciben
                if (PersonCredencials != null)
                {
                    // NuevaCredencial likewise skips a credential whose name, clave and person all
                    // match an existing row.
                    for (int i = 0; i < PersonCredencials.Length; i++)
                        NuevaCredencial(PersonCredencials[i].NombreCredencial, PersonCredencials[i].Clave, Id);
                }
                Log("Agregar nombres");
                // Names are read back from the database, so the object lists all of the person's
                // names, including earlier ones, with their RowIds. Credencial, on the other hand,
                // is the array passed in, without database Ids.
                persona.Nombre = ConsultaNombres(Id);
                persona.Credencial = PersonCredencials;

                // The object is appended even when the person already existed, so repeated calls
                // add repeated entries to Persons.
                AgregaPersona(persona);
                return true;
            }
            catch (Exception ex)
            {
                Log(ex.Message);
                // The message box shows the whole accumulated log, including steps from earlier
                // calls.
                MessageBox.Show(LogNuevaPersona);
            }

            return false;
        }

        public bool NuevoNombre(string tipoNombre, string nombre, string personaId)
        {
            try
            {
                // Returns true only when a new row was inserted; an existing name returns false.
                // NuevoTipoPersona, by contrast, returns true either way.
                string Id = NombreId(tipoNombre, nombre, personaId);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["NOMBRE_PERSONA_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["TIPO_NOMBRE"] = tipoNombre;
                    dr["NOMBRE"] = nombre;
                    dr["PERSONA_ID"] = personaId;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = NombreId(tipoNombre, nombre, personaId);

                    // The new name is appended to Nombres inline, with its Id from the lookup that
                    // follows the insert.
                    if (Nombres == null)
                    {
                        Array.Resize(ref Nombres, 1);
                    }
                    else
                    {
                        Array.Resize(ref Nombres, Nombres.Length + 1);
                    }
                    Nombres[Nombres.Length - 1] = new NombrePersonaEBS();
                    Nombres[Nombres.Length - 1].Id = Id;
                    Nombres[Nombres.Length - 1].TipoNombre = tipoNombre;
                    Nombres[Nombres.Length - 1].Nombre = nombre;
                    Nombres[Nombres.Length - 1].PersonaId = personaId;

                    return true;
                }
            }
            catch { }
            return false;
        }

        public bool NuevaCredencial(string nombreCredencial, string clave, string personaId)
        {
            try
            {
                // Also returns false when the credential already exists. Only new rows are
                // appended to Credenciales, with the Id read back after the insert.
                string Id = CredencialId(nombreCredencial, clave, personaId);
                if (Id == null)
                {
                    CreateTablesEBS.Registro dr = new CreateTablesEBS.Registro(Tablas["CREDENCIAL_PERSONA_EBS"]);
                    CreateTablesEBS cSql = new CreateTablesEBS("Core", "Admin");
                    dr["NOMBRE_CREDENCIAL"] = nombreCredencial;
                    dr["CLAVE"] = clave;
                    dr["PERSONA_ID"] = personaId;
                    cSql.Insert(dr, RutaDB, "", "");
                    Id = CredencialId(nombreCredencial, clave, personaId);

                    if (Credenciales == null)
                    {
                        Array.Resize(ref Credenciales, 1);
                    }
                    else
                    {
                        Array.Resize(ref Credenciales, Credenciales.Length + 1);
                    }
                    Credenciales[Credenciales.Length - 1] = new CredencialPersonaEBS();
                    Credenciales[Credenciales.Length - 1].Id = Id;
                    Credenciales[Credenciales.Length - 1].NombreCredencial = nombreCredencial;
                    Credenciales[Credenciales.Length - 1].Clave = clave;
                    Credenciales[Credenciales.Length - 1].PersonaId = personaId;

                    return true;
                }
            }
            catch { }

            return false;
        }

        public PersonaEBS ConsultaPersona(string personaId)
        {
            // The object is returned only when the row exists; otherwise the result is null.
            // Loading one person takes six queries: the person, its group, the group's two types,
            // its names and its credentials.
            PersonaEBS persona = new PersonaEBS();
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM PERSONA_EBS WHERE RowId=" + SqlNumero(personaId));
                if (dt.Rows.Count > 0)
                {
                    // Trim removes padding from every stored text value; DBNull columns become
                    // empty strings.
                    persona.Id = Convert.ToString(dt.Rows[0]["RowId"]).Trim();
                    persona.Name = Convert.ToString(dt.Rows[0]["PERSONA_NAME"]).Trim();
                    persona.GrupoPersona = ConsultaGrupo(Convert.ToString(dt.Rows[0]["GRUPO_PERSONA_ID"]).Trim());
                    persona.Nombre = ConsultaNombres(persona.Id);
                    persona.Credencial = ConsultaCredenciales(persona.Id);

                    return persona;
                }
            }
            catch { }

            return null;
        }

        public GrupoPersonaEBS ConsultaGrupo(string grupoId)
        {
            // Takes three queries: the group row, then its person type and its group type. Either
            // type is null when its Id does not resolve.
            GrupoPersonaEBS grupo = new GrupoPersonaEBS();
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM GRUPO_PERSONA_EBS WHERE RowId=" + SqlNumero(grupoId));
                if (dt.Rows.Count > 0)
                {
                    grupo.Id = Convert.ToString(dt.Rows[0]["RowId"]).Trim();
                    grupo.Name = Convert.ToString(dt.Rows[0]["GRUPO_NAME"]).Trim();
                    grupo.TipoPersona = ConsultaTipoPersona(Convert.ToString(dt.Rows[0]["TIPO_PERSONA_ID"]).Trim());
                    grupo.TipoGrupo = ConsultaTipoGrupo(Convert.ToString(dt.Rows[0]["TIPO_GRUPO_ID"]).Trim());
                    return grupo;
                }
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Crea un array de nombres de una persona.
        /// </summary>
        public NombrePersonaEBS[] ConsultaNombres(string personaId)
        {
            // The result is null, not an empty array, both when the person has no names and when
            // the query fails; callers must check for null.
            NombrePersonaEBS[] NombresArray = null;
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM NOMBRE_PERSONA_EBS WHERE PERSONA_ID=" + SqlNumero(personaId));

                if (dt.Rows.Count > 0)
                {
                    for (int i = 0; i < dt.Rows.Count; i++)
                        GeneraNombreArray(ref NombresArray, Convert.ToString(dt.Rows[i]["TIPO_NOMBRE"]).Trim(), Convert.ToString(dt.Rows[i]["NOMBRE"]).Trim(), Convert.ToString(dt.Rows[i]["PERSONA_ID"]).Trim(), Convert.ToString(dt.Rows[i]["RowId"]).Trim());
                }

                // Returns the array grown row by row through GeneraNombreArray, in the order the
                // query returned the rows.
                return NombresArray;
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Crea un array de credenciales de una persona.
        /// </summary>
        public CredencialPersonaEBS[] ConsultaCredenciales(string personaId)
        {
            // Same rules as ConsultaNombres: no rows or an error gives null, and each item keeps
            // its RowId as Id.
            CredencialPersonaEBS[] CredencialArray = null;
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM CREDENCIAL_PERSONA_EBS WHERE PERSONA_ID=" + SqlNumero(personaId));

                if (dt.Rows.Count > 0)
                {
                    for (int i = 0; i < dt.Rows.Count; i++)
                        GeneraCredencialArray(ref CredencialArray, Convert.ToString(dt.Rows[i]["NOMBRE_CREDENCIAL"]).Trim(), Convert.ToString(dt.Rows[i]["CLAVE"]).Trim(), Convert.ToString(dt.Rows[i]["PERSONA_ID"]).Trim(), Convert.ToString(dt.Rows[i]["RowId"]).Trim());
                }

                return CredencialArray;
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Consulta un tipo de persona (FIsica o Moral) por su RowId.
        /// </summary>
        /// <param name="tipoPersonaId">El Id y regresa el tipo de persona.</param>
        public TipoPersonaEBS ConsultaTipoPersona(string tipoPersonaId)
        {
            // Returns a new object with the trimmed Id and TIPO text, or null when no row matches
            // or the query fails.
            TipoPersonaEBS dataRowTipo = null;
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM TIPO_PERSONA WHERE RowId=" + SqlNumero(tipoPersonaId));
                if (dt.Rows.Count > 0)
                {
                    dataRowTipo = new TipoPersonaEBS();
                    dataRowTipo.Id = Convert.ToString(dt.Rows[0]["RowId"]).Trim();
                    dataRowTipo.TipoPersona = Convert.ToString(dt.Rows[0]["TIPO"]).Trim();
                    return dataRowTipo;
                }
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Consulta un tipo de grupo (CLIENTE, PROVEEDOR, etc) por su RowId.
        /// </summary>
        /// <param name="tipoGrupoId">El Id y regresa el tipo de grupo.</param>
        public TipoGrupoEBS ConsultaTipoGrupo(string tipoGrupoId)
        {
            // Same as ConsultaTipoPersona, but it reads TIPO_GRUPO into TipoGrupo.
            TipoGrupoEBS dataRowTipo = null;
            try
            {
                AccessControl acceso = new AccessControl();
                string conexion = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(conexion, "SELECT * FROM TIPO_GRUPO WHERE RowId=" + SqlNumero(tipoGrupoId));
                if (dt.Rows.Count > 0)
                {
                    dataRowTipo = new TipoGrupoEBS();
                    dataRowTipo.Id = Convert.ToString(dt.Rows[0]["RowId"]).Trim();
                    dataRowTipo.TipoGrupo = Convert.ToString(dt.Rows[0]["TIPO"]).Trim();
                    return dataRowTipo;
                }
            }
            catch { }

            return null;
        }

        /// <summary>
        /// Carga los tipos de personas (Física o Moral) en un array de TipoPersonaEBS.
        /// </summary>
        private bool CargaTipoPersonas()
        {
            // Each row is read again by RowId through ConsultaTipoPersona before it is appended.
            // An empty table is seeded with FISICA and MORAL, and NuevoTipoPersona appends those
            // as well.
            try
            {
                AccessControl acceso = new AccessControl();
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryTipoPersona);

                if (dt.Rows.Count > 0)
                {
                    for (int i = 0; i < dt.Rows.Count; i++)
                        AgregaTipoPersona(ConsultaTipoPersona(Convert.ToString(dt.Rows[i]["RowId"]).Trim()));
                }
                else
                {
                    NuevoTipoPersona("FISICA");
                    NuevoTipoPersona("MORAL");
                }

                return true;
            }
            catch (Exception ex)
            {
                this.MsjErrorCargaUsuarios = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Carga los tipos de grupo (Cliente, Proveedor, etc) en un array de TipoGrupoEBS.
        /// </summary>
        private bool CargaTipoGrupos()
        {
            // Loads group types the same way; an empty table is seeded with CLIENTE and PROVEEDOR
            // through NuevoTipoGrupo.
            try
            {
                AccessControl acceso = new AccessControl();
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryTipoGrupo);

                if (dt.Rows.Count > 0)
                {
                    for (int i = 0; i < dt.Rows.Count; i++)
                        AgregaTipoGrupo(ConsultaTipoGrupo(Convert.ToString(dt.Rows[i]["RowId"]).Trim()));
                }
                else
                {
                    NuevoTipoGrupo("CLIENTE");
                    NuevoTipoGrupo("PROVEEDOR");
                }
                return true;
            }
            catch (Exception ex)
            {
                this.MsjErrorCargaUsuarios = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Busca del sistema de catalogo de personas, todos los grupos de personas y los carga en un array de GrupoPersonaEBS.
        /// </summary>
        private bool CargaGrupoPersonas()
        {
            // When the table is empty, both default groups are created with the FISICA person
            // type. The type Ids are looked up by name at this point, so the two type loaders must
            // run first.
            try
            {
                AccessControl acceso = new AccessControl();
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryGrupoPersona);

                if (dt.Rows.Count > 0)
                {
                    for (int i = 0; i < dt.Rows.Count; i++)
                        AgregaGrupoPersona(ConsultaGrupo(Convert.ToString(dt.Rows[i]["RowId"]).Trim()));
                }
                else
                {
                    NuevoGrupo("CLIENTE PUBLICO EN GENERAL", TipoPersonaId("FISICA"), TipoGrupoId("CLIENTE"));
                    NuevoGrupo("PROVEEDOR PUBLICO EN GENERAL", TipoPersonaId("FISICA"), TipoGrupoId("PROVEEDOR"));
                }

                return true;
            }
            catch (Exception ex)
            {
                this.MsjErrorCargaUsuarios = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Unlike the other loaders, this one seeds nothing when the table is empty, so Persons
        /// stays null. A person that fails to load still becomes a null entry, since AgregaPersona
        /// accepts null.
        /// </summary>
        private bool CargaPersonas()
        {
            try
            {
                AccessControl acceso = new AccessControl();
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryPersona);

                if (dt.Rows.Count > 0)
                {
                    PersonaEBS Persona;
                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        Persona = ConsultaPersona(Convert.ToString(dt.Rows[i]["RowId"]).Trim());
                        AgregaPersona(Persona);
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                this.MsjErrorCargaUsuarios = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Fills each credential straight from the full query rows instead of reading each one
        /// again by RowId as the other loaders do.
        /// </summary>
        private bool CargaCredenciales()
        {
            try
            {
                AccessControl acceso = new AccessControl();
                ConUserDB = acceso.Access_Conexion(RutaDB, "", "");
                DataTable dt = acceso.Access_QueryExe(ConUserDB, QueryCredencialPersona);

                if (dt.Rows.Count > 0)
                {
                    CredencialPersonaEBS Credencial;
                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        Credencial = new CredencialPersonaEBS();
                        Credencial.Id = Convert.ToString(dt.Rows[i]["RowId"]).Trim();
                        Credencial.Clave = Convert.ToString(dt.Rows[i]["CLAVE"]).Trim();
                        Credencial.NombreCredencial = Convert.ToString(dt.Rows[i]["NOMBRE_CREDENCIAL"]).Trim();
                        Credencial.PersonaId = Convert.ToString(dt.Rows[i]["PERSONA_ID"]).Trim();
                        AgregaCredencial(Credencial);
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                this.MsjErrorCargaUsuarios = ex.Message;
                // On error, credentials read before the failure stay in the array and the message
                // goes to MsjErrorCargaUsuarios.
                return false;
            }
        }
    }
}
