''' <summary>
''' Lets the user edit the three host addresses held in ActualizadorControl and save them. Load
''' copies the current values into the text boxes. Aplicar writes the values back and saves them to
''' the file named in FORM_Espere's config text box. It then starts the program again and exits.
''' </summary>
Public Class FORM_Config

    ''' <summary>
    ''' End stops the whole process, not only this dialog.
    ''' </summary>
    Private Sub BOTON_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BOTON_Cancelar.Click
        End
    End Sub

    Private Sub BOTON_Aplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BOTON_Aplicar.Click
        ActualizadorControl.HostTest = TEXTBOX_HostTest.Text
        ActualizadorControl.HostVersion = TEXTBOX_HostVersion.Text
        ActualizadorControl.HostIonicDll = TEXTBOX_HostIonicDll.Text
        ' Only when saving succeeds does it start a new hidden copy of this executable and end, so
        ' the new copy reads the saved settings; on failure the dialog stays open.
        If ActualizadorControl.WriteAllSettings(FORM_Espere.TEXTBOX_Config.Text) Then
            Shell(System.Windows.Forms.Application.ExecutablePath, AppWinStyle.Hide)
            End
        End If
    End Sub

    Private Sub FORM_Config_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TEXTBOX_HostIonicDll.Text = ActualizadorControl.HostIonicDll
        TEXTBOX_HostTest.Text = ActualizadorControl.HostTest
        TEXTBOX_HostVersion.Text = ActualizadorControl.HostVersion
    End Sub

    Private Sub TEXTBOX_HostTest_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TEXTBOX_HostTest.TextChanged

    End Sub
End Class
