''' <summary>
''' Registra una vez el estado de la máquina y termina: asegura los archivos de configuración y deja
''' una entrada INFO con el canal y sucursal, el sistema, el procesador y su uso.
''' </summary>
Module Inicio
    Sub Main()
        FileConfig()
        Log(CanalSucursal() & vbNewLine & Sistema() & INFO_CPU() & "Uso de CPU: " & USO_CPU() & "%", "INFO")
    End Sub
End Module
