Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Windows.Forms

Namespace JC.DB
''' <summary>
''' Wraps one MySqlConnection that every method here shares. The constructors store the settings and
''' open it, loadTable and update work as a pair for editing a table through a DataSet, and runSQL
''' and runNonQuery retry a failing command after reopening the connection through initDB.
''' </summary>
Public Class MySQL_DB
	Public Structure updateInfo
		Dim Data As System.Collections.Generic.List(Of Control)
		Dim table As String
		Dim WHERE As String
	End Structure
	''' <summary>
	''' loadTable returns this and update takes it back; the adapter's generated insert, update and
	''' delete commands are bound to the DataSet table of the same name, so the three fields must
	''' stay together.
	''' </summary>
	Public Structure tableInfo
		Dim TableName As String
		Dim dataAdapter As MySqlDataAdapter
		Dim ds As DataSet
	End Structure
#Region "Public Variables"
	Public Connection As New MySqlConnection
#End Region

#Region "Private Variables"
	Private _database As String
#End Region

#Region "constructors"
	Public Sub New()
	End Sub
	''' <summary>
	''' Builds a connection string with no password through initDB2. Open failures are swallowed, so
	''' callers have to check Connected afterwards.
	''' </summary>
	Public Sub New(ByVal server As String, ByVal database As String, ByVal username As String, ByVal port As String)
		_server = server
		_database = database
		_username = username
		_port = port
		initDB2()
	End Sub

	Public Sub New(ByVal server As String, ByVal database As String, ByVal username As String, ByVal password As String, ByVal port As String)
		_server = server
		_database = database
		_username = username
		_password = password
		_port = port
		initDB()
	End Sub

#End Region

#Region "Public Properties"
	Private _password As String
	Private _server As String
	Private _username As String
	Private _port As String

	Public Property PortNumber() As String
		Get
			Return _port
		End Get
		Set(ByVal value As String)
			_port = value
		End Set
	End Property

	Public Property server() As String
		Get
			Return _server
		End Get
		Set(ByVal value As String)
			_server = value
		End Set
	End Property

	Public Property username() As String
		Get
			Return _username
		End Get
		Set(ByVal value As String)
			_username = value
		End Set
	End Property

	Public Property database() As String
		Get
			Return _database
		End Get
		Set(ByVal value As String)
			_database = value
		End Set
	End Property

	''' <summary>
	''' This is the only sign that initDB or initDB2 succeeded, since both discard connection
	''' errors.
	''' </summary>
	Public ReadOnly Property Connected() As Boolean
		Get
			Return Connection.State = ConnectionState.Open
		End Get
	End Property

	Property password() As String
		Get
			Return _password
		End Get
		Set(ByVal value As String)
			_password = value
		End Set
	End Property
#End Region

