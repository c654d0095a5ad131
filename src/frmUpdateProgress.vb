Public Class frmUpdateProgress
    Dim Updater As stxUpdater
    Public Sub New(ByVal _Updater As stxUpdater)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Updater = _Updater
    End Sub

    Public Sub updateProgressBar(ByVal text As String, ByVal percent As Double)

        Dim label As String = (text & "...")
        If percent <> 0 Then label &= String.Format(" time remaining: {0}", Updater.GetTimeRemaining(percent))
        lblProgress.Text = label
        Me.Text = label

        ProgressBar.Value = (percent * 100)
    End Sub
End Class
