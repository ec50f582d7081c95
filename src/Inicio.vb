Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSet

''' <summary>
''' Decides at startup whether this machine may open MainForm. Load fills the update, credits and
''' registration tables, builds a SHA-256 fingerprint of processor, board and disk ids through
''' GetHardwareId and GetWmiProperty, then scans the registration rows for it. A matching row is
''' checked against the newest update row and the build date in fecha_actualizacion_G, which can end
''' startup or open the installer link, while no match inserts registration and credits rows. Both
''' success paths set the shared Numero_Registro before showing MainForm. The MAC helpers turn
''' active non-loopback adapters into hex strings.
''' </summary>
Public Class Inicio
    Private Sub Inicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' All three tables are filled before any binding source is read, because the checks below
        ' read rows only through those binding sources.
        Me.ActualizacionesTableAdapter.Fill(Me.Zalvonor_mensajes_whatsappDataSet.Actualizaciones)
        Me.Creditos_DisponiblesTableAdapter.Fill(Me.Zalvonor_mensajes_whatsappDataSet.Creditos_Disponibles)
        Me.RegistroTableAdapter.Fill(Me.Zalvonor_mensajes_whatsappDataSet.Registro)
        RegistroBindingSource.MoveFirst()
        Dim id_equipo As String = GetHardwareId()
        If id_equipo = "" Then
            MsgBox("Imposible registrar el producto.", "Atencion")
            Me.Close()
            Exit Sub
        End If
        ' Walks the rows by moving RegistroBindingSource, since every check reads Current; x only
        ' counts steps.
        For x As Short = 0 To RegistroBindingSource.Count - 1
            If RegistroBindingSource.Current("numero_registro").ToString() = id_equipo Then
                ' Values pass through strings into Date and Boolean, so the stored text must parse
                ' under the current culture.
                Dim fecha_actualizacion As Date = RegistroBindingSource.Current("fecha_actualizacion").ToString()
                ' The last Actualizaciones row in fill order is taken as the newest release.
                ActualizacionesBindingSource.MoveLast()
                Dim fecha_actualizacion_BD As Date = ActualizacionesBindingSource.Current("fecha").ToString()
                Dim Paquete_OBLIGATORIO As Boolean = ActualizacionesBindingSource.Current("obligatorio").ToString()
                Dim actualizar_inicio As Boolean = RegistroBindingSource.Current("actualizar_inicio").ToString()
                ' With actualizar_inicio on, a build date older than the record's date ends
                ' startup; an equal or later one stamps the record with Now, reloads only this
                ' machine's row and rereads its date, so the release comparison below uses the new
                ' stamp.
                If actualizar_inicio = True And fecha_actualizacion_G < fecha_actualizacion Then
                    MessageBox.Show("Debes instalar la ultima version del software que descargaste.", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                    Exit Sub
                ElseIf actualizar_inicio = True And fecha_actualizacion_G >= fecha_actualizacion Then
                    'el software se habia vencido y se actualizo correctamente
                    RegistroTableAdapter.UpdateFecha_actualizacion(Now, False, id_equipo)
                    RegistroTableAdapter.FillByNumReg(Me.Zalvonor_mensajes_whatsappDataSet.Registro, id_equipo)
                    fecha_actualizacion = RegistroBindingSource.Current("fecha_actualizacion").ToString()
                End If
                ' Example: if the newest release is dated after the record and not mandatory, the
                ' user is asked; Cancel falls through to MainForm, OK flags the record and opens
                ' the installer link.
                If fecha_actualizacion_BD > fecha_actualizacion And Paquete_OBLIGATORIO = False Then
                    Dim opcion_actualizar As MsgBoxResult = MsgBox("Existe una nueva versión del software. Desea instalarla?", MsgBoxStyle.OkCancel, "Atencion")
                    If opcion_actualizar = MsgBoxResult.Ok Then
                        RegistroTableAdapter.UpdateQuery(True, id_equipo)
                        Process.Start("http://descargas.example/download/Envios%20Masivos%20Whatsapp.msi")
                        Me.Close()
                        Exit Sub
                    End If
                ElseIf fecha_actualizacion_BD > fecha_actualizacion And Paquete_OBLIGATORIO = True Then
                    ' The dialog result is not read, so a mandatory release always flags the
                    ' record and opens the link.
                    MsgBox("Debe instalar la nueva version del software.", MsgBoxStyle.OkCancel, "Atencion")
                    RegistroTableAdapter.UpdateQuery(True, id_equipo)
                    Process.Start("http://descargas.example/download/Envios%20Masivos%20Whatsapp.msi")
                    Me.Close()
                    Exit Sub
                End If
                Numero_Registro = RegistroBindingSource.Current("numero_registro").ToString()
                MainForm.Show()
                Me.Close()
                Exit Sub
            End If
            RegistroBindingSource.MoveNext()
        Next
        ' Reached only when no row matched: a registration row and a credits row are created with
        ' the fingerprint as key.
        RegistroTableAdapter.InsertQuery(id_equipo)
        Creditos_DisponiblesTableAdapter.InsertQuery(id_equipo)
        Numero_Registro = id_equipo
        MsgBox("Software registrado correctamente. Su numero de registro es: " & id_equipo)
        MainForm.Show()
        Me.Close()
    End Sub
    Public Shared Function GetMacAddresses() As List(Of String)
        Dim macAddresses As New List(Of String)()
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            ' Filtramos interfaces activas (sin loopback, sin inactivas)
            If nic.OperationalStatus = OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                ' Obtenemos la dirección física (MAC) en formato hexadecimal
                Dim macBytes As Byte() = nic.GetPhysicalAddress().GetAddressBytes()
                ' Six address bytes give twelve hex digits, so 00-1A-2B-3C-4D-5E becomes
                ' 001A2B3C4D5E.
                Dim macStr As String = BitConverter.ToString(macBytes).Replace("-", "") ' Ej: "00FFF5E8A9"
                macAddresses.Add(macStr)
            End If
        Next
        Return macAddresses
    End Function
    Public Shared Function GetFirstMacAddress() As String
        ' Devuelve solo la primera MAC válida
        Dim firstMac As Byte() = NetworkInterface.GetAllNetworkInterfaces().
        FirstOrDefault(Function(nic) nic.OperationalStatus = OperationalStatus.Up AndAlso
                           nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback)?.GetPhysicalAddress().GetAddressBytes()
        ' When no adapter is up and non-loopback, a fixed message is returned in place of an
        ' address.
        Return If(firstMac IsNot Nothing, BitConverter.ToString(firstMac).Replace("-", ""), "No se encontro MAC")
    End Function
    Public Shared Function GetHardwareId() As String
        ' Obtenemos identificadores del procesador, la placa base y el disco
        Dim processorId As String = GetWmiProperty("Win32_Processor", "ProcessorId", 0)
        Dim baseBoardId As String = GetWmiProperty("Win32_BaseBoard", "SerialNumber", 0)
        Dim diskId As String = GetWmiProperty("Win32_DiskDrive", "SerialNumber", 0)

        ' Combinamos y calculamos el hash
        Dim rawId As String = $"{processorId}|{baseBoardId}|{diskId}"
        Using hasher As SHA256 = System.Security.Cryptography.SHA256.Create()
            ' A part that WMI cannot supply arrives as N/A, so the string is always hashed.
            Dim hashBytes As Byte() = hasher.ComputeHash(Encoding.UTF8.GetBytes(rawId))
            Dim sb As New StringBuilder()
            For i As Integer = 0 To hashBytes.Length - 1
                sb.Append(hashBytes(i).ToString("x2"))
            Next
            ' The 32 hash bytes become 64 lowercase hex digits, then uppercase.
            Return sb.ToString().ToUpper()
        End Using
    End Function

    ''' <summary>
    ''' index picks the nth instance in enumeration order; if that instance's property is null, the
    ''' loop moves past it and the result is N/A.
    ''' </summary>
    Private Shared Function GetWmiProperty(wmiClass As String, propertyName As String, Optional index As Integer = 0) As String
        Try
            Dim query As New SelectQuery(wmiClass)
            Using searcher As New ManagementObjectSearcher(query)
                Dim collection As ManagementObjectCollection = searcher.Get()
                Dim currentIndex As Integer = 0

                For Each wmiObj As ManagementObject In collection
                    ' Obtenemos el objeto del índice especificado
                    If currentIndex = index AndAlso wmiObj(propertyName) IsNot Nothing Then
                        Return wmiObj(propertyName).ToString().Trim()
                    End If
                    currentIndex += 1
                Next
            End Using
        Catch ex As ManagementException
            ' Errors go only to the console, and the caller gets N/A.
            Console.WriteLine($"Error WMI ({wmiClass}.{propertyName}): {ex.Message}")
        Catch ex As Exception
            Console.WriteLine($"Error general ({wmiClass}.{propertyName}): {ex.Message}")
        End Try
        Return "N/A"
    End Function
End Class