#Region "functions"
	Public Sub close()
		If Connection IsNot Nothing Then Connection.Close()
	End Sub

	Public Sub initDB2()
		' An open connection is closed first because ADO.NET does not allow ConnectionString to
		' change while the connection is open.
		If Connection.State = ConnectionState.Open Then Connection.Close()
		If Connection.State <> ConnectionState.Open Then
			' Open errors are silently discarded, so the connection stays closed and later
			' commands fail instead.
			Try
				Connection.ConnectionString = "server=" + _server + ";database=" + _database + ";uid=" + _username + ";port=" + _port + ";"
				Connection.Open()
			Catch

			End Try
		End If
	End Sub

	''' <summary>
	''' Works like initDB2 but adds pwd. runSQL and runNonQuery reconnect through this method, so an
	''' object built without a password reconnects with an empty pwd value, because concatenating
	''' Nothing yields an empty string.
	''' </summary>
	Public Sub initDB()
		If Connection.State = ConnectionState.Open Then Connection.Close()
		If Connection.State <> ConnectionState.Open Then
			Try
				Connection.ConnectionString = "server=" + _server + ";database=" + _database + ";uid=" + _username + ";pwd=" + _password + ";port=" + _port + ";"
				Connection.Open()
			Catch

			End Try
		End If
	End Sub

	''' <summary>
	''' Sends added, changed and deleted rows to the server, then clears and refills the table so it
	''' holds what the server now stores, such as keys assigned on insert. An error is rethrown and
	''' leaves the table unrefilled.
	''' </summary>
	Public Sub update(ByRef info As tableInfo)
		Try
			info.dataAdapter.Update(info.ds, info.TableName)
			info.ds.Tables(info.TableName).Clear()
			info.dataAdapter.Fill(info.ds, info.TableName)
		Catch
			Throw
		End Try
	End Sub

	Public Function loadTable(ByVal table As String) As tableInfo
		Try
			Dim ds As New DataSet

			Dim dataAdapter As New MySqlDataAdapter
			' AddWithKey and FillSchema load the primary key, which MySqlCommandBuilder needs to
			' generate the update and delete commands; on a table without one those calls throw.
			dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
			dataAdapter.SelectCommand = New MySqlCommand("SELECT * FROM " + table, Connection)
			Dim commandBuilder As New MySqlCommandBuilder(dataAdapter)
			dataAdapter.DeleteCommand = commandBuilder.GetDeleteCommand
			dataAdapter.UpdateCommand = commandBuilder.GetUpdateCommand
			dataAdapter.InsertCommand = commandBuilder.GetInsertCommand
			dataAdapter.FillSchema(ds, SchemaType.Mapped, table)
			dataAdapter.Fill(ds, table)
			Dim t As New tableInfo
			t.dataAdapter = dataAdapter
			t.ds = ds
			t.TableName = table
			Return t
		Catch
			Throw
		End Try
	End Function

	Public Function runSQL(ByVal Command As String, Optional ByVal suppressMsg As Boolean = False) As DataTable
		' The message is only a warning, and the command still runs after it.
		If Command.Contains("myTable") Then MessageBox.Show("Bad table: " + Command)
		' This is the first of four attempts, and each returns on success: a key-aware fill, a
		' plain fill, a reconnect followed by a key-aware fill, and a final plain fill whose error
		' is rethrown to the caller.
		Try
			Dim dataAdapter As New MySqlDataAdapter
			Dim ds As New DataTable("Table")

			dataAdapter.SelectCommand = New MySqlCommand(Command, Connection)
			dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
			dataAdapter.Fill(ds)
			Return ds
		Catch
		End Try

		Try
			Dim dataAdapter As New MySqlDataAdapter
			Dim ds As New DataTable("Table")

			dataAdapter.SelectCommand = New MySqlCommand(Command, Connection)
			dataAdapter.MissingSchemaAction = MissingSchemaAction.Add
			dataAdapter.Fill(ds)
			Return ds
		Catch
		End Try

		Try

			Try
				Connection.Close()
			Catch
			End Try
			' Reopening through initDB covers a dropped connection; its own failure is swallowed,
			' so the fill below then fails instead.
			initDB()
			Dim dataAdapter As New MySqlDataAdapter
			Dim ds As New DataTable("Table")
			dataAdapter.SelectCommand = New MySqlCommand(Command, Connection)
			dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
			dataAdapter.Fill(ds)
			Return ds
		Catch

		End Try

		Try

			Dim dataAdapter As New MySqlDataAdapter
			Dim ds As New DataTable("Table")
			dataAdapter.SelectCommand = New MySqlCommand(Command, Connection)
			dataAdapter.MissingSchemaAction = MissingSchemaAction.Add
			dataAdapter.Fill(ds)
			Return ds
		Catch
			Throw
		End Try
		Return New DataTable
	End Function

	Public Function runNonQuery(ByVal command As String) As Integer
		Try
			' Locking on Connection makes commands from different threads that use this object run
			' one at a time.
			SyncLock Connection
				Dim sqlcommand As MySqlCommand = Connection.CreateCommand
				sqlcommand.CommandText = command
				Return sqlcommand.ExecuteNonQuery
			End SyncLock
		Catch
			' After any failure the connection is reopened and the command is retried once under
			' the same lock. A second failure returns -1, and the error is shown first unless it
			' is a column-count mismatch.
			Try
				SyncLock Connection
					Try
						Connection.Close()
					Catch
					End Try
					initDB()
					Dim sqlcommand As MySqlCommand = Connection.CreateCommand
					sqlcommand.CommandText = command
					Return sqlcommand.ExecuteNonQuery
				End SyncLock
			Catch er As Exception
				Try
					If er.Message.ToLower.Contains("column count doesn't") Then
						Return -1
					End If
					MsgBox(er.Message)
				Catch
					' Reached only if showing the message box itself throws.
					Throw er
				End Try
				Return -1
			End Try
		End Try
	End Function

	''' <summary>
	''' Runs every statement in one transaction: all of them commit together, or the first failure
	''' skips the rest, rolls back and returns False. BeginTransaction sits outside the Try, so a
	''' closed connection throws to the caller.
	''' </summary>
	Public Function runBatch(ByVal NonQueries() As String) As Boolean
		Dim cmd As MySqlCommand = Connection.CreateCommand
		Dim trans As MySqlTransaction = Connection.BeginTransaction
		cmd.Connection = Connection
		cmd.Transaction = trans
		Try
			For Each sql As String In NonQueries
				cmd.CommandText = sql
				cmd.ExecuteNonQuery()
			Next
			trans.Commit()
			Return True
		Catch
			Try
				trans.Rollback()
			Catch sqlExp As MySqlException
				' This catch block will handle any errors that may have occurred 
				' on the server that would cause the rollback to fail, such as 
				' a closed connection.
			End Try
			Return False
		End Try
	End Function

	Public Function nextIndex(ByVal table As String, ByVal column As String) As Integer
		Dim ds As New DataSet
		' Example: if the column's largest value is 41 this returns 42. On an empty table MAX
		' gives NULL, whose text is empty, so the result is 1.
		Dim dataAdapter As New MySqlDataAdapter("SELECT max(" + column + ") FROM " + table, Connection)
		dataAdapter.Fill(ds, "tbl")
		Dim maxRank As String = ds.Tables("tbl").Rows(0)(0).ToString
		If maxRank = String.Empty Then
			maxRank = 1
		Else
			maxRank = Int(maxRank) + 1
		End If
		Return Int(maxRank)
	End Function
#End Region
End Class
End Namespace
