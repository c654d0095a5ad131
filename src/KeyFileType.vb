''' <summary>
''' Holds the licence record for one installation in plain properties: serial, activation code,
''' trial flag and start date, last run date and stored MAC addresses. It also offers three checks
''' on that record. Expired is true once more than 30 days have passed since the trial start, so a
''' trial started 31 days ago counts as expired and one started 29 days ago does not.
''' hasHardwareChanged looks for any stored MAC address in ActivationInfo.MacAddresses; on a match
''' it rebuilds the expected code from fixed text, the trial start date for a trial, and the serial,
''' and returns False only when a match exists and that code equals ActivationCode. isTimeTraveler
''' is true when the last run date lies after today.
''' </summary>
Public Class KeyFileType
	Private _serial As String
	Private _errorType As String
	Private _activationCode As String
	Private _isTrial As Boolean
	Private _trialStartdate As Date
	Private _activationProblem As Boolean
	Private _lastRunDate As Date
	Private _macAddresses() As String

	Public Sub New()
	End Sub

	Public Property MACaddresses() As String()
		Get
			Return _macAddresses
		End Get
		Set(ByVal value As String())
			_macAddresses = value
		End Set
	End Property

	Public Property LastRunDate() As Date
		Get
			Return _lastRunDate
		End Get
		Set(ByVal value As Date)
			_lastRunDate = value
		End Set
	End Property

	Public Property ActivationProblem() As Boolean
		Get
			Return _activationProblem
		End Get
		Set(ByVal value As Boolean)
			_activationProblem = value
		End Set
	End Property

	Public Property trialStartdate() As Date
		Get
			Return _trialStartdate
		End Get
		Set(ByVal value As Date)
			_trialStartdate = value
		End Set
	End Property

	Public Property istrial() As Boolean
		Get
			Return _isTrial
		End Get
		Set(ByVal value As Boolean)
			_isTrial = value
		End Set
	End Property

	Public Property ActivationCode() As String
		Get
			Return _activationCode
		End Get
		Set(ByVal Value As String)
			_activationCode = Value
		End Set
	End Property


	Public Property Serial() As String
		Get
			Return _serial
		End Get
		Set(ByVal value As String)
			_serial = value
		End Set
	End Property

	Public Property ErrorType() As String
		Get
			Return _errorType
		End Get
		Set(ByVal value As String)
			_errorType = value
		End Set
	End Property

	Public Function Expired() As Boolean
		Dim x As New TimeSpan(30, 0, 0, 0)
		Dim y As TimeSpan = Now.Subtract(_trialStartdate)
		If y > x Then Return True
		Return False
	End Function

	Public Function hasHardwareChanged() As Boolean
		Dim changed As Boolean = False
		Dim expectedCode As String
		For Each x As String In _macAddresses
			For Each y As String In ActivationInfo.MacAddresses
				If x = y Then
					changed = True
					Exit For
				End If
			Next
		Next

		'build string
		If changed Then
			If _isTrial Then
				expectedCode = "IAMATRIAL" + CStr(_trialStartdate) + _serial + "ACARMA"
			Else
				expectedCode = "IAMATRIAL" + _serial + "ACARMA"
			End If

			If expectedCode = ActivationCode Then
				changed = True
			Else
				changed = False
			End If
		End If

		Return Not changed
	End Function

	Public Function isTimeTraveler() As Boolean
		If DateDiff(DateInterval.Day, _lastRunDate, Today) < 0 Then Return True
		Return False
	End Function


End Class
