''' <summary>
''' Locates, reads and rewrites a line-based configuration file in which each label line is followed
''' by its value line. FileConfig finds that file through a control file in the application's
''' startup folder. When the control file is missing it is created, and when the configuration is
''' missing or unresolved a default one is written. ReadLineConfig, CanalSucursal and
''' EditFileConfigLine then read or replace values by label, and ClaveCanal and ClaveSucursal split
''' the pair CanalSucursal returns. Several routines use the runtime's numbered file handles and
''' call FileClose with no argument, which closes every file opened that way.
''' </summary>
Module Control_Archivos

    ''' <summary>
    ''' Returns the text between the end of Palabra and the next Tope. Worked: Cadena "id=42;x=1",
    ''' Palabra "id=" and Tope ";" set IniPalabra to 4 at position 1, find ";" at 6, and return
    ''' Mid(Cadena, 4, 2), which is "42". It returns "" when Palabra is missing or no Tope follows
    ''' it.
    ''' </summary>
    Public Function BusPalyDevPalSigcomTope(ByVal Cadena As String, ByVal Palabra As String, ByVal Tope As Char) As String
        Dim IniPalabra As Integer = 0
        Dim FinPalabra As Integer = 0
        Dim Long_Palabra As Integer = 0

        For xi = 1 To Len(Cadena)
            ' Matching the first character first skips the longer Mid at most positions; a later
            ' occurrence of Palabra before any Tope moves IniPalabra to that occurrence.
            If Mid(Cadena, xi, 1) = Mid(Palabra, 1, 1) Then
                If Mid(Cadena, xi, Len(Palabra)) = Palabra Then
                    IniPalabra = xi + Len(Palabra)
                End If
            End If

            If Not IniPalabra = 0 Then
                If Mid(Cadena, xi, 1) = Tope Then
                    FinPalabra = xi
                    Long_Palabra = FinPalabra - IniPalabra
                    Exit For
                End If
            End If
        Next
        If IniPalabra = 0 Or FinPalabra = 0 Then
            Return ""
        Else
            Return Mid(Cadena, IniPalabra, Long_Palabra)
        End If
    End Function


    ''' <summary>
    ''' Each call rereads the configuration file through CanalSucursal and takes the part before the
    ''' first "-".
    ''' </summary>
    Public Function ClaveCanal()
        Dim Valor() As String = CanalSucursal.Split("-")
        Dim Canal As String = Valor(0)
        Return Canal
    End Function
    ''' <summary>
    ''' Takes the part after the first "-"; with the default configuration this is "01".
    ''' </summary>
    Public Function ClaveSucursal()
        Dim Valor() As String = CanalSucursal.Split("-")
        Dim Sucursal As String = Valor(1)
        Return Sucursal
    End Function

    ''' <summary>
    ''' Returns "canal-sucursal", with "X" for a label not found; the default configuration gives
    ''' "01-01". Each value is the line right after its label, trimmed.
    ''' </summary>
    Public Function CanalSucursal() As String
        Dim LeerFile As Integer = FreeFile()
        Dim LineRead As String = ""
        ' FileConfig may itself create the control or configuration file before this open.
        FileOpen(LeerFile, FileConfig, OpenMode.Input)
        Dim Canal As String = "X"
        Dim Sucursal As String = "X"
        While Not EOF(LeerFile)
            LineRead = LineInput(LeerFile)
            ' A label on the last line has no value and leaves "X".
            If LineRead = "CANAL" AndAlso Not EOF(LeerFile) Then
                Canal = LineInput(LeerFile)
                Canal = Trim(Canal)
            End If
            If LineRead = "SUCURSAL" AndAlso Not EOF(LeerFile) Then
                Sucursal = LineInput(LeerFile)
                Sucursal = Trim(Sucursal)
            End If
        End While
        ' With no argument FileClose closes every file opened through FileOpen, not only LeerFile.
        FileClose()

        Return Canal & "-" & Sucursal
    End Function

    ''' <summary>
    ''' Appends, so an existing control file gains another CONFIGURACION block; ReadLineConfig keeps
    ''' the value of the last matching label, which is then this "root". Returns the path, or ""
    ''' when the write fails.
    ''' </summary>
    Public Function RecoveryFileControl()
        On Error GoTo Err

        Dim txt As String
        txt = "CONFIGURACION" & vbCrLf & "root" & vbCrLf & "END"
        Dim lineA As New IO.StreamWriter(Application.StartupPath & "\lortnoc.ctrl", True)

        lineA.Write(txt)
        lineA.Close()
        Return Application.StartupPath & "\lortnoc.ctrl"

' Only reached through On Error, since the path is returned above.
Err:    Return ""
    End Function

    ''' <summary>
    ''' Returns the control file path if it exists; otherwise execution falls into ErrC, where an
    ''' error would also jump, and the file is created. If creation fails the function exits with no
    ''' value set, so the result is Nothing.
    ''' </summary>
    Public Function FileCtrl()
        On Error GoTo ErrC
        If IO.File.Exists(Application.StartupPath & "\lortnoc.ctrl") Then
            Return Application.StartupPath & "\lortnoc.ctrl"
        End If
