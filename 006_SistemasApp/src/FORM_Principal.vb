' Builds a launcher window whose icons start other executables found beside it. The exe list is
' read from the startup folder when the form is constructed. On load, ValidaExesConfig keeps each
' exe that has a matching .png, and ActuPictureApp adds it to five parallel arrays only when its
' normal image, its _X image and its Tool.txt all exist, so the same index in every array
' describes one program. CargaImagenes then maps indexes 0 to 9 onto the ten icon boxes, and each
' icon's click handler starts the exe at its index. Eleven or more clicks on the form background
' open a login that can reveal the configuration icon, and closing the form starts this executable
' again unless the logged-in user is Admin.
Imports <xmlns:ns="http://tempuri.org/SQLDataSet.xsd">
Imports System.IO
Imports System.IO.File
Imports System.Text
Imports System.Security.Cryptography
Imports System.Drawing.Imaging
Imports EvvaRia.Volume

Public Class FORM_Principal
#Region "Varibles Globales"
    Public AppDirectory As String = Application.StartupPath
    ''' <summary>
    ''' Runs as a field initializer, so the list is taken when the form is constructed, before Load
    ''' and its update step run; an exe that appears in the folder after that is not in it.
    ''' </summary>
    Public FilesExes() As String = Fc.ListArchivos(AppDirectory, ".exe") 'Se carga el listado de Exes en el Array
    ''' <summary>
    ''' These five arrays are parallel: index N in each holds the name, exe path, normal image,
    ''' image used when the exe is missing, and tooltip file of one program. They stay Nothing until
    ''' the first program is accepted, which CargaImagenes treats as no icons at all.
    ''' </summary>
    Public AppsPicture() As String = Nothing
    Public AppsPictureRutaExe() As String = Nothing
    Public AppsPictureRutaPng() As String = Nothing
    Public AppsPictureRutaPngX() As String = Nothing
    Public AppsPictureRutaTxtTool() As String = Nothing
    ''' <summary>
    ''' Counts clicks on the form background; it is never reset, so once it passes 10 every further
    ''' click opens the login again.
    ''' </summary>
    Public ContadorClave As Integer = 0
#End Region

    ''' <summary>
    ''' Appends one program to all five arrays, but only when its image, its _X image and its
    ''' tooltip file all exist; otherwise nothing changes. The exe path is built from the startup
    ''' folder and is not checked here, so a listed program can lack its exe and is later shown
    ''' disabled.
    ''' </summary>
    Public Sub ActuPictureApp(ByVal AppName As String, ByVal RutaAppPicture As String, ByVal RutaAppPictureX As String, ByVal RutaAppPictureTool As String)
        If File.Exists(RutaAppPicture) = True And File.Exists(RutaAppPictureX) = True And File.Exists(RutaAppPictureTool) = True Then
            ' The first accepted program creates every array with a single slot at index 0.
            If AppsPicture Is Nothing Then
                ReDim AppsPicture(0)
                ReDim AppsPictureRutaExe(0)
                ReDim AppsPictureRutaPng(0)
                ReDim AppsPictureRutaPngX(0)
                ReDim AppsPictureRutaTxtTool(0)
                AppsPicture(0) = AppName
                AppsPictureRutaExe(0) = IO.Path.Combine(Application.StartupPath, AppName & ".exe")
                AppsPictureRutaPng(0) = RutaAppPicture
                AppsPictureRutaPngX(0) = RutaAppPictureX
                AppsPictureRutaTxtTool(0) = RutaAppPictureTool
            Else
                ' ReDim Preserve to the current Count grows each array by one while keeping its
                ' items, and Count - 1 is then the new last slot: with 2 items the arrays become
                ' length 3 and the new entry goes to index 2. All five grow together, which keeps
                ' the indexes aligned.
                ReDim Preserve AppsPicture(AppsPicture.Count)
                ReDim Preserve AppsPictureRutaExe(AppsPictureRutaExe.Count)
                ReDim Preserve AppsPictureRutaPng(AppsPictureRutaPng.Count)
                ReDim Preserve AppsPictureRutaPngX(AppsPictureRutaPngX.Count)
                ReDim Preserve AppsPictureRutaTxtTool(AppsPictureRutaTxtTool.Count)
                AppsPicture(AppsPicture.Count - 1) = AppName
                AppsPictureRutaExe(AppsPictureRutaExe.Count - 1) = IO.Path.Combine(Application.StartupPath, AppName & ".exe")
                AppsPictureRutaPng(AppsPictureRutaPng.Count - 1) = RutaAppPicture
                AppsPictureRutaPngX(AppsPictureRutaPngX.Count - 1) = RutaAppPictureX
                AppsPictureRutaTxtTool(AppsPictureRutaTxtTool.Count - 1) = RutaAppPictureTool
            End If
        End If
    End Sub

    Public Sub ValidaExesConfig()
        Dim NewAppName As String = ""
        Dim NewAppRutaBase As String = ""

        ' Programs are accepted in the order of FilesExes, and that order decides which icon box
        ' each one gets.
        For I As Integer = 0 To FilesExes.Count - 1
            ' Cutting the last four characters removes the .exe extension, so C:\Apps\Ventas.exe
            ' is checked as C:\Apps\Ventas.png. Only this image is tested here; ActuPictureApp
            ' checks all three files.
            If File.Exists(Mid(FilesExes(I), 1, Len(FilesExes(I)) - 4) & ".png") Then
                NewAppName = Fc.FileName(FilesExes(I), False)
                ' The support files are looked up in AppDirectory under the name Fc.FileName
                ' returns; if that is Ventas, they are Ventas.png, Ventas_X.png and
                ' VentasTool.txt.
                NewAppRutaBase = IO.Path.Combine(AppDirectory, NewAppName)
                ActuPictureApp(NewAppName, NewAppRutaBase & ".png", NewAppRutaBase & "_X.png", NewAppRutaBase & "Tool.txt")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows at most the first ten programs, one per box from PICTURE_App1 to PICTURE_App10; later
    ''' entries in the arrays get no icon. It only reads the arrays, so ValidaExesConfig must run
    ''' first.
    ''' </summary>
    Public Sub CargaImagenes()
        ' One ToolTip serves all ten boxes, each box with its own text.
        Dim NewToolTip As New Windows.Forms.ToolTip

        ' Nothing means no program passed ActuPictureApp, so there is no icon to show.
        If AppsPicture Is Nothing Then
            Exit Sub
        End If

        If AppsPicture.Count = 0 Then
            Exit Sub
        End If

        ' Each box is loaded inside its own Try, so a failure such as an unreadable image or
        ' tooltip file shows a message and the next box is still loaded; the failing box skips the
        ' rest of its block, including being made visible.
        If AppsPicture.Count > 0 Then
            'Carga la primera imagen
            Try
                NewToolTip.SetToolTip(PICTURE_App1, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(0), Encoding.UTF8, False))
                ' The exe's presence decides the look: present gives an enabled icon with the
                ' normal image, absent gives a disabled icon with the _X image, so a missing
                ' program cannot be clicked.
                If File.Exists(AppsPictureRutaExe(0)) Then
                    PICTURE_App1.Enabled = True
                    PICTURE_App1.Image = Image.FromFile(AppsPictureRutaPng(0))
                Else
                    PICTURE_App1.Enabled = False
                    PICTURE_App1.Image = Image.FromFile(AppsPictureRutaPngX(0))
                End If
                PICTURE_App1.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        'Carga las siguientes imágenes
        If AppsPicture.Count > 1 Then
            ' Boxes 2 to 10 repeat the first block with index N - 1 for box PICTURE_AppN, each
            ' guarded by Count > N - 1 so no index past the end of the arrays is read.
            Try
                NewToolTip.SetToolTip(PICTURE_App2, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(1), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(1)) Then
                    PICTURE_App2.Enabled = True
                    PICTURE_App2.Image = Image.FromFile(AppsPictureRutaPng(1))
                Else
                    PICTURE_App2.Enabled = False
                    PICTURE_App2.Image = Image.FromFile(AppsPictureRutaPngX(1))
                End If
                PICTURE_App2.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 2 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App3, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(2), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(2)) Then
                    PICTURE_App3.Enabled = True
                    PICTURE_App3.Image = Image.FromFile(AppsPictureRutaPng(2))
                Else
                    PICTURE_App3.Enabled = False
                    PICTURE_App3.Image = Image.FromFile(AppsPictureRutaPngX(2))
                End If
                PICTURE_App3.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 3 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App4, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(3), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(3)) Then
                    PICTURE_App4.Enabled = True
                    PICTURE_App4.Image = Image.FromFile(AppsPictureRutaPng(3))
                Else
                    PICTURE_App4.Enabled = False
                    PICTURE_App4.Image = Image.FromFile(AppsPictureRutaPngX(3))
                End If
                PICTURE_App4.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 4 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App5, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(4), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(4)) Then
                    PICTURE_App5.Enabled = True
                    PICTURE_App5.Image = Image.FromFile(AppsPictureRutaPng(4))
                Else
                    PICTURE_App5.Enabled = False
                    PICTURE_App5.Image = Image.FromFile(AppsPictureRutaPngX(4))
                End If
                PICTURE_App5.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 5 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App6, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(5), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(5)) Then
                    PICTURE_App6.Enabled = True
                    PICTURE_App6.Image = Image.FromFile(AppsPictureRutaPng(5))
                Else
                    PICTURE_App6.Enabled = False
                    PICTURE_App6.Image = Image.FromFile(AppsPictureRutaPngX(5))
                End If
                PICTURE_App6.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 6 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App7, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(6), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(6)) Then
                    PICTURE_App7.Enabled = True
                    PICTURE_App7.Image = Image.FromFile(AppsPictureRutaPng(6))
                Else
                    PICTURE_App7.Enabled = False
                    PICTURE_App7.Image = Image.FromFile(AppsPictureRutaPngX(6))
                End If
                PICTURE_App7.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 7 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App8, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(7), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(7)) Then
                    PICTURE_App8.Enabled = True
                    PICTURE_App8.Image = Image.FromFile(AppsPictureRutaPng(7))
                Else
                    PICTURE_App8.Enabled = False
                    PICTURE_App8.Image = Image.FromFile(AppsPictureRutaPngX(7))
                End If
                PICTURE_App8.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 8 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App9, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(8), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(8)) Then
                    PICTURE_App9.Enabled = True
                    PICTURE_App9.Image = Image.FromFile(AppsPictureRutaPng(8))
                Else
                    PICTURE_App9.Enabled = False
                    PICTURE_App9.Image = Image.FromFile(AppsPictureRutaPngX(8))
                End If
                PICTURE_App9.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

        If AppsPicture.Count > 9 Then
            Try
                NewToolTip.SetToolTip(PICTURE_App10, Fc.AbrirFileTxt(AppsPictureRutaTxtTool(9), Encoding.UTF8, False))
                If File.Exists(AppsPictureRutaExe(9)) Then
                    PICTURE_App10.Enabled = True
                    PICTURE_App10.Image = Image.FromFile(AppsPictureRutaPng(9))
                Else
                    PICTURE_App10.Enabled = False
                    PICTURE_App10.Image = Image.FromFile(AppsPictureRutaPngX(9))
                End If
                PICTURE_App10.Visible = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only clicks on the form itself count, not clicks on its child controls. From the 11th click
    ''' onward each click calls Login, and the check below reads UsuarioPublico as Login leaves it.
    ''' </summary>
    Private Sub FORM_Principal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ContadorClave += 1
        If ContadorClave > 10 Then
            Login()
            ' Only a user named "Admin" gets the configuration icon, which starts hidden and
            ' disabled; a login closed without a user changes nothing.
            If UsuarioPublico IsNot Nothing AndAlso UsuarioPublico.UserName = "Admin" Then
                PICTURE_Configuracion.Enabled = True
                PICTURE_Configuracion.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing with no user, or with any user other than Admin, starts this same executable again
    ''' through Shell, so a new window comes back; only a logged-in Admin can close it for good.
    ''' </summary>
    Private Sub FORM_Principal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If UsuarioPublico Is Nothing Then
            'No pudo validar ningun Usuario
            Shell(Application.ExecutablePath, AppWinStyle.NormalFocus)
            Exit Sub
        Else
            If UsuarioPublico.UserName <> "Admin" Then
                'Se cerró la sesión sin logearse con un Administrador
                Shell(Application.ExecutablePath, AppWinStyle.NormalFocus)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order matters: ValidaExesConfig must fill the arrays before CargaImagenes reads them.
    ''' The update step runs before both, but the exe list was already read when the form was built.
    ''' </summary>
    Private Sub FORM_Principal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ValidaDirectorios()
        Dim VersEBS As New EvvaRia.VersionEBS
        VersEBS.VersionApp(VersionActual, AppId)
        CheckCommand()
        VersEBS.ActualizaSistema("http://updates.example/apps/" & AppId, AppId, "Actualizador", False)
        ValidaExesConfig()
        CargaImagenes()
    End Sub

