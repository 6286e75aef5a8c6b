''' <summary>
''' Checks clsMatchingTemplate, which builds matching mails for a customer from the template files
''' and listing rows, turns the customer's wish record into display texts, and formats floors,
''' amounts, zero texts and flags. ListingHost adds two contrasting listings with their fees, price
''' history, buildings and type master, and sets the colours and URLs the mails use. ReadTemplate
''' passes only listing numbers from both listing tables, so the class reads each listing's other
''' columns itself. ReadParts cuts the PC text template down to a per-listing part, so single keys
''' can be tested. Each test takes a new clsMatchingTemplate after its inserts, because clsSendData
''' reads the master tables when it is made.
''' </summary>
Public Class MatchingTemplateTests

	' Two listings: 12345 with every part set, 20 with the schema's defaults.
	Private Shared Function ListingHost(ParamArray inserts() As String) As TestHost
		' Listing 12345 has fees in slots 1 and 3, two price history rows, and building 7, whose
		' second column is 1. Listing 20 has building 8 with 0, and the tests show it gets no
		' related-listing link. Extra inserts come after these, so their listings are last in the
		' mail.
		Dim host As New TestHost({
			"INSERT INTO 顧客管理 (顧客番号, 氏名) VALUES (1, '山田 太郎')",
			"INSERT INTO T_取扱物件 (物件番号, 種別, 種目コード, HP公開, 沿線名, 駅名, 徒歩, バス停名, バス停手段, バス停時間, 最寄施設距離, 住所1, 住所2, 賃料, 共益費_管理費, 敷金, 敷金単位, 礼金, 礼金単位, 部屋数, 間取, 面積㎡, 階, 階建, 西暦築年月) " &
				"VALUES (12345, 0, '10', 1, '山手線', '渋谷', 5, '駅前', '徒歩', 5, 300, '東京都', '渋谷区1-1', 80000, 5000, 1, 'ヶ月', 0, 'ヶ月', 2, 'LDK', 55.5, 3, 10, '2000/04')",
			"INSERT INTO T_取扱物件 (物件番号) VALUES (20)",
			"INSERT INTO T_物件諸費用 VALUES (12345, 1, 15000, '鍵交換'), (12345, 3, 0, '清掃')",
			"INSERT INTO 価格履歴マスタ VALUES (1, 12345, 85000, '円'), (2, 12345, 82000, '円')",
			"INSERT INTO 棟マスタ VALUES (7, 1), (8, 0)",
			"INSERT INTO 棟物件 VALUES (7, 12345), (8, 20)",
			"INSERT INTO 種目マスタ VALUES (0, 1, 'マンション'), (0, 2, 'アパート'), (1, 1, '店舗'), (1, 2, '事務所')"}.Concat(inserts).ToArray())
		With host.IniString.Config
			.Syousai = "http://example.jp/" : .TrainNm = "沿線" : .StationNm = "駅" : .Email = "info@example.jp"
			' Colours are set without "#", which the HTML mail adds in front.
			.EkiTitle = "000080" : .EkiTitleFont = "FFFFFF" : .EkiOddLine = "FFFFFF" : .EkiOddLineFont = "000000"
			.EkiEvenLine = "EEEEEE" : .EkiEvenLineFont = "333333"
		End With
		host.IniString.Dyn.PC_Detail = "http://example.jp/dyn?no="
		host.IniString.Dyn.SMF_Detail = "http://example.jp/smf?no="
		Return host
	End Function

	Private Shared Function ReadTemplate(ByVal host As TestHost, ByVal matching As clsMatchingTemplate, ByVal SendType As Integer, ByVal MailType As Integer, Optional ByVal MailCategory As Integer = 0) As String
		' The DataTable holds only 物件番号, so every other field in the output is read by
		' ReadTemplate itself.
		Return matching.ReadTemplate(host.Customer(), host.Table("SELECT 物件番号 FROM T_取扱物件 UNION ALL SELECT 物件番号 FROM T_不要物件"), SendType, MailType, MailCategory)
	End Function

	' ReadTemplate with the per-listing parts of the PC text mail replaced by parts
	Private Shared Function ReadParts(ByVal host As TestHost, ByVal parts As String, Optional ByVal MailCategory As Integer = 0) As String
		Dim matching As clsMatchingTemplate = host.Matching()
		' The outer template is only the listing-info key, so the result is the per-listing part
		' once for each listing, with nothing around it.
		matching.cHinagata.TextTemplates.Matching_c = "[[ %物件情報% ]]"
		matching.cHinagata.TextTemplates.Matching_parts = parts
		Return ReadTemplate(host, matching, 0, 0, MailCategory)
	End Function

	<Fact>
	Public Sub ReadTemplate_FillsPcTextMail()
		Dim host As TestHost = ListingHost()
		' Building age in whole years from month 4 of 2000. After 25 years and 3 months the months
		' are 25×12 + 3 − 4 = 299, and 299 \ 12 gives 24.
		Dim age As Integer = ((Now.Year - 2000) * 12 + Now.Month - 4) \ 12

		' For 12345 the previous rent shown is 82,000, from the history row numbered 2, not 85,000
		' from row 1. The 0 fee of 清掃 shows as "---", like the empty fee slots 2 and 4. The
		' walking minutes on the 最寄 line come out full-width. Listing 20 holds only defaults, so
		' every field shows "---" and its link lines are empty.
		Assert.Equal(String.Join(vbCrLf, {
			"ご希望の条件に合う物件をご案内いたします。",
			"■物件番号：12345　マンション",
			"沿線：山手線　駅：渋谷　徒歩：5分",
			"最寄：駅前より徒歩５分 300m",
			"住所：東京都渋谷区1-1",
			"賃料：80,000円（変更前：82,000円）　管理費：5,000円　敷金：1ヶ月　礼金：0ヶ月",
			"鍵交換：15,000円　---：---　清掃：---　---：---",
			"間取：2LDK　面積：55.5平米　階：3／10　築年月：2000年04月 ( 築" & age & "年 )",
			"詳細 : http://example.jp/syousai/2/12345ssi.html",
			"詳細 : http://example.jp/dyn?no=12345",
			"スマートフォン : http://example.jp/smf?no=12345",
			"関連物件 : http://example.jp/g/syousai/7dat.html",
			"■物件番号：20　---",
			"沿線：---　駅：---　徒歩：---",
			"最寄：---",
			"住所：---",
			"賃料：---（変更前：---）　管理費：---　敷金：---　礼金：---",
			"---：---　---：---　---：---　---：---",
			"間取：---　面積：---　階：---　築年月：---",
			"", "", "", "", "",
			"お問い合わせ：info@example.jp", ""}), ReadTemplate(host, host.Matching(), 0, 0))
	End Sub

	<Fact>
	Public Sub ReadTemplate_FillsPcHtmlMail()
		Dim host As TestHost = ListingHost()
		Dim header As String = "<TH><FONT color=""#FFFFFF"">{0}</FONT></TH>"
		Dim cell As String = "<TD><FONT color=""#{0}"">{1}</FONT></TD>"
		Dim link As String = "<TD align=""middle""><FONT size=""2""><A href={0} target=""_blank"">詳細</A></FONT></TD>"
		Dim noLink As String = "<TD align=""middle"">　</TD>"

		' The header row uses EkiTitle and EkiTitleFont. Listing 12345 takes the odd-line colours
		' and listing 20 the even-line ones. Cells without a link hold a full-width space.
		Assert.Equal(String.Join(vbCrLf, {
			"<HTML><HEAD><META http-equiv=""Content-Type"" content=""text/html; charset=iso-2022-jp""></HEAD><BODY>",
			"",
			"<TABLE border=""1"">",
			"<TR bgcolor=""#000080"">" & String.Format(header, "物件番号") & String.Format(header, "沿線") & String.Format(header, "駅") & String.Format(header, "賃料") &
				"<TH align=""middle""><FONT color=""#FFFFFF"" size=""2"">詳細</FONT></TH><TH align=""middle""><FONT color=""#FFFFFF"" size=""2"">詳細</FONT></TH>" &
				"<TH align=""middle""><FONT color=""#FFFFFF"" size=""2"">スマートフォン</FONT></TH><TH align=""middle""><FONT color=""#FFFFFF"" size=""2"">関連物件</FONT></TH></TR>",
			"<TR bgcolor=""#FFFFFF"">" & String.Format(cell, "000000", "12345") & String.Format(cell, "000000", "山手線") & String.Format(cell, "000000", "渋谷") & String.Format(cell, "000000", "80,000円") &
				String.Format(link, "http://example.jp/syousai/2/12345ssi.html") & String.Format(link, """http://example.jp/dyn?no=12345""") &
				String.Format(link, """http://example.jp/smf?no=12345""") & String.Format(link, "http://example.jp/g/syousai/7dat.html") & "</TR>",
			"<TR bgcolor=""#EEEEEE"">" & String.Format(cell, "333333", "20") & String.Format(cell, "333333", "---") & String.Format(cell, "333333", "---") & String.Format(cell, "333333", "---") &
				noLink & noLink & noLink & noLink & "</TR>",
			"</TABLE>",
			"<P>info@example.jp</P></BODY></HTML>", ""}), ReadTemplate(host, host.Matching(), 0, 1))
	End Sub

	<Fact>
	Public Sub ReadTemplate_FillsMobileMailWithLinkByCellular()
		Dim host As TestHost = ListingHost()
		Dim matching As clsMatchingTemplate = host.Matching()
		' {0} is where the first listing's detail line goes.
		Dim mail As String = String.Join(vbCrLf, {
			"山田 太郎様",
			"No.12345 マンション", "渋谷 5分", "80,000円 2LDK", "{0}",
			"No.20 ---", "--- ---", "--- ---", "",
			"", "info@example.jp", ""})

		' The same object is used for both calls, so Cellular is read at each ReadTemplate, not
		' when the object is made.
		host.IniString.Config.Cellular = 1
		Assert.Equal(String.Format(mail, "詳細 : http://example.jp/PhHtml/syousai/2/12345.html"), ReadTemplate(host, matching, 1, 0))
		host.IniString.Config.Cellular = 0
		' With Cellular 0 the line still stands, but empty.
		Assert.Equal(String.Format(mail, ""), ReadTemplate(host, matching, 1, 0))
	End Sub

	<Fact>
	Public Sub ReadTemplate_ReadsListingOnlyInFuyouBukken()
		Dim host As TestHost = ListingHost(
			"INSERT INTO T_不要物件 (物件番号, 賃料) VALUES (30, 90000)",
			"INSERT INTO T_物件諸費用 VALUES (30, 1, 10000, '仲介')")

		' Listing 30 is only in T_不要物件, yet its rent and fee are filled, so ReadTemplate also
		' looks a listing up there.
		Assert.EndsWith("|30 90,000円 仲介10,000円|", ReadParts(host, "|[[ %物件番号% ]] [[ %賃料% ]] [[ %諸費用名1% ]][[ %諸費用額1% ]]|"))
	End Sub

	<Fact>
	Public Sub ReadTemplate_DetailLinkByPublicationAndOption()
		Dim host As TestHost = ListingHost(
			"INSERT INTO T_取扱物件 (物件番号, HP公開, 公開オプション, 種別) VALUES (1, 1, 1, 1), (2, 1, 2, 0), (3, 0, 0, 0)")
		Dim parts As String = "[[ %物件番号% ]]:[[ %詳細リンク% ]]|"

		' By default, among the new rows only listing 1 gets a link. Option 2 and the unpublished
		' listing get none.
		Assert.Equal("12345:http://example.jp/syousai/2/12345ssi.html|20:|1:http://example.jp/mail/syousai/0/1dat.html|2:|3:|", ReadParts(host, parts))
		host.IniString.Config.AttestMode = 1
		' AttestMode 1 adds the kaiin link for the option-2 listing and leaves the others as they
		' were.
		Assert.Equal("12345:http://example.jp/syousai/2/12345ssi.html|20:|1:http://example.jp/mail/syousai/0/1dat.html|2:http://example.jp/kaiin/syousai/0/2ssi.html|3:|", ReadParts(host, parts))
		' MailCategory 1 removes every detail link.
		Assert.Equal("12345:|20:|1:|2:|3:|", ReadParts(host, parts, MailCategory:=1))
	End Sub

	<Fact>
	Public Sub ReadTemplate_WritesVehicleRestrictionWithWeight()
		Dim host As TestHost = ListingHost("INSERT INTO T_取扱物件 (物件番号, 車長, 車幅, 重量) VALUES (40, 500, 190, 2.5)")

		' Lengths are written in cm and the weight with a full-width ｔ.
		Assert.EndsWith("|車長 500cm 車幅 190cm 重量 2.5ｔ|", ReadParts(host, "|[[ %車両制限% ]]|"))
	End Sub

	<Fact>
	Public Sub KBreadSet_ReadsWishRecordAsText()
		Dim host As TestHost = ListingHost(
			"INSERT INTO 沿線マスタ VALUES (1, '山手線')",
			"INSERT INTO 駅マスタ VALUES (1, 2, '渋谷'), (1, 5, '品川')",
			"INSERT INTO 間取マスタ VALUES (1, 'K'), (2, 'DK'), (3, 'LDK')",
			"INSERT INTO 特選マスタ VALUES (1, 0, '駅近'), (2, 0, '角部屋'), (3, 0, '南向き'), (1, 1, '路面')",
			"INSERT INTO 特色マスタ VALUES (1, 0, 'ペット可'), (2, 0, '楽器可')",
			"INSERT INTO 顧客希望管理 (顧客番号, 希望番号, 物件種別, 種目コード, 沿線番号, 駅番号min, 駅番号max, 賃料min, 賃料max, 間取min, 間取max, タイプ, 区分, 面積min, 面積max, 面積単位, 階数min, 築年月min, 築年数, バス, 徒歩max, 距離, 住所, 小学校区, 評価点min, 特選コード, 特色コード) " &
				"VALUES (1, 2, 0, '11', 1, 2, 5, 50000, 100000, 2, 103, 'ファミリー', '賃貸', 40, 80, '㎡', 4, '2000/04', 10, 'バス可', 10, -1, '渋谷区', '第一小', 3, '101', '01')")
		' CustHopeNum 2 selects the wish row with 希望番号 2.
		host.IniString.Config.CustHopeNum = 2

		Dim wishes As clsMatchingTemplate.MATCH_KIBOUHTML_STRUCT = host.Matching().KBreadSet(host.Customer())

		' 種目コード "11" with 物件種別 0 gives both type-0 entries joined by ･. Stations 2 to 5 give
		' 渋谷～品川, and 間取 2 and 103 give 1DK～2LDK. 階数min 4 comes out full-width, 築年月 is written in
		' the Heisei era, and 距離 -1 gives "---". 特選コード "101" picks entries 1 and 3 of type 0 and
		' leaves out 路面 of type 1. 特色コード "01" picks entry 2.
		Assert.Equal("マンション･アパート|山手線|渋谷～品川|\50,000～\100,000|---|1DK～2LDK|ファミリー|賃貸|40平米～80平米|３階以上|平成12年04月～ |築10年未満|バス可|10分以下|---|渋谷区|第一小|---|3～ |駅近、南向き|楽器可",
			String.Join("|", {wishes.strSyumoku, wishes.strTrainName, wishes.strStationName, wishes.strPay, wishes.strTuboPay, wishes.strMadori, wishes.strType, wishes.strRank,
				wishes.strMenseki, wishes.strkai, wishes.strTikuDate, wishes.strChikunensu, wishes.strBusChk, wishes.strWalk, wishes.strDistance, wishes.strAddress,
				wishes.strSyougaku, wishes.strChuugaku, wishes.strEvaluation, wishes.strTokusen, wishes.strTokusyoku}))
	End Sub

	<Fact>
	Public Sub KBreadSet_ShowsUnsetRangesAndTsuboArea()
		Dim host As TestHost = ListingHost(
			"INSERT INTO 顧客希望管理 (顧客番号, 物件種別, 沿線番号, 駅番号min, 駅番号max, 間取min, 間取max, 面積min, 面積単位, 徒歩max, 距離) " &
				"VALUES (1, 1, -1, -1, -1, -1, -1, 100, '坪', -1, 300)")

		Dim wishes As clsMatchingTemplate.MATCH_KIBOUHTML_STRUCT = host.Matching().KBreadSet(host.Customer())

		' -1 marks a field as unset and gives "---". An area of 100 with unit 坪 shows as 30.25坪,
		' which is 100 × 0.3025. 距離 300 gives 300ｍ以内, and an unset upper bound leaves "～ ".
		Assert.Equal("---|---|---|---|---|---|30.25坪～ |---|---|---|300ｍ以内|---|---|---",
			String.Join("|", {wishes.strSyumoku, wishes.strTrainName, wishes.strStationName, wishes.strPay, wishes.strTuboPay, wishes.strMadori, wishes.strMenseki,
				wishes.strkai, wishes.strTikuDate, wishes.strWalk, wishes.strDistance, wishes.strEvaluation, wishes.strTokusen, wishes.strTokusyoku}))
	End Sub

	<Fact>
	Public Sub GetKibouData_FillsWishKeysAndColoursOnlyForHtml()
		Dim host As TestHost = ListingHost()
		Dim matching As clsMatchingTemplate = host.Matching()
		Dim wishes As New clsMatchingTemplate.MATCH_KIBOUHTML_STRUCT With {.strSyumoku = "マンション", .strTrainName = "山手線", .strWalk = "10分以下", .strDistance = "---", .strPay = "---"}
		Dim text As String = "<[[ %希望条件ヘッダ背景色% ]]>[[ %沿線名ヘッダ% ]]:[[ %希望沿線名% ]] [[ %希望種目% ]] [[ %希望徒歩距離ヘッダ% ]]:[[ %希望徒歩距離% ]] [[ %希望賃料% ]][[ %不明% ]]"

		' MailType 0 empties the colour key. The header keys give TrainNm and 徒歩, and the unknown
		' key 不明 is dropped from the result.
		Assert.Equal("<>沿線:山手線 マンション 徒歩:10分以下 ---", matching.GetKibouData(text, wishes, 0))
		' MailType 1 fills the colour key with "#" followed by EkiTitle.
		Assert.Equal("<#000080>沿線:山手線 マンション 徒歩:10分以下 ---", matching.GetKibouData(text, wishes, 1))
	End Sub

	<Fact>
	Public Sub KaiStrMakeAndFlrNumChng_WriteFloors()
		Dim matching As clsMatchingTemplate = New TestHost().Matching()

		' Negative floors get a "B" prefix, and 0 gives an empty string.
		Assert.Equal("B2", matching.FlrNumChng(-2))
		Assert.Equal("", matching.FlrNumChng(0))
		Assert.Equal("3", matching.FlrNumChng(3))
		' One floor adds 階, and a range adds ～ and 階. Storeys alone give 階建, and a floor with
		' storeys gives floor／storeys. All zero gives a full-width space.
		Assert.Equal("3階", matching.KaiStrMake(3, 0, 0))
		Assert.Equal("B1～2階", matching.KaiStrMake(-1, 2, 0))
		Assert.Equal("10階建", matching.KaiStrMake(0, 0, 10))
		Assert.Equal("3／10", matching.KaiStrMake(3, 0, 10))
		Assert.Equal("3～5／10", matching.KaiStrMake(3, 5, 10))
		Assert.Equal("　", matching.KaiStrMake(0, 0, 0))
	End Sub

	<Fact>
	Public Sub ReturnZeroOrNothing_WritesAmountsAndZeroTexts()
		Dim host As New TestHost()
		Dim matching As clsMatchingTemplate = host.Matching()
		host.IniString.Config.strTyuusyaZero = "無料"

		' Amounts get thousands separators and 円, or a leading ￥ when the third argument is True.
		' -1 gives an empty string.
		Assert.Equal("8,000円", matching.ReturnZeroOrNothing(8000, ""))
		Assert.Equal("￥8,000", matching.ReturnZeroOrNothing(8000, "", True))
		Assert.Equal("", matching.ReturnZeroOrNothing(-1, ""))
		' Zero with a notation type gives "-" until intTyuusyaZero is non-zero, then the
		' configured text.
		Assert.Equal("-", matching.ReturnZeroOrNothing(0, "", , clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_TYUUSYA))
		host.IniString.Config.intTyuusyaZero = 1
		Assert.Equal("無料", matching.ReturnZeroOrNothing(0, "", , clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_TYUUSYA))
	End Sub

	<Fact>
	Public Sub ReturnZeroNotathion_ChoosesTextOfEachType()
		Dim host As New TestHost()
		Dim matching As clsMatchingTemplate = host.Matching()
		With host.IniString.Config
			.intShikikinZero = 1 : .strShikikinZero = "敷なし" : .strReikinZero = "礼なし"
			.ChangingChinryo = "相談"
		End With

		' Shikikin has its switch on, so its text is used. Reikin has a text but its switch is
		' off, so the default comes back. The rent type uses ChangingChinryo with no switch, and
		' ZERO_ELSE returns the default.
		Assert.Equal("敷なし", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_SHIKIKIN, "-"))
		Assert.Equal("-", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_REIKIN, "-"))
		Assert.Equal("相談", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_CHINRYOU, "-"))
		Assert.Equal("-", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_ELSE, "-"))
	End Sub

	<Fact>
	Public Sub StringToBool_ParsesOnlyWhatCBoolTakes()
		Dim matching As clsMatchingTemplate = New TestHost().Matching()

		' "True" and a non-zero number give True. "0", a blank and other words give False.
		Assert.True(matching.StringToBool("True"))
		Assert.True(matching.StringToBool("1"))
		Assert.False(matching.StringToBool("0"))
		Assert.False(matching.StringToBool(" "))
		Assert.False(matching.StringToBool("はい"))
	End Sub

End Class
