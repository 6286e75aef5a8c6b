''' <summary>
''' The settings that clsFixedKey and clsMatchingTemplate read. The host sets the values; nothing
''' is read from a file. Integers hold modes, switches and numbers; strings hold texts, colours
''' (without "#") and URLs.
''' </summary>
Public Class clsIniString

	Public Config As New ConfigSettings
	Public Dyn As New DynSettings
	'顧客希望管理テーブル名の後ろに付ける文字列
	Public SelectNumString As String = ""

	Public Class ConfigSettings
		'会社情報
		Public Company As String = ""
		Public Email As String = ""
		Public Tel As String = ""
		Public Fax As String = ""
		Public Address As String = ""
		Public URL As String = ""
		Public PhURL As String = ""
		'本日の表示形式(0～6)・新着日数
		Public TodayStyle As Integer
		Public NewUpdate As Integer
		'顧客希望番号
		Public CustHopeNum As Integer
		'物件番号(BCodeMode 0:物件番号 それ以外:物件コード)と付加文字列(BukkenAddMode 0:前 それ以外:後)
		Public BCodeMode As Integer
		Public BukkenAddMode As Integer
		Public AddText As String = ""
		'ヘッダ名
		Public TrainNm As String = ""
		Public StationNm As String = ""
		Public BukkenFree1Name As String = ""
		Public BukkenFree2Name As String = ""
		Public BukkenFree3Name As String = ""
		'HTMLメールの色
		Public EkiTitle As String = ""
		Public EkiTitleFont As String = ""
		Public EkiOddLine As String = ""
		Public EkiOddLineFont As String = ""
		Public EkiEvenLine As String = ""
		Public EkiEvenLineFont As String = ""
		'詳細ページ
		Public Syousai As String = ""
		Public AttestMode As Integer
		Public Cellular As Integer
		Public PhDescriptionPageMake As Integer
		'未設定・0の表記(int～Zero が 0 以外の時 str～Zero を表示)
		Public ChangingChinryo As String = ""
		Public ChangingTuboChinryo As String = ""
		Public intShikikinZero As Integer
		Public strShikikinZero As String = ""
		Public intReikinZero As Integer
		Public strReikinZero As String = ""
		Public intHosyoukinZero As Integer
		Public strHosyoukinZero As String = ""
		Public intShikibkiZero As Integer
		Public strShikibkiZero As String = ""
		Public intTyuukaiZero As Integer
		Public strTyuukaiZero As String = ""
		Public intKoukokuZero As Integer
		Public strKoukokuZero As String = ""
		Public intTyuusyaZero As Integer
		Public strTyuusyaZero As String = ""
		Public intKanrihiZero As Integer
		Public strKanrihiZero As String = ""
		Public intTsuboKanrihiZero As Integer
		Public strTsuboKanrihiZero As String = ""
		Public intSyohiyouZero As Integer
		Public strSyohiyouZero As String = ""
		Public intTikunenNoInput As Integer
		Public strTikunenNoInput As String = ""
	End Class

	'動的ページ
	Public Class DynSettings
		Public AccountShow As Boolean
		Public PC_Detail As String = ""
		Public SMF_Detail As String = ""
	End Class

End Class
