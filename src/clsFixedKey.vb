' Expands placeholders of the form [[ %name% ]] inside a text into values. ReplaceKey first
' collects every placeholder with a regex in GetFixedKeyFromText. It then replaces the built-in
' keys, taking values from the cIniString config, the CustRow customer row, the current date, or
' row counts from GetBukkenCount. Any placeholders still left are looked up in the 固定キーマスタ table
' by GetFixedKeyMast. Its mode column chooses one of three results: a row count of a stored SQL, a
' ＋/－ sum of other keys through GetUseFixedKeyData, or a nested expansion by a new instance.
' Counts are cached in instance fields, so one instance returns the same numbers on every call.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Globalization

Public Class clsFixedKey
	Implements IDisposable

	''' <summary>
	''' Every catch block below writes here. GetFixedKeyFromText rethrows after logging; the other
	''' methods return an empty string or zero instead.
	''' </summary>
	Private _cLog As clsLog
	''' <summary>
	''' Supplies the Config values for the company-contact keys, the date style in GetTodayStyle,
	''' and the NewUpdate day count in GetBukkenCount.
	''' </summary>
	Private _cIniString As clsIniString
	''' <summary>
	''' Within this class, cSendData is only handed on to the nested instance that GetFixedKeyMast
	''' creates for free-mode keys.
	''' </summary>
	Private _cSendData As clsSendData
	''' <summary>
	''' Must hold the columns 氏名, 担当者, 会社_学校名, 部署名 and 役職 whenever the matching keys occur in the
	''' text. ReplaceKey has no handler, so a Nothing row throws straight to its caller.
	''' </summary>
	Private _CustRow As DataRow
	Private _SelectBukkenNo As String

	Public Property cLog() As clsLog
		Get
			Return _cLog
		End Get
		Set(ByVal Value As clsLog)
			_cLog = Value
		End Set
	End Property

	Public Property cIniString() As clsIniString
		Get
			Return _cIniString
		End Get
		Set(ByVal Value As clsIniString)
			_cIniString = Value
		End Set
	End Property

	Public Property cSendData() As clsSendData
		Get
			Return _cSendData
		End Get
		Set(ByVal Value As clsSendData)
			_cSendData = Value
		End Set
	End Property

	Public Property CustRow() As DataRow
		Get
			Return _CustRow
		End Get
		Set(ByVal Value As DataRow)
			_CustRow = Value
		End Set
	End Property

	Public Property SelectBukkenNo() As String
		Get
			Return _SelectBukkenNo
		End Get
		Set(ByVal Value As String)
			_SelectBukkenNo = Value
		End Set
	End Property

	''' <summary>
	''' Maps an enum index to its placeholder text. START, the four mode entries and END have no
	''' placeholder and return an empty string.
	''' </summary>
	Public Function GetFixedKey(ByVal Index As Integer) As String
		Select Case Index
			Case FIXED_KEY_INDEX.KEY_INDEX_COMPANY
				Return FIXED_KEY_COMPANY
			Case FIXED_KEY_INDEX.KEY_INDEX_EMAIL
				Return FIXED_KEY_EMAIL
			Case FIXED_KEY_INDEX.KEY_INDEX_TEL
				Return FIXED_KEY_TEL
			Case FIXED_KEY_INDEX.KEY_INDEX_FAX
				Return FIXED_KEY_FAX
			Case FIXED_KEY_INDEX.KEY_INDEX_ADDRESS
				Return FIXED_KEY_ADDRESS
			Case FIXED_KEY_INDEX.KEY_INDEX_URL
				Return FIXED_KEY_URL
			Case FIXED_KEY_INDEX.KEY_INDEX_PH_URL
				Return FIXED_KEY_PH_URL
			Case FIXED_KEY_INDEX.KEY_INDEX_CUSTNAME
				Return FIXED_KEY_CUSTNAME
			Case FIXED_KEY_INDEX.KEY_INDEX_LAST_CUSTNAME
				Return FIXED_KEY_LAST_CUSTNAME
			Case FIXED_KEY_INDEX.KEY_INDEX_FIRST_CUSTNAME
				Return FIXED_KEY_FIRST_CUSTNAME
			Case FIXED_KEY_INDEX.KEY_INDEX_TANTO
				Return FIXED_KEY_TANTO
			Case FIXED_KEY_INDEX.KEY_INDEX_OFFICE
				Return FIXED_KEY_OFFICE
			Case FIXED_KEY_INDEX.KEY_INDEX_SECTION
				Return FIXED_KEY_SECTION
			Case FIXED_KEY_INDEX.KEY_INDEX_POST
				Return FIXED_KEY_POST
			Case FIXED_KEY_INDEX.KEY_INDEX_AGENTNAME
				Return FIXED_KEY_AGENTNAME
			Case FIXED_KEY_INDEX.KEY_INDEX_TODAY
				Return FIXED_KEY_TODAY
			Case FIXED_KEY_INDEX.KEY_INDEX_ALL_COUNT
				Return FIXED_KEY_ALL_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_OPEN_COUNT
				Return FIXED_KEY_OPEN_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_REACH_COUNT
				Return FIXED_KEY_REACH_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_SYODAN_COUNT
				Return FIXED_KEY_SYODAN_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_HPUP_COUNT
				Return FIXED_KEY_HPUP_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_NONE_HPUP_COUNT
				Return FIXED_KEY_NONE_HPUP_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_NEW_COUNT
				Return FIXED_KEY_NEW_COUNT
			Case FIXED_KEY_INDEX.KEY_INDEX_MEMBER_COUNT
				Return FIXED_KEY_MEMBER_COUNT
			Case Else
				Return ""
		End Select
	End Function

	'＊***　固定で使用する固定キー定数定義　***
	'_会社名
	Private Const FIXED_KEY_COMPANY As String = "[[ %会社名% ]]"
	'_Email
	Private Const FIXED_KEY_EMAIL As String = "[[ %Email% ]]"
	'_TEL
	Private Const FIXED_KEY_TEL As String = "[[ %TEL% ]]"
	'_FAX
	Private Const FIXED_KEY_FAX As String = "[[ %FAX% ]]"
	'_住所
	Private Const FIXED_KEY_ADDRESS As String = "[[ %住所% ]]"
	'_URL
	Private Const FIXED_KEY_URL As String = "[[ %URL% ]]"
	'_携帯用　URL
	Private Const FIXED_KEY_PH_URL As String = "[[ %携帯用URL% ]]"
	'_顧客名
	Private Const FIXED_KEY_CUSTNAME As String = "[[ %顧客名% ]]"
	'_顧客名(姓)
	Private Const FIXED_KEY_LAST_CUSTNAME As String = "[[ %顧客名(姓)% ]]"
	'_顧客名(名)
	Private Const FIXED_KEY_FIRST_CUSTNAME As String = "[[ %顧客名(名)% ]]"
	'_担当者
	Private Const FIXED_KEY_TANTO As String = "[[ %担当者% ]]"
	'_会社_学校名
	Private Const FIXED_KEY_OFFICE As String = "[[ %会社_学校名% ]]"
	'_部署名
	Private Const FIXED_KEY_SECTION As String = "[[ %部署名% ]]"
	'_役職
	Private Const FIXED_KEY_POST As String = "[[ %役職% ]]"
	'_業者名
	Private Const FIXED_KEY_AGENTNAME As String = "[[ %業者名% ]]"
	'_本日
	Private Const FIXED_KEY_TODAY As String = "[[ %本日% ]]"

	'_全物件数
	Private Const FIXED_KEY_ALL_COUNT As String = "[[ %全物件数% ]]"
	'_空き物件数
	Private Const FIXED_KEY_OPEN_COUNT As String = "[[ %空き物件数% ]]"
	'_成約物件数
	Private Const FIXED_KEY_REACH_COUNT As String = "[[ %成約物件数% ]]"
	'_商談中件数
	Private Const FIXED_KEY_SYODAN_COUNT As String = "[[ %商談中件数% ]]"
	'_HP公開数
	Private Const FIXED_KEY_HPUP_COUNT As String = "[[ %HP公開数% ]]"
	'_HP未公開数
	Private Const FIXED_KEY_NONE_HPUP_COUNT As String = "[[ %HP未公開数% ]]"
	'_新着全物件数
	Private Const FIXED_KEY_NEW_COUNT As String = "[[ %新着全物件数% ]]"
	'_会員物件数
	Private Const FIXED_KEY_MEMBER_COUNT As String = "[[ %会員物件数% ]]"

	''' <summary>
	''' Holds the placeholders found by the most recent GetFixedKeyFromText call, in order of
	''' appearance and including duplicates. It is Nothing when that scan found none.
	''' </summary>
	Dim m_MatchKey() As String
	''' <summary>
	''' Count caches for the built-in count keys, filled on first use in ReplaceKey. An empty string
	''' means not fetched yet; a failed query returns "0", which is cached like any other result.
	''' </summary>
	Dim m_SouBukken As String = ""
	Dim m_AkiBukken As String = ""
	Dim m_SeiyakuBukken As String = ""
	Dim m_SyoudanBukken As String = ""
	Dim m_HpKoukai As String = ""
	Dim m_HpMiKoukai As String = ""
	Dim m_KaiinBukken As String = ""
	Dim m_NewBukken As String = ""
	Dim m_NewUpDate As Integer

	''' <summary>
	''' Cache of mode-0 master results, keyed by placeholder text. Element 0 starts with an empty
	''' Name and is never filled; new entries are appended past it.
	''' </summary>
	Dim KeyCollection(0) As KeyCollections
	Private Structure KeyCollections
		Dim Name As String
		Dim Value As String
	End Structure


	''' <summary>
	''' START is -1, so COMPANY is 0 and MEMBER_COUNT is 23. ReplaceKey loops from COMPANY to
	''' FREE_MODE (26), and the entries after MEMBER_COUNT match no Case there.
	''' </summary>
	Public Enum FIXED_KEY_INDEX
		KEY_INDEX_START = -1
		KEY_INDEX_COMPANY
		KEY_INDEX_EMAIL
		KEY_INDEX_TEL
		KEY_INDEX_FAX
		KEY_INDEX_ADDRESS
		KEY_INDEX_URL
		KEY_INDEX_PH_URL
		KEY_INDEX_CUSTNAME
		KEY_INDEX_LAST_CUSTNAME
		KEY_INDEX_FIRST_CUSTNAME
		KEY_INDEX_TANTO
		KEY_INDEX_OFFICE
		KEY_INDEX_SECTION
		KEY_INDEX_POST
		KEY_INDEX_AGENTNAME
		KEY_INDEX_TODAY
		KEY_INDEX_ALL_COUNT
		KEY_INDEX_OPEN_COUNT
		KEY_INDEX_REACH_COUNT
		KEY_INDEX_SYODAN_COUNT
		KEY_INDEX_HPUP_COUNT
		KEY_INDEX_NONE_HPUP_COUNT
		KEY_INDEX_NEW_COUNT
		KEY_INDEX_MEMBER_COUNT
		KEY_INDEX_BUKKEN_SEARCH_MODE
		KEY_INDEX_USE_FIXEDKEY_MODE
		KEY_INDEX_FREE_MODE
		KEY_INDEX_BUKKEN_FIELDS_MODE
		KEY_INDEX_END
	End Enum

	''' <summary>
	''' The values 0, 1 and 2 are compared with the モード column: cast in GetFixedKeyMast, and
	''' concatenated into the SQL filter in GetCountFromFixedKey.
	''' </summary>
	Public Enum FIXED_KEY_MAKEMODE
		enmBukkenSearch
		enmUseFixedKey
		enmFreeMake
	End Enum

	''' <summary>
	''' Returns the text with every resolvable placeholder replaced; unresolved ones stay as
	''' written. blnPrevInstance True stops free-mode master keys from being expanded.
	''' </summary>
	Public Function ReplaceKey(ByVal strText As String, _
			Optional ByVal intSelectKey As FIXED_KEY_INDEX = FIXED_KEY_INDEX.KEY_INDEX_START, _
			Optional ByVal blnPrevInstance As Boolean = False, _
			Optional ByVal BukkenNum As String = "") As String
		Dim intIndex As Integer
		Dim strKey As String
		Dim strValue As String
		Dim strRet As String
		Dim strRetText As String
		strKey = ""
		strValue = ""
		strRetText = ""
		strRet = ""

		' Or evaluates both sides, so the scan always runs. It also fills m_MatchKey as a side
		' effect, even when the text turns out to have no keys.
		If strText = "" Or GetFixedKeyFromText(strText) = False Then
			'「固定キー」を含まない場合
			strRet = strText
			GoTo ReplaceKey_Exit
		Else
			strRetText = strText
			'「固定キー」を含む場合
			For intIndex = FIXED_KEY_INDEX.KEY_INDEX_COMPANY To FIXED_KEY_INDEX.KEY_INDEX_FREE_MODE

				' Re-scans the text on each pass. The loop stops as soon as no placeholder
				' remains, and m_MatchKey is refreshed to the keys still present for the master
				' lookup after the loop.
				If GetFixedKeyFromText(strRetText) = False Then
					Exit For
				End If

				strValue = ""
				Select Case intIndex
					Case FIXED_KEY_INDEX.KEY_INDEX_COMPANY
						strKey = FIXED_KEY_COMPANY
						strValue = cIniString.Config.Company
					Case FIXED_KEY_INDEX.KEY_INDEX_EMAIL
						strKey = FIXED_KEY_EMAIL
						strValue = cIniString.Config.Email
					Case FIXED_KEY_INDEX.KEY_INDEX_TEL
						strKey = FIXED_KEY_TEL
						strValue = cIniString.Config.Tel

					Case FIXED_KEY_INDEX.KEY_INDEX_FAX
						strKey = FIXED_KEY_FAX
						strValue = cIniString.Config.Fax

					Case FIXED_KEY_INDEX.KEY_INDEX_ADDRESS
						strKey = FIXED_KEY_ADDRESS
						strValue = cIniString.Config.Address
					Case FIXED_KEY_INDEX.KEY_INDEX_URL
						strKey = FIXED_KEY_URL
						strValue = cIniString.Config.URL
					Case FIXED_KEY_INDEX.KEY_INDEX_PH_URL
						strKey = FIXED_KEY_PH_URL
						strValue = cIniString.Config.PhURL
					Case FIXED_KEY_INDEX.KEY_INDEX_CUSTNAME
						strKey = FIXED_KEY_CUSTNAME
						strValue = CustRow.Item("氏名").ToString
					Case FIXED_KEY_INDEX.KEY_INDEX_LAST_CUSTNAME
						strKey = FIXED_KEY_LAST_CUSTNAME
						strValue = GetLastCustName(CustRow.Item("氏名").ToString)
					Case FIXED_KEY_INDEX.KEY_INDEX_FIRST_CUSTNAME
						strKey = FIXED_KEY_FIRST_CUSTNAME
						strValue = GetFirstCustName(CustRow.Item("氏名").ToString)
					Case FIXED_KEY_INDEX.KEY_INDEX_TANTO
						strKey = FIXED_KEY_TANTO
						strValue = CustRow.Item("担当者").ToString
					Case FIXED_KEY_INDEX.KEY_INDEX_OFFICE
						strKey = FIXED_KEY_OFFICE
						strValue = CustRow.Item("会社_学校名").ToString
					Case FIXED_KEY_INDEX.KEY_INDEX_SECTION
						strKey = FIXED_KEY_SECTION
						strValue = CustRow.Item("部署名").ToString
					Case FIXED_KEY_INDEX.KEY_INDEX_POST
						strKey = FIXED_KEY_POST
						strValue = CustRow.Item("役職").ToString
					Case FIXED_KEY_INDEX.KEY_INDEX_AGENTNAME
						strKey = FIXED_KEY_AGENTNAME
						' The agent-name key is always replaced by an empty string.
						strValue = ""
					Case FIXED_KEY_INDEX.KEY_INDEX_TODAY
						strKey = FIXED_KEY_TODAY
						strValue = GetTodayStyle()
					Case FIXED_KEY_INDEX.KEY_INDEX_ALL_COUNT
						' The same pattern repeats for each count key: query once through
						' GetBukkenCount, then reuse the cached string on later calls to this
						' instance.
						If m_SouBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_SouBukken = strValue
						Else
							strValue = m_SouBukken
						End If
						strKey = FIXED_KEY_ALL_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_OPEN_COUNT
						If m_AkiBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_AkiBukken = strValue
						Else
							strValue = m_AkiBukken
						End If
						strKey = FIXED_KEY_OPEN_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_REACH_COUNT
						If m_SeiyakuBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_SeiyakuBukken = strValue
						Else
							strValue = m_SeiyakuBukken
						End If
						strKey = FIXED_KEY_REACH_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_SYODAN_COUNT
						If m_SyoudanBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_SyoudanBukken = strValue
						Else
							strValue = m_SyoudanBukken
						End If
						strKey = FIXED_KEY_SYODAN_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_HPUP_COUNT
						If m_HpKoukai = "" Then
							strValue = GetBukkenCount(intIndex)
							m_HpKoukai = strValue
						Else
							strValue = m_HpKoukai
						End If
						strKey = FIXED_KEY_HPUP_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_NONE_HPUP_COUNT
						If m_HpMiKoukai = "" Then
							strValue = GetBukkenCount(intIndex)
							m_HpMiKoukai = strValue
						Else
							strValue = m_HpMiKoukai
						End If
						strKey = FIXED_KEY_NONE_HPUP_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_NEW_COUNT
						If m_NewBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_NewBukken = strValue
						Else
							strValue = m_NewBukken
						End If
						strKey = FIXED_KEY_NEW_COUNT
					Case FIXED_KEY_INDEX.KEY_INDEX_MEMBER_COUNT
						If m_KaiinBukken = "" Then
							strValue = GetBukkenCount(intIndex)
							m_KaiinBukken = strValue
						Else
							strValue = m_KaiinBukken
						End If
						strKey = FIXED_KEY_MEMBER_COUNT
				End Select

				' VB Replace compares exactly and replaces every occurrence. A key that the
				' case-insensitive scan found but that is spelled in another case is not replaced
				' here; it is left for the master lookup below.
				strRetText = Replace(strRetText, strKey, strValue)
			Next

			'新規フリー定義
			If Not m_MatchKey Is Nothing Then
				' The list comes from the last scan in the loop above, so it can still name a key
				' that the final pass replaced. For such a key, Replace simply finds nothing.
				For intIndex = 0 To UBound(m_MatchKey)
					If UBound(m_MatchKey) >= intIndex Then
						strKey = m_MatchKey(intIndex)
						' An empty result, from a missing master row, an unknown mode or an error,
						' leaves the placeholder visible in the output.
						strValue = GetFixedKeyMast(m_MatchKey(intIndex), blnPrevInstance)
						'「値」が見つかった場合
						If strValue <> "" Then
							strRetText = Replace(strRetText, strKey, strValue)
						End If
					End If
				Next
			End If
			strRet = strRetText

		End If

		'関数の戻り値を格納