ErrC:
        If RecoveryFileControl() = "" Then
            Exit Function
        Else
            Return Application.StartupPath & "\lortnoc.ctrl"
        End If
    End Function

    ''' <summary>
    ''' Writes a default configuration only when none exists, with each label followed by its value
    ''' line, the layout ReadLineConfig and CanalSucursal expect. The path is returned whether the
    ''' file was written now or already existed.
    ''' </summary>
    Public Function RecoveryFileConfig()
        Try
            Dim DatosFile As String = ""
            If IO.File.Exists(Application.StartupPath & "\configuracion.cfg") = False Then
                DatosFile = "CANAL" & vbCrLf
                DatosFile = DatosFile & "01" & vbCrLf
                DatosFile = DatosFile & "SUCURSAL" & vbCrLf
                DatosFile = DatosFile & "01" & vbCrLf
                DatosFile = DatosFile & "ORACLE" & vbCrLf
                DatosFile = DatosFile & "03" & vbCrLf
                DatosFile = DatosFile & "ORACLE REMOTE" & vbCrLf
                DatosFile = DatosFile & "Data Source=ap;User Id=tiendas;Password=<password>;Integrated Security=no" & vbCrLf
                DatosFile = DatosFile & "ORACLE LOCAL" & vbCrLf
                DatosFile = DatosFile & "Data Source=localhost;User Id=hr;Password=<password>;Integrated Security=no" & vbCrLf
                DatosFile = DatosFile & "ORACLE DBTEST" & vbCrLf
                DatosFile = DatosFile & "Data Source=dbtest;User Id=belvenix;Password=<password>;Integrated Security=no" & vbCrLf
                DatosFile = DatosFile & "VISUAL FOX" & vbCrLf
                DatosFile = DatosFile & "Provider=vfpoledb.1;Data Source=C:\BELVENIX\belvenix.dbf" & vbCrLf
                DatosFile = DatosFile & "AYUDAroot" & vbCrLf
                DatosFile = DatosFile & "JDM<PNP" & vbCrLf
                DatosFile = DatosFile & "JAIP" & vbCrLf
                DatosFile = DatosFile & "END"
                ' AñadirLinea False makes CreaArchivo write DatosFile as given instead of adding
                ' it to earlier content.
                CreaArchivo(Application.StartupPath & "\configuracion.cfg", DatosFile, False)
            End If
        Catch ex As Exception
            ' A file that can't be written gives "", which FileConfig checks.
            Return ""
        End Try

        Return Application.StartupPath & "\configuracion.cfg"

    End Function
    ''' <summary>
    ''' Resolves the configuration path from the CONFIGURACION value in the control file: "root"
    ''' means configuracion.cfg in the startup folder, and any other non-empty value is returned as
    ''' the path without checking that it exists. Worked: the value "root" with no configuracion.cfg
    ''' falls through to ErrFCfg, RecoveryFileConfig writes the defaults, and the startup-folder
    ''' path is returned.
    ''' </summary>
    Public Function FileConfig()
        On Error GoTo ErrFCfg
        Dim CrrFCfg As String = ReadLineConfig(FileCtrl, "CONFIGURACION")

        If CrrFCfg = "" Then
            If IO.File.Exists(ReadLineConfig(Application.StartupPath & "\lortnoc.ctrl", "CONFIGURACION")) = True Then
                Return CrrFCfg
            End If
        Else
            If CrrFCfg = "root" Then
                CrrFCfg = Application.StartupPath & "\configuracion.cfg"
                If IO.File.Exists(CrrFCfg) = True Then
                    Return CrrFCfg
                End If
            Else
                Return CrrFCfg
            End If
        End If
