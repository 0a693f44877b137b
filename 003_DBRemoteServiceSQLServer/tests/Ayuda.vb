Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ayuda
    Public ReadOnly Salida As String = AppDomain.CurrentDomain.BaseDirectory

    Function CarpetaNueva() As String
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), "dbremote-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Return Carpeta
    End Function

    ''' <summary>
    ''' The SQL Server stand-in on a free port, login sa/Clave123, with its databases in a new folder.
    ''' </summary>
    Function ServidorSql(ByRef Puerto As Integer) As Process
        Dim Libre As New TcpListener(IPAddress.Loopback, 0)
        Libre.Start()
        Puerto = CType(Libre.LocalEndpoint, IPEndPoint).Port
        Libre.Stop()
        Dim Servidor As Process = Process.Start(New ProcessStartInfo("mono", "SqlServer.exe " & Puerto & " sa Clave123 " & CarpetaNueva()) With {.WorkingDirectory = Salida, .UseShellExecute = False, .RedirectStandardOutput = True})
        For I As Integer = 1 To 100
            Try
                Using Cliente As New TcpClient("127.0.0.1", Puerto)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return Servidor
    End Function

    ''' <summary>
    ''' Starts a program of the output folder with mono, waits for it to end and gives what it printed.
    ''' </summary>
    Function Corre(ByVal Programa As String, ByVal ParamArray Argumentos() As String) As String
        Dim Texto As New StringBuilder
        Using Proceso As Process = Arranca(Programa, Argumentos)
            AddHandler Proceso.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock Texto : Texto.AppendLine(e.Data) : End SyncLock
            Proceso.BeginOutputReadLine()
            If Not Proceso.WaitForExit(120000) Then
                Proceso.Kill()
                Throw New TimeoutException(Programa & " did not end")
            End If
            Proceso.WaitForExit()
        End Using
        Return Texto.ToString()
    End Function

    Function Arranca(ByVal Programa As String, ByVal ParamArray Argumentos() As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", Programa & String.Concat(Argumentos.Select(Function(a) " """ & a & """"))) With {.WorkingDirectory = Salida, .UseShellExecute = False, .RedirectStandardOutput = True})
    End Function
End Module

''' <summary>
''' Started by the tests as a separate process whose startup folder holds the program. "cfg" saves the
''' connection settings as Guardar does; "forma" opens FORM_Principal as a start without a command line
''' does and prints what it shows, then types each server, user and password given, saves and tests them.
''' </summary>
Module Programa
    Sub Main(ByVal Args As String())
        If Args(0) = "cfg" Then
            IpDBSQLServer = Args(1)
            UsuarioDBSQLServer = Args(2)
            PasswordDBSQLServer = Args(3)
            GuardaConfiguracionConexion()
            Return
        End If
        Dim Forma As New FORM_Principal With {.Comando = ""}
        Forma.Show()
        Console.WriteLine(Forma.TEXTBOX_IPServer.Text & "|" & Forma.TEXTBOX_Usuario.Text & "|" & Forma.TEXTBOX_Password.Text)
        Console.WriteLine(Estado(Forma))
        For I As Integer = 1 To Args.Length - 1 Step 3
            Forma.TEXTBOX_IPServer.Text = Args(I)
            Forma.TEXTBOX_Usuario.Text = Args(I + 1)
            Forma.TEXTBOX_Password.Text = Args(I + 2)
            Console.WriteLine(Forma.TEXTBOX_CadenaConexion.Text)
            Forma.BOTON_Guardar.PerformClick()
            Forma.BOTON_ProbarConexion.PerformClick()
            Console.WriteLine(Estado(Forma))
        Next
    End Sub

    Function Estado(ByVal Forma As FORM_Principal) As String
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Forma.LABEL_ProbandoConexion.Text = "Probando..." OrElse Forma.TIMER_ValidandoCoreDB.Enabled
        Return Forma.LABEL_ProbandoConexion.Text & " " & Forma.LABEL_ProbandoConexion.BackColor.Name
    End Function
End Module
