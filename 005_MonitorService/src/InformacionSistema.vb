' Reads hardware and operating-system details through WMI and returns them as Spanish-labelled
' report text, a processor identifier, or an average processor load. Each function runs its own
' queries and keeps no shared state, so they can be called in any order. The report functions
' build a string line by line, and each block ends with a blank line.
Imports Ionic.Zip
Module InformacionSistema
    Public Function INFO_CPU() As String
        Dim textinfo As String
        Dim mc As System.Management.ManagementObject
        Dim mos As System.Management.ManagementObjectSearcher
        Dim selectQuery As New System.Management.SelectQuery("Win32_processor")
        ' Recuperar el proceso de CPU existente 
        mos = New System.Management.ManagementObjectSearcher(selectQuery)
        textinfo = ""
        For Each mc In mos.Get()
            ' Lets pending window messages run while the WMI results are walked.
            Application.DoEvents()
            ' Plain assignment restarts the text on every processor instance, so only the last
            ' pass remains; the BIOS and OS queries below run inside each pass.
            textinfo = "Información del Procesador" & vbNewLine
            textinfo = textinfo & "Procesador: " & mc("caption").ToString & vbNewLine & vbNewLine
            ' The BIOS and the system have their own classes; a value left empty reads as "".
            textinfo = textinfo & "Información del Bios" & vbNewLine
            For Each bios As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_BIOS").Get()
                textinfo = textinfo & "versión del Bios : " & bios("version") & vbNewLine & vbNewLine
            Next
            textinfo = textinfo & "Información del SO" & vbNewLine
            For Each so As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem").Get()
                textinfo = textinfo & "Nombre: " & so("name") & vbNewLine
                textinfo = textinfo & "Versión: " & so("version") & vbNewLine
                textinfo = textinfo & "Manufacturer: " & so("manufacturer") & vbNewLine & vbNewLine
            Next
        Next
        Return textinfo
    End Function
    Public Function GetProcessorId() As String
        Dim mc As New System.Management.ManagementClass("Win32_Processor")
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
        Dim Info As String = String.Empty
        For Each mo As System.Management.ManagementObject In moc
            ' Overwritten on each iteration, so the last processor's ID is returned, or an empty
            ' string when none are found.
            Info = mo.Properties("ProcessorId").Value.ToString()
        Next
        Return Info
    End Function
    Public Function Sistema() As String
        Dim mc As System.Management.ManagementObject
        Dim mos As System.Management.ManagementObjectSearcher
        mos = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim texto As String = ""

        For Each mc In mos.Get()
            texto = texto & "Información del Sistema" & vbNewLine
            texto = texto & "Fabricado: " & mc("manufacturer").ToString & vbNewLine
            texto = texto & "Modelo: " & mc("model").ToString & vbNewLine
            texto = texto & "Tipo de sistema: " & mc("systemtype").ToString & vbNewLine
            ' Total physical memory is printed as WMI's raw byte count, with no unit conversion.
            texto = texto & "Memoria Total: " & mc("totalphysicalmemory").ToString & vbNewLine & vbNewLine
        Next
        Return texto
    End Function
    Function USO_CPU() As Integer
        Dim PercenProcTotal As Integer
        Dim objWMIService As Object
        Dim objProcess As Object
        Dim colItems As Object
        ' Late-bound COM access to WMI, so member names such as LoadPercentage are resolved only
        ' at run time.
        objWMIService = GetObject("winmgmts:")
        colItems = objWMIService.InstancesOf("Win32_Processor")
        For Each objProcess In colItems
            If colItems.Count > 1 Then
                PercenProcTotal = PercenProcTotal + objProcess.LoadPercentage
            Else
                PercenProcTotal = objProcess.LoadPercentage
            End If
        Next
        If colItems.Count > 1 Then
            ' Integer division of the summed loads: two processors at 30 and 45 give 75 \ 2 = 37.
            ' With one processor its value is used as is, and with none the result stays 0.
            PercenProcTotal = PercenProcTotal \ colItems.Count
            colItems = Nothing
            objProcess = Nothing
        End If
        Return PercenProcTotal
    End Function
End Module
