' Stand-in for System.Management (WMI), which Mono does not implement: only what GetMac calls,
' answering Win32_NetworkAdapterConfiguration from System.Net.NetworkInformation.
Imports System.Net.NetworkInformation

Public Class ManagementClass

    Public Sub New(ByVal path As String)
        If path <> "Win32_NetworkAdapterConfiguration" Then Throw New NotSupportedException(path)
    End Sub

    ' 每个有物理地址的网卡一个实例，回环除外
    Public Function GetInstances() As List(Of ManagementObject)
        Dim list As New List(Of ManagementObject)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            Dim mac() As Byte = nic.GetPhysicalAddress.GetAddressBytes
            If nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback And mac.Length > 0 Then
                Dim obj As New ManagementObject
                ' IPEnabled here means the adapter is up and has a unicast address; WMI instead
                ' reports whether TCP/IP is bound and enabled on the adapter.
                obj.Properties("IPEnabled") = New PropertyData(nic.OperationalStatus = OperationalStatus.Up And nic.GetIPProperties.UnicastAddresses.Count > 0)
                obj.Properties("MACAddress") = New PropertyData(String.Join(":", Array.ConvertAll(mac, Function(b) b.ToString("X2"))))
                list.Add(obj)
            End If
        Next
        Return list
    End Function

End Class

Public Class ManagementObject

    Public Properties As New Dictionary(Of String, PropertyData)

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return Properties(name).Value
        End Get
    End Property

End Class

Public Class PropertyData

    Public ReadOnly Value As Object

    Public Sub New(ByVal value As Object)
        Me.Value = value
    End Sub

End Class
