''' <summary>
''' Collects a snapshot of the machine once, when an instance is created. The constructor runs
''' GetComputerInfo, which gathers several things: operating system, processor, video controller and
''' network adapter details from WMI; the system drive's size and serial; the host's DNS addresses;
''' the CoreClasses assembly version; and an affiliate name from a text file beside the key file.
''' Each value goes into a private field and is exposed through a read-only property that passes it
''' through QuizHelpers.TrimWhitespace. Fields are assigned only in GetComputerInfo, so values never
''' refresh after construction. Most lookups fall back to an empty or default value on failure
''' rather than stopping the others.
''' </summary>
Public Class ActInfo

    Dim OSinfo As String = String.Empty
    Dim SystemMemory As Integer = 0
    Dim drivespace As String = String.Empty
    Dim lan As Integer = 0 'Actually language
    Dim mac_addresses() As String
    Dim videoInfo As String = String.Empty
    Dim os_serial As String = String.Empty
    Dim CPUspeed As Integer = 0 'Max CPU speed
    Dim CPU_Info As String = String.Empty
    Dim IPaddress As String = String.Empty
    ''' <summary>
    ''' Shared all-users data folder. It ends with a backslash so a file name can be appended
    ''' directly.
    ''' </summary>
    Public ReadOnly appData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\SpeechSurf\"
    Dim affiliateName As String = String.Empty
    Private stxVersion As String = String.Empty
    Private WindowsKey As String = String.Empty


    ''' <summary>
    ''' Stays Nothing if the network adapter query itself fails. It becomes an empty array if
    ''' reading the adapters fails partway through.
    ''' </summary>
    ReadOnly Property MacAddresses() As String()
        Get
            Return mac_addresses
        End Get
    End Property

    ReadOnly Property osserial() As String
        Get
            Return QuizHelpers.TrimWhitespace(os_serial)
        End Get
    End Property

    ReadOnly Property Language() As Int16
        Get
            Return QuizHelpers.TrimWhitespace(lan)
        End Get
    End Property

    ReadOnly Property UID() As String
        Get
            Return QuizHelpers.TrimWhitespace(os_serial)
        End Get
    End Property

    ReadOnly Property IP() As String
        Get
            Return QuizHelpers.TrimWhitespace(IPaddress)
        End Get
    End Property

    ReadOnly Property HDD() As String
        Get
            Return QuizHelpers.TrimWhitespace(drivespace)
        End Get
    End Property

    ReadOnly Property RAM() As Integer
        Get
            Return QuizHelpers.TrimWhitespace(SystemMemory)
        End Get
    End Property

    ReadOnly Property CPU() As String
        Get
            Return QuizHelpers.TrimWhitespace(CPU_Info)
        End Get
    End Property

    ReadOnly Property Video() As String
        Get
            Return QuizHelpers.TrimWhitespace(videoInfo)
        End Get
    End Property

    ReadOnly Property OS() As String
        Get
            Return QuizHelpers.TrimWhitespace(OSinfo)
        End Get
    End Property

    ''' <summary>
    ''' Returns the integer field as text, which is "0" when MaxClockSpeed could not be read.
    ''' </summary>
    ReadOnly Property CPUmaxSpeed() As String
        Get
            Return QuizHelpers.TrimWhitespace(CPUspeed)
        End Get
    End Property

    ReadOnly Property CurrentVersionSTX() As String
        Get
            Return QuizHelpers.TrimWhitespace(stxVersion)
        End Get
    End Property

    ReadOnly Property Affiliate() As String
        Get
            Return QuizHelpers.TrimWhitespace(affiliateName)
        End Get
    End Property

    ReadOnly Property WindowsProductID
        Get
            Return QuizHelpers.TrimWhitespace(WindowsKey)
        End Get
    End Property

    Sub New()


        GetComputerInfo()
    End Sub
    ''' <summary>
    ''' Runs each lookup in its own Try so that one failing source leaves the others filled in. Only
    ''' failures outside those inner blocks reach the outer Catch.
    ''' </summary>
    Private Sub GetComputerInfo()

        Try
            Dim tmp() As System.Management.ManagementObject
            Dim query As New System.Management.ObjectQuery("Select * From Win32_OperatingSystem")
            Dim searcher1 As New System.Management.ManagementObjectSearcher(query)
            Dim mgts1 As System.Management.ManagementObjectCollection = searcher1.Get
            ' Sizing the array to Count - 1 gives an empty array when nothing matches. Then tmp(0)
            ' throws, and the per-property Catch blocks store empty values.
            ReDim tmp(mgts1.Count - 1)
            mgts1.CopyTo(tmp, 0)

            ' Only the first returned instance is read.
            Try
                OSinfo = tmp(0).GetPropertyValue("Caption").ToString
            Catch
                OSinfo = String.Empty
            End Try

            Try
                SystemMemory = tmp(0).GetPropertyValue("TotalVisibleMemorySize").ToString
            Catch
                SystemMemory = String.Empty
            End Try

            Try
                lan = tmp(0).GetPropertyValue("OSLanguage").ToString
            Catch
                lan = String.Empty
            End Try

            Try
                os_serial = tmp(0).GetPropertyValue("SerialNumber").ToString
            Catch
                os_serial = String.Empty

            End Try

            Try

                ' Resolves the root of the drive holding the system folder. For example,
                ' C:\Windows\system32\ gives C:\.
                Dim rt As String = System.IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar)
                Dim systemDrive As New System.IO.DriveInfo(rt)
                ' Produces total bytes, an underscore, then the drive serial, for example
                ' "500107862016_" followed by whatever getDriveSerial returns.
                drivespace = systemDrive.TotalSize & "_"

                drivespace &= DriveID.getDriveSerial(systemDrive.Name)

            Catch
                drivespace = String.Empty
            End Try

            Try
                WindowsKey = tmp(0).GetPropertyValue("SerialNumber")

            Catch
                WindowsKey = String.Empty
            End Try

            Try
                ' Reuses the query variables. Only the first processor is read, and "Family " is
                ' removed from its caption.
                query = New System.Management.ObjectQuery("Select * From Win32_Processor")
                searcher1 = New System.Management.ManagementObjectSearcher(query)
                mgts1 = searcher1.Get
                ReDim tmp(mgts1.Count - 1)
                mgts1.CopyTo(tmp, 0)
                Try
                    CPU_Info = tmp(0).GetPropertyValue("Caption").ToString.Replace("Family ", String.Empty)
                Catch
                    CPU_Info = String.Empty
                End Try
                Try
                    ' The empty Catch leaves CPUspeed at its initial 0.
                    CPUspeed = tmp(0).GetPropertyValue("MaxClockSpeed").ToString
                Catch

                End Try

            Catch

            End Try

            Try
                query = New System.Management.ObjectQuery("Select * From Win32_VideoController")
                searcher1 = New System.Management.ManagementObjectSearcher(query)
                mgts1 = searcher1.Get
                ReDim tmp(mgts1.Count - 1)
                mgts1.CopyTo(tmp, 0)
                Try
                    videoInfo = tmp(0).GetPropertyValue("Caption").ToString
                Catch
                    videoInfo = String.Empty
                End Try

            Catch

            End Try

            Try
                ' Every adapter configuration is scanned, not just the first.
                query = New System.Management.ObjectQuery("Select * From Win32_NetworkAdapterConfiguration")
                searcher1 = New System.Management.ManagementObjectSearcher(query)
                mgts1 = searcher1.Get
                ReDim tmp(mgts1.Count - 1)
                mgts1.CopyTo(tmp, 0)
                Dim MAC As New List(Of String)
                Dim ms As String
                Try
                    Dim counter As Integer
                    For counter = 0 To tmp.GetUpperBound(0)
                        If tmp(counter).GetPropertyValue("MacAddress") IsNot Nothing Then
                            ms = tmp(counter).GetPropertyValue("MacAddress").ToString
                            ' Skips empty strings and repeats, keeping the first-seen order. Two
                            ' entries reporting the same MAC yield one element.
                            If ms.Length > 0 And Not MAC.Contains(ms) Then
                                MAC.Add(ms)
                            End If
                        End If
                    Next
                    mac_addresses = MAC.ToArray
                Catch
                    mac_addresses = New String() {}
                End Try


            Catch

            End Try

            Try
                ' Builds Major.Minor.Build, for example "2.3.117". On error it stores the marker
                ' "!ERR!" instead.
                stxVersion = Global.CoreClasses.My.Application.Info.Version.Major & "." & Global.CoreClasses.My.Application.Info.Version.Minor & "." & Global.CoreClasses.My.Application.Info.Version.Build
            Catch
                stxVersion = "!ERR!"
            End Try

            Try

                Dim dnsInfo As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
                If dnsInfo.AddressList.Length > 0 Then
                    Dim ips(dnsInfo.AddressList.GetUpperBound(0)) As String
                    Dim counter As Integer
                    For counter = 0 To dnsInfo.AddressList.GetUpperBound(0)
                        ips(counter) = dnsInfo.AddressList(counter).ToString
                    Next
                    IPaddress = String.Join("_", ips)

                End If


            Catch
            End Try

            Dim RegBoxBackend As String = System.IO.Path.GetDirectoryName([Global].KeyFileLoc) & "\RegBoxBackend.txt"
            Try
                If System.IO.File.Exists(RegBoxBackend) Then
                    Dim allRegBoxBackendText As String = Global.CoreClasses.My.Computer.FileSystem.ReadAllText(RegBoxBackend)
                    ' Takes the text between the first and second "=", so "affiliate=Name" gives
                    ' "Name". Text without "=" makes index 1 throw, and the Catch stores an empty
                    ' name.
                    Dim tempstring() As String = allRegBoxBackendText.Split("="c)
                    affiliateName = tempstring(1)
                Else
                    affiliateName = String.Empty
                End If
            Catch
                affiliateName = String.Empty
            End Try

        Catch ex As Exception
            ' Reached when, for example, the Win32_OperatingSystem query fails. All later lookups
            ' are skipped and their fields keep their initial values.
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
