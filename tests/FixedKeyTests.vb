''' <summary>
''' Checks that clsFixedKey fills the "[[ %...% ]]" keys of a mail text from the settings, the
''' customer row, listing counts and the user keys stored in 固定キーマスタ, and that it writes today's
''' date in each style. Each test builds a TestHost, whose constructor runs AutoSender.sql and then
''' the given INSERTs in order. It then takes a clsFixedKey from that host after any settings
''' change. Listings writes batches of listing rows, so count keys can be checked against known
''' numbers.
''' </summary>
Public Class FixedKeyTests

	''' <summary>
	''' One customer row whose full name contains a space, which the 姓 and 名 keys split on in the
	''' first test.
	''' </summary>
	Private Const CUSTOMER As String = "INSERT INTO 顧客管理 (顧客番号, 氏名, 担当者, 会社_学校名, 部署名, 役職) VALUES (1, '山田 太郎', '佐藤', '山田商事', '営業部', '課長')"

	' count rows of one kind, numbered from first
	Private Shared Function Listings(ByVal table As String, ByVal first As Integer, ByVal count As Integer, ByVal bunrui As Integer, ByVal hp As Integer, ByVal opt As Integer, ByVal touroku As String) As String
		' Builds one multi-row INSERT for numbers first to first+count−1, all sharing
		' classification, HP flag, option and registration date. For example, first 4 and count 6
		' give rows 4 to 9.
		Dim values As New List(Of String)
		For no As Integer = first To first + count - 1
			values.Add(String.Format("({0}, {1}, {2}, {3}, '{4}')", no, bunrui, hp, opt, touroku))
		Next
		Return "INSERT INTO " & table & " (物件番号, 物件分類, HP公開, 公開オプション, 登録日) VALUES " & String.Join(", ", values)
	End Function

	<Fact>
	Public Sub ReplaceKey_FillsSettingsAndCustomerKeys()
		Dim host As New TestHost(CUSTOMER)
		With host.IniString.Config
			.Company = "テスト不動産" : .Email = "info@example.jp" : .Tel = "03-1111-2222" : .Fax = "03-1111-3333"
			.Address = "東京都渋谷区1-1" : .URL = "http://example.jp/" : .PhURL = "http://example.jp/m/" : .TodayStyle = 5
		End With
		Dim fixedKey As clsFixedKey = host.FixedKey()

		' The configured URL already ends in "/", so the joined text shows "//" before the mobile
		' URL.
		Assert.Equal("テスト不動産/info@example.jp/03-1111-2222/03-1111-3333/東京都渋谷区1-1/http://example.jp//http://example.jp/m/",
			fixedKey.ReplaceKey("[[ %会社名% ]]/[[ %Email% ]]/[[ %TEL% ]]/[[ %FAX% ]]/[[ %住所% ]]/[[ %URL% ]]/[[ %携帯用URL% ]]"))
		' TodayStyle 5 gives the yyyy年MM月dd日 form. 業者名 comes out empty for this customer, leaving
		' only the space before the date.
		Assert.Equal("山田 太郎様(山田・太郎) 佐藤 山田商事 営業部 課長 " & Now.ToString("yyyy年MM月dd日"),
			fixedKey.ReplaceKey("[[ %顧客名% ]]様([[ %顧客名(姓)% ]]・[[ %顧客名(名)% ]]) [[ %担当者% ]] [[ %会社_学校名% ]] [[ %部署名% ]] [[ %役職% ]][[ %業者名% ]] [[ %本日% ]]"))
		' Text without any key comes back unchanged.
		Assert.Equal("キーのない文", fixedKey.ReplaceKey("キーのない文"))
	End Sub

	<Fact>
	Public Sub ReplaceKey_CountsListings()
		' Rows registered today use the same yy/MM/dd form as the stored older date.
		Dim today As String = Now.ToString("yy/MM/dd")
		' 物件 1 stands in both tables and is counted once by the UNION counts.
		Dim host As New TestHost(CUSTOMER,
			Listings("T_取扱物件", 1, 1, 0, 1, 0, today),
			Listings("T_取扱物件", 2, 2, 0, 0, 2, "20/01/01"),
			Listings("T_取扱物件", 4, 6, 3, 1, 2, today),
			Listings("T_不要物件", 10, 4, 1, 1, 0, ""),
			Listings("T_不要物件", 14, 5, 2, 0, 0, ""),
			Listings("T_不要物件", 1, 1, 2, 1, 0, ""))
		' NewUpdate is the number of days the 新着 key treats as new.
		host.IniString.Config.NewUpdate = 7

		' 全18 is the 18 distinct numbers 1 to 18 across both tables. Listing 1 stands in T_不要物件 as
		' well, but adds no extra count.
		Assert.Equal("全18 空き3 成約6 商談4 HP5 未7 新着1 会員8", host.FixedKey().ReplaceKey(
			"全[[ %全物件数% ]] 空き[[ %空き物件数% ]] 成約[[ %成約物件数% ]] 商談[[ %商談中件数% ]] HP[[ %HP公開数% ]] 未[[ %HP未公開数% ]] 新着[[ %新着全物件数% ]] 会員[[ %会員物件数% ]]"))
	End Sub

	<Fact>
	Public Sub ReplaceKey_FillsUserKeysOfEachMode()
		Dim host As New TestHost(CUSTOMER,
			Listings("T_取扱物件", 1, 3, 0, 1, 0, ""),
			"INSERT INTO 固定キーマスタ VALUES (0, '[[ %公開中% ]]', 'SELECT 物件番号 FROM T_取扱物件 WHERE HP公開=True')",
			"INSERT INTO 固定キーマスタ VALUES (0, '[[ %全件% ]]', 'SELECT 物件番号 FROM T_取扱物件')",
			"INSERT INTO 固定キーマスタ VALUES (1, '[[ %合計% ]]', '[[ %公開中% ]]　＋　[[ %全件% ]]')",
			"INSERT INTO 固定キーマスタ VALUES (2, '[[ %署名% ]]', '[[ %会社名% ]] TEL [[ %TEL% ]]')",
			"INSERT INTO 固定キーマスタ VALUES (2, '[[ %宛名% ]]', '[[ %顧客名% ]]様')")
		' After this update two of the three rows keep HP公開 set, so 公開中 counts 2 while 全件 counts
		' 3.
		host.Execute("UPDATE T_取扱物件 SET HP公開=0 WHERE 物件番号=3")
		host.IniString.Config.Company = "テスト不動産"
		host.IniString.Config.Tel = "03-1111-2222"

		' Mode 0 keys count the rows of their SELECT. The mode 1 key 合計 adds its keys across the
		' full-width ＋, giving 2 + 3 = 5. Mode 2 keys are texts whose own keys get filled in.
		Assert.Equal("公開2件 計5件 テスト不動産 TEL 03-1111-2222 山田 太郎様",
			host.FixedKey().ReplaceKey("公開[[ %公開中% ]]件 計[[ %合計% ]]件 [[ %署名% ]] [[ %宛名% ]]"))
	End Sub

	<Fact>
	Public Sub ReplaceKey_UseKeysAddAndSubtractNestedKeys()
		Dim host As New TestHost(CUSTOMER,
			Listings("T_取扱物件", 1, 7, 0, 0, 0, ""),
			"INSERT INTO 固定キーマスタ VALUES (0, '[[ %七% ]]', 'SELECT 物件番号 FROM T_取扱物件')",
			"INSERT INTO 固定キーマスタ VALUES (0, '[[ %二% ]]', 'SELECT 物件番号 FROM T_取扱物件 WHERE 物件番号<=2')",
			"INSERT INTO 固定キーマスタ VALUES (1, '[[ %五% ]]', '[[ %七% ]]　－　[[ %二% ]]')",
			"INSERT INTO 固定キーマスタ VALUES (1, '[[ %十% ]]', '[[ %五% ]]　＋　[[ %七% ]]　－　[[ %二% ]]')")

		' 五 is 7 − 2 = 5. 十 contains the mode 1 key 五 inside another mode 1 key, giving 5 + 7 − 2
		' = 10.
		Assert.Equal("5 10", host.FixedKey().ReplaceKey("[[ %五% ]] [[ %十% ]]"))
	End Sub

	<Fact>
	Public Sub ReplaceKey_LeavesFreeKeyWhenPrevInstance()
		Dim host As New TestHost(CUSTOMER, "INSERT INTO 固定キーマスタ VALUES (2, '[[ %署名% ]]', 'テスト不動産')")

		' With blnPrevInstance True the mode 2 key stays as written, while the customer key is
		' still filled.
		Assert.Equal("[[ %署名% ]] 山田 太郎", host.FixedKey().ReplaceKey("[[ %署名% ]] [[ %顧客名% ]]", blnPrevInstance:=True))
	End Sub

	<Fact>
	Public Sub GetFixedKey_GivesPlaceholderOfIndex()
		Dim fixedKey As New clsFixedKey

		Assert.Equal("[[ %会社名% ]]", fixedKey.GetFixedKey(clsFixedKey.FIXED_KEY_INDEX.KEY_INDEX_COMPANY))
		Assert.Equal("[[ %本日% ]]", fixedKey.GetFixedKey(clsFixedKey.FIXED_KEY_INDEX.KEY_INDEX_TODAY))
		Assert.Equal("[[ %会員物件数% ]]", fixedKey.GetFixedKey(clsFixedKey.FIXED_KEY_INDEX.KEY_INDEX_MEMBER_COUNT))
		' KEY_INDEX_FREE_MODE and KEY_INDEX_START map to no key and give an empty string.
		Assert.Equal("", fixedKey.GetFixedKey(clsFixedKey.FIXED_KEY_INDEX.KEY_INDEX_FREE_MODE))
		Assert.Equal("", fixedKey.GetFixedKey(clsFixedKey.FIXED_KEY_INDEX.KEY_INDEX_START))
	End Sub

	<Fact>
	Public Sub GetBukkenSearchData_CountsRowsOfSelect()
		Dim host As New TestHost(CUSTOMER, Listings("T_取扱物件", 1, 3, 0, 0, 0, ""))

		' Three rows exist and the WHERE keeps numbers 2 and 3, so the count is 2, returned as a
		' Long.
		Assert.Equal(2L, host.FixedKey().GetBukkenSearchData("SELECT 物件番号 FROM T_取扱物件 WHERE 物件番号>1"))
	End Sub

	<Fact>
	Public Sub GetBukkenSearchData_GivesZeroForEmptyOrFailingSql()
		Dim host As New TestHost(CUSTOMER)
		Dim fixedKey As clsFixedKey = host.FixedKey()

		' An empty SQL and a SELECT on a missing table both give 0. The failure is logged under
		' the method's name, which the next lines check.
		Assert.Equal(0L, fixedKey.GetBukkenSearchData(""))
		Assert.Equal(0L, fixedKey.GetBukkenSearchData("SELECT 物件番号 FROM 無いテーブル"))
		Assert.Contains("【GetBukkenSearchData】", host.LogText())
	End Sub

	<Fact>
	Public Sub GetTodayStyle_FormatsTodayByStyle()
		Dim host As New TestHost(CUSTOMER)
		Dim fixedKey As clsFixedKey = host.FixedKey()
		' Entry i is the format for TodayStyle i, for i from 0 to 5.
		Dim formats() As String = {"MM/dd", "yy/MM/dd", "yyyy/MM/dd", "MM月dd日", "yy年MM月dd日", "yyyy年MM月dd日"}

		For style As Integer = 0 To 5
			host.IniString.Config.TodayStyle = style
			Assert.Equal(Now.ToString(formats(style)), fixedKey.GetTodayStyle())
		Next
		' A style outside 0 to 6 gives an empty string.
		host.IniString.Config.TodayStyle = 7
		Assert.Equal("", fixedKey.GetTodayStyle())
	End Sub

	<Fact>
	Public Sub GetTodayStyle_Style6GivesJapaneseEra()
		Dim host As New TestHost(CUSTOMER)
		host.IniString.Config.TodayStyle = 6

		' The Reiwa year is the Gregorian year minus 2018, written with two digits.
		Assert.Equal("令和" & (Now.Year - 2018).ToString("00") & Now.ToString("年MM月dd日"), host.FixedKey().GetTodayStyle())
	End Sub

End Class
