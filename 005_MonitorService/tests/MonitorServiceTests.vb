Imports System.IO

''' <summary>
''' The scenarios run in a separate process: its startup folder, this output folder, is where the modules
''' keep their files.
''' </summary>
Public Class MonitorServiceTests
    <Fact>
    Public Sub Inicio_RegistraElEstadoDeLaMaquina()
        ' The exe runs from a new folder, so its log and configuration files are written there.
        Dim Carpeta As String = CarpetaNueva()
        For Each Archivo As String In {"MonitorService.exe", "DotNetZip.dll"}
            File.Copy(Path.Combine(Salida, Archivo), Path.Combine(Carpeta, Archivo))
        Next
        ' The INFO log lives in a yyMMdd folder and its file name ends with the hour, taken here
        ' just before the run.
        Dim Hora As Integer = Now.Hour
        Assert.Equal(0, Corre(Carpeta, "MonitorService.exe").Key)

        Dim Registro As String = File.ReadAllText(Path.Combine(Carpeta, "MonitorService_Log", Now.ToString("yyMMdd"), "MonitorService_INFO" & Hora & ".log"))
        ' With no configuracion.cfg, channel and branch read as 01-01.
        Assert.StartsWith("INFO: 01-01" & vbNewLine, Registro)
        ' The BIOS and system sections describe the BIOS and the system, not the processor.
        Dim Bios As String = If(File.Exists("/sys/class/dmi/id/bios_version"), File.ReadAllText("/sys/class/dmi/id/bios_version").Trim(), "")
        Assert.Contains("versión del Bios : " & Bios & vbNewLine, Registro)
        ' Substring(12) skips the 12 characters of "PRETTY_NAME=", and the quotes around the value
        ' are trimmed.
        Dim Sistema As String = File.ReadAllLines("/etc/os-release").First(Function(l) l.StartsWith("PRETTY_NAME=")).Substring(12).Trim(""""c)
        Assert.Contains("Nombre: " & Sistema & vbNewLine & "Versión: " & File.ReadAllText("/proc/sys/kernel/osrelease").Trim(), Registro)
        Dim Uso As Integer = CInt(Text.RegularExpressions.Regex.Match(Registro, "Uso de CPU: (\d+)%").Groups(1).Value)
        Assert.InRange(Uso, 0, 100)
        Assert.True(File.Exists(Path.Combine(Carpeta, "lortnoc.ctrl")))
    End Sub

    <Fact>
    Public Sub Configuracion_SeRecreaSeConservaYSeEdita()
        EnProceso(Salida, NameOf(Configuracion))
    End Sub

    Public Shared Sub Configuracion()
        ' With both files gone, FileConfig recreates them, returns the path of configuracion.cfg
        ' and writes the control file as CONFIGURACION, root and END lines joined by CRLF.
        File.Delete(Path.Combine(Application.StartupPath, "lortnoc.ctrl"))
        File.Delete(Path.Combine(Application.StartupPath, "configuracion.cfg"))
        Assert.Equal(Application.StartupPath & "\configuracion.cfg", FileConfig())
        Assert.Equal("CONFIGURACION" & vbCrLf & "root" & vbCrLf & "END", File.ReadAllText(Path.Combine(Application.StartupPath, "lortnoc.ctrl")))
        Assert.Equal("01-01", CanalSucursal())

        ' Each key is a line followed by its value line, ended by END: CANAL 07 and SUCURSAL 03
        ' read as "07-03".
        File.WriteAllText(Path.Combine(Application.StartupPath, "configuracion.cfg"), "CANAL" & vbCrLf & "07" & vbCrLf & "SUCURSAL" & vbCrLf & "03" & vbCrLf & "END")
        FileConfig()
        Assert.Equal("07-03", CanalSucursal())
        Assert.Equal("07", ClaveCanal())
        ' Editing replaces the line after SUCURSAL; asking for two lines after "07" returns
        ' SUCURSAL and 05 joined by CRLF, and END has nothing after it, so it reads as "".
        Assert.True(EditFileConfigLine(FileConfig(), "SUCURSAL", {"05"}))
        Assert.Equal("05", ReadLineConfig(FileConfig(), "SUCURSAL"))
        Assert.Equal("SUCURSAL" & vbCrLf & "05", ReadLineConfig(FileConfig(), "07", 2))
        Assert.Equal("07-05", CanalSucursal())
        Assert.Equal("", ReadLineConfig(FileConfig(), "END"))
    End Sub

    <Fact>
    Public Sub Log_UnaSegundaEntradaEnLaMismaHoraSeAgrega()
        EnProceso(Salida, NameOf(Bitacora))
    End Sub

    Public Shared Sub Bitacora()
        ' A unique log name keeps entries from other runs out of this file.
        NombreFileLog = "Prueba" & Guid.NewGuid().ToString("N")
        Assert.True(Log("primera", "AVISO"))
        Assert.True(Log("segunda", "AVISO"))
        Dim Lineas() As String = File.ReadAllLines(Path.Combine(Application.StartupPath, NombreFileLog & "_Log", GeneraFecha6Dig(Today), NombreFileLog & "_AVISO" & Now.Hour & ".log"))
        ' Two entries in the same hour go into one file, one line each, starting "AVISO: text ; ".
        Assert.Equal(2, Lineas.Length)
        Assert.StartsWith("AVISO: primera ; ", Lineas(0))
        Assert.StartsWith("AVISO: segunda ; ", Lineas(1))
    End Sub

    <Fact>
    Public Sub Fechas_DosDigitosPorParte()
        ' yyMMdd: 5 March 2024 gives "240305"; Edad between 31 December 2000 and 1 January 2001,
        ' one day apart, gives 1.
        Assert.Equal("240305", GeneraFecha6Dig(#3/5/2024#))
        Assert.Equal("051231", GeneraFecha6Dig(#12/31/2005#))
        Assert.Equal("07", Dia2Dig(#3/7/2024#))
        Assert.Equal("11", Mes2Dig(#11/7/2024#))
        Assert.Equal(1, CInt(Edad(#12/31/2000#, #1/1/2001#)))
        Assert.Matches("^\d\d-\d\d-\d\d$", Time_String())
    End Sub

    <Fact>
    Public Sub Rutas_NombresExtensionesYCarpetas()
        ' FileExt keeps only the part from the last dot, ".gz", while FileName keeps "b", the part
        ' before the file's first dot; the dot in "a.d" is ignored, and a name with no dot gives
        ' "".
        Assert.Equal("b.tar.gz", FileNameExt("C:\a.d\b.tar.gz"))
        Assert.Equal("b", FileName("C:\a.d\b.tar.gz"))
        Assert.Equal(".gz", FileExt("C:\a.d\b.tar.gz"))
        Assert.Equal("", FileName("C:\a\sin_punto"))
        Assert.Equal("a.txt", FileNameExt("ftp://servidor/dir/a.txt"))
        Assert.Equal("C:\a", DirectorioHost("C:\a\b.txt"))
        Assert.Equal("datos", CarpetaHost("C:\datos"))
        ' With a trailing backslash, the last folder reads as "".
        Assert.Equal("", CarpetaHost("C:\datos\"))
        Assert.Equal("42", BusPalyDevPalSigcomTope("ID=42;X=1;", "ID=", ";"c))
        ' Text between "ID=" and ";" is returned, and "" is returned when the ";" is missing.
        Assert.Equal("", BusPalyDevPalSigcomTope("ID=42", "ID=", ";"c))
    End Sub

    <Fact>
    Public Sub Archivos_SeEscribenLeenYRecortan()
        Dim Ruta As String = Path.Combine(CarpetaNueva(), "archivo.txt")
        ' A missing file reads as ""; False overwrites, True adds a new line, and the trailing
        ' spaces of "uno  " do not come back.
        Assert.Equal("", AbrirFileTxt(Ruta))
        Assert.True(CreaArchivo(Ruta, "uno  ", False))
        Assert.True(CreaArchivo(Ruta, "dos", True))
        Assert.Equal("uno" & vbCrLf & "dos", AbrirFileTxt(Ruta))
        Assert.True(CreaArchivo(Ruta, "tres", False))
        Assert.Equal("tres", AbrirFileTxt(Ruta))
        Assert.Equal("hola", RecortaTXT(" hola " & vbCrLf))
        Assert.Equal("x", RecortaTXT("x"))
        ' With False, " x" followed by two line feeds comes back as " x" with one line feed.
        Assert.Equal(" x" & vbLf, RecortaTXT(" x" & vbLf & vbLf, False))
    End Sub
End Class
