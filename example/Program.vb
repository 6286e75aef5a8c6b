Imports System.Data.OleDb
Imports System.Globalization

''' <summary>
''' Does a host's part: makes a database from AutoSender.sql and sample.sql, sets the library's
''' objects up, then prints a filled line, the customer's wishes and the PC text mail.
''' </summary>
Module Program

	Sub Main()
		' Japanese culture gives the number, currency and era formats that the mail texts use.
		CultureInfo.CurrentCulture = New CultureInfo("ja-JP")
		clsDB.DatabaseFile = IO.Path.Combine(IO.Path.GetTempPath(), "AutoSender.Example.db")
		' Deleting the file first makes the scripts run on an empty database. File.Delete does
		' nothing when the file is missing.
		IO.File.Delete(clsDB.DatabaseFile)

		Dim CustRow As DataRow
		Dim DtEstate As DataTable
		Dim dbCon As OleDbConnection = clsDB.OpenDB(False)
		Try
			' Both scripts are joined and run as one command: the schema first, then the sample
			' rows.
			Call New OleDbCommand(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "AutoSender.sql")) &
				IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "sample.sql")), dbCon).ExecuteNonQuery()
			CustRow = clsDB.GetData(dbCon, "顧客管理").Rows(0)
			DtEstate = clsDB.GetData(dbCon, "T_取扱物件 ORDER BY 物件番号")
		Finally
			' The connection is closed before clsSendData opens its own on the same file.
			clsDB.CloseDB(dbCon)
		End Try

		Dim cLog As New clsLog(IO.Path.Combine(IO.Path.GetTempPath(), "AutoSender.Example.log"))
		Dim cIniString As New clsIniString
		With cIniString.Config
			.Company = "さくら不動産"
			.Tel = "03-1234-5678"
			.Email = "info@example.jp"
			.Syousai = "http://example.jp/"
			.TrainNm = "沿線"
			.StationNm = "駅"
			' CustHopeNum picks which of the customer's wish records KBreadSet reads.
			.CustHopeNum = 1
		End With
		cIniString.Dyn.PC_Detail = "http://example.jp/dyn?no="
		cIniString.Dyn.SMF_Detail = "http://example.jp/smf?no="

		Dim cFixedKey As New clsFixedKey With {.cLog = cLog, .cIniString = cIniString, .CustRow = CustRow}
		Console.WriteLine(cFixedKey.ReplaceKey("[[ %顧客名% ]]様　[[ %会社名% ]]（TEL [[ %TEL% ]]）です。空き物件[[ %空き物件数% ]]件、うちHP掲載中[[ %HP掲載中% ]]件"))

		' clsHinagata reads the template files and clsSendData the master tables as they are made,
		' so this must come after the database setup.
		Dim cMatching As New clsMatchingTemplate With {.cHinagata = New clsHinagata, .cIniString = cIniString, .cSendData = New clsSendData, .cLog = cLog}
		Console.WriteLine(cMatching.GetKibouData("ご希望：[[ %希望種目% ]]　[[ %希望沿線名% ]] [[ %希望駅名% ]]　[[ %希望賃料% ]]　[[ %希望間取% ]]　[[ %希望徒歩距離ヘッダ% ]][[ %希望徒歩距離% ]]", cMatching.KBreadSet(CustRow), 0))
		' SendType 0 with MailType 0 gives the PC text mail, covering each listing in DtEstate.
		Console.WriteLine(cMatching.ReadTemplate(CustRow, DtEstate, 0, 0, 0))
	End Sub

End Module
