Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports Ionic.Zip

''' <summary>
''' Each test runs the built updater, or this test program standing in as a form or an app, in a
''' folder and then checks that folder: files ending in .iniciado are the marks left by each start
''' the tests wait for.
''' </summary>
Public Class ActualizadorTests
    ''' <summary>
    ''' A new installation folder with the updater, its zip library, its settings and a data file.
    ''' </summary>
    Shared Function Instala(ByVal HostVersion As String) As String
        Dim Carpeta As String = CarpetaNueva()
        For Each Archivo As String In {"Actualizador.exe", "DotNetZip.dll", "Ionic.Zip.dll"}
            File.Copy(Path.Combine(Salida, Archivo), Path.Combine(Carpeta, Archivo))
        Next
        ' The settings use the Nombre=valor lines ReadAllSettings splits on the first "=", so
        ' "HostTest=" reads back as an empty host; the zip library and the package are both
        ' fetched from the one HostVersion server.
        File.WriteAllLines(Path.Combine(Carpeta, "Actualizador.cfg"), {"HostTest=", "HostVersion=" & HostVersion, "HostIonicDll=" & HostVersion})
        ' The data file starts at "version 1", so finding "version 2" afterwards shows the package
        ' was unpacked over the installation.
        File.WriteAllText(Path.Combine(Carpeta, "datos.txt"), "version 1")
        Return Carpeta
    End Function

    ''' <summary>
    ''' A package holding App.exe (this test program, which marks its start) and a new data file.
    ''' </summary>
    Shared Sub Empaqueta(ByVal Paquete As String)
        Using Zip As New ZipFile
            ' An empty directory puts the entry at the zip root, and the rename makes this test
            ' program the App.exe that a command ending in "|App" starts.
            Zip.AddFile(Path.Combine(Salida, Prueba), "").FileName = "App.exe"
            Zip.AddEntry("datos.txt", "version 2")
            Zip.Save(Paquete)
        End Using
    End Sub

    <Fact>
    Public Sub SinComando_ConfiguraLosHostsYReinicia()
        ' With no settings file, ReadAllSettings returns True and leaves all three hosts empty,
        ' which is why the first run prints "||".
        File.Delete(Path.Combine(Salida, "Actualizador.cfg"))
        ' The old start mark is removed so the wait below only succeeds on the restart that
        ' follows Aplicar.
        File.Delete(Path.Combine(Salida, Prueba & ".iniciado"))
        Assert.Equal("||", Corre(Salida, Prueba, NameOf(Configura), "http://prueba", "http://versiones", "http://ionic").Value.Trim())
        Assert.True(Espera(Function() File.Exists(Path.Combine(Salida, Prueba & ".iniciado"))))
        ' The second run prints what Aplicar saved, then cancels; the file keeps the three lines
        ' in the order WriteAllSettings writes them.
        Assert.Equal("http://prueba|http://versiones|http://ionic", Corre(Salida, Prueba, NameOf(Cancela)).Value.Trim())
        Assert.Equal({"HostTest=http://prueba", "HostVersion=http://versiones", "HostIonicDll=http://ionic"}, File.ReadAllLines(Path.Combine(Salida, "Actualizador.cfg")))
    End Sub

    ''' <summary>
    ''' FORM_Espere as the updater opens it without a command; this prints the hosts FORM_Config shows,
    ''' then applies the ones given.
    ''' </summary>
    Public Shared Sub Configura(ByVal HostTest As String, ByVal HostVersion As String, ByVal HostIonicDll As String)
        ' The handler is set up before Application.Run, which blocks, so it is ready when
        ' FORM_Espere opens FORM_Config.
        AlAbrir(Of FORM_Config)(Sub(Config)
                                    Muestra(Config)
                                    Config.TEXTBOX_HostTest.Text = HostTest
                                    Config.TEXTBOX_HostVersion.Text = HostVersion
                                    Config.TEXTBOX_HostIonicDll.Text = HostIonicDll
                                    Config.BOTON_Aplicar.PerformClick()
                                End Sub)
        Application.Run(New FORM_Espere)
    End Sub

    Shared Sub Muestra(ByVal Config As FORM_Config)
        Console.WriteLine(Config.TEXTBOX_HostTest.Text & "|" & Config.TEXTBOX_HostVersion.Text & "|" & Config.TEXTBOX_HostIonicDll.Text)
    End Sub

    Public Shared Sub Cancela()
        AlAbrir(Of FORM_Config)(Sub(Config)
                                    Muestra(Config)
                                    Config.BOTON_Cancelar.PerformClick()
                                End Sub)
        Application.Run(New FORM_Espere)
    End Sub

    <Fact>
    Public Sub Inicializa_DescargaDescomprimeYArrancaLaApp()
        Dim Publicado As String = CarpetaNueva()
        ' The package is published as uaapp.dlls, with the zip library beside it, in the folder
        ' the Python HTTP server serves; Servidor fills Puerto, which then goes into the host URL.
        Empaqueta(Path.Combine(Publicado, "uaapp.dlls"))
        File.Copy(Path.Combine(Salida, "Ionic.Zip.dll"), Path.Combine(Publicado, "Ionic.Zip.dll"))
        Dim Puerto As Integer
        Dim Instalacion As String
        Using Publica As Process = Servidor("python3", "-m http.server {0} --bind 127.0.0.1", Publicado, Puerto)
            ' Without the zip library it downloads it and starts again with the same command.
            Instalacion = Instala("http://127.0.0.1:" & Puerto)
            ' Without the library the updater takes the download-and-restart path; the library is
            ' found in place again once that is done.
            File.Delete(Path.Combine(Instalacion, "Ionic.Zip.dll"))
            Corre(Instalacion, "Actualizador.exe", "inicializa|App")
            Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
            ' The server stops before the second run: with the library now present and nothing to
            ' download from, inicializa still starts App but leaves datos.txt at "version 1".
            Publica.Kill()
        End Using
        Assert.True(File.Exists(Path.Combine(Instalacion, "Ionic.Zip.dll")))
        Assert.Equal("version 2", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))

        File.Delete(Path.Combine(Instalacion, "App.exe.iniciado"))
        File.WriteAllText(Path.Combine(Instalacion, "datos.txt"), "version 1")
        Corre(Instalacion, "Actualizador.exe", "inicializa|App")
        Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
        Assert.Equal("version 1", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))
    End Sub

    <Fact>
    Public Sub Actualiza_DescomprimeElPaqueteSobreLaCarpetaYArrancaLaApp()
        ' Empty hosts: actualiza works only from the uaapp.zip already in the installation folder.
        Dim Instalacion As String = Instala("")
        Empaqueta(Path.Combine(Instalacion, "uaapp.zip"))
        Corre(Instalacion, "Actualizador.exe", "actualiza|App")
        Assert.True(Espera(Function() File.Exists(Path.Combine(Instalacion, "App.exe.iniciado"))))
        Assert.Equal("version 2", File.ReadAllText(Path.Combine(Instalacion, "datos.txt")))
    End Sub

    <Fact>
    Public Sub Actualiza_SinPaqueteLoDice()
        Dim Instalacion As String = Instala("")
        ' Copied in, the test program has this folder as its startup folder, which holds no
        ' uaapp.zip.
        File.Copy(Path.Combine(Salida, Prueba), Path.Combine(Instalacion, Prueba))
        Assert.Contains("uaapp.zip", Corre(Instalacion, Prueba, NameOf(ActualizaSinPaquete)).Value)
    End Sub

    ''' <summary>FORM_Espere with "actualiza|App" and no package; this prints the message it shows.</summary>
    Public Shared Sub ActualizaSinPaquete()
        Dim Espere As New FORM_Espere
        ' Comandos is a non-public instance field; setting it before Run makes the form act as if
        ' started with that command line.
        GetType(FORM_Espere).GetField("Comandos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Espere, "actualiza|App")
        ' Message boxes are printed and closed, so the one naming uaapp.zip reaches the output and
        ' does not block Run.
        CierraMensajes()
        Application.Run(Espere)
    End Sub

    <Fact>
    Public Sub Detalle_MuestraYOcultaLosDetalles()
        Using Espere As New FORM_Espere
            Espere.Show()
            Assert.Equal(New Size(442, 123), Espere.Size)
            ' Each click toggles the form between 123 and 304 pixels high and swaps the caption
            ' between Detalle and Ocultar.
            Espere.BOTON_Detalles.PerformClick()
            Assert.Equal(New Size(442, 304), Espere.Size)
            Assert.Equal("Ocultar", Espere.BOTON_Detalles.Text)
            Espere.BOTON_Detalles.PerformClick()
            Assert.Equal(New Size(442, 123), Espere.Size)
            Assert.Equal("Detalle", Espere.BOTON_Detalles.Text)
        End Using
    End Sub
End Class
