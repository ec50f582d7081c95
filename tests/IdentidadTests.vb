Imports System.Net.NetworkInformation
Imports System.Security.Cryptography

''' <summary>The machine's identity as Inicio reads it: the hardware id and the MAC addresses.</summary>
Public Class IdentidadTests
    <Fact>
    Public Sub GetHardwareIdEsElSha256EstableDeEstaMaquina()
        Dim id As String = Inicio.GetHardwareId()

        ' Sixty-four uppercase hex digits are the 32 bytes of a SHA-256 digest, and the second
        ' call checks that reading the machine again gives the same id.
        Assert.Matches("^[0-9A-F]{64}$", id)
        Assert.Equal(id, Inicio.GetHardwareId())
        Using sha As SHA256 = SHA256.Create()
            ' BitConverter writes dash-separated uppercase byte pairs, so removing the dashes
            ' gives the id's shape.
            Dim sinDatos = BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes("N/A|N/A|N/A"))).Replace("-", "")
            Assert.NotEqual(sinDatos, id)
        End Using
    End Sub

    <Fact>
    Public Sub LasMacSonLasDeLosAdaptadoresActivos()
        Dim activos = NetworkInterface.GetAllNetworkInterfaces().Where(
            Function(n) n.OperationalStatus = OperationalStatus.Up AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Loopback)

        Dim macs As List(Of String) = Inicio.GetMacAddresses()

        ' Order matters: the MACs must match the up, non-loopback adapters in the order the system
        ' lists them.
        Assert.Equal(activos.Select(Function(n) n.GetPhysicalAddress().ToString()), macs)
        Assert.Equal(If(macs.FirstOrDefault(), "No se encontro MAC"), Inicio.GetFirstMacAddress())
    End Sub
End Class