' Reached by falling through as well as by error; if recovery fails, the unresolved CrrFCfg is
' returned, which may be "" or "root".
ErrFCfg:
        If RecoveryFileConfig() = "" Then
            Return CrrFCfg
        Else
            Return Application.StartupPath & "\configuracion.cfg"
        End If
    End Function

    ''' <summary>
    ''' Returns the NumLineas lines after the label, joined by CRLF, and each match overwrites the
    ''' previous one, so the last occurrence wins. A missing file, or a label with fewer than
    ''' NumLineas lines after it, raises an error that the Catch turns into ""; a label that is
    ''' absent also gives "".
    ''' </summary>
    Public Function ReadLineConfig(ByVal Ruta As String, ByVal Palabra_Clave As String, Optional ByVal NumLineas As Integer = 1) As String
        Dim LineasPivote As String = ""
        Dim Respuesta As String
        Dim Linea As String = ""
        Dim DamList As New ArrayList
        Try
            Dim file As New IO.StreamReader(Ruta)
            Do
                Linea = file.ReadLine
                If Not Linea Is Nothing Then
                    DamList.Add(Linea)
                End If
            Loop Until Linea Is Nothing
            file.Close()

            For x = 0 To DamList.Count - 1
                If DamList(x) = Palabra_Clave Then
                    For Li = 1 To NumLineas
                        If Li = 1 Then
                            LineasPivote = DamList(x + Li)
                        Else
                            LineasPivote = LineasPivote & vbCrLf & DamList(x + Li)
                        End If
                    Next

                End If
            Next

        Catch ex As Exception
            Respuesta = ""
            Return Respuesta
        End Try
        Respuesta = LineasPivote
        Return Respuesta
    End Function

    ''' <summary>
    ''' Joins the lines with no separator between them and trims outer spaces; any error returns "".
    ''' </summary>
    Public Function ReadFile(ByVal Ruta As String) As String

        On Error GoTo Err

        Dim LeerFile As Integer = FreeFile()
        Dim LineRead As String
        FileOpen(LeerFile, Ruta, OpenMode.Input)
        LineRead = ""
        Dim Lineas As String = ""
        While Not EOF(LeerFile)
            LineRead = LineInput(LeerFile)
            Lineas = Lineas & LineRead
        End While
        FileClose()
        Lineas = Trim(Lineas)
        Return Lineas
Err:
        Return ""
    End Function


    ''' <summary>
    ''' Replaces the one line after Palabra_Clave with the lines of LineNew and drops blank lines.
    ''' Worked: "CANAL", "01", "SUCURSAL", "01", "END" with key "SUCURSAL" and {"02"} gives
    ''' Lineas_Arriba "CANAL" &amp; vbCrLf &amp; "01" &amp; vbCrLf &amp; "SUCURSAL", discards the
    ''' old "01", keeps "END" in Lineas_Abajo, and writes CANAL, 01, SUCURSAL, 02, END.
    ''' </summary>
    Public Function EditFileConfigLine(ByVal Ruta As String, ByVal Palabra_Clave As String, ByVal LineNew As String()) As Boolean
        On Error GoTo Err

        Dim Size_LineNew As Integer = LineNew.Count
        Dim Lineas As String = ReadFile(Ruta)

        Dim LeerFile As Integer = FreeFile()
        FileOpen(LeerFile, Ruta, OpenMode.Input)

        Dim Lineas_Arriba, Lineas_Abajo, LineaPivote1, LineaPivote2, LineaPivote3 As String
        Lineas_Arriba = ""
        Lineas_Abajo = ""
        LineaPivote3 = ""
        LineaPivote2 = ""
        LineaPivote1 = ""
        ' LineaPivote2 collects the non-blank lines read so far; at the label they move into
        ' Lineas_Arriba, and collecting restarts for the lines below.
        While Not EOF(LeerFile)
            LineaPivote3 = LineInput(LeerFile)
            If LineaPivote3 = Palabra_Clave Then
                Lineas_Arriba = LineaPivote2 & vbCrLf & LineaPivote3
                ' This read consumes the old value line; a label on the last line makes LineInput
                ' fail and ends in Err.
                LineaPivote3 = LineInput(LeerFile)
                LineaPivote2 = ""
                LineaPivote3 = ""
            End If

            If LineaPivote2 = "" Then
                If Not LineaPivote3 = "" Then
                    LineaPivote2 = LineaPivote2 & LineaPivote3
                End If
            Else
                If Not LineaPivote3 = "" Then
                    LineaPivote2 = LineaPivote2 & vbCrLf & LineaPivote3
                End If
            End If
        End While
        Lineas_Abajo = LineaPivote2
        FileClose()
        For x = 1 To Size_LineNew
            LineaPivote1 = LineaPivote1 & LineNew(x - 1) & vbCrLf
        Next

        Lineas = Lineas_Arriba & vbCrLf & LineaPivote1 & Lineas_Abajo
        ' The result is written to the path FileConfig returns, after the read handle has been
        ' closed above.
        Dim NewDatosEdit As New IO.StreamWriter(FileConfig, False)
        NewDatosEdit.Write(Lineas)
        NewDatosEdit.Close()

        Return True
Err:
        ' The file opened above is closed, so a later open of it works.
        FileClose()
        Return False
    End Function


    Public Function EditFileConfig(ByVal ClaveO As String, ByVal ClaveCan As String, ByVal ClaveSuc As String, ByVal OUser As String, ByVal OClave As String,
                                    ByVal ODataBase As String, ByVal DirFox As String, ByVal Usuarios As String(,)) As Boolean
        Dim Lineas As String = ""
        On Error GoTo Err

        Dim NewDatosEdit As New IO.StreamWriter(FileConfig, False)
        NewDatosEdit.Write(Lineas)
        NewDatosEdit.Close()
        Return True
Err:
        Return False
    End Function

End Module
