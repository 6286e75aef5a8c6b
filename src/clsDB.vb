Imports System.Data.OleDb

''' <summary>
''' Shared access to the Access database file that the host names in DatabaseFile. GetData and
''' GetDataFromSql return a filled DataTable and let an error reach the caller, which logs it.
''' </summary>
Public Class clsDB

	Private Shared _DatabaseFile As String = ""

	Public Shared Property DatabaseFile() As String
		Get
			Return _DatabaseFile
		End Get
		Set(ByVal Value As String)
			_DatabaseFile = Value
		End Set
	End Property

	'***　データベース接続（blnExclusive=True：排他モード）　***
	Public Shared Function OpenDB(ByVal blnExclusive As Boolean) As OleDbConnection
		Dim strConnect As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & DatabaseFile
		If blnExclusive Then strConnect = strConnect & ";Mode=Share Exclusive"
		Dim dbCon As New OleDbConnection(strConnect)
		dbCon.Open()
		Return dbCon
	End Function

	''' <summary>
	''' Closing a connection that is already closed does nothing.
	''' </summary>
	Public Shared Sub CloseDB(ByVal dbCon As OleDbConnection)
		dbCon.Close()
		dbCon.Dispose()
	End Sub

	'***　テーブル名（WHERE・ORDER BY 付き可）から全項目を取得　***
	Public Shared Function GetData(ByVal dbCon As OleDbConnection, ByVal strTable As String) As DataTable
		Return GetDataFromSql(dbCon, "SELECT * FROM " & strTable)
	End Function

	'***　SQL文からデータを取得　***
	Public Shared Function GetDataFromSql(ByVal dbCon As OleDbConnection, ByVal strSQL As String) As DataTable
		Dim dt As New DataTable
		Dim adapter As New OleDbDataAdapter(strSQL, dbCon)
		adapter.Fill(dt)
		Return dt
	End Function

End Class
