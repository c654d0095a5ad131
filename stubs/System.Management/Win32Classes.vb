' Stand-in for WMI's Win32 classes: answers the ones CoreClasses queries from this machine's
' real data (/etc/os-release, /proc, /sys, the network interfaces and the current culture).
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Friend Module Win32Classes

    Public Function Instances(ByVal className As String) As List(Of ManagementObject)
        Select Case className.ToLowerInvariant
            Case "win32_operatingsystem" : Return OperatingSystem()
            Case "win32_processor" : Return Processors()
            Case "win32_videocontroller" : Return VideoControllers()
            Case "win32_networkadapterconfiguration" : Return NetworkAdapters()
            Case "win32_logicaldisk" : Return LogicalDisks()
            Case Else : Throw New ManagementException("Invalid class " & className)
        End Select
    End Function

    Private Function NewObject(ByVal ParamArray nameValues() As Object) As ManagementObject
        Dim mo As New ManagementObject
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            mo.Properties(CStr(nameValues(i))) = nameValues(i + 1)
        Next
        Return mo
    End Function

    ' The value after "name" and the separator on the first line of a file that starts with name.
    Private Function FieldOf(ByVal file As String, ByVal name As String, ByVal separator As Char) As String
        If Not IO.File.Exists(file) Then Return String.Empty
        For Each line As String In IO.File.ReadAllLines(file)
            If line.StartsWith(name) AndAlso line.Contains(separator) Then
                Return line.Substring(line.IndexOf(separator) + 1).Trim.Trim(""""c)
            End If
        Next
        Return String.Empty
    End Function

    Private Function OperatingSystem() As List(Of ManagementObject)
        Dim memory As String = FieldOf("/proc/meminfo", "MemTotal", ":"c).Replace("kB", String.Empty).Trim
        Dim serial As String = String.Empty
        If File.Exists("/etc/machine-id") Then serial = File.ReadAllText("/etc/machine-id").Trim
        ' SerialNumber here is /etc/machine-id and OSLanguage is the current culture's LCID,
        ' whereas WMI gives the Windows product ID and the installed system language.
        Return New List(Of ManagementObject) From {NewObject(
            "Caption", FieldOf("/etc/os-release", "PRETTY_NAME", "="c),
            "TotalVisibleMemorySize", CULng(memory),
            "OSLanguage", CUInt(Globalization.CultureInfo.CurrentCulture.LCID),
            "SerialNumber", serial)}
    End Function

    Private Function Processors() As List(Of ManagementObject)
        Dim speed As String = FieldOf("/proc/cpuinfo", "cpu MHz", ":"c)
        ' This gives a single object with the current "cpu MHz" of the first processor listed,
        ' whereas WMI gives one object per processor with its maximum speed.
        Return New List(Of ManagementObject) From {NewObject(
            "Caption", FieldOf("/proc/cpuinfo", "model name", ":"c),
            "MaxClockSpeed", If(speed = String.Empty, 0UI, CUInt(Math.Round(Val(speed)))))}
    End Function

    ' One per graphics card that the kernel lists; none where the machine has none.
    Private Function VideoControllers() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        If Directory.Exists("/sys/class/drm") Then
            For Each card As String In Directory.GetDirectories("/sys/class/drm", "card*")
                Dim name As String = Path.GetFileName(card)
                If Not name.Contains("-") Then result.Add(NewObject("Caption", FieldOf(card & "/device/uevent", "DRIVER", "="c) & " " & name))
            Next
        End If
        Return result
    End Function

    ' One per network interface other than loopback, as Windows lists its adapters.
    Private Function NetworkAdapters() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
            Dim addresses As New List(Of String), masks As New List(Of String)
            For Each unicast As UnicastIPAddressInformation In nic.GetIPProperties.UnicastAddresses
                ' Only IPv4 addresses and masks are kept, whereas WMI's IPAddress and IPSubnet
                ' list IPv6 entries as well.
                If unicast.Address.AddressFamily = AddressFamily.InterNetwork Then
                    addresses.Add(unicast.Address.ToString)
                    masks.Add(unicast.IPv4Mask.ToString)
                End If
            Next
            Dim mac() As Byte = nic.GetPhysicalAddress.GetAddressBytes
            Dim enabled As Boolean = addresses.Count > 0 AndAlso nic.OperationalStatus <> OperationalStatus.Down
            result.Add(NewObject(
                "IPEnabled", enabled,
                "MacAddress", If(mac.Length = 0, Nothing, BitConverter.ToString(mac).Replace("-", ":")),
                "IPAddress", If(enabled, addresses.ToArray, Nothing),
                "IPSubnet", If(enabled, masks.ToArray, Nothing)))
        Next
        Return result
    End Function

    ' One per mount point; the serial number is the mount's device number as eight hex digits.
    Private Function LogicalDisks() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        For Each line As String In File.ReadAllLines("/proc/self/mountinfo")
            Dim fields() As String = line.Split(" "c)
            Dim device() As String = fields(2).Split(":"c)
            ' DeviceID is a mount point such as "/" and the serial is built from the device's
            ' major and minor numbers, whereas WMI gives drive letters such as "C:" and the
            ' volume's own serial.
            result.Add(NewObject(
                "DeviceID", fields(4),
                "VolumeSerialNumber", CInt(device(0)).ToString("X4") & CInt(device(1)).ToString("X4")))
        Next
        Return result
    End Function
End Module

Public Class ManagementException
    Inherits SystemException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
