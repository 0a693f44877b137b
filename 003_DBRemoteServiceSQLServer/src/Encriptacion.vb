''' <summary>
''' Cifra las líneas de DBRemoteServiceSQLServer.cfg: cada byte UTF-8 se combina con la clave y su
''' posición, y el resultado se guarda en Base64 para que quepa en una línea.
''' </summary>
Module Encriptacion
    Public Function Encriptar(ByVal Texto As String, ByVal Clave As Integer) As String
        Return Convert.ToBase64String(Cifra(System.Text.Encoding.UTF8.GetBytes(Texto), Clave))
    End Function

    Public Function Dencriptar(ByVal Texto As String, ByVal Clave As Integer) As String
        Return System.Text.Encoding.UTF8.GetString(Cifra(Convert.FromBase64String(Texto), Clave))
    End Function

    Private Function Cifra(ByVal Datos As Byte(), ByVal Clave As Integer) As Byte()
        For I As Integer = 0 To Datos.Length - 1
            Datos(I) = Datos(I) Xor CByte((Clave * 31 + I * 7) Mod 256)
        Next
        Return Datos
    End Function
End Module
