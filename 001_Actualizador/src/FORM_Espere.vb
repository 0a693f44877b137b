''' <summary>
''' Reads a "command|appId" command line, loads host settings and runs the requested job once from a
''' timer. "actualiza" unpacks a local update zip. "inicializa" downloads Ionic.Zip.dll if needed,
''' then downloads and unpacks the app's package. Both start the app's exe. Any other command opens
''' FORM_Config. The process ends after the job.
''' </summary>
Public Class FORM_Espere
    Private Comandos As String = Command()

    Private Sub FORM_Espere_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Count - 1 is the number of separators: "actualiza|App1" gives 2 parts, so Case 1 sets
        ' both values. With two or more separators, neither value is assigned here.
        ActualizadorControl.ParComandos = Split(Comandos, "|")
        Select Case ActualizadorControl.ParComandos.Count - 1
            Case 0
                ActualizadorControl.Comando = ActualizadorControl.ParComandos(0)
            Case 1
                ActualizadorControl.Comando = ActualizadorControl.ParComandos(0)
                ActualizadorControl.AppId = ActualizadorControl.ParComandos(1)
        End Select

        ' If the settings file named in TEXTBOX_Config cannot be read, the process ends before any
        ' work starts.
        If Not ActualizadorControl.ReadAllSettings(TEXTBOX_Config.Text) Then
            End
        End If

        TEXTBOX_Detalles.Text = "HostTest=" & ActualizadorControl.HostTest & vbCrLf &
                                "HostVersion=" & ActualizadorControl.HostVersion & vbCrLf &
                                "HostIonicDll=" & ActualizadorControl.HostIonicDll

        ' The work runs from the timer, so the form can appear before the blocking downloads and
        ' sleep begin.
        TIMER_Actualizar.Enabled = True

        ' Starts collapsed; BOTON_Detalles switches between this height and 304 to show the
        ' details box.
        Me.Size = New Size(442, 123)
    End Sub

    Private Sub BOTON_Detalles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BOTON_Detalles.Click
        If BOTON_Detalles.Text = "Detalle" Then
            Me.Size = New Size(442, 304)
            BOTON_Detalles.Text = "Ocultar"
        Else
            Me.Size = New Size(442, 123)
            BOTON_Detalles.Text = "Detalle"
        End If
    End Sub

    Private Sub TIMER_Actualizar_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIMER_Actualizar.Tick
        ' Disabled first so the tick runs only once.
        TIMER_Actualizar.Enabled = False
        Try
            If Trim(ActualizadorControl.Comando) = "actualiza" Then
                TEXTBOX_Detalles.Text = TEXTBOX_Detalles.Text & vbCrLf & "Actualizando sistema " & ActualizadorControl.AppId
                System.Threading.Thread.Sleep(3000)
                ' For AppId "App1" this unpacks "uaapp1.zip" from the startup folder into the same
                ' folder.
                ActualizadorControl.Descomprimir(Windows.Forms.Application.StartupPath & "\ua" & ActualizadorControl.AppId.ToLower & ".zip", Windows.Forms.Application.StartupPath)
                Shell(IO.Path.Combine(Windows.Forms.Application.StartupPath, ActualizadorControl.AppId & ".exe"), AppWinStyle.NormalFocus)
            ElseIf Trim(ActualizadorControl.Comando) = "inicializa" Then
                TEXTBOX_Detalles.Text = TEXTBOX_Detalles.Text & vbCrLf & "Inicializando sistema " & ActualizadorControl.AppId
                ' If the "ua<appid>.dlls" package already exists, the app counts as initialized
                ' and is just started.
                If Not IO.File.Exists(Windows.Forms.Application.StartupPath & "\ua" & ActualizadorControl.AppId.ToLower & ".dlls") Then
                    Try
                        If Not IO.File.Exists(Windows.Forms.Application.StartupPath & "\Ionic.Zip.dll") Then
                            My.Computer.Network.DownloadFile(ActualizadorControl.HostIonicDll & "/Ionic.Zip.dll", Windows.Forms.Application.StartupPath & "\Ionic.Zip.dll")
                            ' The new instance, which loads the library, goes on with the same command.
                            Shell("""" & Windows.Forms.Application.ExecutablePath & """ " & Comandos, AppWinStyle.MinimizedFocus)
                            End
                        End If
                        ' Downloads "ua<appid>.dlls" from HostVersion, unpacks it with
                        ' Descomprimir, then starts the app.
                        My.Computer.Network.DownloadFile(ActualizadorControl.HostVersion & "/ua" & ActualizadorControl.AppId.ToLower & ".dlls", Windows.Forms.Application.StartupPath & "\ua" & ActualizadorControl.AppId.ToLower & ".dlls")
                        ActualizadorControl.Descomprimir(Windows.Forms.Application.StartupPath & "\ua" & ActualizadorControl.AppId.ToLower & ".dlls", Windows.Forms.Application.StartupPath)
                        Shell(IO.Path.Combine(Windows.Forms.Application.StartupPath, ActualizadorControl.AppId & ".exe"), AppWinStyle.NormalFocus)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical)
                    End Try
                Else
                    Shell(IO.Path.Combine(Windows.Forms.Application.StartupPath, ActualizadorControl.AppId & ".exe"), AppWinStyle.NormalFocus)
                End If
            Else
                ' Any other command, including an empty command line, opens the settings dialog.
                FORM_Config.ShowDialog()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
        End
    End Sub

End Class
