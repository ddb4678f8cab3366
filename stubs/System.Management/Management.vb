' Stand-in for WMI (System.Management): only what Funcion.GetMacAddress uses. It answers the query
' on Win32_NetworkAdapterConfiguration from this machine's real network interfaces: one
' ManagementObject for each adapter that is IP-enabled (up, with an IPv4 address, not loopback).
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly Propiedades As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal adaptador As NetworkInterface)
            Dim mac() As Byte = adaptador.GetPhysicalAddress().GetAddressBytes()
            Propiedades("MacAddress") = String.Join(":", mac.Select(Function(b) b.ToString("X2")))
        End Sub

        Default Public ReadOnly Property Item(ByVal nombre As String) As Object
            Get
                Dim valor As Object = Nothing
                ' An unknown property name gives Nothing here, where real WMI throws a
                ' ManagementException.
                Propiedades.TryGetValue(nombre, valor)
                Return valor
            End Get
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Consulta As String

        Public Sub New(ByVal queryString As String)
            Consulta = queryString
        End Sub

        Public Function [Get]() As IEnumerable(Of ManagementObject)
            ' Only the class name in the query is checked; any WHERE clause is ignored.
            If Consulta.IndexOf("Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New NotSupportedException(Consulta)
            End If
            Return NetworkInterface.GetAllNetworkInterfaces().
                Where(Function(n) n.OperationalStatus = OperationalStatus.Up AndAlso
                                  n.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso
                                  n.GetIPProperties().UnicastAddresses.Any(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork)).
                Select(Function(n) New ManagementObject(n)).ToList()
        End Function
    End Class

End Namespace
