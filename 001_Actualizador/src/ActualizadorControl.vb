Imports Ionic.Zip

''' <summary>
''' Estado del actualizador: el comando recibido, la aplicación a actualizar y los hosts de descarga.
''' Los hosts se guardan como líneas Nombre=valor en el archivo de configuración junto al ejecutable;
''' sin ese archivo quedan vacíos, para configurarlos en la primera ejecución.
''' </summary>
Module ActualizadorControl
    Public ParComandos() As String
    Public Comando As String = ""
    Public AppId As String = ""
    Public HostTest As String = ""
    Public HostVersion As String = ""
    Public HostIonicDll As String = ""

    Public Function ReadAllSettings(ByVal Config As String) As Boolean
        Try
            Dim Ruta As String = Application.StartupPath & "\" & Config
            If Not IO.File.Exists(Ruta) Then
                Return True
            End If
            For Each Linea As String In IO.File.ReadAllLines(Ruta)
                Dim Valor() As String = Linea.Split({"="c}, 2)
                Select Case Valor(0)
                    Case "HostTest"
                        HostTest = Valor(1)
                    Case "HostVersion"
                        HostVersion = Valor(1)
                    Case "HostIonicDll"
                        HostIonicDll = Valor(1)
                End Select
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function WriteAllSettings(ByVal Config As String) As Boolean
        Try
            IO.File.WriteAllLines(Application.StartupPath & "\" & Config, {"HostTest=" & HostTest, "HostVersion=" & HostVersion, "HostIonicDll=" & HostIonicDll})
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub Descomprimir(ByVal ArchivoZip As String, ByVal Carpeta As String)
        Using Zip As ZipFile = ZipFile.Read(ArchivoZip)
            Zip.ExtractAll(Carpeta, ExtractExistingFileAction.OverwriteSilently)
        End Using
    End Sub
End Module
