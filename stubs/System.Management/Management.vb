' A stand-in for WMI (System.Management), which only Windows has. It holds only what Installer1
' calls and answers its three classes from this machine: Win32_PhysicalMedia (disk serials),
' Win32_NetworkAdapterConfiguration (network adapters) and Win32_OperatingSystem (/etc/machine-id).
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Linq
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace System.Management

    Public Class ObjectQuery
        Friend ReadOnly ClassName As String

        ''' <summary>
        ''' The whole text after FROM becomes the class name, so a WHERE clause would be kept in it
        ''' and never applied here, unlike WMI, which filters the instances by the query's
        ''' conditions.
        ''' </summary>
        Public Sub New(ByVal query As String)
            ' "SELECT * FROM Class": the class is the word after FROM.
            ClassName = query.Substring(query.ToUpperInvariant().LastIndexOf(" FROM ") + 6).Trim()
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal propertyName As String) As Object
            Get
                ' A property name that was never set throws KeyNotFoundException in this stub,
                ' unlike System.Management, where the indexer throws ManagementException (not
                ' found).
                Return properties(propertyName)
            End Get
            Set(ByVal value As Object)
                properties(propertyName) = value
            End Set
        End Property
    End Class

    Public Class ManagementObjectCollection
        Inherits Collection(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As ObjectQuery

        Public Sub New(ByVal query As ObjectQuery)
            Me.query = query
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return ManagementClass.Instances(query.ClassName)
        End Function
    End Class

    Public Class ManagementClass
        Private ReadOnly className As String

        Public Sub New(ByVal className As String)
            Me.className = className
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return Instances(className)
        End Function

        Friend Shared Function Instances(ByVal className As String) As ManagementObjectCollection
            Dim result As New ManagementObjectCollection
            Select Case className.ToLowerInvariant()
                Case "win32_physicalmedia"
                    For Each device As String In Directory.GetDirectories("/sys/block")
                        Dim serialFile As String = Path.Combine(device, "device", "serial")
                        Dim serial As String = If(File.Exists(serialFile), File.ReadAllText(serialFile).Trim(), String.Empty)
                        If serial <> String.Empty Then
                            Dim disk As New ManagementObject
                            disk("SerialNumber") = serial
                            result.Add(disk)
                        End If
                    Next
                Case "win32_networkadapterconfiguration"
                    For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                        Dim config As New ManagementObject
                        Dim mac() As Byte = adapter.GetPhysicalAddress().GetAddressBytes()
                        config("Description") = adapter.Description
                        config("IPEnabled") = adapter.OperationalStatus = OperationalStatus.Up AndAlso
                            adapter.GetIPProperties().UnicastAddresses.Any(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork)
                        ' WMI writes a MAC as six pairs of upper-case hex digits joined by ":".
                        config("MACAddress") = If(mac.Length = 0, Nothing, String.Join(":", mac.Select(Function(b) b.ToString("X2"))))
                        result.Add(config)
                    Next
                Case "win32_operatingsystem"
                    Dim os As New ManagementObject
                    os("SerialNumber") = File.ReadAllText("/etc/machine-id").Trim()
                    result.Add(os)
                Case Else
                    ' An unknown class throws ArgumentException in this stub, unlike
                    ' System.Management, which reports it with a ManagementException (invalid
                    ' class).
                    Throw New ArgumentException("Invalid class " & className)
            End Select
            Return result
        End Function
    End Class

End Namespace
