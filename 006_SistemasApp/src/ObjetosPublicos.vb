Imports EvvaRia

''' <summary>
''' Estado compartido de la barra: la aplicación, el usuario que inició sesión y las carpetas de datos
''' junto al ejecutable.
''' </summary>
Module ObjetosPublicos
    Public AppId As String = Application.ProductName
    Public VersionActual As String = Application.ProductVersion
    Public Fc As FileControl = New FileControl
    Public UsuarioPublico As AccesoEBS.Usuario
    Public Comandos As String = Command()
    Public RutaData As String = Application.StartupPath & "\Data"
    Public RutaDataTemplate As String = Application.StartupPath & "\DataTemplate"

    ''' <summary>
    ''' Muestra el inicio de sesión de EvvaRia sobre las carpetas Data y DataTemplate.
    ''' </summary>
    Public Sub Login()
        UsuarioPublico = New AccesoEBS(AppId, "Admin", RutaData, RutaDataTemplate).Login(AppId, RutaData, RutaDataTemplate)
    End Sub

    Public Sub ValidaDirectorios()
        IO.Directory.CreateDirectory(RutaData)
        IO.Directory.CreateDirectory(RutaDataTemplate)
    End Sub

    ''' <summary>
    ''' Una línea de comando "VERSION" termina el programa.
    ''' </summary>
    Public Sub CheckCommand()
        If Comandos = "VERSION" Then
            End
        End If
    End Sub
End Module
