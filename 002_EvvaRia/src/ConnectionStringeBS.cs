/*
 * Builds SQL Server connection strings as text by joining "Keyword=value;" pairs. Two core
 * builders do the work: GeneraConeccionStringServer writes Server/Database style keywords and
 * GeneraConeccionStringDataSource writes Data Source/Initial Catalog style ones. Each appends a
 * pair only for a non-empty string argument or a true flag, in its own fixed order, so a call with
 * every default returns "". The Gen... methods and the string-returning Crea... methods are
 * presets: they fix some keyword values, take the rest from their arguments and pass "" or false
 * for everything else. Nothing here opens a connection or checks that the keywords fit together.
 */
using System;

namespace EvvaRia
{
    public class ConnectionStringeBS
    {
        public class ConnectionObject
        {
            public string Server;
            public string InstanceName;
            public string AttachDbFilename;
            public string Database;
            public string UserId;
            public string Password;
            public string IntegratedSecurity;
            public string AsynchronousProcessing;
            public string Trusted_Connection;
            public string MultipleActiveResultSets;

            public string DataSource;
            public string NetworkLibrary;
            public string FailoverPartner;
            public string InitialCatalog;
            public string UserDomain;
            public string UserName;
            public string UserInstance;
        }

        /// <summary>
        /// Appends pairs in this order: Server, AttachDbFilename, Database, User Id, Password,
        /// Integrated Security, Asynchronous Processing, Trusted_Connection,
        /// MultipleActiveResultSets. For example, Server "srv", InstanceName "inst", Database "db",
        /// UserId "u" and Password "p" give "Server=srv\inst;Database=db;User Id=u;Password=p;".
        /// </summary>
        public string GeneraConeccionStringServer(
            string Server = "",
            string InstanceName = "",
            string AttachDbFilename = "",
            string Database = "",
            string UserId = "",
            string Password = "",
            bool IntegratedSecurity = false,
            bool AsynchronousProcessing = false,
            string Trusted_Connection = "",
            bool MultipleActiveResultSets = false)
        {

            // Each check compares only with "", so a null argument passes it. Because C#
            // concatenates null as nothing, a null yields a keyword with an empty value, such as
            // "Database=;".
            string connectionString = "";
            // The two Server branches exclude each other. An InstanceName given with an empty
            // Server is dropped, and "\\" puts a single backslash between the server and the
            // instance: "." with "SQLExpress" gives "Server=.\SQLExpress;".
            if (Server != "" && InstanceName == "")
            {
                connectionString += "Server=" + Server + ";";
            }
            if (Server != "" && InstanceName != "")
            {
                connectionString += "Server=" + Server + "\\" + InstanceName + ";";
            }
            if (AttachDbFilename != "")
            {
                connectionString += "AttachDbFilename=" + AttachDbFilename + ";";
            }
            if (Database != "")
            {
                connectionString += "Database=" + Database + ";";
            }
            if (UserId != "")
            {
                connectionString += "User Id=" + UserId + ";";
            }
            if (Password != "")
            {
                connectionString += "Password=" + Password + ";";
            }
            if (IntegratedSecurity == true)
            {
                connectionString += "Integrated Security=True;";
            }
            if (AsynchronousProcessing == true)
            {
                connectionString += "Asynchronous Processing=True;";
            }
            // The value is copied as given, so presets pass either "True" or "Yes".
            if (Trusted_Connection != "")
            {
                connectionString += "Trusted_Connection=" + Trusted_Connection + ";";
            }
            if (MultipleActiveResultSets == true)
            {
                connectionString += "MultipleActiveResultSets=True;";
            }
            return connectionString;
        }


