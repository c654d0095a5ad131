Imports System.IO
Imports System.Text
Imports CoreClasses.JC

Public Class [Global]

#Region "Required variables for all projects"

    Public Shared AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & My.Application.Info.ProductName

    'Required variables
    Public Shared serverPublic As String
    Public Shared PublicKey As String

    Public Shared IS_REG_NOW_APP As Boolean = False

    'For running GUI elements on the GUI thread
    Public Shared frmSplash As Form

    'Main application label
    Public Shared productName As String

    'Running instance of Registration form for my parent forms to show.
    Public Shared RegBox As frmRegister

#Region "Keyfile variables"

    'The key file type will be client or server, but it is relative to the clients perspective.
    ' so when we say client key file, it means we have a key file to the server (a client key),
    '  and likewise when we have a Server key file that is the keys for a client.
    '   We always will have the remote connection public key and our own private and public keys.
    Public Shared KeyFile As KeyFileType = Nothing

#End Region

    Public Shared ActivationInfo As ActInfo
    Public Shared LogAvailable As Boolean = False

#Region "Needed only if calling Help or BuyNow from client application"

    Public Shared HelpFile As String = Nothing
    Public Shared HelpTopic As String = Nothing
    Public Shared BuyNowText As String = Nothing

#End Region

    Public Shared applog As IO.FileStream
    Public Shared AppStart As Date
#End Region 'END

#Region "Optional-Variables"

    Public Shared serverList As New List(Of ConnectionInfo)

    Public Shared Property displayBuyButton As Boolean = True
    Public Shared Property displayTrial As Boolean = True

#Region "ErrLog"
    Public Shared Function ErrLog(ByVal msg As String, ByVal methodName As String) As Boolean

        Try
            If LogAvailable Then
                'Log is open
                Dim enc As Text.Encoding = Text.Encoding.ASCII
                Dim logBytes() As Byte = enc.GetBytes(Now.Subtract(AppStart).ToString & " - " & methodName & " - " & msg & vbNewLine)
                applog.Write(logBytes, 0, logBytes.Length)
                applog.Flush()
                Return True
            Else
                'Log not available - error or program not started yet.
                Return False
            End If

        Catch
            Return False
        End Try

    End Function
#End Region

#Region "Registration Information"

    Public Shared TrialProductID As Integer
    Public Shared FullProductID As Integer


    'Added for Register now variables to come into Global.
    Public Shared productID As Integer

    Public Shared _RegIcon As System.Drawing.Icon
    Public Shared BuyURL As String
    Public Shared regnowURL As String
    Public Shared KeyFileLoc As String

#End Region

#End Region

End Class