ReplaceKey_Exit:
		ReplaceKey = strRet
	End Function

	'***　文字列内に「固定キー」が含まれるかどうかをチェック（正規表現）　***
	'注意点：文字比較の時に、大文字と小文字を区別しない（RegexOptions.IgnoreCase定数を設定）
	Private Function GetFixedKeyFromText(ByVal strText As String) As Boolean
		Dim result As Boolean = False
		Dim intCur As Integer
		Dim match As Match
		Dim matchs As MatchCollection

		' Cleared first, so a text without matches leaves m_MatchKey as Nothing rather than
		' holding an older scan's keys.
		m_MatchKey = Nothing

		'正規表現します。
		Dim regex As Regex = _
			New Regex("\[\[ \%.*?\% \]\]", _
				RegexOptions.IgnoreCase Or RegexOptions.Multiline)

		' The lazy .*? stops at the first "% ]]", so "[[ %A% ]][[ %B% ]]" gives two matches, not
		' one. Because . does not cross a line break, a key split over two lines is not found.
		Try
			With regex
				'指定された文字列内で正規表現と一致する文字列があるかをチェックします。
				If .IsMatch(strText) Then

					matchs = regex.Matches(strText)

					' The array grows by one slot per match through ReDim Preserve, keeping the
					' matches in text order.
					For Each match In matchs
						If m_MatchKey Is Nothing Then
							intCur = 0
						Else
							intCur = UBound(m_MatchKey) + 1
						End If
						ReDim Preserve m_MatchKey(intCur)

						m_MatchKey(intCur) = match.Value
					Next

					matchs = Nothing
					match = Nothing

					result = True
				End If
			End With
		Catch oExcept As Exception
			cLog.WriteLog("【GetFixedKeyFromText】" + oExcept.Message)
			' Rethrows after logging, so a regex failure reaches ReplaceKey's caller instead of
			' being treated as "no keys".
			Throw
		Finally
			regex = Nothing
		End Try
		Return (result)
	End Function

	'***　固定キーからデータを取得（マスタに登録された定義）　***
	'固定キーマスタ.モード=0 ''■物件検索モード_（全件数、空き件数、成約件数、商談中件数）
	'固定キーマスタ.モード=1　''■固定キー使用モード_（会員件数）
	'固定キーマスタ.モード=2　''■フリーモード
	Private Function GetFixedKeyMast(ByVal strKey As String, _
									Optional ByVal blnPrevInstance As Boolean = False) As String
		Dim dbCon As OleDbConnection = Nothing
		Dim dt As DataTable = Nothing
		Dim mastRow As DataRow
		Dim rtn_str As String = ""
		Dim intCur As Integer
		Dim RetVal As String

		Try
			dbCon = clsDB.OpenDB(False)
			' Single quotes in the key are doubled for the SQL literal. If several rows share the
			' key, only the first row is used.
			dt = clsDB.GetData(dbCon, "固定キーマスタ WHERE 固定キー = '" + strKey.Replace("'", "''") + "'")
			If dt.Rows.Count > 0 Then
				mastRow = dt.Rows(0)
				' A モード value that is null or not numeric makes CType throw; the catch below logs
				' it and returns an empty string. A mode outside 0 to 2 matches no Case and also
				' gives an empty string.
				Select Case CType(mastRow.Item("モード"), Integer)
					Case FIXED_KEY_MAKEMODE.enmBukkenSearch    ''■物件検索モード_（全件数、空き件数、成約件数、商談中件数）
						' A cached mode-0 result skips both the master row's SQL and the row
						' count. Note that the master table itself is still queried each time.
						For intCur = 0 To UBound(KeyCollection)
							If KeyCollection(intCur).Name = strKey Then
								rtn_str = KeyCollection(intCur).Value
								GoTo GetFixedKeyMast_Exit
							End If
						Next
						' In mode 0, the definition column holds a full SQL statement, and the
						' value is its row count. For example, a query returning 12 rows gives
						' "12".
						rtn_str = GetBukkenSearchData(mastRow.Item("固定キー定義").ToString).ToString
						ReDim Preserve KeyCollection(UBound(KeyCollection) + 1)
						KeyCollection(UBound(KeyCollection)).Name = strKey
						KeyCollection(UBound(KeyCollection)).Value = rtn_str

					Case FIXED_KEY_MAKEMODE.enmUseFixedKey  ''■固定キー使用モード_（会員件数）
						' In mode 1, the definition is a ＋/－ expression over other keys, evaluated
						' by GetUseFixedKeyData.
						rtn_str = GetUseFixedKeyData(mastRow.Item("固定キー定義").ToString).ToString

					Case FIXED_KEY_MAKEMODE.enmFreeMake  ''■フリーモード
						' When blnPrevInstance is True, or the definition is blank, rtn_str stays
						' empty and the key is left unreplaced.
						If blnPrevInstance = False Then
							If Trim(mastRow.Item("固定キー定義").ToString) <> "" Then
								' The definition is expanded by a fresh instance that receives
								' only cLog, cIniString, cSendData and CustRow. SelectBukkenNo and
								' the count caches are not copied, and its ReplaceKey runs with
								' blnPrevInstance False.
								Using cFixedKey As New clsFixedKey
									Try
										cFixedKey.cLog = cLog
										cFixedKey.cIniString = cIniString
										cFixedKey.cSendData = cSendData
										cFixedKey.CustRow = CustRow
										rtn_str = cFixedKey.ReplaceKey(mastRow.Item("固定キー定義").ToString)
									Catch oExcept As Exception
										cLog.WriteLog("【GetFixedKeyMast】" + oExcept.Message)
									Finally
									End Try
								End Using
							End If
						End If

				End Select
			Else
				rtn_str = ""
			End If