        /// <summary>
        /// Appends pairs in this order: Data Source, Network Library, Failover Partner,
        /// AttachDbFilename, Initial Catalog, Integrated Security, User ID, Password, User
        /// Instance. Unlike the Server builder, IntegratedSecurity is a string here and is written
        /// verbatim, so "True" and "true" both pass through unchanged.
        /// </summary>
        public string GeneraConeccionStringDataSource(
            string DataSource = "",
            string InstanceName = "",
            string NetworkLibrary = "",
            string FailoverPartner = "",
            string AttachDbFilename = "",
            string InitialCatalog = "",
            string IntegratedSecurity = "",
            string UserDomain = "",
            string UserName = "",
            string Password = "",
            bool UserInstance = false)
        {

            string connectionString = "";
            // The Data Source branches work like the Server ones: an instance is appended after a
            // backslash only when DataSource is non-empty.
            if (DataSource != "" && InstanceName == "")
            {
                connectionString += "Data Source=" + DataSource + ";";
            }
            if (DataSource != "" && InstanceName != "")
            {
                connectionString += "Data Source=" + DataSource + "\\" + InstanceName + ";";
            }
            if (NetworkLibrary != "")
            {
                connectionString += "Network Library=" + NetworkLibrary + ";";
            }
            if (FailoverPartner != "")
            {
                connectionString += "Failover Partner=" + FailoverPartner + ";";
            }
            if (AttachDbFilename != "")
            {
                connectionString += "AttachDbFilename=" + AttachDbFilename + ";";
            }
            if (InitialCatalog != "")
            {
                connectionString += "Initial Catalog=" + InitialCatalog + ";";
            }
            if (IntegratedSecurity != "")
            {
                connectionString += "Integrated Security=" + IntegratedSecurity + ";";
            }
            if (UserName != "" && UserDomain != "")
            {
                connectionString += "User ID=" + UserDomain + "\\" + UserName + ";";
            }
            if (UserName != "" && UserDomain == "")
            {
                connectionString += "User ID=" + UserName + ";";
            }
            if (Password != "")
            {
                connectionString += "Password=" + Password + ";";
            }
            if (UserInstance == true)
            {
                connectionString += "User Instance=true;";
            }
            return connectionString;
        }


        /// <summary>
        /// For example, ("srv", "db", "u", "p") gives "Server=srv;Database=db;User
        /// Id=u;Password=p;".
        /// </summary>
        public string GenConnectionStringStandardSecurity(string Server, string Database, string UserId, string Password)
        {
            string connectionString = GeneraConeccionStringServer(Server, "", "", Database, UserId, Password, false, false, "", false);
            return connectionString;
        }
        public bool CreaConnectionStringStandardSecurity(string Server, string Database, string UserId, string Password)
        {
            string connectionString = GenConnectionStringStandardSecurity(Server, Database, UserId, Password);
            return true;
        }


        /// <summary>
        /// For example, ("srv", "db") gives "Server=srv;Database=db;Trusted_Connection=True;".
        /// </summary>
        public string GenConnectionStringTrustedConnection(string Server, string Database)
        {
            string connectionString = GeneraConeccionStringServer(Server, "", "", Database, "", "", false, false, "True", false);
            return connectionString;
        }
        public bool CreaConnectionStringTrustedConnection()
        {
            return true;
        }


        /// <summary>
        /// For example, ("srv", "inst", "db", "u", "p") gives "Server=srv\inst;Database=db;User
        /// Id=u;Password=p;".
        /// </summary>
        public string GenConnectionStringSQLServerInstance(string Server, string InstanceName, string Database, string UserId, string Password)
        {
            string connectionString = GeneraConeccionStringServer(Server, InstanceName, "", Database, UserId, Password, false, false, "", false);
            return connectionString;
        }
        public bool CreaConnectionStringSQLServerInstance()
        {
            return true;
        }


        /// <summary>
        /// This preset always writes Integrated Security=True and also carries the user and
        /// password. For example, ("ds", "inst", "cat", "u", "p") gives "Data
        /// Source=ds\inst;Initial Catalog=cat;Integrated Security=True;User ID=u;Password=p;".
        /// </summary>
        public string GenConnectionStringDataSourceSQLServerInstance(string DataSource, string InstanceName, string InitialCatalog, string UserId, string Password)
        {
            string connectionString = GeneraConeccionStringDataSource(DataSource, InstanceName, "", "", "", InitialCatalog, "True", "", UserId, Password, false);
            return connectionString;
        }
        public bool CreaConnectionStringDataSourceSQLServerInstance(string DataSource, string InstanceName, string InitialCatalog, string UserId, string Password)
        {
            return true;
        }

        public string GenConnectionStringTrustedConnectionCEdevice(string DataSource, string InitialCatalog, string IntegratedSecurity, string UserDomain, string UserName, string Password)
        {
            string connectionString = GeneraConeccionStringDataSource(DataSource, "", "", "", "", InitialCatalog, IntegratedSecurity, UserDomain, UserName, Password, false);
            return connectionString;
        }
        public bool CreaConnectionStringTrustedConnectionCEdevice()
        {
            return true;
        }

        /// <summary>
        /// For example, ("ip", "lib", "cat", "u", "p") gives "Data Source=ip;Network
        /// Library=lib;Initial Catalog=cat;User ID=u;Password=p;".
        /// </summary>
        public string GenConnectionStringConnectIPaddress(string DataSource, string NetworkLibrary, string InitialCatalog, string UserID, string Password)
        {
            string connectionString = GeneraConeccionStringDataSource(DataSource, "", NetworkLibrary, "", "", InitialCatalog, "", "", UserID, Password, false);
            return connectionString;
        }
        public bool CreaConnectionStringConnectIPaddress()
        {
            return true;
        }


