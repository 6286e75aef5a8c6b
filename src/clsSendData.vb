Imports System.Data.OleDb

''' <summary>
''' The line, station, type and layout master tables, read through clsDB when it is created.
''' </summary>
Public Class clsSendData

	Public ReadOnly Property DtTrain As DataTable
	Public ReadOnly Property DtTrainStation As DataTable
	Public ReadOnly Property DtSyumoku As DataTable
	Public ReadOnly Property DtMadori As DataTable

	Public Sub New()
		Dim dbCon As OleDbConnection = clsDB.OpenDB(False)
		Try
			DtTrain = clsDB.GetData(dbCon, "沿線マスタ")
			DtTrainStation = clsDB.GetData(dbCon, "駅マスタ")
			DtSyumoku = clsDB.GetData(dbCon, "種目マスタ")
			DtMadori = clsDB.GetData(dbCon, "間取マスタ")
		Finally
			clsDB.CloseDB(dbCon)
		End Try
	End Sub

End Class
