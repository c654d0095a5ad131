Imports System.ServiceProcess
' Generic service starter
Public Class ServiceStarter
    Inherits ServiceBase

    ''' <summary>
    ''' Receives the host's start and stop requests; set only in the constructor.
    ''' </summary>
    Private _service As VelreniaServiceInterface

    Public Sub New(ByVal Service As VelreniaServiceInterface, _
                   ByVal ServiceName As String)
        MyBase.New()
        InitializeComponent()
        Me._service = Service

        ' Assigned after InitializeComponent so the caller's name replaces the "Up" default set
        ' there.
        Me.ServiceName = ServiceName
    End Sub

#Region "Form generated code"
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally so base disposal still runs if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        '
        'ServiceStarter
        '
        Me.ServiceName = "Up"

    End Sub
#End Region

    ' Call the OnStart method of our service
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The host's start arguments are not passed on.
        Me._service.Start()
    End Sub
    ' Call the OnStop method of our service
    Protected Overrides Sub OnStop()
        Me._service.Stop()
    End Sub
End Class
