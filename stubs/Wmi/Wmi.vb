' Stand-in for WMI, which Mono can't serve: the System.Management members and the GetObject("winmgmts:")
' object that 005 MonitorService's InformacionSistema uses, compiled into MonitorService. The values are
' read from this machine: /proc/cpuinfo, /proc/meminfo, /proc/stat, /proc/sys/kernel, /etc/os-release and
' /sys/class/dmi/id.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq

Namespace Global.System.Management
    Public Class SelectQuery
        Public ReadOnly ClassName As String

        Public Sub New(ByVal ClassName As String)
            Me.ClassName = ClassName
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Clase As String

        Public Sub New(ByVal Consulta As SelectQuery)
            Clase = Consulta.ClassName
        End Sub

        ''' <summary>A query of the form "SELECT * FROM Clase".</summary>
        Public Sub New(ByVal Consulta As String)
            ' Everything after FROM is taken as the class name, so a query with a WHERE clause or
            ' a trailing condition matches no class here and gives no objects, whereas
            ' System.Management filters the class's instances.
            Clase = Consulta.Substring(Consulta.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) + 6).Trim()
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return New ManagementObjectCollection(Clase)
        End Function
    End Class

    Public Class ManagementClass
        Private ReadOnly Clase As String

        Public Sub New(ByVal Clase As String)
            Me.Clase = Clase
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectCollection(Clase)
        End Function
    End Class

    ''' <summary>What GetObject("winmgmts:") gives.</summary>
    Public Class SWbemServices
        Public Function InstancesOf(ByVal Clase As String) As ManagementObjectCollection
            Return New ManagementObjectCollection(Clase)
        End Function
    End Class

    Public Class PropertyData
        Public ReadOnly Value As Object

        Public Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly Valores As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal ParamArray NombresYValores() As Object)
            For I As Integer = 0 To NombresYValores.Length - 1 Step 2
                Valores(CStr(NombresYValores(I))) = NombresYValores(I + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal Nombre As String) As Object
            Get
                ' A property name the object lacks throws KeyNotFoundException here, where
                ' System.Management throws ManagementException.
                Return Valores(Nombre)
            End Get
        End Property

        Public ReadOnly Property Properties(ByVal Nombre As String) As PropertyData
            Get
                Return New PropertyData(Valores(Nombre))
            End Get
        End Property

        ''' <summary>
        ''' A member found only in this stub; in System.Management, LoadPercentage is read through
        ''' the indexer or Properties.
        ''' </summary>
        Public ReadOnly Property LoadPercentage As Object
            Get
                Return Valores("LoadPercentage")
            End Get
        End Property
    End Class

    ''' <summary>The instances of Win32_Processor (one per physical processor), Win32_ComputerSystem, Win32_BIOS or Win32_OperatingSystem.</summary>
    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly Objetos As New List(Of ManagementObject)

        ''' <summary>
        ''' A class name other than the four handled below gives an empty collection here, while WMI
        ''' reports an invalid class.
        ''' </summary>
        Friend Sub New(ByVal Clase As String)
            If Clase.Equals("Win32_Processor", StringComparison.OrdinalIgnoreCase) Then
                Dim Carga As Integer = CargaCpu()
                For Each Procesador In Lee("/proc/cpuinfo").Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Campos).GroupBy(Function(c) Dato(c, "physical id")).Select(Function(g) g.First())
                    Dim Familia As String = Dato(Procesador, "cpu family"), Modelo As String = Dato(Procesador, "model"), Paso As String = Dato(Procesador, "stepping")
                    Objetos.Add(New ManagementObject("Caption", If(Not Environment.Is64BitOperatingSystem, "x86", If(Dato(Procesador, "vendor_id") = "AuthenticAMD", "AMD64", "Intel64")) & " Family " & Familia & " Model " & Modelo & " Stepping " & Paso,
                                                     "Version", "Model " & Modelo & ", Stepping " & Paso, "Name", Dato(Procesador, "model name"),
                                                     "Manufacturer", Dato(Procesador, "vendor_id"), "ProcessorId", CInt(Val(Familia)).ToString("X4") & CInt(Val(Modelo)).ToString("X4") & CInt(Val(Paso)).ToString("X4"),
                                                     "LoadPercentage", Carga))
                Next
            ElseIf Clase.Equals("Win32_ComputerSystem", StringComparison.OrdinalIgnoreCase) Then
                Objetos.Add(New ManagementObject("Manufacturer", Lee("/sys/class/dmi/id/sys_vendor").Trim(), "Model", Lee("/sys/class/dmi/id/product_name").Trim(),
                                                 "SystemType", If(Environment.Is64BitOperatingSystem, "x64-based PC", "X86-based PC"),
                                                 "TotalPhysicalMemory", CULng(Val(Dato(Campos(Lee("/proc/meminfo")), "MemTotal"))) * 1024UL))
            ElseIf Clase.Equals("Win32_BIOS", StringComparison.OrdinalIgnoreCase) Then
                Objetos.Add(New ManagementObject("Version", Lee("/sys/class/dmi/id/bios_version").Trim()))
            ElseIf Clase.Equals("Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then
                Dim Sistema As Dictionary(Of String, String) = Campos(Lee("/etc/os-release").Replace("="c, ":"c).Replace("""", ""))
                Objetos.Add(New ManagementObject("Name", Dato(Sistema, "PRETTY_NAME"), "Version", Lee("/proc/sys/kernel/osrelease").Trim(), "Manufacturer", Dato(Sistema, "NAME")))
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Objetos.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Objetos.GetEnumerator()
        End Function

        Private Shared Function Lee(ByVal Ruta As String) As String
            Return If(File.Exists(Ruta), File.ReadAllText(Ruta), "")
        End Function

        Private Shared Function Campos(ByVal Texto As String) As Dictionary(Of String, String)
            Dim Resultado As New Dictionary(Of String, String)
            For Each Linea As String In Texto.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains(":"))
                Resultado(Linea.Substring(0, Linea.IndexOf(":"c)).Trim()) = Linea.Substring(Linea.IndexOf(":"c) + 1).Trim()
            Next
            Return Resultado
        End Function

        Private Shared Function Dato(ByVal Valores As Dictionary(Of String, String), ByVal Nombre As String) As String
            Return If(Valores.ContainsKey(Nombre), Valores(Nombre), "")
        End Function

        ''' <summary>The busy share of all processors over a fifth of a second, from /proc/stat.</summary>
        Private Shared Function CargaCpu() As Integer
            Dim Antes() As Long = Tiempos(), Ahora() As Long
            Threading.Thread.Sleep(200)
            Ahora = Tiempos()
            Dim Total As Long = Ahora.Sum() - Antes.Sum(), Libre As Long = Ahora(3) + Ahora(4) - Antes(3) - Antes(4)
            Return If(Total <= 0, 0, CInt(100 * (Total - Libre) \ Total))
        End Function

        Private Shared Function Tiempos() As Long()
            Return Lee("/proc/stat").Split({vbLf}, StringSplitOptions.None)(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Skip(1).Select(Function(v) CLng(v)).ToArray()
        End Function
    End Class
End Namespace

''' <summary>GetObject("winmgmts:") gives the stand-in; any other moniker goes to the runtime's GetObject.</summary>
Module MonikerWmi
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName = "winmgmts:" Then
            Return New Global.System.Management.SWbemServices
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function
End Module
