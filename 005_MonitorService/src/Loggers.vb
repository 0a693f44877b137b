' Writes timestamped log lines into per-day, per-hour files under the application folder and
' creates the folders as needed. On errors it also leaves a computer-named error file and, when a
' service executable is present, a line requesting that file's transfer. Failures are swallowed
' and reported only as a False return.
Imports System.IO
Module Loggers
    ''' <summary>
    ''' Prefix for both the log folder and every log file name.
    ''' </summary>
    Public NombreFileLog As String = Application.ProductName

    Function Log(ByVal TextError As String, ByVal TipoLog As String) As Boolean
        Try

            Dim DiaN As String = GeneraFecha6Dig(Today)

            If Directory.Exists(Application.StartupPath & "\" & NombreFileLog & "_Log") = False Then
                MkDir(Application.StartupPath & "\" & NombreFileLog & "_Log")
            End If

            If Not Directory.Exists(Application.StartupPath & "\" & NombreFileLog & "_Log\" & DiaN) Then
                MkDir(Application.StartupPath & "\" & NombreFileLog & "_Log\" & DiaN)
            End If

            ' For example, prefix App, type INFO at 14:xx on 5 March 2024 gives
            ' App_Log\240305\App_INFO14.log; the hour is not zero-padded. The last argument is
            ' True only when the file already exists.
            If File.Exists(Application.StartupPath & "\" & NombreFileLog & "_Log\" & DiaN & "\" & NombreFileLog & "_" & TipoLog & TimeOfDay.Hour & ".log") Then
                CreaArchivo(Application.StartupPath & "\" & NombreFileLog & "_Log\" & DiaN & "\" & NombreFileLog & "_" & TipoLog & TimeOfDay.Hour & ".log", TipoLog & ": " & TextError & " ; " & Today & " ; " & TimeString, True)
            Else
                CreaArchivo(Application.StartupPath & "\" & NombreFileLog & "_Log\" & DiaN & "\" & NombreFileLog & "_" & TipoLog & TimeOfDay.Hour & ".log", TipoLog & ": " & TextError & " ; " & Today & " ; " & TimeString, False)
            End If

            If TipoLog = "ERROR" Then
                CreaArchivo("C:\SERVICE\" & SystemInformation.ComputerName & ".err", NombreFileLog & vbNewLine & TextError, False)
                If File.Exists("C:\SERVICE\ServiceV10.exe") Then
                    CreaArchivo("C:\SERVICE\exeservice.srv", "SUBIR ARCHIVO , 203.0.113.10 , C:\SERVICE\" & SystemInformation.ComputerName & ".err , /actualizatiendas/SERVICE/IPS/" & SystemInformation.ComputerName & ".err , usuario_ftp , CONTRASENA_FTP , FALSE", True)
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
