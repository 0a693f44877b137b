using System;
using System.Diagnostics;
using System.Linq;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using EvvaRia;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

static class Ayuda
{
    public static string Plantillas = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataTemplate");

    public static string CarpetaNueva()
    {
        string carpeta = Path.Combine(Path.GetTempPath(), "evvaria-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(carpeta);
        return carpeta;
    }

    // A local HTTP server (python3 -m http.server) publishing the files of a folder.
    public static Process ServidorHttp(string carpeta, out string url)
    {
        int puerto;
        Process servidor = Arranca("python3", "-m http.server {0} --bind 127.0.0.1", carpeta, out puerto);
        url = "http://127.0.0.1:" + puerto;
        return servidor;
    }

    // The SQL Server stand-in, login sa/Clave123, with its databases in a new folder.
    public static Process ServidorSql(out int puerto)
    {
        return Arranca("mono", "SqlServer.exe {0} sa Clave123 " + CarpetaNueva(), AppDomain.CurrentDomain.BaseDirectory, out puerto);
    }

    static Process Arranca(string programa, string argumentos, string carpeta, out int puerto)
    {
        TcpListener libre = new TcpListener(IPAddress.Loopback, 0);
        libre.Start();
        puerto = ((IPEndPoint)libre.LocalEndpoint).Port;
        libre.Stop();
        Process servidor = Process.Start(new ProcessStartInfo(programa, string.Format(argumentos, puerto)) { WorkingDirectory = carpeta, UseShellExecute = false, RedirectStandardError = true });
        for (int i = 0; i < 100; i++)
        {
            try { new TcpClient("127.0.0.1", puerto).Close(); break; }
            catch (SocketException) { Thread.Sleep(100); }
        }
        return servidor;
    }

    // Runs a scenario of this test program in a separate process, to its end.
    public static Process EnProceso(params string[] escenarioYArgumentos)
    {
        Process programa = Process.Start(new ProcessStartInfo("mono", "EvvaRia.Tests.exe " + string.Join(" ", escenarioYArgumentos)) { WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, UseShellExecute = false });
        Assert.True(programa.WaitForExit(60000));
        return programa;
    }

    // The text of the message box that an action shows, closed as it opens.
    public static string Mensaje(Action accion)
    {
        string texto = null;
        System.Windows.Forms.Timer reloj = new System.Windows.Forms.Timer { Interval = 100 };
        reloj.Tick += (s, e) =>
        {
            System.Windows.Forms.Form caja = System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
            if (caja == null)
                return;
            reloj.Stop();
            texto = (string)caja.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(caja);
            caja.Close();
        };
        reloj.Start();
        accion();
        reloj.Dispose();
        return texto;
    }

    public static bool Espera(Func<bool> condicion, int segundos = 20)
    {
        for (int i = 0; i < segundos * 10 && !condicion(); i++)
            Thread.Sleep(100);
        return condicion();
    }
}

// Started by the tests as a separate process, whose startup folder is this output folder: with
// "actualiza|<app>" it is the updater that VersionEBS starts, else it runs the scenario named.
static class Programa
{
    static void Main(string[] args)
    {
        if (args[0].StartsWith("actualiza|"))
            File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "actualizador.txt"), args[0]);
        else
            typeof(UtilidadesTests).GetMethod(args[0]).Invoke(null, args.Skip(1).ToArray());
    }
}