        /// <summary>
        /// This is the trusted-connection preset with the MARS flag added. ("srv", "db") gives
        /// "Server=srv;Database=db;Trusted_Connection=True;MultipleActiveResultSets=True;".
        /// </summary>
        public string GenConnectionStringEnableMARS(string Server, string Database)
        {
            string connectionString = GeneraConeccionStringServer(Server, "", "", Database, "", "", false, false, "True", true);
            return connectionString;
        }
        public bool CreaConnectionStringEnableMARS()
        {
            return true;
        }


        /// <summary>
        /// The server and instance are fixed to "." and "SQLExpress". (_, "f.mdf", "db") gives
        /// "Server=.\SQLExpress;AttachDbFilename=f.mdf;Database=db;Trusted_Connection=Yes;".
        /// </summary>
        public string GenConnectionStringAttachLocalSQLServerExpressInstance(string Server, string AttachDbFilename, string Database)
        {
            string connectionString = GeneraConeccionStringServer(".", "SQLExpress", AttachDbFilename, Database, "", "", false, false, "Yes", false);
            return connectionString;
        }
        public bool CreaConnectionStringAttachLocalSQLServerExpressInstance()
        {
            return true;
        }


        public string CreaConnectionStringAttachDBfileDirectoryLocalSQLServer(string Server, string DataDirectory, string dbfile, string Database)
        {
            // DataDirectory is wrapped in pipes and dbfile is appended directly, so dbfile must
            // start with its own backslash. "DataDirectory" with "\sub1\c.mdf" gives
            // "|DataDirectory|\sub1\c.mdf".
            string AttachDbFilename = "|" + DataDirectory + "|" + dbfile;

            //When using the |DataDirectory| substitution string, the rest of the path must be a subdirectory and 
            //must not contain any parent, or relative, directory notation. For example, the following string is valid:

            //|DataDirectory|\sub1\sub2\customers.mdf

            string connectionString = GeneraConeccionStringServer(".", "SQLExpress", AttachDbFilename, Database, "", "", false, false, "Yes", false);
            return connectionString;
        }
        public bool CreaConnectionStringAttachDBfileDirectoryLocalSQLServer()
        {
            return true;
        }



        /// <summary>
        /// For example, ("a", "b", "cat") gives "Data Source=a;Failover Partner=b;Initial
        /// Catalog=cat;Integrated Security=True;".
        /// </summary>
        public string CreaConnectionStringDatabaseMirroring(string DataSource, string FailoverPartner, string InitialCatalog)
        {
            string connectionString = GeneraConeccionStringDataSource(DataSource, "", "", FailoverPartner, "", InitialCatalog, "True", "", "", "", false);
            return connectionString;
        }
        public bool CreaConnectionStringDatabaseMirroring()
        {
            return true;
        }


        /// <summary>
        /// The server and instance are fixed to "." and "SQLExpress", and both flags are true. (_,
        /// "db") gives "Server=.\SQLExpress;Database=db;Integrated Security=True;Asynchronous
        /// Processing=True;".
        /// </summary>
        public string GenConnectionStringAsynchronousProcessing(string Server, string DataBase)
        {
            string connectionString = GeneraConeccionStringServer(".", "SQLExpress", "", DataBase, "", "", true, true, "", false);
            return connectionString;
        }
        public bool CreaConnectionStringAsynchronousProcessing()
        {
            return true;
        }


        /// <summary>
        /// For example, ("ds", "f.mdf") gives "Data Source=ds;AttachDbFilename=f.mdf;Integrated
        /// Security=true;User Instance=true;".
        /// </summary>
        public string CreaConnectionStringUsingUserInstanceLocalSQLServerExpressInstance(string DataSource, string AttachDbFilename)
        {
            //When the User Instance connection option is added to an Initial Connection String, a new instance of 
            //the SQL Server Express Edition runtime is created as a child of the calling process. If the process 
            //was running as localsystem (Services.exe), the instance is launched using the local system account. 
            //This instance is configured to use its own data directory set to the location of the application executable.
            //If an AttachDbFilename value is specified in either the Initial Connection String or the related static 
            //ConnectionString object property of the calling process, its value is used for the data file name. 
            //If an attach filename is not specified, a database with a default name of Initial Catalog or Database is associated.

            string connectionString = GeneraConeccionStringDataSource(DataSource, "", "", "", AttachDbFilename, "", "true", "", "", "", true);
            return connectionString;
        }
        public bool CreaConnectionStringUsingUserInstanceLocalSQLServerExpressInstance()
        {
            return true;
        }
    }
}
