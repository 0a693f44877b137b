''' <summary>
''' Provides file and path helpers built on the Visual Basic runtime and System.IO. Text files are
''' read whole into a CRLF-joined string, which RecortaTXT strips of one trailing line break and of
''' outer spaces. CreaArchivo uses that reader to keep existing content when it appends. Path
''' splitting uses "/" for paths beginning with "ftp" and "\" otherwise. DirectorioHost gives the
''' part before the last separator, which the file-name helpers use as the place to start looking
''' for a dot, and CarpetaHost gives the last segment, which CopiarCarpeta uses to name folders and
''' files at the destination.
''' </summary>
Module Archivos
    ''' <summary>
    ''' Returns "" for any failure, including a missing file, so callers such as CreaArchivo can
    ''' treat "" as no previous content. Line endings of any kind come back as CRLF.
    ''' </summary>
    Public Function AbrirFileTxt(ByVal Ruta As String) As String
        Dim TextoResp As String = ""
        Dim Linea As String = ""
        Dim DamList As New ArrayList
        Try
            Dim file As New IO.StreamReader(Ruta)
            ' Reading stops at the first Nothing from ReadLine, which marks the end of the stream;
            ' an empty line comes back as "" and is kept.
            Do
                Linea = file.ReadLine
                If Not Linea Is Nothing Then
                    DamList.Add(Linea)
                End If
            Loop Until Linea Is Nothing
            file.Close()

            For Each Linea In DamList
                TextoResp &= Linea & vbCrLf
            Next
            ' Each line was given a CRLF above; RecortaTXT removes the last one and any outer
            ' spaces, so the lines "a" and "b" give "a" & vbCrLf & "b".
            TextoResp = RecortaTXT(TextoResp)
        Catch ex As Exception
            Return ""
        End Try
        Return TextoResp
    End Function

    Public Function CreaArchivo(ByVal RutaArchivo As String, ByVal Contenido As String, ByVal AñadirLinea As Boolean) As Boolean
        ' The old content is read before the StreamWriter below opens with append False, because
        ' that open truncates the file; swapping the two steps would lose it.
        Dim ctx As String = AbrirFileTxt(RutaArchivo)
        ctx = RecortaTXT(ctx)

        Dim actFile As New IO.StreamWriter(RutaArchivo, False)

        ' With no earlier content no leading line break is added, so appending "x" to an empty or
        ' missing file gives just "x".
        If ctx <> "" Then
            ctx &= vbCrLf & Contenido
        Else
            ctx = Contenido
        End If
        ctx = Trim(ctx)
        ' When AñadirLinea is False the previous content is dropped and Contenido is written as
        ' given, without trimming.
        If AñadirLinea Then
            actFile.Write(ctx)
        Else
            actFile.Write(Contenido)
        End If

        actFile.Close()
        Return True
    End Function

    ''' <summary>
    ''' Returns the file name with everything from its first dot onward. Worked: "C:\dir\a.b.txt"
    ''' gives DirTemp "C:\dir" (length 6), the first dot from position 6 is at 9, Punto is ".b.txt",
    ''' the backward search stops at the "\" at 7, FName becomes "a", and the result is "a.b.txt".
    ''' </summary>
    Public Function FileNameExt(ByVal DirFile As String) As String
        Dim Punto As String = ""
        Dim Letra As String
        Dim FName As String = ""

        Dim DirTemp As String
        Dim xj As Integer
        DirTemp = DirectorioHost(DirFile)

        Dim Usar As String = "\"
        If Mid(DirFile, 1, 3) = "ftp" Then
            Usar = "/"
        Else
            Usar = "\"
        End If

        ' Starting at Len(DirTemp) skips dots in folder names, since that position is the last
        ' character before the final separator.
        For xi = Len(DirTemp) To Len(DirFile)
            If Mid(DirFile, xi, 1) = "." Then
                Punto = Mid(DirFile, xi, Len(DirFile) - xi + 1)
                ' Walks back from the dot to the nearest separator; if none is found xj ends at 0
                ' and the name starts at position 1.
                For xj = xi To 0 Step -1
                    If xj = 0 Then
                        Exit For
                    End If
                    Letra = Mid(DirFile, xj, 1)
                    If Letra = Usar Then
                        Exit For
                    End If
                Next
                FName = Mid(DirFile, xj + 1, Len(DirFile) - xj)
                ' Cutting Len(Punto) characters off the tail leaves only the part before the dot.
                FName = Mid(FName, 1, Len(FName) - Len(Punto))
                Return FName & Punto
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Same search as FileNameExt but returns only the part before the first dot, so
    ''' "C:\dir\a.b.txt" gives "a".
    ''' </summary>
    Public Function FileName(ByVal DirFile As String) As String
        Dim Punto As String = ""
        Dim Letra As String
        Dim FName As String = ""

        Dim DirTemp As String
        Dim xj As Integer
        DirTemp = DirectorioHost(DirFile)

        Dim Usar As String = "\"
        If Mid(DirFile, 1, 3) = "ftp" Then
            Usar = "/"
        Else
            Usar = "\"
        End If

        For xi = Len(DirTemp) To Len(DirFile)
            If Mid(DirFile, xi, 1) = "." Then
                Punto = Mid(DirFile, xi, Len(DirFile) - xi + 1)
                For xj = xi To 0 Step -1
                    If xj = 0 Then
                        Exit For
                    End If
                    Letra = Mid(DirFile, xj, 1)
                    If Letra = Usar Then
                        Exit For
                    End If
                Next
                FName = Mid(DirFile, xj + 1, Len(DirFile) - xj)
                FName = Mid(FName, 1, Len(FName) - Len(Punto))
                Return FName
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Unlike FileNameExt this finds the last dot of the name, so "C:\dir\a.b.txt" gives ".txt";
    ''' reaching a separator or the start first returns "".
    ''' </summary>
    Public Function FileExt(ByVal DirFile As String) As String
        Dim Punto As String = ""
        Dim Letra As String
        Dim FName As String = ""

        Dim DirTemp As String
        Dim xj As Integer
        DirTemp = DirectorioHost(DirFile)

        Dim Usar As String = "\"
        If Mid(DirFile, 1, 3) = "ftp" Then
            Usar = "/"
        Else
            Usar = "\"
        End If

        ' This runs backwards. The loop adds 1 and the body subtracts 2, so xi falls by one per
        ' pass until it drops below 1 or reaches a separator. The last dot in the file name is the
        ' one returned.
        For xi = Len(DirFile) To Len(DirFile)
            If xi < 1 OrElse Mid(DirFile, xi, 1) = Usar Then
                Exit For
            End If
            If Mid(DirFile, xi, 1) = "." Then
                Punto = Mid(DirFile, xi, Len(DirFile) - xi + 1)
                For xj = xi To 0 Step -1
                    If xj = 0 Then
                        Exit For
                    End If
                    Letra = Mid(DirFile, xj, 1)
                    If Letra = Usar Then
                        Exit For
                    End If
                Next
                FName = Mid(DirFile, xj + 1, Len(DirFile) - xj)
                FName = Mid(FName, 1, Len(FName) - Len(Punto))
                Return Punto
            End If
            xi = xi - 2
        Next
        Return ""
    End Function


    Public Function DirectorioHost(ByVal DirFile As String) As String
        Dim Usar As String = "\"
        Dim Dir As String = ""

        If Mid(DirFile, 1, 3) = "ftp" Then
            Usar = "/"
        Else
            Usar = "\"
        End If

        Dim RESP As Integer
        Dim DIR2() As String
        DIR2 = Split(DirFile, Usar)

        For RESP = 0 To DIR2.Count - 2
            Dir = Dir & "" & DIR2(RESP) & "" & Usar
        Next

        Dir = Mid(Dir, 1, Len(Dir) - 1)
        Return Dir
    End Function
    ''' <summary>
    ''' Returns the last segment, trimmed; a path ending in its separator gives "" because Split
    ''' leaves an empty last element.
    ''' </summary>
    Public Function CarpetaHost(ByVal Directorio As String) As String
        Dim DIR2() As String
        Dim Usar As String
        If Mid(Directorio, 1, 3) = "ftp" Then
            Usar = "/"
        Else
            Usar = "\"
        End If

        DIR2 = Split(Directorio, Usar)
        Return Trim(DIR2(DIR2.Count - 1))

    End Function
    Public Function Count(ByVal Lista() As String) As Integer
        Return Lista.Count
    End Function

    ''' <summary>
    ''' Recreates the source folder by name under DirectorioDestino, copies the files of each direct
    ''' subfolder into a matching subfolder, then copies the source's own files. Folders deeper than
    ''' one level below the source are not listed. Any exception returns False and leaves what was
    ''' already copied in place.
    ''' </summary>
    Public Function CopiarCarpeta(ByVal Directorio As String, ByVal DirectorioDestino As String, ByVal SoloContenido As Boolean, ByVal ReemplazarTodo As Boolean) As Boolean
        Dim Carpetas() As String
        Dim Archivos() As String
        Try
            ' MkDir is only called for folders not already there, so copying into an existing
            ' destination tree goes on to the files.
            If Not IO.Directory.Exists(DirectorioDestino & "\" & CarpetaHost(Directorio)) Then
                MkDir(DirectorioDestino & "\" & CarpetaHost(Directorio))
            End If

            Carpetas = ListCarpetas(Directorio)
            For xi = 0 To Carpetas.Count - 1
                If Not IO.Directory.Exists(DirectorioDestino & "\" & CarpetaHost(Directorio) & "\" & CarpetaHost(Carpetas(xi))) Then
                    MkDir(DirectorioDestino & "\" & CarpetaHost(Directorio) & "\" & CarpetaHost(Carpetas(xi)))
                End If

                Archivos = ListArchivos(Carpetas(xi))
                For xj = 0 To Archivos.Count - 1
                    ' The target file name is CarpetaHost of the source file, its name without
                    ' folders.
                    FileCopy(Archivos(xj), DirectorioDestino & "\" & CarpetaHost(Directorio) & "\" & CarpetaHost(Carpetas(xi)) & "\" & CarpetaHost(Archivos(xj)))
                Next
            Next

            Archivos = ListArchivos(Directorio)
            For xi = 0 To Archivos.Count - 1
                FileCopy(Archivos(xi), DirectorioDestino & "\" & CarpetaHost(Directorio) & "\" & CarpetaHost(Archivos(xi)))
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub Condicion(ByVal Var1 As VariantType, ByVal condicion As String, ByVal Var2 As VariantType)
        ' Only "=" is handled; any other operator string does nothing.
        Select Case condicion
            Case "="
                If Var1 = Var2 Then
                    MsgBox("¿" & Var1 & "=" & Var2 & "?")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Every "=" found redoes the split, so the last one wins: "a = b = c" shows "a = b", 7 and
    ''' "c". With no "=", Igual stays 0 and both parts stay "".
    ''' </summary>
    Private Sub Asignar(ByVal Linea As String)
        Dim Igual As Integer = 0
        Dim Var1 As String = ""
        Dim Var2 As String = ""
        For xi = 1 To Len(Linea)
            If Mid(Linea, xi, 1) = "=" Then
                Igual = xi
                Var1 = Trim(Mid(Linea, 1, Igual - 1))
                Var2 = Trim(Mid(Linea, Igual + 1, Len(Linea) - Igual))
            End If
        Next
        MsgBox(Var1)
        MsgBox(Igual)
        MsgBox(Var2)
    End Sub

    ''' <summary>
    ''' These list helpers declare no return type, so they hand back the String array as Object;
    ''' CopiarCarpeta assigns the result straight to String() variables.
    ''' </summary>
    Public Function ListUnidades()
        Dim Lista As String() = IO.Directory.GetLogicalDrives()
        Return Lista
    End Function
    Public Function ListCarpetas(ByVal Unidad_o_Carpeta As String)
        Dim Lista As String() = IO.Directory.GetDirectories(Unidad_o_Carpeta)
        Return Lista
    End Function
    Public Function ListArchivos(ByVal Carpeta As String)
        Dim Lista As String() = IO.Directory.GetFiles(Carpeta)
        Return Lista
    End Function

    ''' <summary>
    ''' Removes at most one trailing line break (CRLF, or a lone CR or LF), then outer spaces. Trim
    ''' removes spaces only, so "a" &amp; vbCrLf &amp; vbCrLf becomes "a" &amp; vbCrLf.
    ''' </summary>
    Public Function RecortaTXT(ByVal Texto As String, Optional ByVal Espacios As Boolean = True, Optional ByVal SaltoLinea As Boolean = True) As String
        If Texto = "" Then
            Return ""
        End If
        If SaltoLinea = True Then
            Try
                ' For a one-character text the start position is 0, which Mid rejects; the empty
                ' Catch then leaves the text as it is.
                If Mid(Texto, Len(Texto) - 1, 2) = vbCrLf Then
                    Texto = Mid(Texto, 1, Len(Texto) - 2)
                Else
                    If Mid(Texto, Len(Texto), 1) = vbCr Then
                        Texto = Mid(Texto, 1, Len(Texto) - 1)
                    ElseIf Mid(Texto, Len(Texto), 1) = vbLf Then
                        Texto = Mid(Texto, 1, Len(Texto) - 1)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        If Espacios = True Then
            Texto = Trim(Texto)
        End If
        Return Texto
    End Function
End Module
