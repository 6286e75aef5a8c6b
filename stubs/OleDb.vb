' Stand-in for the System.Data.OleDb types that AutoSender calls. The Access OleDb provider is a
' Windows DLL, so these classes hand the work on to SQLite through Microsoft.Data.Sqlite. The
' "Data Source" of the OleDb connection string names the database file; the SQL is passed on
' unchanged.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

	Public Class OleDbConnection
		Implements IDisposable

		Friend ReadOnly Connection As SqliteConnection

		Public Sub New(ByVal connectionString As String)
			Dim builder As New DbConnectionStringBuilder()
			builder.ConnectionString = connectionString
			Connection = New SqliteConnection("Data Source=" & builder("Data Source").ToString)
		End Sub

		Public Sub Open()
			Connection.Open()
		End Sub

		Public Sub Close()
			Connection.Close()
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Connection.Dispose()
		End Sub
	End Class

	Public Class OleDbCommand

		Private ReadOnly _Command As SqliteCommand

		Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
			_Command = New SqliteCommand(cmdText, connection.Connection)
		End Sub

		Public Function ExecuteNonQuery() As Integer
			Return _Command.ExecuteNonQuery()
		End Function

		Friend Function ExecuteReader() As DbDataReader
			Return _Command.ExecuteReader()
		End Function
	End Class

	Public Class OleDbDataAdapter

		Private ReadOnly _SelectCommand As OleDbCommand

		Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
			_SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
		End Sub

		Public Function Fill(ByVal dataTable As DataTable) As Integer
			Using reader As DbDataReader = _SelectCommand.ExecuteReader()
				dataTable.Load(reader)
			End Using
			Return dataTable.Rows.Count
		End Function
	End Class

End Namespace
