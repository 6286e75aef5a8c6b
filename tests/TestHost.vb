Imports System.Data.OleDb
Imports System.Globalization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins the library's objects as a host does, on a fresh database made from AutoSender.sql.
''' </summary>
Public Class TestHost

	''' <summary>
	''' Each host logs to its own temp file, which LogText reads back.
	''' </summary>
	Public ReadOnly LogFile As String = IO.Path.GetTempFileName()
	Public ReadOnly Log As New clsLog(LogFile)
	Public ReadOnly IniString As New clsIniString

	Public Sub New(ParamArray inserts() As String)
		' ja-JP culture makes the number, currency and era formats match the expected texts.
		CultureInfo.CurrentCulture = New CultureInfo("ja-JP")
		' DatabaseFile is shared, so each host points every library class at its own new file. The
		' assembly attribute above stops tests from running at the same time.
		clsDB.DatabaseFile = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
		Execute(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "AutoSender.sql")))
		' Inserts run in the order given, each on its own connection.
		For Each sql As String In inserts
			Execute(sql)
		Next
	End Sub

	Public Sub Execute(ByVal sql As String)
		Dim dbCon As OleDbConnection = clsDB.OpenDB(False)
		Try
			Call New OleDbCommand(sql, dbCon).ExecuteNonQuery()
		Finally
			clsDB.CloseDB(dbCon)
		End Try
	End Sub

	Public Function Table(ByVal sql As String) As DataTable
		Dim dbCon As OleDbConnection = clsDB.OpenDB(False)
		Try
			Return clsDB.GetDataFromSql(dbCon, sql)
		Finally
			clsDB.CloseDB(dbCon)
		End Try
	End Function

	''' <summary>
	''' Returns the first customer row. If there is no customer row, Rows(0) throws.
	''' </summary>
	Public Function Customer() As DataRow
		Return Table("SELECT * FROM 顧客管理").Rows(0)
	End Function

	Public Function FixedKey() As clsFixedKey
		Return New clsFixedKey With {.cLog = Log, .cIniString = IniString, .CustRow = Customer()}
	End Function

	Public Function Matching() As clsMatchingTemplate
		' clsSendData reads the master tables and clsHinagata the template files when they are
		' made, so call this after all inserts.
		Return New clsMatchingTemplate With {.cLog = Log, .cIniString = IniString, .cSendData = New clsSendData, .cHinagata = New clsHinagata}
	End Function

	Public Function LogText() As String
		Return IO.File.ReadAllText(LogFile)
	End Function

End Class
