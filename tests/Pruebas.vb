Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the Visual Basic test projects share: programs started with mono (among them this test program,
''' running one of its scenarios in a folder of its own), local servers, waiting and clicks.
''' </summary>
Module Pruebas
    Public ReadOnly Salida As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Prueba As String = Path.GetFileName(Assembly.GetExecutingAssembly().Location)

    Function CarpetaNueva() As String
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), "prueba-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Return Carpeta
    End Function

    Function Espera(ByVal Condicion As Func(Of Boolean), Optional ByVal Segundos As Integer = 30) As Boolean
        For I As Integer = 1 To Segundos * 10
            If Condicion() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return Condicion()
    End Function

    Function Arranca(ByVal Carpeta As String, ByVal Programa As String, ByVal ParamArray Argumentos() As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", Programa & String.Concat(Argumentos.Select(Function(a) " """ & a & """"))) With {.WorkingDirectory = Carpeta, .UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>Runs a program to its end (two minutes at most) and gives its exit code and what it printed.</summary>
    Function Corre(ByVal Carpeta As String, ByVal Programa As String, ByVal ParamArray Argumentos() As String) As KeyValuePair(Of Integer, String)
        Dim Texto As New StringBuilder
        Using Proceso As Process = Arranca(Carpeta, Programa, Argumentos)
            AddHandler Proceso.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock Texto : Texto.AppendLine(e.Data) : End SyncLock
            Proceso.BeginOutputReadLine()
            If Not Proceso.WaitForExit(120000) Then Proceso.Kill()
            Assert.True(Proceso.HasExited AndAlso Proceso.WaitForExit(1000), Programa & " did not end")
            SyncLock Texto
                Return New KeyValuePair(Of Integer, String)(Proceso.ExitCode, Texto.ToString())
            End SyncLock
        End Using
    End Function

    ''' <summary>Runs one of this test program's scenarios in a process started in the given folder.</summary>
    Sub EnProceso(ByVal Carpeta As String, ByVal ParamArray EscenarioYArgumentos() As String)
        Dim Resultado As KeyValuePair(Of Integer, String) = Corre(Carpeta, Prueba, EscenarioYArgumentos)
        Assert.True(Resultado.Key = 0, Resultado.Value)
    End Sub

    ''' <summary>
    ''' Main of the test programs: with no arguments it marks that it was started (as a program's tool or
    ''' when a program starts itself again); else it runs the scenario named, a public shared method of a
    ''' test class, with the arguments that follow.
    ''' </summary>
    Sub Main(ByVal Args As String())
        If Args.Length = 0 Then
            File.WriteAllText(Windows.Forms.Application.ExecutablePath & ".iniciado", "")
            Return
        End If
        Try
            Assembly.GetExecutingAssembly().GetTypes().Select(Function(t) t.GetMethod(Args(0))).First(Function(m) m IsNot Nothing).Invoke(Nothing, Args.Skip(1).ToArray())
        Catch ex As TargetInvocationException
            Console.WriteLine(ex.InnerException)
            Environment.Exit(1)
        End Try
    End Sub

    ''' <summary>Starts a server on a free port of 127.0.0.1 ({0} in the arguments) and waits for it to listen.</summary>
    Function Servidor(ByVal Programa As String, ByVal Argumentos As String, ByVal Carpeta As String, ByRef Puerto As Integer) As Process
        Dim Libre As New TcpListener(IPAddress.Loopback, 0)
        Libre.Start()
        Puerto = CType(Libre.LocalEndpoint, IPEndPoint).Port
        Libre.Stop()
        Dim Proceso As Process = Process.Start(New ProcessStartInfo(Programa, String.Format(Argumentos, Puerto)) With {.WorkingDirectory = Carpeta, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim Escucha As Integer = Puerto
        Espera(Function()
                   Try
                       Using Cliente As New TcpClient("127.0.0.1", Escucha)
                       End Using
                       Return True
                   Catch ex As SocketException
                       Return False
                   End Try
               End Function)
        Return Proceso
    End Function

    ''' <summary>The SQL Server stand-in, login sa/Clave123, with its databases in a new folder.</summary>
    Function ServidorSql(ByRef Puerto As Integer) As Process
        Return Servidor("mono", "SqlServer.exe {0} sa Clave123 " & CarpetaNueva(), Salida, Puerto)
    End Function

    ''' <summary>Prints the text of each message box as it opens, and closes it.</summary>
    Sub CierraMensajes()
        Dim Reloj As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   For Each Caja As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                       Console.WriteLine(Caja.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Caja))
                                       Caja.Close()
                                   Next
                               End Sub
        Reloj.Start()
    End Sub

    ''' <summary>Acts on a form of the type as soon as it opens, e.g. a dialog shown with ShowDialog.</summary>
    Sub AlAbrir(Of T As Windows.Forms.Form)(ByVal Accion As Action(Of T))
        Dim Reloj As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   Dim Forma As T = Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If Forma Is Nothing Then Return
                                   Reloj.Stop()
                                   Accion(Forma)
                               End Sub
        Reloj.Start()
    End Sub

    Sub Clic(ByVal Control As Windows.Forms.Control)
        GetType(Windows.Forms.Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
    End Sub

    ''' <summary>A copy of a folder and its subfolders.</summary>
    Sub Copia(ByVal Origen As String, ByVal Destino As String)
        Directory.CreateDirectory(Destino)
        For Each Archivo As String In Directory.GetFiles(Origen)
            File.Copy(Archivo, Path.Combine(Destino, Path.GetFileName(Archivo)))
        Next
        For Each Carpeta As String In Directory.GetDirectories(Origen)
            Copia(Carpeta, Path.Combine(Destino, Path.GetFileName(Carpeta)))
        Next
    End Sub
End Module
