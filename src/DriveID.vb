Imports System.Management

Public NotInheritable Class DriveID
    ''' <summary>
    ''' The volume serial number of the drive with this root, such as "C:\", or "" when no disk has it.
    ''' </summary>
    Public Shared Function getDriveSerial(ByVal drivename As String) As String
        Dim deviceID As String = drivename.TrimEnd("\"c)
        For Each disk As ManagementObject In New ManagementClass("Win32_LogicalDisk").GetInstances
            If String.Equals(CStr(disk("DeviceID")), deviceID, StringComparison.OrdinalIgnoreCase) Then
                Return CStr(disk("VolumeSerialNumber"))
            End If
        Next
        Return String.Empty
    End Function
End Class
