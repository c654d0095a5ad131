Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

' Tests share the library's global state and this thread's forms: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the message boxes that open on this thread, recording their texts, and runs a test's
''' steps, one a tick while a dialog shows and no box does. A timer does not tick again while its own
''' handler runs, so boxes have a timer of their own. Disposing closes the forms left open.
''' </summary>
Friend Class UI
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private ReadOnly steps As New Queue(Of Action)
    Private ReadOnly answered As New List(Of Form)
    Private WithEvents boxTimer As New Timer With {.Interval = 50}
    Private WithEvents stepTimer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray steps() As Action)
        For Each s As Action In steps
            Me.steps.Enqueue(s)
        Next
        boxTimer.Start()
        stepTimer.Start()
    End Sub

    Private Function Boxes() As IEnumerable(Of Form)
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm")
    End Function

    Private Function OpenBox() As Form
        Return Boxes.LastOrDefault(Function(f) Not answered.Contains(f))
    End Function

    Private Sub boxTimer_Tick(sender As Object, e As EventArgs) Handles boxTimer.Tick
        Dim box As Form = OpenBox()
        If box IsNot Nothing Then
            answered.Add(box)
            Messages.Add(CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.DialogResult = If(Answers.Count > 0, Answers.Dequeue, DialogResult.OK)
        End If
    End Sub

    Private Sub stepTimer_Tick(sender As Object, e As EventArgs) Handles stepTimer.Tick
        If steps.Count > 0 AndAlso Not Boxes.Any AndAlso Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal AndAlso f.Visible) Then steps.Dequeue()()
    End Sub

    ''' <summary>Lets the timers run until every step has run and no message box waits.</summary>
    Public Sub Pump()
        WaitFor(Function() steps.Count = 0 AndAlso OpenBox() Is Nothing)
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        boxTimer.Stop()
        stepTimer.Stop()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            f.Dispose()
        Next
    End Sub
End Class

Friend Module Fixture
    ''' <summary>The key shared with the activation server, "key;iv".</summary>
    Public Const Key As String = "0123456789abcdef0123456789abcdef;fedcba9876543210"
    Private serverPort As Integer

    ''' <summary>
    ''' Hands the key in and puts the licence-server stand-in, started once in this process on a
    ''' loopback port, first in Global.serverList, as a host program does.
    ''' </summary>
    Public Sub UseStandInServer()
        If serverPort = 0 Then
            serverPort = FreePort()
            Dim server As New Threading.Thread(Sub() Assembly.Load("ActivationServer").EntryPoint.Invoke(Nothing, New Object() {New String() {CStr(serverPort), Key}}))
            server.IsBackground = True
            server.Start()
            Threading.Thread.Sleep(1000)
        End If
        [Global].PublicKey = Key
        [Global].serverList = New List(Of ConnectionInfo) From {New ConnectionInfo("127.0.0.1", serverPort)}
    End Sub

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>A new Activation as a host program makes it, its key file in a new temporary folder.</summary>
    Public Function NewActivation() As Activation
        Dim act As New Activation("CoreClassesTest", 1001, 1002, "https://www.example.com/buy", Nothing)
        act.KeyFileLocation = IO.Path.Combine(TempFolder(), "keys", "CoreClassesTest.key")
        [Global].KeyFile = Nothing
        Return act
    End Function

    Public Function TempFolder() As String
        TempFolder = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(TempFolder)
    End Function

    ''' <summary>A trial key that started on startDate, for MAC addresses of another machine.</summary>
    Public Function TrialKey(ByVal startDate As Date) As KeyFileType
        Return New KeyFileType With {.Serial = "TRIAL-1", .MACaddresses = {"02:00:00:00:00:01"}, .ActivationCode = "code",
            .ErrorType = "no error", .istrial = True, .trialStartdate = startDate, .LastRunDate = Today}
    End Function

    ''' <summary>The key file as the check's own loader reads it.</summary>
    Public Function LoadKeyFile() As KeyFileType
        Return CType(GetType(Activation).GetMethod("LoadKeyfile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing), KeyFileType)
    End Function
    Private openers As String

    ''' <summary>
    ''' Mono's Process.Start opens a URL by running the program that PATH holds under the URL's own
    ''' name (it starts no xdg-open here). This puts such a program on PATH for url; it writes the
    ''' URL into the file whose path this returns.
    ''' </summary>
    Public Function Opener(ByVal url As String) As String
        If openers Is Nothing Then
            openers = TempFolder()
            Environment.SetEnvironmentVariable("PATH", openers & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Dim program As String = openers & "/" & url.Replace("//", "/")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(program))
        IO.File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo " & url & " > '" & program & ".opened'" & vbLf)
        Process.Start("chmod", "+x '" & program & "'").WaitForExit()
        IO.File.Delete(program & ".opened")
        Return program & ".opened"
    End Function

    ''' <summary>Waits, letting this thread's forms work, until the condition holds; fails after 30 seconds.</summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(30)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(condition())
    End Sub

    ''' <summary>The text of a file that another process writes, once it is there.</summary>
    Public Function WhenWritten(ByVal file As String) As String
        WaitFor(Function() IO.File.Exists(file))
        Threading.Thread.Sleep(100)
        Return IO.File.ReadAllText(file).Trim
    End Function
End Module
