Public Class MatchingTemplateTests

	<Fact>
	Public Sub KaiStrMakeAndFlrNumChng_WriteFloors()
		Dim matching As clsMatchingTemplate = New TestHost().Matching()

		Assert.Equal("B2", matching.FlrNumChng(-2))
		Assert.Equal("", matching.FlrNumChng(0))
		Assert.Equal("3", matching.FlrNumChng(3))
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

		Assert.Equal("8,000円", matching.ReturnZeroOrNothing(8000, ""))
		Assert.Equal("￥8,000", matching.ReturnZeroOrNothing(8000, "", True))
		Assert.Equal("", matching.ReturnZeroOrNothing(-1, ""))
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

		Assert.Equal("敷なし", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_SHIKIKIN, "-"))
		Assert.Equal("-", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_REIKIN, "-"))
		Assert.Equal("相談", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_CHINRYOU, "-"))
		Assert.Equal("-", matching.ReturnZeroNotathion(clsMatchingTemplate.ZERO_NOTATION_TYPE.ZERO_ELSE, "-"))
	End Sub

	<Fact>
	Public Sub StringToBool_ParsesOnlyWhatCBoolTakes()
		Dim matching As clsMatchingTemplate = New TestHost().Matching()

		Assert.True(matching.StringToBool("True"))
		Assert.True(matching.StringToBool("1"))
		Assert.False(matching.StringToBool("0"))
		Assert.False(matching.StringToBool(" "))
		Assert.False(matching.StringToBool("はい"))
	End Sub

End Class
