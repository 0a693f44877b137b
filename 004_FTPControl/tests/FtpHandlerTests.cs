/*
 * Tests FTPControl's FtpHandler against a real pyftpdlib process. xUnit builds a new instance of
 * the class for every test, so the constructor gives each test an empty temporary root on a free
 * loopback port, and Dispose kills that process afterwards. The tests check results both through
 * FtpHandler's own calls and by reading the root folder on disk directly.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using FTPControl;
using Xunit;

// Each test runs against its own local FTP server: Debian's pyftpdlib on 127.0.0.1.
public class FtpHandlerTests : IDisposable
{
    /// <summary>
    /// Field initialisers run before the constructor body, so the root folder exists by the time
    /// the server command points at it.
    /// </summary>
    readonly string Raiz = Carpeta();
    readonly Process Servidor;
    readonly string Direccion;

    static string Carpeta()
    {
        string carpeta = Path.Combine(Path.GetTempPath(), "ftp-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(carpeta);
        return carpeta;
    }

    public FtpHandlerTests()
    {
        // Binding to port 0 lets the system pick a free port; the listener is stopped right away
        // so the server can bind that same port.
        TcpListener libre = new TcpListener(IPAddress.Loopback, 0);
        libre.Start();
        int puerto = ((IPEndPoint)libre.LocalEndpoint).Port;
        libre.Stop();
        // -w gives the user write permission, -d sets the served root and -u and -P set the
        // credentials the tests log in with.
        Servidor = Process.Start(new ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " + puerto + " -u ftpuser -P ftpclave -w -d " + Raiz) { UseShellExecute = false, RedirectStandardError = true });
        // Standard error is read and discarded so the server's log cannot fill the pipe and stall
        // the process.
        Servidor.ErrorDataReceived += (s, e) => { };
        Servidor.BeginErrorReadLine();
        Direccion = "127.0.0.1:" + puerto;
        // Waits up to 100 tries of 100 ms, about 10 seconds, for the server to accept connections;
        // after that the test goes ahead anyway.
        for (int i = 0; i < 100; i++)
        {
            try { new TcpClient("127.0.0.1", puerto).Close(); break; }
            catch (SocketException) { Thread.Sleep(100); }
        }
    }

    public void Dispose()
    {
        Servidor.Kill();
    }

    [Fact]
    public void Auth_AceptaSoloLasCredencialesBuenas()
    {
        FtpHandler buena = new FtpHandler(Direccion, "ftpuser", "ftpclave");
        Assert.True(buena.Auth());
        FtpHandler mala = new FtpHandler(Direccion, "ftpuser", "otra");
        Assert.False(mala.Auth());
        // A failed login leaves a message in ErrorMessage instead of throwing.
        Assert.NotNull(mala.ErrorMessage);

        // The two-argument overload checks the credentials it is given, not the handler's.
        Assert.False(buena.Auth("ftpuser", "otra"));
        Assert.NotNull(buena.ErrorMessage);
        Assert.True(mala.Auth("ftpuser", "ftpclave"));
    }

    [Fact]
    public void ArchivosYCarpetas_SubeListaLeeRenombraBajaYBorra()
    {
        FtpHandler ftp = new FtpHandler(Direccion, "ftpuser", "ftpclave");
        string local = Path.Combine(Carpeta(), "uno.txt");
        File.WriteAllText(local, "contenido uno");

        Assert.True(ftp.UploadFile(local, "/uno.txt"));
        Assert.True(ftp.UploadFileContent("/dos.txt", "hola, canción"));
        Assert.True(ftp.MakeDir("/sub"));
        // Creating a directory that already exists gives false.
        Assert.False(ftp.MakeDir("/sub"));
        // GetFilesList lists files only, not sub; its order is not fixed, so it is sorted before
        // comparing.
        Assert.Equal(new[] { "dos.txt", "uno.txt" }, ftp.GetFilesList("/").OrderBy(f => f));
        Assert.Equal(new[] { "sub" }, ftp.GetDirectoryList("/"));
        Assert.True(ftp.DirectoryExist("/", "sub"));
        Assert.False(ftp.DirectoryExist("/", "otra"));
        Assert.True(ftp.FileExist("/", "uno.txt"));
        Assert.Equal("contenido uno", ftp.ReadContentFile("/uno.txt"));
        // Reading a remote file that does not exist gives null.
        Assert.Null(ftp.ReadContentFile("/no-existe.txt"));

        // The new name is given without a folder, and the file stays in the same folder.
        Assert.True(ftp.RenameFile("/dos.txt", "tres.txt"));
        Assert.False(ftp.FileExist("/", "dos.txt"));
        Assert.Equal("hola, canción", File.ReadAllText(Path.Combine(Raiz, "tres.txt")));

        string bajado = Path.Combine(Carpeta(), "bajado.txt");
        Assert.True(ftp.DownloadFile("/uno.txt", bajado));
        Assert.Equal("contenido uno", File.ReadAllText(bajado));
        // Downloading a missing remote file gives false.
        Assert.False(ftp.DownloadFile("/no-existe.txt", bajado + "2"));

        string destino = Carpeta();
        // DownloadFiles copies each file of the remote folder; the folder /sub, which has no
        // files, gives false.
        Assert.True(ftp.DownloadFiles("/", destino));
        Assert.Equal(new[] { "tres.txt", "uno.txt" }, Directory.GetFiles(destino).Select(Path.GetFileName).OrderBy(f => f));
        Assert.False(ftp.DownloadFiles("/sub", destino));

        Assert.True(ftp.DeleteFile("/uno.txt"));
        // Deleting the same file a second time gives false.
        Assert.False(ftp.DeleteFile("/uno.txt"));
        Assert.Equal(new[] { "tres.txt" }, ftp.GetFilesList("/"));
    }
}