' This label sits inside the Try, so the cache-hit GoTo still passes through Finally, and the
' connection is closed.
GetFixedKeyMast_Exit:
			RetVal = rtn_str
		Catch oExcept As Exception
			cLog.WriteLog("【GetFixedKeyMast】" + oExcept.Message)
			RetVal = ""
		Finally
			If Not dbCon Is Nothing Then
				clsDB.CloseDB(dbCon)
			End If
			If Not (dt Is Nothing) Then
				' マネージ コードとアンマネージ コードの両方のリソースを解放
				dt.Dispose()
				' 参照を解放(てい(丁)寧(寧)に)
				dt = Nothing
			End If
		End Try

		Return RetVal
	End Function

	'***　数値【カウント】が含まれる固定キーを検索する時に使用（物件検索モード）　***
	Private Function GetCountFromFixedKey(ByVal strFixedKey As String, Optional ByVal enmMode As FIXED_KEY_MAKEMODE = FIXED_KEY_MAKEMODE.enmBukkenSearch) As String
		Dim dbCon As OleDbConnection = Nothing
		Dim dt As DataTable = Nothing
		Dim rtn_str As String = ""
		Dim RetVal As String
		Try
			dbCon = clsDB.OpenDB(False)
			' enmMode is concatenated as its integer value, so a mode-0 lookup filters on モード=0.
			dt = clsDB.GetData(dbCon, "固定キーマスタ WHERE モード=" & enmMode & " AND 固定キー='" & strFixedKey.Replace("'", "''") & "'")
			If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
				' In mode 0, the stored SQL is run and its row count is returned as text. In mode
				' 1, the raw definition text is returned for the caller to evaluate. Any other
				' mode returns an empty string.
				If enmMode = FIXED_KEY_MAKEMODE.enmBukkenSearch Then ''■物件検索モード_（全件数、空き件数、成約件数、商談中件数）
					rtn_str = GetBukkenSearchData(dt.Rows(0).Item("固定キー定義").ToString).ToString
				ElseIf enmMode = FIXED_KEY_MAKEMODE.enmUseFixedKey Then   ''■固定キー使用モード_（会員件数）
					rtn_str = dt.Rows(0).Item("固定キー定義").ToString
				End If
			End If
			RetVal = rtn_str
		Catch oExcept As Exception
			cLog.WriteLog("【GetCountFromFixedKey】" + oExcept.Message)
			RetVal = ""
		Finally
			If Not dbCon Is Nothing Then
				clsDB.CloseDB(dbCon)
			End If
			If Not (dt Is Nothing) Then
				' マネージ コードとアンマネージ コードの両方のリソースを解放
				dt.Dispose()
				' 参照を解放(てい(丁)寧(寧)に)
				dt = Nothing
			End If
		End Try
		Return RetVal
	End Function

	'***　物件検索データを取得（固定キー定義値用）　***
	Public Function GetBukkenSearchData(ByVal strSQL As String, Optional ByVal strCountField As String = "物件番号") As Long
		Dim dbCon As OleDbConnection = Nothing
		Dim dt As DataTable = Nothing
		If strSQL = "" Then Return 0
		Try
			dbCon = clsDB.OpenDB(False)
			dt = clsDB.GetDataFromSql(dbCon, strSQL)
			If Not dt Is Nothing Then
				Return dt.Rows.Count
			Else
				Return 0
			End If
		Catch oExcept As Exception
			cLog.WriteLog("【GetBukkenSearchData】" + oExcept.Message)
			Return 0
		Finally
			If Not dbCon Is Nothing Then
				clsDB.CloseDB(dbCon)
			End If
			If Not (dt Is Nothing) Then
				' マネージ コードとアンマネージ コードの両方のリソースを解放
				Call dt.Dispose()
				' 参照を解放(てい(丁)寧(寧)に)
				dt = Nothing
			End If
		End Try
	End Function

	'***　固定キーからデータを取得（定義済みの固定キーから取得）　***
	Private Function GetUseFixedKeyData(ByVal strData As String) As Long
		Dim arrNum() As String
		Dim lngCount As Integer
		Dim lngRet As Long
		Dim strItem As String

		arrNum = Split(strData, "　")

		' A definition with no full-width space is a single token and yields 0, even if it is a
		' number.
		If UBound(arrNum) <= 0 Then Return 0

		For lngCount = 0 To UBound(arrNum)
			' Mode 0 is tried first. Its result is a row count, so a key found there never falls
			' back to mode 1, even when the count is "0".
			If InStr(1, arrNum(lngCount), "[[ %") <> 0 Then
				strItem = GetCountFromFixedKey(arrNum(lngCount), FIXED_KEY_MAKEMODE.enmBukkenSearch)
				If strItem = "" Then
					' A mode-1 key is itself an expression, so it is evaluated recursively, and
					' its numeric result replaces the token.
					strItem = GetCountFromFixedKey(arrNum(lngCount), FIXED_KEY_MAKEMODE.enmUseFixedKey)
					If strItem <> "" Then
						strItem = GetUseFixedKeyData(strItem).ToString
					End If
				ElseIf strItem = "Nothing" Then
					strItem = ""
				End If
				' A key found in neither mode counts as 0.
				arrNum(lngCount) = IIf(strItem = "", "0", strItem).ToString
			End If
		Next
		' The first token must be numeric after resolution. Otherwise CType throws, and the
		' exception propagates to the caller's handler.
		lngRet = CType(arrNum(0), Long)

		' A trailing ＋ or － has no operand and is skipped.
		For lngCount = 0 To UBound(arrNum) - 1
			' Only tokens that directly follow ＋ or － are added or subtracted; any other token
			' after the first is ignored.
			If arrNum(lngCount) = "＋" Then
				lngRet += CType(arrNum(lngCount + 1), Long)
			ElseIf arrNum(lngCount) = "－" Then
				lngRet -= CType(arrNum(lngCount + 1), Long)
			End If
		Next
		Return lngRet
	End Function

	'***　本日の表示形式を取得　***
	Dim _TodayStyle As STRUCT_TODAY_STYLE
	Public Property TodayStyle() As STRUCT_TODAY_STYLE
		Get
			Return _TodayStyle
		End Get
		Set(ByVal Value As STRUCT_TODAY_STYLE)
			_TodayStyle = Value
		End Set
	End Property

	''' <summary>
	''' Numbered 0 to 6. These are the same numbers that GetTodayStyle compares against the config
	''' value.
	''' </summary>
	Public Enum STRUCT_TODAY_STYLE
		STYLE_MMDD		'ＭＭ/ｄｄ　表記
		STYLE_YYMMDD	'ｙｙ/ＭＭ/ｄｄ　表記
		STYLE_YYYYMMDD	'ｙｙｙｙ/ＭＭ/ｄｄ　表記
		JAPAN_MMDD
		JAPAN_YYMMDD
		JAPAN_YYYYMMDD
		JAPAN_STYLE
	End Enum

	Public Function GetTodayStyle() As String
		Dim TodayStr As String = ""

		' Chosen by the config value, numbered as STRUCT_TODAY_STYLE, not by the TodayStyle
		' property. A value outside 0 to 6 gives an empty string. Format writes "/" as the current
		' culture's date separator.
		Select Case cIniString.Config.TodayStyle
			Case STRUCT_TODAY_STYLE.STYLE_YYYYMMDD		'ｙｙｙｙ/ＭＭ/ｄｄ　表記
				TodayStr = Format(Now(), "yyyy/MM/dd")
			Case STRUCT_TODAY_STYLE.STYLE_YYMMDD		'ｙｙ/ＭＭ/ｄｄ　表記
				TodayStr = Format(Now(), "yy/MM/dd")
			Case STRUCT_TODAY_STYLE.STYLE_MMDD		'ＭＭ/ｄｄ　表記
				TodayStr = Format(Now(), "MM/dd")
			Case STRUCT_TODAY_STYLE.JAPAN_YYYYMMDD		'ｙｙｙｙ年ＭＭ月ｄｄ日　表記
				TodayStr = Format(Now(), "yyyy年MM月dd日")
			Case STRUCT_TODAY_STYLE.JAPAN_YYMMDD		'ｙｙ年ＭＭ月ｄｄ日　表記
				TodayStr = Format(Now(), "yy年MM月dd日")
			Case STRUCT_TODAY_STYLE.JAPAN_MMDD		'ＭＭ月ｄｄ日　表記
				TodayStr = Format(Now(), "MM月dd日")
			Case STRUCT_TODAY_STYLE.JAPAN_STYLE
				TodayStr = ConvWareki(Now, "ggyy年MM月dd日")	'元号付きの日付を作成
		End Select

		Return TodayStr
	End Function

	'***　元号付きの日付を作成　***
	Private Function ConvWareki(ByVal arg As Date, ByVal DateStyle As String) As String
		Dim cultJapan As CultureInfo
		Dim strDate As String = ""

		' Passing True honours the user's regional overrides. Setting JapaneseCalendar makes "gg"
		' print the era name and "yy" the year within the era.
		cultJapan = New CultureInfo("ja-JP", True)
		cultJapan.DateTimeFormat.Calendar = New JapaneseCalendar()
		strDate = arg.ToString(DateStyle, cultJapan)

		' Only these four era names are shortened to one letter. For example, a 平成 date starts
		' with H followed by the two-digit era year; any other era name stays in full.
		strDate = strDate.Replace("大正", "T")
		strDate = strDate.Replace("明治", "M")
		strDate = strDate.Replace("昭和", "S")
		strDate = strDate.Replace("平成", "H")

		Return strDate

	End Function

	'***　件数取得（定義済み固定キー用）　***
	Private Function GetBukkenCount(ByVal Index As Integer) As String
		Dim dbCon As OleDbConnection = Nothing
		Dim SQLstr As String = ""
		Dim ChkDay As String = ""
		Dim EndDay As String = ""
		Dim dt As DataTable = Nothing
		Dim RetVal As String

		Try
			' The connection is opened before the SQL is chosen, so the Finally closes it even if
			' building the query fails.
			dbCon = clsDB.OpenDB(False)
			Select Case Index
				Case FIXED_KEY_INDEX.KEY_INDEX_ALL_COUNT
					' UNION removes duplicates, so a 物件番号 present in both tables is counted once.
					SQLstr = "SELECT 物件番号 FROM T_取扱物件" & _
							 " UNION SELECT 物件番号 FROM T_不要物件"

				Case FIXED_KEY_INDEX.KEY_INDEX_OPEN_COUNT
					SQLstr = "SELECT 物件番号 FROM T_取扱物件 WHERE 物件分類=0"
				Case FIXED_KEY_INDEX.KEY_INDEX_REACH_COUNT
					SQLstr = "SELECT 物件番号 FROM T_不要物件 WHERE 物件分類=2"

				Case FIXED_KEY_INDEX.KEY_INDEX_SYODAN_COUNT
					SQLstr = "SELECT 物件番号 FROM T_不要物件 WHERE 物件分類=1"

				Case FIXED_KEY_INDEX.KEY_INDEX_HPUP_COUNT
					SQLstr = "SELECT 物件番号 FROM T_取扱物件 WHERE HP公開=True AND 物件分類<>3" & _
							 " UNION SELECT 物件番号 FROM T_不要物件 WHERE HP公開=True AND 物件分類<>3"
				Case FIXED_KEY_INDEX.KEY_INDEX_NONE_HPUP_COUNT
					SQLstr = "SELECT 物件番号 FROM T_取扱物件 WHERE HP公開=False AND 物件分類<>3" & _
							 " UNION SELECT 物件番号 FROM T_不要物件 WHERE HP公開=False AND 物件分類<>3"
				Case FIXED_KEY_INDEX.KEY_INDEX_NEW_COUNT
					' The window covers NewUpdate days including today. With NewUpdate 7, ChkDay
					' is six days back and EndDay is today. InvariantInfo keeps "/" as the
					' separator in the literal whatever the current culture.
					ChkDay = Date.Now.AddDays((-1) * (cIniString.Config.NewUpdate - 1)).ToString("yy/MM/dd", DateTimeFormatInfo.InvariantInfo)
					EndDay = Date.Now.ToString("yy/MM/dd", DateTimeFormatInfo.InvariantInfo)
					SQLstr = "SELECT 物件番号 FROM T_取扱物件 WHERE 登録日>='" & ChkDay & "' AND 登録日<='" & EndDay & "' AND 物件分類=0"

				Case FIXED_KEY_INDEX.KEY_INDEX_MEMBER_COUNT
					SQLstr = "SELECT 物件番号 FROM T_取扱物件 WHERE 公開オプション=2" & _
							 " UNION SELECT 物件番号 FROM T_不要物件 WHERE 公開オプション=2"

			End Select
			dt = clsDB.GetDataFromSql(dbCon, SQLstr)
			If Not dt Is Nothing Then
				' The count is the number of rows returned, as text; a Nothing table or an error
				' gives "0".
				RetVal = dt.Rows.Count.ToString
			Else
				RetVal = "0"
			End If
		Catch oExcept As Exception
			cLog.WriteLog("【GetBukkenCount】" + oExcept.Message)
			RetVal = "0"
		Finally
			If Not dbCon Is Nothing Then
				clsDB.CloseDB(dbCon)
			End If
			If Not (dt Is Nothing) Then
				' マネージ コードとアンマネージ コードの両方のリソースを解放
				Call dt.Dispose()
				' 参照を解放(てい(丁)寧(寧)に)
				dt = Nothing
			End If
		End Try

		Return RetVal
	End Function

	Private Structure POINTAPI
		Dim X As Long
		Dim Y As Long
	End Structure

	Private Const WM_USER As Long = 1024
	Private Const EM_GETSCROLLPOS As Long = (WM_USER + 221)
	Private Const EM_SETSCROLLPOS As Long = (WM_USER + 222)

	Sub New()
	End Sub

	''' <summary>
	''' Returns the text before the first half-width space, so "A B C" gives "A". A name with no
	''' space is returned whole, and an empty name stays empty.
	''' </summary>
	Private Function GetLastCustName(ByVal custName As String) As String
		Dim ChkStr As String
		Dim StrPos As Integer

		ChkStr = custName

		If ChkStr <> "" Then
			StrPos = InStr(1, ChkStr, " ", CompareMethod.Text)
			If StrPos > 0 Then
				ChkStr = Left(ChkStr, StrPos - 1)
			End If
		End If

		GetLastCustName = ChkStr
	End Function

	''' <summary>
	''' Returns everything after the first half-width space, so "A B C" gives "B C". A name with no
	''' space is returned whole, which matches GetLastCustName for the same input.
	''' </summary>
	Private Function GetFirstCustName(ByVal custName As String) As String
		Dim ChkStr As String
		Dim StrPos As Integer

		ChkStr = custName

		If ChkStr <> "" Then
			StrPos = InStr(1, ChkStr, " ", CompareMethod.Text)
			If StrPos > 0 Then
				ChkStr = Mid(ChkStr, StrPos + 1)
			End If
		End If

		GetFirstCustName = ChkStr
	End Function

#Region " IDisposable Support "
	' 重複する呼び出しを検出するには
	Private disposedValue As Boolean

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Nothing is released here; the flag only records that Dispose ran. The Using block in
		' GetFixedKeyMast therefore frees no resources.
		If Not Me.disposedValue Then
			If disposing Then
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
	Public Sub Dispose() Implements IDisposable.Dispose
		' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) 
		' に記述します。
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
#End Region

End Class
