Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Ionic.Zip

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ActualizadorTests
    Shared ReadOnly Salida As String = AppDomain.CurrentDomain.BaseDirectory
    Shared ReadOnly Prueba As String = Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().Location)

    Shared Function CarpetaNueva() As String
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), "actualizador-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Return Carpeta
    End Function

    ''' <summary>
    ''' A local HTTP server (python3 -m http.server) publishing a folder; gives its address.
    ''' </summary>
    Shared Function Publica(ByVal Carpeta As String, ByRef Servidor As Process) As String
        Dim Libre As New TcpListener(IPAddress.Loopback, 0)
        Libre.Start()
        Dim Puerto As Integer = CType(Libre.LocalEndpoint, IPEndPoint).Port
        Libre.Stop()
        Servidor = Process.Start(New ProcessStartInfo("python3", "-m http.server " & Puerto & " --bind 127.0.0.1") With {.WorkingDirectory = Carpeta, .UseShellExecute = False, .RedirectStandardError = True})
        Espera(Function()
                   Try
                       Using Cliente As New TcpClient("127.0.0.1", Puerto)
                       End Using
                       Return True
                   Catch ex As SocketException
                       Return False
                   End Try
               End Function)
        Return "http://127.0.0.1:" & Puerto
    End Function

    Shared Function Espera(ByVal Condicion As Func(Of Boolean)) As Boolean
        For I As Integer = 1 To 200
            If Condicion() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return Condicion()
    End Function

    ''' <summary>
    ''' Runs a program with mono in a folder, waits for it and gives what it printed.
    ''' </summary>
    Shared Function Corre(ByVal Carpeta As String, ByVal Programa As String, ByVal ParamArray Argumentos() As String) As String
        Using Proceso As Process = Process.Start(New ProcessStartInfo("mono", Programa & String.Concat(Argumentos.Select(Function(a) " """ & a & """"))) With {.WorkingDirectory = Carpeta, .UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Texto As String = Proceso.StandardOutput.ReadToEnd()
            Assert.True(Proceso.WaitForExit(60000))
            Return Texto
        End Using
    End Function

    ''' <summary>
    ''' A new installation folder with the updater, its zip library, its settings and a data file.
    ''' </summary>
    Shared Function Instala(ByVal HostVersion As String) As String
        Dim Carpeta As String = CarpetaNueva()
        For Each Archivo As String In {"Actualizador.exe", "DotNetZip.dll", "Ionic.Zip.dll"}
            File.Copy(Path.Combine(Salida, Archivo), Path.Combine(Carpeta, Archivo))
        Next
        File.WriteAllLines(Path.Combine(Carpeta, "Actualizador.cfg"), {"HostTest=", "HostVersion=" & HostVersion, "HostIonicDll=" & HostVersion})
        File.WriteAllText(Path.Combine(Carpeta, "datos.txt"), "version 1")
        Return Carpeta
    End Function

    ''' <summary>
    ''' A package holding App.exe (this test program, which marks its start) and a new data file.
    ''' </summary>
    Shared Sub Empaqueta(ByVal Paquete As String)
        Using Zip As New ZipFile
            Zip.AddFile(Path.Combine(Salida, Prueba), "").FileName = "App.exe"
            Zip.AddEntry("datos.txt", "version 2")
            Zip.Save(Paquete)
        End Using
    End Sub

    <Fact>
    Public Sub SinComando_ConfiguraLosHostsYReinicia()
        File.Delete(Path.Combine(Salida, "Actualizador.cfg"))
        File.Delete(Path.Combine(Salida, Prueba & ".iniciado"))
        Assert.Equal("||", Corre(Salida, Prueba, "config", "http://prueba", "http://versiones", "http://ionic").Trim())
        Assert.True(Espera(Function() File.Exists(Path.Combine(Salida, Prueba & ".iniciado"))))
        Assert.Equal("http://prueba|http://versiones|http://ionic", Corre(Salida, Prueba, "config").Trim())
        Assert.Equal({"HostTest=http://prueba", "HostVersion=http://versiones", "HostIonicDll=http://ionic"}, File.ReadAllLines(Path.Combine(Salida, "Actualizador.cfg")))
    End Sub

    <Fact>
    Public Sub Inicializa_DescargaDescomprimeYArrancaLaApp()
        Dim Publicado As String = CarpetaNueva()
        Empaqueta(Path.Combine(Publicado, "uaapp.dlls"))
        Dim Servidor As Process = Nothing
        Dim Instalacion As String = Instala(Publica(Publicado, Servidor))
        Try
            Corre(Instalacion, "Actualizador.exe", "inicializa|App")
            Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
            Assert.Equal("version 2", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))
        Finally
            Servidor.Kill()
        End Try

        File.Delete(Path.Combine(Instalacion, "App.exe.iniciado"))
        File.WriteAllText(Path.Combine(Instalacion, "datos.txt"), "version 1")
        Corre(Instalacion, "Actualizador.exe", "inicializa|App")
        Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
        Assert.Equal("version 1", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))
    End Sub

    <Fact>
    Public Sub Actualiza_DescomprimeElPaqueteSobreLaCarpetaYArrancaLaApp()
        Dim Instalacion As String = Instala("")
        Empaqueta(Path.Combine(Instalacion, "uaapp.zip"))
        Corre(Instalacion, "Actualizador.exe", "actualiza|App")
        Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
        Assert.Equal("version 2", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))
    End Sub

    <Fact>
    Public Sub Detalle_MuestraYOcultaLosDetalles()
        Using Espere As New FORM_Espere
            Espere.Show()
            Assert.Equal(New Size(442, 123), Espere.Size)
            Espere.BOTON_Detalles.PerformClick()
            Assert.Equal(New Size(442, 304), Espere.Size)
            Assert.Equal("Ocultar", Espere.BOTON_Detalles.Text)
            Espere.BOTON_Detalles.PerformClick()
            Assert.Equal(New Size(442, 123), Espere.Size)
            Assert.Equal("Detalle", Espere.BOTON_Detalles.Text)
        End Using
    End Sub
End Class

''' <summary>
''' Started by the tests as a separate process. Without arguments it marks that it was started (as App.exe,
''' or when the updater restarts it). With "config" it opens FORM_Espere as the updater does without a
''' command, prints the hosts FORM_Config shows, then applies the three hosts given, or cancels.
''' </summary>
Module Programa
    Sub Main(ByVal Args As String())
        If Args.Length = 0 Then
            IO.File.WriteAllText(Application.ExecutablePath & ".iniciado", "")
            Return
        End If
        Dim Reloj As New Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   Dim Config As FORM_Config = Application.OpenForms.OfType(Of FORM_Config).FirstOrDefault()
                                   If Config Is Nothing Then Return
                                   Reloj.Stop()
                                   Console.WriteLine(Config.TEXTBOX_HostTest.Text & "|" & Config.TEXTBOX_HostVersion.Text & "|" & Config.TEXTBOX_HostIonicDll.Text)
                                   If Args.Length = 4 Then
                                       Config.TEXTBOX_HostTest.Text = Args(1)
                                       Config.TEXTBOX_HostVersion.Text = Args(2)
                                       Config.TEXTBOX_HostIonicDll.Text = Args(3)
                                       Config.BOTON_Aplicar.PerformClick()
                                   Else
                                       Config.BOTON_Cancelar.PerformClick()
                                   End If
                               End Sub
        Reloj.Start()
        Application.Run(New FORM_Espere)
    End Sub
End Module