#Region "Botones Barra de Formulario"
    Private Sub PICTURE_Minimizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_Minimizar.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub PICTURE_Cerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_Cerrar.Click
        ' Close raises FormClosed, where a session without an Admin starts the program again.
        Me.Close()
    End Sub
#End Region

#Region "Direccionamientos"
    ''' <summary>
    ''' Icon N starts the exe at index N - 1.
    ''' An icon is clickable only after CargaImagenes has made it visible and enabled, which needs
    ''' that index to exist.
    ''' </summary>
    Private Sub PICTURE_App2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App2.Click
        Shell(AppsPictureRutaExe(1), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App1.Click
        ' Shell starts the program without waiting for it to exit, so the launcher stays usable;
        ' the path is the one ActuPictureApp built from the startup folder.
        Shell(AppsPictureRutaExe(0), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App3.Click
        Shell(AppsPictureRutaExe(2), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App4.Click
        Shell(AppsPictureRutaExe(3), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App5.Click
        Shell(AppsPictureRutaExe(4), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App6.Click
        Shell(AppsPictureRutaExe(5), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App7.Click
        Shell(AppsPictureRutaExe(6), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App8.Click
        Shell(AppsPictureRutaExe(7), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App9.Click
        Shell(AppsPictureRutaExe(8), AppWinStyle.NormalFocus)
    End Sub

    Private Sub PICTURE_App10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PICTURE_App10.Click
        Shell(AppsPictureRutaExe(9), AppWinStyle.NormalFocus)
    End Sub
#End Region

End Class
