/*
 * Tests EvvaRia's utility classes: the connection-string builders, the text-file helpers, the log,
 * the update check and an XML export. The log test and the update test run their bodies in a
 * second process through Ayuda.EnProceso, which is given the name of a public static method of
 * this class; the log test checks that process's ExitCode. The update test also serves a temporary
 * folder over HTTP with Ayuda.ServidorHttp. It changes what that folder publishes between calls
 * and kills the server in a finally block.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using EvvaRia;
using Xunit;

public class UtilidadesTests
{
    [Fact]
    public void ConnectionStringeBS_ArmaLasCadenas()
    {
        ConnectionStringeBS cadenas = new ConnectionStringeBS();
        Assert.Equal("Server=db1;Database=ventas;User Id=ana;Password=x;", cadenas.GenConnectionStringStandardSecurity("db1", "ventas", "ana", "x"));
        Assert.Equal("Server=db1\\inst;Database=ventas;User Id=ana;Password=x;", cadenas.GenConnectionStringSQLServerInstance("db1", "inst", "ventas", "ana", "x"));
        Assert.Equal("Server=db1;Database=ventas;Trusted_Connection=True;MultipleActiveResultSets=True;", cadenas.GenConnectionStringEnableMARS("db1", "ventas"));
        // An empty instance name leaves the Data Source as the bare server name, with no
        // backslash.
        Assert.Equal("Data Source=srv;Initial Catalog=cat;Integrated Security=True;User ID=ana;Password=p;", cadenas.GenConnectionStringDataSourceSQLServerInstance("srv", "", "cat", "ana", "p"));
        // Integrated Security and User ID appear only when their arguments are non-empty; with
        // domain dom and user ana the user id becomes dom\ana.
        Assert.Equal("Data Source=srv;Initial Catalog=cat;Integrated Security=SSPI;User ID=dom\\ana;", cadenas.GenConnectionStringTrustedConnectionCEdevice("srv", "cat", "SSPI", "dom", "ana", ""));
        // With empty security and user arguments both parts are dropped, even though a domain is
        // given.
        Assert.Equal("Data Source=srv;Initial Catalog=cat;", cadenas.GenConnectionStringTrustedConnectionCEdevice("srv", "cat", "", "dom", "", ""));
        // The directory name is written between pipes as a substitution token, |DataDirectory|,
        // followed directly by the relative file path.
        Assert.Equal("Server=.\\SQLExpress;AttachDbFilename=|DataDirectory|sub1\\c.mdf;Database=d;Trusted_Connection=Yes;", cadenas.CreaConnectionStringAttachDBfileDirectoryLocalSQLServer("x", "DataDirectory", "sub1\\c.mdf", "d"));
        Assert.Equal("Data Source=srv;AttachDbFilename=c.mdf;Integrated Security=true;User Instance=true;", cadenas.CreaConnectionStringUsingUserInstanceLocalSQLServerExpressInstance("srv", "c.mdf"));
    }

    [Fact]
    public void FileControl_EscribeLeeYNombraArchivos()
    {
        FileControl fc = new FileControl();
        string carpeta = Ayuda.CarpetaNueva();
        string ruta = Path.Combine(carpeta, "notas.txt");

        // Reading a file that does not exist gives an empty string rather than throwing.
        Assert.Equal("", fc.AbrirFileTxt(ruta, Encoding.UTF8, false));
        Assert.True(fc.CreaArchivo(ruta, "uno", true, false));
        Assert.True(fc.CreaArchivo(ruta, "dos\r\n", true, false));
        // Two appends, "uno" and "dos\r\n", read back as "uno\r\ndos": the parts come back on
        // separate lines with no trailing line break.
        Assert.Equal("uno\r\ndos", fc.AbrirFileTxt(ruta, Encoding.UTF8, false));
        // With the third argument false the file is overwritten, so only "tres" remains.
        Assert.True(fc.CreaArchivo(ruta, "tres", false, false));
        Assert.Equal("tres", fc.AbrirFileTxt(ruta, Encoding.UTF8, false));
        // A path whose folder does not exist makes CreaArchivo return false instead of throwing.
        Assert.False(fc.CreaArchivo(Path.Combine(carpeta, "no", "existe.txt"), "x", false, false));

        File.WriteAllText(Path.Combine(carpeta, "App.exe"), "");
        // ListArchivos returns full paths and filters on the extension given with its dot.
        Assert.Equal(new[] { Path.Combine(carpeta, "App.exe") }, fc.ListArchivos(carpeta, ".exe"));
        // Without the extension everything from the first dot is dropped, so b.tar.gz gives b;
        // both backslash and slash separate folders.
        Assert.Equal("b", fc.FileName("C:\\a\\b.tar.gz", false));
        Assert.Equal("b.tar.gz", fc.FileName("/a/b.tar.gz", true));
        // A name with no dot gives an empty string when the extension is dropped.
        Assert.Equal("", fc.FileName("C:\\a\\sin_punto", false));
    }

    [Fact]
    public void LogEBS_EscribeSoloCuandoEstaActivo()
    {
        // The test passes only if the second process running Bitacora exits with code 0.
        Assert.Equal(0, Ayuda.EnProceso(nameof(Bitacora)).ExitCode);
    }

    // The log is written under the startup folder.
    public static void Bitacora()
    {
        // A fresh name per run keeps folders left by earlier runs from making the "nothing written
        // while disabled" check fail.
        string nombre = "Bitacora" + Guid.NewGuid().ToString("N");
        string carpeta = Path.Combine(Application.StartupPath, nombre + "_Log");
        LogEBS log = new LogEBS { NombreFileLog = nombre };
        // While LogEnable is false, Log returns false and creates no folder at all.
        Assert.False(log.Log("nada", "INFO"));
        Assert.False(Directory.Exists(carpeta));

        log.LogEnable = true;
        Assert.True(log.Log("primera", "ERROR"));
        Assert.True(log.Log("segunda", "ERROR"));
        // The path is StartupPath, then name_Log, then the day as yyMMdd, then name_TYPEhour.log;
        // an ERROR entry at 14h goes to name_ERROR14.log, one line per entry, each starting with
        // "TYPE: message ; ".
        string[] lineas = File.ReadAllLines(Path.Combine(carpeta, DateTime.Today.ToString("yyMMdd"), nombre + "_ERROR" + DateTime.Now.Hour + ".log"));
        Assert.Equal(2, lineas.Length);
        Assert.StartsWith("ERROR: segunda ; ", lineas[1]);
    }

    [Fact]
    public void VersionEBS_ActualizaSoloConUnaVersionPublicadaMasNueva()
    {
        string publicado = Ayuda.CarpetaNueva();
        string salida = AppDomain.CurrentDomain.BaseDirectory;
        string paquete = Path.Combine(salida, "uaprueba.zip");
        string actualizador = Path.Combine(salida, "actualizador.txt");
        // File.Delete does nothing for a file that is missing, so these lines only clear what a
        // previous run left behind.
        File.Delete(paquete);
        File.Delete(actualizador);
        File.WriteAllText(Path.Combine(publicado, "uaprueba.zip"), "paquete");
        string url;
        using (Process servidor = Ayuda.ServidorHttp(publicado, out url))
        {
            try
            {
                // The version this program reports when built, as the programs hand on Application.ProductVersion.
                string reportada = FileVersionInfo.GetVersionInfo(typeof(UtilidadesTests).Assembly.Location).ProductVersion;
                VersionEBS version = new VersionEBS();
                // VersionApp records the running version under the program name Prueba, which
                // ActualizaSistema then compares against the published one.
                version.VersionApp(reportada, "Prueba");
                // With no version.txt published yet, the check reports no update.
                Assert.False(version.ActualizaSistema(url, "Prueba", "EvvaRia.Tests", false));
                File.WriteAllText(Path.Combine(publicado, "version.txt"), reportada + "\n");
                // A published version equal to the reported one is not an update either.
                Assert.False(version.ActualizaSistema(url, "Prueba", "EvvaRia.Tests", false));
                // An unreachable server gives false from ActualizaSistema and an empty page from
                // HttpPageCodeEBS.Code, not an exception.
                Assert.False(version.ActualizaSistema("http://127.0.0.1:1", "Prueba", "EvvaRia.Tests", false));
                Assert.Equal("", new HttpPageCodeEBS().Code("http://127.0.0.1:1/version.txt"));
                // None of the three refused checks may download the package.
                Assert.False(File.Exists(paquete));

                // Publishing 1.0.1 is expected to make the update go ahead in the second process.
                File.WriteAllText(Path.Combine(publicado, "version.txt"), "1.0.1");
                Ayuda.EnProceso(nameof(Actualiza), url);
                Assert.Equal("paquete", File.ReadAllText(paquete));
                // The marker file is polled with Ayuda.Espera rather than read once, and must end
                // up holding the action and the program name.
                Assert.True(Ayuda.Espera(() => File.Exists(actualizador)));
                Assert.True(Ayuda.Espera(() => File.ReadAllText(actualizador) == "actualiza|Prueba"));
            }
            finally
            {
                // Killing the server in finally keeps it from outliving a failed assertion.
                servidor.Kill();
            }
        }
    }

    // The program being updated, as an update ends it.
    public static void Actualiza(string url)
    {
        VersionEBS version = new VersionEBS();
        // The second process reports its own Application.ProductVersion, the value the parent read
        // from the assembly file.
        version.VersionApp(Application.ProductVersion, "Prueba");
        version.ActualizaSistema(url, "Prueba", "EvvaRia.Tests", false);
    }

    // The XML export is written to the startup folder.
    public static void ExportaXml(string ruta)
    {
        // The constructor alone performs the export; both flags must be true afterwards, and the
        // file must hold one row per CLIENTE row, three for the database this is given.
        FORM_ConsultaDatos exporta = new FORM_ConsultaDatos("Clientes", "clientes.xml", new AccessControl().Access_Conexion(ruta), "SELECT NOMBRE FROM CLIENTE");
        Assert.True(exporta.GeneraXml && exporta.Aplicar);
        DataSet leido = new DataSet();
        leido.ReadXml(Path.Combine(Application.StartupPath, "clientes.xml"));
        Assert.Equal(3, leido.Tables[0].Rows.Count);
    }
}
