Imports System.IO
Imports System.Reflection
Imports EvvaRia

''' <summary>
''' Each scenario runs in a separate process started in a folder prepared as the bar's: a copy of this
''' output folder (the bar, EvvaRia, its templates and this test program) with the tools beside them.
''' </summary>
Public Class SistemasAppTests
    ''' <summary>A tool: its picture, its greyed picture one pixel larger, its tooltip text and, if given, its exe.</summary>
    Shared Sub Herramienta(ByVal Carpeta As String, ByVal Nombre As String, ByVal Lado As Integer, ByVal ConExe As Boolean)
        ' Lado grows by one after each picture, so Tool gets 3x3 and 4x4 pictures and Ghost 12x12
        ' and 13x13.
        For Each Imagen In {Nombre & ".png", Nombre & "_X.png"}
            Using Dibujo As New Bitmap(Lado, Lado)
                Dibujo.Save(Path.Combine(Carpeta, Imagen), Imaging.ImageFormat.Png)
            End Using
            Lado += 1
        Next
        File.WriteAllText(Path.Combine(Carpeta, Nombre & "Tool.txt"), "Ayuda de " & Nombre)
        ' The tool's exe is the test program, so starting it leaves Nombre.exe.iniciado in the
        ' folder.
        If ConExe Then File.Copy(Path.Combine(Carpeta, Prueba), Path.Combine(Carpeta, Nombre & ".exe"))
    End Sub

    Shared Function Barra() As String
        Dim Carpeta As String = CarpetaNueva()
        ' Tool and Other get all four files; Third gets only an exe and a picture; Ghost gets
        ' pictures and a tooltip text but no exe.
        Copia(Salida, Carpeta)
        Herramienta(Carpeta, "Tool", 3, True)
        Herramienta(Carpeta, "Other", 6, True)
        File.Copy(Path.Combine(Carpeta, Prueba), Path.Combine(Carpeta, "Third.exe"))
        Using Dibujo As New Bitmap(9, 9)
            Dibujo.Save(Path.Combine(Carpeta, "Third.png"), Imaging.ImageFormat.Png)
        End Using
        Herramienta(Carpeta, "Ghost", 12, False)
        Return Carpeta
    End Function

    Shared Function TextoAyuda(ByVal Control As Control) As String
        ' The control's MouseEnter handlers are read by reflection from its event list; exactly
        ' one of them must belong to a ToolTip, whose text for the control is returned.
        Dim Eventos As ComponentModel.EventHandlerList = CType(GetType(ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Control), ComponentModel.EventHandlerList)
        Dim Clave As Object = GetType(Control).GetField("MouseEnterEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return Eventos(Clave).GetInvocationList().Select(Function(d) d.Target).OfType(Of ToolTip)().Single().GetToolTip(Control)
    End Function

    Shared Function Abre() As FORM_Principal
        Dim Forma As New FORM_Principal
        Forma.Show()
        Return Forma
    End Function

    <Fact>
    Public Sub Inicio_MuestraLasHerramientasListadas()
        EnProceso(Barra(), NameOf(Herramientas))
    End Sub

    ''' <summary>The start checks for an update at a host that can't be reached here, and goes on.</summary>
    Public Shared Sub Herramientas()
        Dim Forma As FORM_Principal = Abre()
        ' Of the four tools prepared, only Tool and Other, the two with all four files, are listed
        ' at start.
        Assert.Equal({"Other", "Tool"}, Forma.AppsPicture.OrderBy(Function(n) n))
        For I As Integer = 0 To 1
            Dim Icono As PictureBox = CType(Forma.Controls("PICTURE_App" & (I + 1)), PictureBox)
            Assert.True(Icono.Visible And Icono.Enabled)
            Assert.Equal(Image.FromFile(Path.Combine(Application.StartupPath, Forma.AppsPicture(I) & ".png")).Size, Icono.Image.Size)
            Assert.Equal("Ayuda de " & Forma.AppsPicture(I), TextoAyuda(Icono))
        Next
        Assert.False(Forma.PICTURE_App3.Visible)

        ' After the two additions there are three entries: the third icon is disabled and shows a
        ' 13x13 picture, Ghost's greyed one, so Third is not among them.
        Forma.ActuPictureApp("Ghost", Path.Combine(Application.StartupPath, "Ghost.png"), Path.Combine(Application.StartupPath, "Ghost_X.png"), Path.Combine(Application.StartupPath, "GhostTool.txt"))
        Forma.ActuPictureApp("Third", Path.Combine(Application.StartupPath, "Third.png"), Path.Combine(Application.StartupPath, "Third_X.png"), Path.Combine(Application.StartupPath, "ThirdTool.txt"))
        Forma.CargaImagenes()
        Assert.Equal(3, Forma.AppsPicture.Length)
        Assert.True(Forma.PICTURE_App3.Visible)
        Assert.False(Forma.PICTURE_App3.Enabled)
        Assert.Equal(New Size(13, 13), Forma.PICTURE_App3.Image.Size)
        Assert.False(Forma.PICTURE_App4.Visible)
    End Sub

    <Fact>
    Public Sub Clic_ArrancaElExeDelIcono()
        Dim Carpeta As String = Barra()
        EnProceso(Carpeta, NameOf(ClicEnTool))
        Assert.True(Espera(Function() File.Exists(Path.Combine(Carpeta, "Tool.exe.iniciado"))))
        Assert.False(File.Exists(Path.Combine(Carpeta, "Other.exe.iniciado")))
    End Sub

    Public Shared Sub ClicEnTool()
        Dim Forma As FORM_Principal = Abre()
        ' An entry's index in AppsPicture plus one gives its PictureBox name.
        Clic(Forma.Controls("PICTURE_App" & (Array.IndexOf(Forma.AppsPicture, "Tool") + 1)))
    End Sub

    <Fact>
    Public Sub Acceso_DesdeLaOnceavaPulsacionYConfiguracionSoloParaAdmin()
        EnProceso(Barra(), NameOf(Acceso))
    End Sub

    Public Shared Sub Acceso()
        Call New AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate).NuevoUsuario("ana", "clave", "", Nothing, Nothing, Nothing)
        Dim Forma As FORM_Principal = Abre()
        ' Ten clicks on the bar open nothing; the eleventh opens FORM_Login, and closing it leaves
        ' no user.
        For I As Integer = 1 To 10
            Clic(Forma)
        Next
        Assert.Null(UsuarioPublico)
        AlAbrir(Of FORM_Login)(Sub(Dialogo) Dialogo.Close())
        Clic(Forma)
        Assert.Null(UsuarioPublico)
        Responde("ana", "clave")
        Clic(Forma)
        Assert.Equal("ana", UsuarioPublico.UserName)
        Assert.False(Forma.PICTURE_Configuracion.Visible)
        ' A plain user leaves the configuration picture hidden; logging in as Admin shows and
        ' enables it.
        Responde("Admin", "Admin2014")
        Clic(Forma)
        Assert.True(Forma.PICTURE_Configuracion.Visible And Forma.PICTURE_Configuracion.Enabled)
    End Sub

    <Fact>
    Public Sub Cerrar_SinAdminVuelveAAbrirseYConAdminNo()
        Dim Carpeta As String = Barra()
        Dim Reinicio As String = Path.Combine(Carpeta, Prueba & ".iniciado")
        EnProceso(Carpeta, NameOf(MinimizaYCierra))
        ' Closed without Admin, the bar starts again, leaving the test program's start mark;
        ' closed as Admin, no mark appears within three seconds.
        Assert.True(Espera(Function() File.Exists(Reinicio)))
        File.Delete(Reinicio)
        EnProceso(Carpeta, NameOf(CierraComoAdmin))
        Threading.Thread.Sleep(3000)
        Assert.False(File.Exists(Reinicio))
    End Sub

    ''' <summary>
    ''' Xvfb has no window manager to minimize a shown window, so the state the picture asks for is read
    ''' before the bar is shown.
    ''' </summary>
    Public Shared Sub MinimizaYCierra()
        Dim Forma As New FORM_Principal
        ' The minimize click sets WindowState before Show, where it can still be read.
        Clic(Forma.PICTURE_Minimizar)
        Assert.Equal(FormWindowState.Minimized, Forma.WindowState)
        Forma.Show()
        Forma.Close()
    End Sub

    Public Shared Sub CierraComoAdmin()
        Dim Forma As FORM_Principal = Abre()
        UsuarioPublico = New AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate).Login("Admin", "Admin2014")
        Forma.Close()
    End Sub
End Class
