' Stands in for WMI (System.Management), which Mono does not implement on Linux: it answers the
' three classes that Inicio asks for from this machine's /proc and /sys. The project builds it in
' place of the framework's System.Management when it is not built on Windows.
Imports System.IO

Namespace Global.System.Management

    Public Class ManagementException
        Inherits Exception
    End Class

    Public Class SelectQuery
        Public ReadOnly Property ClassName As String

        Public Sub New(className As String)
            Me.ClassName = className
        End Sub
    End Class

    ''' <summary>One instance of a class; a property that it lacks reads as Nothing.</summary>
    Public Class ManagementObject
        Private ReadOnly nombre As String
        Private ReadOnly valor As String

        Friend Sub New(nombre As String, valor As String)
            Me.nombre = nombre
            Me.valor = valor
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return If(propertyName = nombre, valor, Nothing)
            End Get
        End Property
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly query As SelectQuery

        Public Sub New(query As SelectQuery)
            Me.query = query
        End Sub

        ''' <summary>The instances of the query's class; a source that is missing or unreadable gives none.</summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim instancias As New ManagementObjectCollection()
            Select Case query.ClassName
                Case "Win32_Processor"
                    Agregar(instancias, "ProcessorId", ProcesadorId())
                Case "Win32_BaseBoard"
                    Agregar(instancias, "SerialNumber", Leer("/sys/class/dmi/id/board_serial"))
                Case "Win32_DiskDrive"
                    If Directory.Exists("/sys/block") Then
                        For Each disco As String In Directory.GetFileSystemEntries("/sys/block").OrderBy(Function(d) d)
                            Dim nombre As String = Path.GetFileName(disco)
                            If Not {"loop", "ram", "zram"}.Any(Function(virtual) nombre.StartsWith(virtual)) Then
                                instancias.Add(New ManagementObject("SerialNumber", If(Leer(disco & "/device/serial"), Leer(disco & "/serial"))))
                            End If
                        Next
                    End If
            End Select
            Return instancias
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Sub Agregar(instancias As ManagementObjectCollection, nombre As String, valor As String)
            If valor IsNot Nothing Then instancias.Add(New ManagementObject(nombre, valor))
        End Sub

        ''' <summary>
        ''' The first processor of /proc/cpuinfo by vendor, family, model and stepping (x86) or by
        ''' implementer, variant, part and revision (Arm).
        ''' </summary>
        Private Shared Function ProcesadorId() As String
            Dim campos = If(Leer("/proc/cpuinfo"), "").Split(ChrW(10)).
                TakeWhile(Function(linea) linea.Trim() <> "").
                Where(Function(linea) linea.Contains(":")).
                ToLookup(Function(linea) linea.Split(":"c)(0).Trim(), Function(linea) linea.Substring(linea.IndexOf(":"c) + 1).Trim())
            Dim partes = {"vendor_id", "cpu family", "model", "stepping", "CPU implementer", "CPU variant", "CPU part", "CPU revision"}.
                Where(Function(clave) campos.Contains(clave)).Select(Function(clave) campos(clave).First()).ToList()
            Return If(partes.Count = 0, Nothing, String.Join(" ", partes))
        End Function

        ''' <summary>A file's text without surrounding blanks; Nothing when it is missing, unreadable or blank.</summary>
        Private Shared Function Leer(ruta As String) As String
            Try
                Dim texto As String = File.ReadAllText(ruta).Trim()
                Return If(texto = "", Nothing, texto)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
