' Builds the body of a property-matching mail by filling "[[ %name% ]]" placeholders in templates
' taken from cHinagata. ReadTemplate picks a PC text, PC HTML or mobile template and walks the
' FIXED_KEY_INDEX values in order, replacing title, header and colour keys. It expands the
' property-list key by running GetBukkenFieldData once per property row; that method reads the
' property record and fills each key through GetBukkenFieldSpecialData or, failing that,
' GetBukkenFieldNormalData. KBreadSet turns a customer's wish record into display strings in
' MATCH_KIBOUHTML_STRUCT, and GetKibouData writes those strings into a wish-condition template.
' The keys found by the latest scan live in m_MatchKey, which GetFixedKeyFromText overwrites on
' every call, so each fill step rescans its own text first, and ReplaceDeadFixedKey erases
' whatever keys are still left at the end of a pass.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions

''' <summary>
''' ReadTemplate, KBreadSet and GetKibouData use cHinagata, cIniString, cSendData and cLog without
''' checking them, so all four properties must be assigned before those methods are called. Apart
''' from those collaborators, the only state the class carries between calls is m_MatchKey.
''' </summary>
Public Class clsMatchingTemplate

#Region "グローバル変数"

    ''' <summary>
    ''' 固定キー列挙体
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum FIXED_KEY_INDEX
        ''' <summary>
        ''' The numeric order of these values is the order the replacement loops follow.
        ''' ReadTemplate visits ENUM_KEY_TITLE through KEY_INDEX_MIDDLE, and GetKibouData visits
        ''' ENUM_KEY_REQ_HEADBACK_COLOR through KEY_INDEX_END. A new value takes effect only inside
        ''' a loop whose range contains it, and only if that loop's Select Case has a branch for it.
        ''' The START, MIDDLE and END markers have no key string and no branch.
        ''' </summary>
        KEY_INDEX_START = -1
        ENUM_KEY_TITLE = 0
        ENUM_KEY_REQUEST = 1
        ENUM_KEY_PARTS = 2
        ENUM_KEY_PARTS_HEADBACK_COLOR = 3
        ENUM_KEY_PARTS_BACK_COLOR = 4
        ENUM_KEY_REQ_HEADBACK_COLOR = 5
        ENUM_KEY_REQ_BACK_COLOR = 6
        ENUM_KEY_PARTS_HEADFONT_COLOR = 7
        ENUM_KEY_PARTS_FONT_COLOR = 8
        ENUM_KEY_REQ_HEADFONT_COLOR = 9
        ENUM_KEY_REQ_FONT_COLOR = 10
        ENUM_KEY_MAIL = 11
        ENUM_KEY_BUKKENNO = 12
        ENUM_KEY_SEND = 13
        ENUM_KEY_SEND_FORM = 14
        ENUM_KEY_ENSEN_HEADER = 15
        ENUM_KEY_EKI_HEADER = 16
        ENUM_KEY_NUM_HEADER = 17
        ENUM_KEY_FREE1_HEADER = 18
        ENUM_KEY_FREE2_HEADER = 19
        ENUM_KEY_FREE3_HEADER = 20
        ENUM_KEY_NEAR_HEADER = 21
        ENUM_KEY_SYOUSAI_HEADER = 22
        ENUM_KEY_SYOUSAI_LINK = 23
        ENUM_KEY_DYN_HEADER = 24
        ENUM_KEY_DYN_LINK = 25
        ENUM_KEY_SMF_HEADER = 26
        ENUM_KEY_SMF_LINK = 27
        ENUM_KEY_TOU_HEADER = 28
        ''' <summary>
        ''' Values above this marker are reached only by GetKibouData, because ReadTemplate's loop
        ''' stops once its counter passes KEY_INDEX_MIDDLE.
        ''' </summary>
        KEY_INDEX_MIDDLE = 29
        ENUM_KEY_REQ_ITEM = 30
        ENUM_KEY_REQ_RAILWAY = 31
        ENUM_KEY_REQ_STATION = 32
        ENUM_KEY_REQ_BUS = 33
        ENUM_KEY_REQ_WALK = 34
        ENUM_KEY_REQ_ADDRESS = 35
        ENUM_KEY_REQ_PAY = 36
        ENUM_KEY_REQ_TUBOPAY = 37
        ENUM_KEY_REQ_KAI = 38
        ENUM_KEY_REQ_TYPE = 39
        ENUM_KEY_REQ_MADORI = 40
        ENUM_KEY_REQ_AREA = 41
        ENUM_KEY_REQ_YEARSOFOLD = 42
        ENUM_KEY_REQ_CHIKUNENSU = 43
        ENUM_KEY_REQ_SYOUGAKU = 44
        ENUM_KEY_REQ_CHUUGAKU = 45
        ENUM_KEY_REQ_WALK_HEADER = 46
        ENUM_KEY_REQ_RANK = 47
        ENUM_KEY_REQ_EVALUATION = 48
        ENUM_KEY_REQ_TOKUSEN = 49
        ENUM_KEY_REQ_TOKUSYOKU = 50
        KEY_INDEX_END = 51
    End Enum

    '固定キー一覧(テキストエリア内にマッチしたすべての固定キーを格納している)
    Private m_MatchKey() As String

    ''' <summary>
    ''' Selects which pair of zero-display settings ReturnZeroNotathion reads from
    ''' cIniString.Config: a flag saying whether a replacement is enabled, and the replacement text.
    ''' ZERO_ELSE reads no settings, so the caller's own text is returned unchanged.
    ''' </summary>
    Public Enum ZERO_NOTATION_TYPE
        ZERO_SHIKIKIN = 0
        ZERO_REIKIN = 1
        ZERO_HOSYOUKIN = 2
        ZERO_SHIKIBIKI = 3
        ZERO_TYUUKAI = 4
        ZERO_KOUKOKU = 5
        ZERO_TYUUSYA = 6
        ZERO_KANRIHI = 7
        ZERO_TSUBOKANRIHI = 8
        ZERO_SYOHIYOU = 9
        ZERO_CHINRYOU = 10
        ZERO_TSUBOCHINRYOU = 11
        ZERO_ELSE = 12
    End Enum

    '固定キー(PC・携帯・ドラフト)
    Private Const FIXED_KEY_TITLE As String = "[[ %物件情報タイトル% ]]"
    ''' <summary>
    ''' Every key here is written as two brackets, a space, a percent sign, the name, a percent
    ''' sign, a space and two brackets. FixedKeyCheck and GetFixedKeyFromText detect only text in
    ''' exactly that shape, and GetFixedKeyToName strips those characters to get a column name. Keys
    ''' scanned from a property block are compared with these constants by exact string equality, so
    ''' a template key with different spacing is never matched and is simply erased at the end.
    ''' </summary>
    Private Const FIXED_KEY_REQUEST As String = "[[ %希望条件% ]]"
    Private Const FIXED_KEY_PARTS As String = "[[ %物件情報% ]]"
    Private Const FIXED_KEY_PARTS_HEADBACK_COLOR As String = "[[ %物件情報ヘッダ背景色% ]]"
    Private Const FIXED_KEY_PARTS_BACK_COLOR As String = "[[ %物件情報背景色% ]]"
    Private Const FIXED_KEY_REQ_HEADBACK_COLOR As String = "[[ %希望条件ヘッダ背景色% ]]"
    Private Const FIXED_KEY_REQ_BACK_COLOR As String = "[[ %希望条件背景色% ]]"
    Private Const FIXED_KEY_PARTS_HEADFONT_COLOR As String = "[[ %物件情報ヘッダ文字色% ]]"
    Private Const FIXED_KEY_PARTS_FONT_COLOR As String = "[[ %物件情報文字色% ]]"
    Private Const FIXED_KEY_REQ_HEADFONT_COLOR As String = "[[ %希望条件ヘッダ文字色% ]]"
    Private Const FIXED_KEY_REQ_FONT_COLOR As String = "[[ %希望条件文字色% ]]"
    Private Const FIXED_KEY_MAIL As String = "[[ %自メールアドレス% ]]"
    Private Const FIXED_KEY_BUKKENNO As String = "[[ %物件番号チェック% ]]"
    Private Const FIXED_KEY_SEND As String = "[[ %送信ボタン% ]]"
    Private Const FIXED_KEY_SEND_FORM As String = "[[ %送信フォーム% ]]"
    Private Const FIXED_KEY_ENSEN_HEADER As String = "[[ %沿線名ヘッダ% ]]"
    Private Const FIXED_KEY_EKI_HEADER As String = "[[ %駅名ヘッダ% ]]"
    Private Const FIXED_KEY_NUM_HEADER As String = "[[ %物件番号ヘッダ% ]]"
    Private Const FIXED_KEY_FREE1_HEADER As String = "[[ %フリー1ヘッダ% ]]"
    Private Const FIXED_KEY_FREE2_HEADER As String = "[[ %フリー2ヘッダ% ]]"
    Private Const FIXED_KEY_FREE3_HEADER As String = "[[ %フリー3ヘッダ% ]]"
    Private Const FIXED_KEY_NEAR_HEADER As String = "[[ %最寄施設ヘッダ% ]]"
    Private Const FIXED_KEY_SYOUSAI_HEADER As String = "[[ %詳細リンクヘッダ% ]]"
    Private Const FIXED_KEY_SYOUSAI_LINK As String = "[[ %詳細リンク% ]]"
    Private Const FIXED_KEY_DYN_HEADER As String = "[[ %動的リンクヘッダ% ]]"
    Private Const FIXED_KEY_DYN_LINK As String = "[[ %動的リンク% ]]"
    Private Const FIXED_KEY_SMF_HEADER As String = "[[ %スマートフォンリンクヘッダ% ]]"
    Private Const FIXED_KEY_SMF_LINK As String = "[[ %スマートフォンリンク% ]]"
    ''' <summary>
    ''' The keys from FIXED_KEY_ADDRESS to FIXED_KEY_VEHICLE_RESTRICTION have no FIXED_KEY_INDEX
    ''' value. They are filled only when they appear inside a property block, in
    ''' GetBukkenFieldSpecialData.
    ''' </summary>
    Private Const FIXED_KEY_ADDRESS As String = "[[ %住所1+2% ]]"
    Private Const FIXED_KEY_NEARFACILITIES As String = "[[ %最寄施設% ]]"
    Private Const FIXED_KEY_LAYOUT As String = "[[ %間取内容% ]]"
    Private Const FIXED_KEY_BEFOREPAY As String = "[[ %変更前賃料% ]]"
    Private Const FIXED_KEY_DELIVERY As String = "[[ %引渡時期年月% ]]"
    Private Const FIXED_KEY_VEHICLE_RESTRICTION As String = "[[ %車両制限% ]]"
    Private Const FIXED_KEY_REQ_ITEM As String = "[[ %希望種目% ]]"
    Private Const FIXED_KEY_REQ_RAILWAY As String = "[[ %希望沿線名% ]]"
    Private Const FIXED_KEY_REQ_STATION As String = "[[ %希望駅名% ]]"
    Private Const FIXED_KEY_REQ_BUS As String = "[[ %希望バス% ]]"
    Private Const FIXED_KEY_REQ_WALK As String = "[[ %希望徒歩距離% ]]"
    Private Const FIXED_KEY_REQ_ADDRESS As String = "[[ %希望住所% ]]"
    Private Const FIXED_KEY_REQ_PAY As String = "[[ %希望賃料% ]]"
    Private Const FIXED_KEY_REQ_TUBOPAY As String = "[[ %希望坪賃料% ]]"
    Private Const FIXED_KEY_REQ_KAI As String = "[[ %希望階数% ]]"
    Private Const FIXED_KEY_REQ_TYPE As String = "[[ %希望タイプ% ]]"
    Private Const FIXED_KEY_REQ_MADORI As String = "[[ %希望間取% ]]"
    Private Const FIXED_KEY_REQ_AREA As String = "[[ %希望面積% ]]"
    Private Const FIXED_KEY_REQ_YEARSOFOLD As String = "[[ %希望築年月% ]]"
    Private Const FIXED_KEY_REQ_CHIKUNENSU As String = "[[ %希望築年数% ]]"
    Private Const FIXED_KEY_REQ_SYOUGAKU As String = "[[ %希望小学校区% ]]"
    Private Const FIXED_KEY_REQ_CHUUGAKU As String = "[[ %希望中学校区% ]]"
    Private Const FIXED_KEY_REQ_WALK_HEADER As String = "[[ %希望徒歩距離ヘッダ% ]]"
    Private Const FIXED_KEY_REQ_RANK As String = "[[ %希望区分% ]]"
    Private Const FIXED_KEY_REQ_EVALUATION As String = "[[ %希望評価点% ]]"
    Private Const FIXED_KEY_REQ_TOKUSEN As String = "[[ %希望特選% ]]"
    Private Const FIXED_KEY_REQ_TOKUSYOKU As String = "[[ %希望特色% ]]"
    Private Const FIXED_KEY_TOU_HEADER As String = "[[ %棟詳細リンクヘッダ% ]]"
    ''' <summary>
    ''' The building-link key also has no FIXED_KEY_INDEX value and is handled only in
    ''' GetBukkenFieldSpecialData. Its header key is in the index and is also rendered by
    ''' ReadTemplate for HTML mail.
    ''' </summary>
    Private Const FIXED_KEY_TOU_LINK As String = "[[ %棟詳細リンク% ]]"


    '種目ID(MATCH_KIBOUHTML_STRUCTパラメータ用)
    Private Const S_KYOJUU As Long = 0
    ''' <summary>
    ''' S_KYOJUU and P_PARKING are compared with the 物件種別 and 種別 columns. S_KYOJUU selects the
    ''' "ssi.html" detail page and forces a "---" tsubo rent. P_PARKING switches off the layout,
    ''' build-date and contract fields, and changes the unit of 総戸数 to 区画.
    ''' </summary>
    Private Const S_ZIGYOU As Long = 1
    Public Const P_PARKING As Long = 2

    'パス関連定数
    Private Const PATH_MEMBERS As String = "kaiin"
    Private Const PATH_MAIL As String = "mail"
    ''' <summary>
    ''' SyouFilePath and TouFolder make up the building page path built in GetTouPageURL. The
    ''' per-property detail links in GetBukkenFieldSpecialData spell their folder names inline
    ''' instead.
    ''' </summary>
    Private Const SyouFilePath As String = "syousai"
    '詳細ファイル
    Private Const PhHtmlFolder As String = "PhHtml"
    '詳細ファイル(建物単位)
    Private Const TouFolder As String = "g"

    '坪数算出定数
    Private Const FUJITUBO As Single = 0.3025

    '希望データセット用定義
    Public Structure MATCH_KIBOUHTML_STRUCT
        ''' <summary>
        ''' After KBreadSet, each string field holds finished display text, with "---" standing for
        ''' a condition that was not set. lngSyubetu keeps the raw 物件種別 value, which chooses the
        ''' parking branches and the rows read from the 特選 and 特色 masters.
        ''' </summary>
        Dim lngSyubetu As Long '種別
        Dim strSyumoku As String  '希望種目
        Dim strTrainName As String '希望沿線名
        Dim strStationName As String  '希望駅名
        Dim strPay As String  '希望賃料
        Dim strTuboPay As String  '希望坪賃料
        Dim strMadori As String  '希望間取
        Dim strType As String  '希望タイプ
        Dim strMenseki As String  '希望面積
        Dim strkai As String  '希望階数
        Dim strTikuDate As String  '希望築年月
        Dim strChikunensu As String  '希望築年数
        Dim strBusChk As String  '希望バス
        Dim strWalk As String  '希望徒歩距離
        ''' <summary>
        ''' strDistance and strWalk are alternatives. GetKibouData shows strDistance unless it
        ''' equals "---", and it picks the header word 距離 or 徒歩 the same way. KBreadSet gives
        ''' strDistance a value whenever the 距離 column is zero or more, so only a negative 距離 lets
        ''' the walking time show.
        ''' </summary>
        Dim strDistance As String  '希望距離
        Dim strAddress As String  '希望住所
        Dim strRank As String  '希望区分
        Dim strSyougaku As String  '希望小学校区
        Dim strChuugaku As String  '希望中学校区
        Dim strEvaluation As String  '希望評価点
        Dim strTokusen As String  '希望特選
        Dim strTokusyoku As String  '希望特色
    End Structure

#End Region

    ''' <summary>
    ''' These are the backing fields for the four public properties below. They are used directly by
    ''' the template, lookup, database and logging steps.
    ''' </summary>
    Private _cHinagata As clsHinagata
    Private _cIniString As clsIniString
    Private _cSendData As clsSendData
    Private _cLog As clsLog



    Public Property cHinagata() As clsHinagata

        Get

            Return _cHinagata

        End Get

        Set(value As clsHinagata)

            _cHinagata = value

        End Set

    End Property

    Public Property cIniString() As clsIniString

        Get

            Return _cIniString

        End Get

        Set(value As clsIniString)

            _cIniString = value

        End Set

    End Property

    Public Property cSendData() As clsSendData

        Get

            Return _cSendData

        End Get

        Set(value As clsSendData)

            _cSendData = value

        End Set

    End Property

    Public Property cLog() As clsLog

        Get

            Return _cLog

        End Get

        Set(value As clsLog)

            _cLog = value

        End Set

    End Property

    ''' <summary>
    ''' テンプレート読み込み
    ''' </summary>
    ''' <param name="CustRow">顧客行オブジェクト</param>
    ''' <param name="DtEstate">物件テーブルオブジェクト</param>
    ''' <param name="SendType">送信種別(0:PC送信,1:動的URLなし携帯メール,2:携帯デコメール広告なし,3:携帯デコメール広告あり</param>
    ''' <param name="MailType">メールタイプ(0:テキストメール,1:HTMLメール)</param>
    ''' <param name="MailCategory">メール種別</param>
    ''' <returns>メールの本文文字列</returns>
    ''' <remarks></remarks>
    Public Function ReadTemplate(ByVal CustRow As DataRow, ByVal DtEstate As DataTable, ByVal SendType As Integer, ByVal MailType As Integer, ByVal MailCategory As Integer) As String

        ' Selects a template and a property-block template, replaces the main-template keys one
        ' index at a time, and returns the text after a final sweep of leftover keys. SendType
        ' other than 0 always selects the mobile text templates. MailType chooses between the text
        ' and HTML PC templates and decides whether colours and header cells are emitted.
        Dim i As Integer

        Dim TextTemplate As String
        Dim TextParts As String 'メール融合フィールド文字列初期値格納用

        Dim strTemp As String
        Dim strFixed As String

        '**************************************************
        'テキストとHTMLのテンプレートは、SendTypeにより選択
        '**************************************************
        '携帯メールの場合はメールタイプに関わらずテキストのテンプレートから文字列取得する
        If SendType = 0 Then
            '一般PC向けメールの場合
            If MailType = 0 Then
                'テキストメールの場合
                TextTemplate = cHinagata.TextTemplates.Matching_c
                'テキストコピペ用*******************************
                TextTemplate = TextTemplate.Replace(vbCrLf & FIXED_KEY_TITLE & "様向け　物件情報" & vbCrLf, "")
                '***********************************************
                TextParts = cHinagata.TextTemplates.Matching_parts
            Else
                'HTMLメールの場合
                TextTemplate = cHinagata.HtmlTemplates.Matching_c
                'コピペ用**********************************************************************************
                TextTemplate = TextTemplate.Replace("Shift_JIS", "iso-2022-jp")
                ' In the HTML variant only the title phrase is removed, and the surrounding markup
                ' is left in place.
                TextTemplate = TextTemplate.Replace(FIXED_KEY_TITLE & "様向け　物件情報", "")
                'ここまで**********************************************************************************
                TextParts = cHinagata.HtmlTemplates.Matching_parts
            End If
        Else
            '携帯メールの場合
            TextTemplate = cHinagata.TextTemplates.Matching_ph
            ' Mobile mail takes both the outer template and the per-property template from the
            ' text set.
            TextParts = cHinagata.TextTemplates.Matching_parts_ph
        End If
        '************************************************/

        i = FIXED_KEY_INDEX.ENUM_KEY_TITLE

        ' Each pass handles at most one key: the counter i names a FIXED_KEY_INDEX value, and the
        ' Select Case sets the key to find and its replacement. Indexes without a branch (for
        ' example 4, 5, 12, 21 or 23) leave strFixed empty. The VB Replace function returns the
        ' text unchanged when the search string is empty, so those keys survive until
        ' ReplaceDeadFixedKey.
        Do
            '初期化
            strTemp = ""
            strFixed = ""
            '********************************************
            '固定キーがテキストエリア内にもうないなら終了
            '********************************************
            If Not FixedKeyCheck(TextTemplate) Then
                Exit Do
            End If

            Select Case i
                'タイトル置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_TITLE
                    ' Reads the customer row's 氏名 column. Any title key that was not removed for
                    ' PC mail gets the name.
                    strTemp = CustRow.Item("氏名").ToString
                    strFixed = FIXED_KEY_TITLE

                    '希望条件部分の挿入キー
                Case FIXED_KEY_INDEX.ENUM_KEY_REQUEST
                    ' The wish-condition key is always erased here. Wish conditions are filled
                    ' only by GetKibouData, on whatever text its caller passes in.
                    strTemp = ""
                    strFixed = FIXED_KEY_REQUEST

                    '物件情報部分の挿入キー
                Case FIXED_KEY_INDEX.ENUM_KEY_PARTS
                    ' For each estate row, TextParts is rescanned before GetBukkenFieldData runs.
                    ' This is needed because the previous call ended in ReplaceDeadFixedKey, which
                    ' overwrote m_MatchKey with that row's leftover keys (usually Nothing). Rows
                    ' are numbered from 1 for stripe colours, so three rows yield blocks 1, 2 and
                    ' 3 joined in row order. An empty DtEstate leaves strTemp empty, which erases
                    ' the key.
                    Dim i2 As Integer

                    '各物件分ループ
                    For i2 = 0 To DtEstate.Rows.Count - 1
                        '取り込み物件の物件情報コピー用テキスト取得
                        Call GetFixedKeyFromText(TextParts)
                        'テキストに物件情報文字列を追加
                        strTemp = strTemp & GetBukkenFieldData(TextParts, DtEstate.Rows(i2).Item("物件番号").ToString, i2 + 1, MailCategory, SendType, MailType)
                    Next
                    ' The joined property blocks go into the template here. Later indexes in this
                    ' loop can therefore also see keys that the blocks left behind.
                    strFixed = FIXED_KEY_PARTS
                    'メール送信用物件情報ヘッダー背景色ここから******************
                Case FIXED_KEY_INDEX.ENUM_KEY_PARTS_HEADBACK_COLOR
                    ' Text mail leaves strTemp empty, so the colour key is deleted instead of
                    ' getting a colour value.
                    If MailType = 1 Then
                        strTemp = "#" & cIniString.Config.EkiTitle
                    End If
                    strFixed = FIXED_KEY_PARTS_HEADBACK_COLOR
                    '***********************************************************
                    'メール送信用物件情報ヘッダー文字色ここから
                Case FIXED_KEY_INDEX.ENUM_KEY_PARTS_HEADFONT_COLOR
                    If MailType = 1 Then
                        strTemp = "#" & cIniString.Config.EkiTitleFont
                    End If
                    strFixed = FIXED_KEY_PARTS_HEADFONT_COLOR
                    'メール送信用物件情報ヘッダー文字色ここまで****************
                    '自メールアドレス
                Case FIXED_KEY_INDEX.ENUM_KEY_MAIL
                    ' The sender's own address from the settings replaces the key in every mail
                    ' type.
                    strFixed = FIXED_KEY_MAIL
                    strTemp = cIniString.Config.Email


                ' The send-button key and the send-form key are both replaced with an empty
                ' string, which removes them from the mail.
                Case FIXED_KEY_INDEX.ENUM_KEY_SEND
                    strFixed = FIXED_KEY_SEND

                    '送信フォーム名
                Case FIXED_KEY_INDEX.ENUM_KEY_SEND_FORM
                    strFixed = FIXED_KEY_SEND_FORM

                    '沿線名ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_ENSEN_HEADER
                    strFixed = FIXED_KEY_ENSEN_HEADER
                    strTemp = cIniString.Config.TrainNm
                    '駅名ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_EKI_HEADER
                    strFixed = FIXED_KEY_EKI_HEADER
                    strTemp = cIniString.Config.StationNm
                    '物件番号ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_NUM_HEADER
                    strFixed = FIXED_KEY_NUM_HEADER
                    ' BCodeMode 0 gives the header 物件番号; any other value gives 物件コード. This matches
                    ' the choice of value made for the 物件番号 and 物件コード fields in
                    ' GetBukkenFieldNormalData.
                    strTemp = IIf(cIniString.Config.BCodeMode = 0, "物件番号", "物件コード").ToString
                    '物件フリー1ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_FREE1_HEADER
                    strFixed = FIXED_KEY_FREE1_HEADER
                    strTemp = cIniString.Config.BukkenFree1Name
                    '物件フリー2ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_FREE2_HEADER
                    strFixed = FIXED_KEY_FREE2_HEADER
                    strTemp = cIniString.Config.BukkenFree2Name
                    '物件フリー3ヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_FREE3_HEADER
                    strFixed = FIXED_KEY_FREE3_HEADER
                    strTemp = cIniString.Config.BukkenFree3Name

                    '詳細リンクヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_SYOUSAI_HEADER
                    ' For text mail strFixed stays empty, so this key survives the pass. It is
                    ' then erased by ReplaceDeadFixedKey at the end.
                    If MailType = 1 Then
                        strFixed = FIXED_KEY_SYOUSAI_HEADER
                        ' The header cell is always emitted for HTML mail, whatever the rows
                        ' contain. It is coloured with EkiTitleFont, and a "#" is added in front
                        ' of the setting value.
                        strTemp = "<TH" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " color=" & """" & "#" & cIniString.Config.EkiTitleFont & """" & " size=" & """" & "2" & """" & ">" & "詳細" & "</FONT></TH>"
                    End If

                    '動的リンクヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_DYN_HEADER
                    ' Same header cell as the detail-link column, used for the dynamic-link
                    ' column.
                    If MailType = 1 Then
                        strFixed = FIXED_KEY_DYN_HEADER
                        strTemp = "<TH" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " color=" & """" & "#" & cIniString.Config.EkiTitleFont & """" & " size=" & """" & "2" & """" & ">" & "詳細" & "</FONT></TH>"
                    End If

                    'スマートフォンリンク文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_SMF_HEADER
                    ' Header cell for the smartphone-link column. The smartphone link cells come
                    ' from GetBukkenFieldSpecialData.
                    If MailType = 1 Then
                        strFixed = FIXED_KEY_SMF_HEADER
                        strTemp = "<TH" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " color=" & """" & "#" & cIniString.Config.EkiTitleFont & """" & " size=" & """" & "2" & """" & ">" & "スマートフォン" & "</FONT></TH>"
                    End If

                    '棟詳細リンクヘッダー名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_TOU_HEADER
                    ' Header cell for the building-link column. Each row supplies either a link
                    ' cell or a blank cell for it, so every row still has a cell in this column.
                    If MailType = 1 Then
                        strFixed = FIXED_KEY_TOU_HEADER
                        strTemp = "<TH" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " color=" & """" & "#" & cIniString.Config.EkiTitleFont & """" & " size=" & """" & "2" & """" & ">" & "関連物件" & "</FONT></TH>"
                    End If


            End Select

            '**************************
            '固定キーをテキスト文字列に置き換え
            '**************************
            TextTemplate = Replace(TextTemplate, strFixed, strTemp)

            'カウントを増やして次のテキストエリア内の処理へ
            i += 1
        Loop Until i > FIXED_KEY_INDEX.KEY_INDEX_MIDDLE

        ' Removes every key the loop did not fill, such as the text-mail headers or indexes
        ' without a branch, so no raw placeholder reaches the mail.
        TextTemplate = ReplaceDeadFixedKey(TextTemplate)

        Return TextTemplate

    End Function

    ''' <summary>
    ''' Rescans buf into m_MatchKey and deletes every key still present. Afterwards m_MatchKey lists
    ''' the deleted keys, or is Nothing when none were left, and any caller that reads m_MatchKey
    ''' later depends on this. Duplicate entries do no harm, because the first Replace already
    ''' removes every copy.
    ''' </summary>
    Private Function ReplaceDeadFixedKey(ByVal buf As String) As String
        Dim i As Integer
        '**************************************
        'まだ「取込物件を元に置き換えられそうなキー」が残ってるなら
        '**************************************
        If GetFixedKeyFromText(buf) Then
            Dim NullString As String = ""

            ' Each key is replaced with an empty string, across the whole text.
            For i = 0 To UBound(m_MatchKey)
                buf = Replace(buf, m_MatchKey(i), NullString)
            Next
        End If

        Return buf

    End Function

    ''' <summary>
    ''' 顧客希望データからMATCH_KIBOUHTML_STRUCT構造体要素をセット
    ''' </summary>
    ''' <param name="CustRow">顧客情報行オブジェクト</param>
    ''' <returns>希望データが格納されているMATCH_KIBOUHTML_STRUCT構造体</returns>
    ''' <remarks></remarks>
    Public Function KBreadSet(ByVal CustRow As DataRow) As MATCH_KIBOUHTML_STRUCT
        ' Reads the first row of the wish table for this customer and the configured wish number,
        ' and turns each condition into display text. Range conditions become "min～max", with a
        ' space for a missing bound; when both bounds are missing the result is "---". A failed
        ' query returns the default structure, a row with no data returns the structure with empty
        ' fields, and a failure while formatting is logged and rethrown.
        Dim DBCn As Data.OleDb.OleDbConnection = Nothing
        Dim DtK As DataTable = Nothing
        Dim Dr() As DataRow = Nothing
        Dim MatchKibouHTML As MATCH_KIBOUHTML_STRUCT

        ' For a Structure return type, Nothing is the default value: every string is Nothing and
        ' lngSyubetu is 0.
        KBreadSet = Nothing
        MatchKibouHTML = Nothing

        Try
            DBCn = clsDB.OpenDB(False)
            ' The table name is joined with cIniString.SelectNumString, and the query is completed
            ' by the WHERE clause. CLng is applied to the customer number inside the Try, so a
            ' non-numeric 顧客番号 is logged and the default structure is returned.
            DtK = clsDB.GetData(DBCn, "顧客希望管理" & cIniString.SelectNumString & " WHERE 顧客番号=" & CLng(CustRow.Item("顧客番号").ToString) & " AND 希望番号=" & cIniString.Config.CustHopeNum)
        Catch ex As Exception
            ' The connection is closed by the Finally block even on this early return.
            cLog.WriteLog("【KBreadSet】" & ex.Message)
            Return Nothing
        Finally
            If DBCn IsNot Nothing Then
                clsDB.CloseDB(DBCn)
            End If
        End Try

        '検索レコードがある場合
        Try
            ' When no row matches, the structure comes back with only its default values. Every
            ' field is Nothing and never "---".
            If Not DtK Is Nothing Then
                If DtK.Rows.Count > 0 Then
                    '種別代入
                    MatchKibouHTML.lngSyubetu = DtK.Rows(0).Item("物件種別")
                    '希望種目データ読み込み
                    MatchKibouHTML.strSyumoku = GetStrSyumoku(CInt(DtK.Rows(0).Item("物件種別")), DtK.Rows(0).Item("種目コード").ToString, True)
                    ' The true flag lets parking wishes show 駐車場, because GetStrSyumoku returns
                    ' that text only when the flag is set.
                    If MatchKibouHTML.strSyumoku = "" Then MatchKibouHTML.strSyumoku = "---"

                    '希望沿線データ読み込み()
                    If Val(DtK.Rows(0).Item("沿線番号")) > -1 Then
                        Dr = cSendData.DtTrain.Select("表示順位 = " & DtK.Rows(0).Item("沿線番号").ToString)
                        If Dr.Length > 0 Then
                            MatchKibouHTML.strTrainName = Dr(0).Item("沿線名").ToString
                            If MatchKibouHTML.strTrainName = "" Then MatchKibouHTML.strTrainName = "---"
                        Else
                            MatchKibouHTML.strTrainName = "---"
                        End If
                    Else
                        MatchKibouHTML.strTrainName = "---"
                    End If

                    '希望駅名データ読み込み
                    If Val(DtK.Rows(0).Item("沿線番号")) > -1 Then
                        If Val(DtK.Rows(0).Item("駅番号min")) > -1 Then
                            Dr = cSendData.DtTrainStation.Select("沿線表示順位 = " & DtK.Rows(0).Item("沿線番号").ToString & " AND 表示順位 = " & DtK.Rows(0).Item("駅番号min").ToString)
                            If Dr.Length > 0 Then
                                MatchKibouHTML.strStationName = Dr(0).Item("駅名").ToString
                            End If
                        End If
                        MatchKibouHTML.strStationName = MatchKibouHTML.strStationName & "～"
                        If Val(DtK.Rows(0).Item("駅番号max")) > -1 Then
                            Dr = cSendData.DtTrainStation.Select("沿線表示順位 = " & DtK.Rows(0).Item("沿線番号").ToString & " AND 表示順位 = " & DtK.Rows(0).Item("駅番号max").ToString)
                            If Dr.Length > 0 Then
                                MatchKibouHTML.strStationName = MatchKibouHTML.strStationName & Dr(0).Item("駅名").ToString
                            End If
                        End If
                    Else
                        MatchKibouHTML.strStationName = "---"
                    End If
                    ' The result is exactly "～" only when the line was set but neither station was
                    ' found.
                    If MatchKibouHTML.strStationName = "～" Then MatchKibouHTML.strStationName = "---"

                    '希望賃料データ読み込み
                    MatchKibouHTML.strPay = IIf(Val(DtK.Rows(0).Item("賃料min")) > 0, "\" & Format(Val(DtK.Rows(0).Item("賃料min")), "###,##0"), " ").ToString & "～" & IIf(Val(DtK.Rows(0).Item("賃料max")) > 0, "\" & Format(Val(DtK.Rows(0).Item("賃料max")), "###,##0"), " ").ToString
                    ' Only the all-empty form " ～ " becomes "---". A single missing bound keeps
                    ' its space.
                    If MatchKibouHTML.strPay = " ～ " Then MatchKibouHTML.strPay = "---"
                    MatchKibouHTML.strTuboPay = IIf(Val(DtK.Rows(0).Item("坪賃料min")) > 0, "\" & Format(Val(DtK.Rows(0).Item("坪賃料min")), "###,##0"), " ").ToString & "～" & IIf(Val(DtK.Rows(0).Item("坪賃料max")) > 0, "\" & Format(Val(DtK.Rows(0).Item("坪賃料max")), "###,##0"), " ").ToString
                    If MatchKibouHTML.strTuboPay = " ～ " Then MatchKibouHTML.strTuboPay = "---"

                    '希望間取データ読み込み
                    If MatchKibouHTML.lngSyubetu <> P_PARKING Then
                        ' A negative 間取 code means unset. ConvMadori turns a code such as 203 into
                        ' "3" followed by the name of layout number 3.
                        If CInt(DtK.Rows(0).Item("間取min").ToString) >= 0 Then
                            MatchKibouHTML.strMadori = ConvMadori(CInt(DtK.Rows(0).Item("間取min").ToString))
                        Else
                            MatchKibouHTML.strMadori = " "
                        End If

                        MatchKibouHTML.strMadori = MatchKibouHTML.strMadori & "～"
                        If CInt(DtK.Rows(0).Item("間取max").ToString) >= 0 Then
                            MatchKibouHTML.strMadori = MatchKibouHTML.strMadori & ConvMadori(CInt(DtK.Rows(0).Item("間取max").ToString))
                        Else
                            MatchKibouHTML.strMadori = MatchKibouHTML.strMadori & " "
                        End If
                        ' The check only catches the case where both ends were unset.
                        If MatchKibouHTML.strMadori = " ～ " Then MatchKibouHTML.strMadori = "---"
                    Else
                        MatchKibouHTML.strMadori = "---"
                    End If

                    '希望タイプデータ読み込み
                    MatchKibouHTML.strType = IIf(DtK.Rows(0).Item("タイプ").ToString <> "", DtK.Rows(0).Item("タイプ").ToString, "---").ToString

                    '希望区分データ読み込み
                    MatchKibouHTML.strRank = IIf(DtK.Rows(0).Item("区分").ToString <> "", DtK.Rows(0).Item("区分").ToString, "---").ToString

                    ' A unit of 坪 converts the stored value with ConvTuboMenseki. A unit of ㎡ is
                    ' written as 平米, and any other unit text is appended as it is. For example,
                    ' 面積min 20 with unit ㎡ and no maximum gives "20平米～ ".
                    MatchKibouHTML.strMenseki = ""
                    '希望面積データ読み込み
                    If Val(DtK.Rows(0).Item("面積min").ToString) > 0 Then
                        If DtK.Rows(0).Item("面積単位").ToString = "坪" Then
                            MatchKibouHTML.strMenseki = ConvTuboMenseki(DtK.Rows(0).Item("面積min").ToString) & "坪"
                        Else
                            ' The ㎡ symbol is replaced by the text 平米.
                            MatchKibouHTML.strMenseki = DtK.Rows(0).Item("面積min").ToString & IIf(DtK.Rows(0).Item("面積単位").ToString = "㎡", "平米", DtK.Rows(0).Item("面積単位").ToString).ToString
                        End If
                    Else
                        MatchKibouHTML.strMenseki = " "
                    End If
                    MatchKibouHTML.strMenseki = MatchKibouHTML.strMenseki & "～"
                    If Val(DtK.Rows(0).Item("面積max").ToString) > 0 Then
                        If DtK.Rows(0).Item("面積単位").ToString = "坪" Then
                            MatchKibouHTML.strMenseki = MatchKibouHTML.strMenseki & ConvTuboMenseki(DtK.Rows(0).Item("面積max").ToString) & "坪"
                        Else
                            MatchKibouHTML.strMenseki = MatchKibouHTML.strMenseki & DtK.Rows(0).Item("面積max").ToString & IIf(DtK.Rows(0).Item("面積単位").ToString = "㎡", "平米", DtK.Rows(0).Item("面積単位").ToString).ToString
                        End If
                    Else
                        MatchKibouHTML.strMenseki = MatchKibouHTML.strMenseki & " "
                    End If
                    ' Both bounds missing gives " ～ ", which becomes "---".
                    If MatchKibouHTML.strMenseki = " ～ " Then MatchKibouHTML.strMenseki = "---"

                    '希望階データ読み込み
                    Select Case DtK.Rows(0).Item("階数min").ToString
                        ' 階数min holds a code from 1 to 5, not a floor number. Any other value,
                        ' including an empty one, gives "---".
                        Case "1"
                            MatchKibouHTML.strkai = "地下"
                        Case "2"
                            MatchKibouHTML.strkai = "１階"
                        Case "3"
                            MatchKibouHTML.strkai = "２階"
                        Case "4"
                            MatchKibouHTML.strkai = "３階以上"
                        Case "5"
                            MatchKibouHTML.strkai = "複数階"
                        Case Else
                            MatchKibouHTML.strkai = "---"
                    End Select

                    '希望築年月データ読み込み
                    If MatchKibouHTML.lngSyubetu <> P_PARKING Then
                        ' Parking wishes skip this and show "---". For others, each end goes
                        ' through TikuADDateKanjiConv, which expects a "yyyy/MM"-style value.
                        MatchKibouHTML.strTikuDate = ""
                        If Trim(DtK.Rows(0).Item("築年月min").ToString) <> "" Then
                            ' For example, a lower bound in year 2005 and month 4 becomes
                            ' "平成17年04月", because 2005 − 1988 = 17.
                            MatchKibouHTML.strTikuDate = TikuADDateKanjiConv(DtK.Rows(0).Item("築年月min").ToString)
                        Else
                            MatchKibouHTML.strTikuDate = " "
                        End If

                        MatchKibouHTML.strTikuDate = MatchKibouHTML.strTikuDate & "～"
                        If Trim(DtK.Rows(0).Item("築年月max").ToString) <> "" Then
                            MatchKibouHTML.strTikuDate = MatchKibouHTML.strTikuDate & TikuADDateKanjiConv(DtK.Rows(0).Item("築年月max").ToString)
                        Else
                            MatchKibouHTML.strTikuDate = MatchKibouHTML.strTikuDate & " "
                        End If
                        If MatchKibouHTML.strTikuDate = " ～ " Then MatchKibouHTML.strTikuDate = "---"

                    Else
                        ' The remaining fields follow fixed rules. 築年数 above 0 becomes "築N年未満".
                        ' 徒歩max or 距離 of 0 or more becomes minutes or metres, and only negatives
                        ' give "---". Empty text columns become "---".
                        MatchKibouHTML.strTikuDate = "---"
                    End If

                    '希望築年数データ読み込み
                    MatchKibouHTML.strChikunensu = IIf(Val(DtK.Rows(0).Item("築年数")) > 0, "築" & Val(DtK.Rows(0).Item("築年数")) & "年未満", "---").ToString

                    '希望区分バスデータ読み込み
                    MatchKibouHTML.strBusChk = IIf(DtK.Rows(0).Item("バス").ToString <> "", DtK.Rows(0).Item("バス").ToString, "---").ToString

                    '希望区分徒歩データ読み込み
                    MatchKibouHTML.strWalk = IIf(Val(DtK.Rows(0).Item("徒歩max")) >= 0, Val(DtK.Rows(0).Item("徒歩max")) & "分以下", "---").ToString

                    '希望区分距離データ読み込み
                    MatchKibouHTML.strDistance = IIf(Val(DtK.Rows(0).Item("距離")) >= 0, Val(DtK.Rows(0).Item("距離")) & "ｍ以内", "---").ToString

                    '希望住所データ読み込み
                    MatchKibouHTML.strAddress = IIf(DtK.Rows(0).Item("住所").ToString <> "", DtK.Rows(0).Item("住所").ToString, "---").ToString

                    '希望小学校区
                    MatchKibouHTML.strSyougaku = IIf(DtK.Rows(0).Item("小学校区").ToString <> "", DtK.Rows(0).Item("小学校区").ToString, "---").ToString

                    '希望中学校区
                    MatchKibouHTML.strChuugaku = IIf(DtK.Rows(0).Item("中学校区").ToString <> "", DtK.Rows(0).Item("中学校区").ToString, "---").ToString

                    '希望評価点データ読み込み
                    MatchKibouHTML.strEvaluation = IIf(Val(DtK.Rows(0).Item("評価点min")) > 0, Val(DtK.Rows(0).Item("評価点min")), " ").ToString & "～" & IIf(Val(DtK.Rows(0).Item("評価点max")) > 0, Val(DtK.Rows(0).Item("評価点max")), " ").ToString
                    ' Evaluation bounds above 0 are shown as plain numbers. Only when both are
                    ' missing does the text become "---".
                    If MatchKibouHTML.strEvaluation = " ～ " Then MatchKibouHTML.strEvaluation = "---"

                    '希望特選コード
                    MatchKibouHTML.strTokusen = ConvKibouCodeToString(MatchKibouHTML.lngSyubetu, 0, Trim(DtK.Rows(0).Item("特選コード").ToString))
                    ' The 特選 flags are read against the 特選 master, selected by 種別. An empty
                    ' result, including one from a failed master query, is shown as "---".
                    If MatchKibouHTML.strTokusen = "" Then MatchKibouHTML.strTokusen = "---"

                    '希望特色コード
                    MatchKibouHTML.strTokusyoku = ConvKibouCodeToString(MatchKibouHTML.lngSyubetu, 1, Trim(DtK.Rows(0).Item("特色コード").ToString))
                    ' The same flag decoding is applied to the 特色 master, which
                    ' ConvKibouCodeToString selects with an intMaster value of 1.
                    If MatchKibouHTML.strTokusyoku = "" Then MatchKibouHTML.strTokusyoku = "---"

                End If
            End If
            ' Reached also when DtK is Nothing or has no rows. In that case the structure is
            ' returned untouched.
            Return MatchKibouHTML
        Catch ex As Exception
            cLog.WriteLog("【KBreadSet】" & ex.Message)
            ' Errors raised while formatting are logged and passed to the caller; only the earlier
            ' query failure is swallowed.
            Throw
        Finally
            ' DtK is disposed on both the normal path and the error path.
            If Not DtK Is Nothing Then
                DtK.Dispose()
                DtK = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fills the wish-condition keys in strText from a structure produced by KBreadSet. It follows
    ''' the same one-key-per-pass scheme as ReadTemplate, then erases whatever keys are left. Colour
    ''' keys are given a value only when MailType is 1.
    ''' </summary>
    Public Function GetKibouData(strText As String, KibouStruct As MATCH_KIBOUHTML_STRUCT, MailType As Integer) As String
        Dim i As Integer
        Dim TextTemp As String
        Dim FixedKeyTmp As String
        Dim Buf As String = strText

        ' Starts at ENUM_KEY_REQ_HEADBACK_COLOR, so title, wish and property-list keys are never
        ' filled here. They are removed by the final sweep instead.
        i = FIXED_KEY_INDEX.ENUM_KEY_REQ_HEADBACK_COLOR

        Do

            '初期化
            TextTemp = ""
            FixedKeyTmp = ""

            '固定キーがテキストエリア内にもうないなら終了
            If Not FixedKeyCheck(Buf) Then
                ' Ends early once the text holds no key of any kind.
                Exit Do
            End If

            Select Case i
                '希望種目置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_ITEM
                    FixedKeyTmp = FIXED_KEY_REQ_ITEM
                    TextTemp = KibouStruct.strSyumoku

                    '希望沿線名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_RAILWAY
                    FixedKeyTmp = FIXED_KEY_REQ_RAILWAY
                    TextTemp = KibouStruct.strTrainName

                    '希望駅名置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_STATION
                    FixedKeyTmp = FIXED_KEY_REQ_STATION
                    TextTemp = KibouStruct.strStationName

                    '希望バス置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_BUS
                    FixedKeyTmp = FIXED_KEY_REQ_BUS
                    TextTemp = KibouStruct.strBusChk

                    '希望徒歩置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_WALK
                    FixedKeyTmp = FIXED_KEY_REQ_WALK
                    ' Shows the distance when it is set and otherwise the walking time. For
                    ' example, 距離 -1 with 徒歩max 10 shows "10分以下".
                    TextTemp = IIf(KibouStruct.strDistance = "---", KibouStruct.strWalk, KibouStruct.strDistance).ToString

                    '希望住所置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_ADDRESS
                    FixedKeyTmp = FIXED_KEY_REQ_ADDRESS
                    TextTemp = KibouStruct.strAddress

                    '希望賃料置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_PAY
                    FixedKeyTmp = FIXED_KEY_REQ_PAY
                    TextTemp = KibouStruct.strPay


                    '希望坪賃料置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_TUBOPAY
                    FixedKeyTmp = FIXED_KEY_REQ_TUBOPAY
                    TextTemp = KibouStruct.strTuboPay

                    '希望階数置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_KAI
                    FixedKeyTmp = FIXED_KEY_REQ_KAI
                    TextTemp = KibouStruct.strkai

                    '希望タイプ文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_TYPE
                    FixedKeyTmp = FIXED_KEY_REQ_TYPE
                    TextTemp = KibouStruct.strType

                    '希望間取置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_MADORI
                    FixedKeyTmp = FIXED_KEY_REQ_MADORI
                    TextTemp = KibouStruct.strMadori


                    '希望面積置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_AREA
                    FixedKeyTmp = FIXED_KEY_REQ_AREA
                    TextTemp = KibouStruct.strMenseki


                    '希望築年月置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_YEARSOFOLD
                    FixedKeyTmp = FIXED_KEY_REQ_YEARSOFOLD
                    TextTemp = KibouStruct.strTikuDate

                    '希望築年数置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_CHIKUNENSU
                    FixedKeyTmp = FIXED_KEY_REQ_CHIKUNENSU
                    TextTemp = KibouStruct.strChikunensu


                    '希望小学校区置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_SYOUGAKU
                    FixedKeyTmp = FIXED_KEY_REQ_SYOUGAKU
                    TextTemp = KibouStruct.strSyougaku

                    '希望中学校区置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_CHUUGAKU
                    FixedKeyTmp = FIXED_KEY_REQ_CHUUGAKU
                    TextTemp = KibouStruct.strChuugaku


                    '希望区分置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_RANK
                    FixedKeyTmp = FIXED_KEY_REQ_RANK
                    TextTemp = KibouStruct.strRank

                    '希望評価点置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_EVALUATION
                    FixedKeyTmp = FIXED_KEY_REQ_EVALUATION
                    TextTemp = KibouStruct.strEvaluation

                    '希望特選置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_TOKUSEN
                    FixedKeyTmp = FIXED_KEY_REQ_TOKUSEN
                    TextTemp = KibouStruct.strTokusen

                    '希望特色置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_TOKUSYOKU
                    FixedKeyTmp = FIXED_KEY_REQ_TOKUSYOKU
                    TextTemp = KibouStruct.strTokusyoku

                    '希望徒歩・距離ヘッダー置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_WALK_HEADER
                    FixedKeyTmp = FIXED_KEY_REQ_WALK_HEADER
                    ' Matches the choice made for the walk value, so the header word and the value
                    ' always agree.
                    TextTemp = IIf(KibouStruct.strDistance = "---", "徒歩", "距離").ToString

                    '沿線名ヘッダー置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_ENSEN_HEADER
                    FixedKeyTmp = FIXED_KEY_ENSEN_HEADER
                    TextTemp = cIniString.Config.TrainNm

                    '駅名ヘッダー置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_EKI_HEADER
                    FixedKeyTmp = FIXED_KEY_EKI_HEADER
                    TextTemp = cIniString.Config.StationNm

                    '物件番号ヘッダー置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_NUM_HEADER
                    FixedKeyTmp = FIXED_KEY_NUM_HEADER
                    TextTemp = IIf(cIniString.Config.BCodeMode = 0, "物件番号", "物件コード").ToString


                    '希望物件情報ヘッダー背景色
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_HEADBACK_COLOR
                    'HTMLメールの場合先頭にシャープ追加
                    If MailType = 1 Then
                        ' Text mail leaves TextTemp empty, so all four colour keys are erased
                        ' there.
                        TextTemp = "#" & cIniString.Config.EkiTitle
                    End If
                    FixedKeyTmp = FIXED_KEY_REQ_HEADBACK_COLOR


                    '希望物件情報背景色
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_BACK_COLOR
                    'HTMLメールの場合先頭にシャープ追加
                    If MailType = 1 Then
                        ' The wish table uses the odd-line colours. Property rows alternate
                        ' between odd and even colours in GetBukkenFieldSpecialData.
                        TextTemp = "#" & cIniString.Config.EkiOddLine
                    End If
                    FixedKeyTmp = FIXED_KEY_REQ_BACK_COLOR

                    '希望物件情報ヘッダー文字色
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_HEADFONT_COLOR
                    'HTMLメールの場合先頭にシャープ追加
                    If MailType = 1 Then
                        TextTemp = "#" & cIniString.Config.EkiTitleFont
                    End If
                    FixedKeyTmp = FIXED_KEY_REQ_HEADFONT_COLOR

                    '希望物件情報文字色
                Case FIXED_KEY_INDEX.ENUM_KEY_REQ_FONT_COLOR
                    'HTMLメールの場合先頭にシャープ追加
                    If MailType = 1 Then
                        TextTemp = "#" & cIniString.Config.EkiOddLineFont
                    End If
                    FixedKeyTmp = FIXED_KEY_REQ_FONT_COLOR

                    '自メールアドレス置き換え文字列取得
                Case FIXED_KEY_INDEX.ENUM_KEY_MAIL
                    FixedKeyTmp = FIXED_KEY_MAIL
                    TextTemp = cIniString.Config.Email


            End Select

            '**************************
            '固定キーをテキスト文字列に置き換え
            '**************************
            Buf = Replace(Buf, FixedKeyTmp, TextTemp)

            ' Branchless indexes such as 29 leave FixedKeyTmp empty. Replace then leaves Buf
            ' unchanged.
            i += 1
        Loop Until i > FIXED_KEY_INDEX.KEY_INDEX_END

        ' Removes keys this method does not handle, and keys whose branch was reached after they
        ' had already been replaced.
        Buf = ReplaceDeadFixedKey(Buf)

        Return Buf

    End Function

    ''' <summary>
    ''' 希望コードの文字列への変換
    ''' </summary>
    ''' <param name="lngSyubetu">種別ID</param>
    ''' <param name="intMaster">0:特選 1:特色</param>
    ''' <param name="strCode">コード</param>
    ''' <returns>希望文字列</returns>
    ''' <remarks></remarks>
    Private Function ConvKibouCodeToString(lngSyubetu As Long, intMaster As Integer, strCode As String) As String

        ' Turns a flag string into a "、"-separated list of master names. Character i of strCode
        ' belongs to the i-th master row, in 特選No or 特色No order, and "1" selects that row. Any
        ' failure, an unknown 種別 or an empty master gives "".
        Dim DBCn As OleDb.OleDbConnection = Nothing
        Dim DtK As DataTable = Nothing
        Dim Buf As String
        Dim i As Integer = 0

        ConvKibouCodeToString = ""

        ' A 種別 below 0 or above 4 returns "" before any connection is opened.
        If lngSyubetu < 0 Or lngSyubetu > 4 Then Exit Function
        ' An empty code, or a code made of 200 "0" characters, returns "" without querying.
        If strCode = "" Or strCode = New String("0"c, 200) Then Exit Function



        Try
            DBCn = clsDB.OpenDB(False)

            ' intMaster 0 reads the 特選 master filtered by 切替フラグ. Any other value reads the 特色
            ' master filtered by 種別番号. Both alias the name column as 名称 so the loop below can
            ' treat them alike.
            If intMaster = 0 Then
                '種別選択条件
                DtK = clsDB.GetDataFromSql(DBCn, "SELECT 特選名称 AS 名称 FROM 特選マスタ WHERE 切替フラグ=" & lngSyubetu & " ORDER BY 特選No")

            Else
                DtK = clsDB.GetDataFromSql(DBCn, "SELECT 特色名称 AS 名称 FROM 特色マスタ WHERE 種別番号=" & lngSyubetu & " ORDER BY 特色No")

            End If
        Catch ex As Exception
            ' The connection is closed in the Finally block before the rows are read, so the table
            ' must already hold all its data.
            cLog.WriteLog("【ConvKibouCodeToString】" & ex.Message)
            Return ""
        Finally
            If DBCn IsNot Nothing Then
                clsDB.CloseDB(DBCn)
            End If
        End Try

        Try
            If Not DtK Is Nothing Then
                If DtK.Rows.Count > 0 Then
                    Dim gyo As DataRow
                    Buf = ""
                    ' Positions start at 1 to match Mid. For example, names A, B, (blank), D with
                    ' code "1101" give "A、B、D". The blank row still uses up position 3.
                    i = 1
                    For Each gyo In DtK.Rows
                        '名称がなかったら、表示は行わない
                        If Trim(gyo.Item("名称").ToString) <> "" Then
                            If strCode.Length >= i Then
                                If Mid(strCode, i, 1) = "1" Then
                                    If Buf <> "" Then
                                        Buf = Buf & "、"
                                    End If
                                    Buf = Buf & Trim(gyo.Item("名称").ToString)
                                End If
                            End If
                        End If
                        ' The counter advances for every row, including blank-named rows and rows
                        ' beyond the end of the code, so positions stay tied to row order.
                        i += 1
                    Next
                    Return Buf
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            cLog.WriteLog("【ConvKibouCodeToString】" & ex.Message)
            Return ""
        Finally
            If Not DtK Is Nothing Then
                DtK.Dispose()
                DtK = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' 文字列内の物件情報固定キーを取得し、m_MatchKeyに格納する
    ''' </summary>
    ''' <param name="strText">テスト対象文字列</param>
    ''' <returns>固定キーが取得できたらTrue そうでない場合False</returns>
    ''' <remarks></remarks>
    Private Function GetFixedKeyFromText(ByVal strText As String) As Boolean
        Dim blnMatch As Boolean = False
        Dim intCur As Integer
        Dim match As Match
        Dim matches As MatchCollection
        Dim strPattern As String

        ' m_MatchKey is cleared first, so after a call it holds only the keys of this text, or
        ' Nothing when there is no match. GetBukkenFieldData and ReplaceDeadFixedKey read
        ' m_MatchKey later, so they act on whichever text was scanned last.
        m_MatchKey = Nothing

        '変換専用固定キーの正規表現
        strPattern = "\[\[ \%.*?\% \]\]"

        ' The lazy ".*?" ends each key at its nearest closing "% ]]", so keys on the same line
        ' stay separate. "." does not match a line break, so a key split across lines is not
        ' found. Multiline has no effect, because the pattern uses no ^ or $.
        Dim re As New Regex(strPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)


        Try
            With re
                If .IsMatch(strText) Then
                    '******************************************************************
                    'マッチしたキーをすべてmatchesに代入して取り出し
                    '*****************************************************************
                    matches = re.Matches(strText)

                    ' Keys are stored in the order they appear, including duplicates, and the
                    ' array grows by one slot for each match.
                    For Each match In matches

                        If m_MatchKey Is Nothing Then
                            intCur = 0
                        Else
                            intCur = UBound(m_MatchKey) + 1
                        End If

                        ReDim Preserve m_MatchKey(intCur)
                        m_MatchKey(intCur) = match.Value
                    Next


                    matches = Nothing
                    match = Nothing

                    blnMatch = True
                End If
            End With
        Catch ex As Exception
            ' Errors are logged and rethrown; the Finally block only drops the Regex reference.
            cLog.WriteLog("【GetFixedKeyFromText】" & ex.Message)
            Throw
        Finally
            re = Nothing
        End Try

        Return blnMatch
    End Function

    ''' <summary>
    ''' 物件情報が書いてある文字列から物件情報固定キーの存在を確認
    ''' </summary>
    ''' <param name="strText">テスト対象文字列</param>
    ''' <returns>固定キーが取得できたらTrue そうでない場合False</returns>
    ''' <remarks></remarks>
    Private Function FixedKeyCheck(ByVal strText As String) As Boolean


        ' Uses the same pattern as GetFixedKeyFromText but only reports whether any key exists. It
        ' leaves m_MatchKey untouched, which is why the replacement loops can call it on every
        ' pass.
        Dim blnMatch As Boolean = False
        Dim strPattern As String

        '変換専用固定キーの正規表現
        strPattern = "\[\[ \%.*?\% \]\]"

        Dim re As New Regex(strPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)

        With re
            If .IsMatch(strText) Then
                blnMatch = True
            End If
        End With

        re = Nothing

        Return blnMatch

    End Function

    ''' <summary>
    ''' 特定の物件情報を取得する(テーブル、項目のオブジェクト指向に基づく)
    ''' </summary>
    ''' <param name="strText">物件情報を書き込む文字列</param>
    ''' <param name="BukkenNo">対象物件No</param>
    ''' <param name="Index">物件の行番号(1から)</param>
    ''' <param name="MailCategory">メール種別</param>
    ''' <param name="SendType">送信種別</param>
    ''' <returns>物件情報が書かれた文字列を返しています</returns>
    ''' <remarks></remarks>
    Private Function GetBukkenFieldData(strText As String, BukkenNo As String, Index As Long, MailCategory As Integer, SendType As Integer, MailType As Integer) As String
        ' Fills one property block for one property number. The keys must already be in m_MatchKey
        ' from a scan of strText: they drive the SQL joins and the replacement loop. A missing
        ' property, a failed query or an empty number returns strText unchanged. On success,
        ' leftover keys are erased, and m_MatchKey is overwritten as a side effect.
        Dim DBCn As OleDb.OleDbConnection = Nothing
        Dim DtE As DataTable = Nothing
        Dim JoinField As String = ""
        Dim StrMotoTable As String = ""
        Dim StrLeftSql As String = ""
        Dim i As Integer

        Dim Buf As String = ""
        Dim strFieldRecord As String = ""
        Dim strSQL As String = ""


        ' An empty number returns the block with its keys still in it. ReadTemplate then appends
        ' it as is, and the final sweep in ReadTemplate erases the keys.
        If BukkenNo = "" Then
            Return strText
        Else
            Buf = strText
        End If

        'テーブル結合部分取得
        Call GetBukkenSQLParts(m_MatchKey, StrMotoTable, JoinField, StrLeftSql, False)


        ' GetBukkenSQLParts reads m_MatchKey and adds expense-view joins and columns only for the
        ' 諸費用 keys present. Vendor joins are not requested here.
        Try
            DBCn = clsDB.OpenDB(False)

            If StrLeftSql <> "" Then
                ' For example, with 諸費用額1 and 諸費用名2 in the block, the query reads "SELECT
                ' T_取扱物件.*,諸費用名1,諸費用額1,諸費用名2,諸費用額2 FROM (T_取扱物件 LEFT JOIN …) LEFT JOIN … WHERE
                ' 物件番号=n".
                strSQL = "SELECT T_取扱物件.*" & JoinField & " FROM " & StrMotoTable & "T_取扱物件 " & StrLeftSql & " WHERE 物件番号=" & CLng(BukkenNo)
            Else
                strSQL = "SELECT * FROM T_取扱物件 WHERE 物件番号=" & CLng(BukkenNo)
            End If

            DtE = clsDB.GetDataFromSql(DBCn, strSQL)

            '取扱物件にレコードが存在しないとき、不要物件から抽出(暫定処理)
            If DtE Is Nothing OrElse DtE.Rows.Count <= 0 Then
                '取扱物件にレコードが存在しない場合不要物件テーブルから取り出し
                If DtE IsNot Nothing Then
                    DtE.Dispose()
                    DtE = Nothing
                End If

                ' Replace swaps every "T_取扱物件", including the one in "T_取扱物件.*" and in the ON
                ' clauses. The Q_取扱物件 views do not contain that exact text, so they stay joined.
                strSQL = Replace(strSQL, "T_取扱物件", "T_不要物件")

                DtE = clsDB.GetDataFromSql(DBCn, strSQL)
            End If


        Catch ex As Exception
            ' A query failure is logged and not rethrown. DtE ends up Nothing, and the next block
            ' then returns strText unchanged.
            cLog.WriteLog("【GetBukkenFieldData】" & ex.Message)
            If DBCn IsNot Nothing Then
                clsDB.CloseDB(DBCn)
            End If

            If DtE IsNot Nothing Then
                DtE.Dispose()
                DtE = Nothing
            End If
        End Try

        Try
            '物件が該当しない場合
            If DtE Is Nothing OrElse DtE.Rows.Count <= 0 Then
                ' strText is the original block, so no key of this property is filled in.
                Return strText
            End If

            '物件が該当する場合
            For Each BukkenKey As String In m_MatchKey

                strFieldRecord = ""

                '特記対応置き換え文字列格納(拡張用)
                strFieldRecord = GetBukkenFieldSpecialData(DBCn, BukkenKey, DtE.Rows(0), Index, MailCategory, SendType, MailType)

                ' A key with special handling is always replaced, even when no column of that name
                ' exists, as for the link, address and colour keys.
                If strFieldRecord <> "" Then
                    Buf = Replace(Buf, BukkenKey, strFieldRecord)
                Else
                    ' For any other key, the replacement happens only when the row has a column
                    ' whose name equals the key with its brackets removed. Otherwise the key stays
                    ' for the cleanup below. A column that formats to "" still removes its key;
                    ' for example, [[ %メモ% ]] disappears because メモ is excluded from display.
                    strFieldRecord = GetBukkenFieldNormalData(DBCn, BukkenKey, DtE.Rows(0))

                    For i = 0 To DtE.Columns.Count - 1
                        If DtE.Columns(i).ColumnName = GetFixedKeyToName(BukkenKey) Then
                            Buf = Replace(Buf, BukkenKey, strFieldRecord)
                            Exit For
                        End If
                    Next

                End If
            Next

            ' Clears keys that matched neither path, and keys whose special text was empty but
            ' which also name no column.
            Buf = ReplaceDeadFixedKey(Buf)
            Return Buf
        Catch ex As Exception
            cLog.WriteLog("【GetBukkenFieldData】" & ex.Message)
            Throw
        Finally
            If DBCn IsNot Nothing Then
                clsDB.CloseDB(DBCn)
            End If

            If DtE IsNot Nothing Then
                DtE.Dispose()
                DtE = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the text for keys that need settings, several columns or extra lookups. It returns
    ''' "" when the key has no special handling or when the conditions for output fail, and the
    ''' caller then falls back to plain column formatting. dr and Dr are the same parameter, because
    ''' Visual Basic identifiers are case-insensitive.
    ''' </summary>
    Private Function GetBukkenFieldSpecialData(Cn As OleDb.OleDbConnection, Key As String, Dr As DataRow,
        Index As Long, MailCategory As Integer, SendType As Integer, MailType As Integer) As String

        Dim PublishFileName As String = ""
        Dim Buf As String = ""
        Dim strGet As String = ""

        Dim strNearFacility As String
        Dim strTraffic As String
        Dim lngTime As Integer
        Dim strDelivery As String
        Dim strYearMonth As String
        Dim strSeason As String
        Dim strMonth As String

        Dim strRestriction As String



        Select Case Key
            '詳細リンク文字列取得
            Case FIXED_KEY_SYOUSAI_LINK
                ' Text mail gets a bare URL. Only mail categories 0, 2 and 4 get a link, and only
                ' for properties marked HP公開.
                If MailType = 0 Then
                    If (MailCategory = 0 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        ' And binds tighter than Or, so this reads: (option 2 and AttestMode 1) or
                        ' option 0 or 1. Option 3, or option 2 without AttestMode 1, gives no
                        ' link.
                        If CInt(dr.Item("公開オプション")) = 2 And cIniString.Config.AttestMode = 1 Or CInt(dr.Item("公開オプション")) <= 1 Then

                            '物件番号から格納フォルダを取り出す
                            PublishFileName = DetailPageFolder(CLng(dr.Item("物件番号")))

                            ' The folder comes from DetailPageFolder. For example, property 12345
                            ' with option 0 and 種別 S_KYOJUU gives Syousai followed by
                            ' "syousai/2/12345ssi.html". SendType values other than 0 and 1 give
                            ' no link.
                            Select Case SendType
                                'PC向け
                                Case 0
                                    '会員公開物件
                                    If CInt(dr.Item("公開オプション")) = 1 Then
                                        ' Option 1 uses the mail/ prefix, option 2 uses kaiin/,
                                        ' and option 0 uses no prefix. Other 種別 values end in
                                        ' "dat.html".
                                        strGet = cIniString.Config.Syousai & "mail/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString
                                    ElseIf CInt(dr.Item("公開オプション")) = 2 Then
                                        '会員限定公開物件
                                        strGet = cIniString.Config.Syousai & "kaiin/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString
                                    Else
                                        strGet = cIniString.Config.Syousai & "syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString
                                    End If
                                Case 1
                                    '携帯メールでオプション設定がある場合
                                    If cIniString.Config.Cellular = 1 And (CInt(dr.Item("公開オプション")) <> 2 Or (CInt(dr.Item("公開オプション")) = 2 And cIniString.Config.PhDescriptionPageMake = 0)) Then
                                        '会員公開物件
                                        If CInt(dr.Item("公開オプション")) = 1 Then
                                            ' Mobile links go under PhHtml and end in ".html".
                                            ' Members-only properties need PhDescriptionPageMake
                                            ' set to 0, and any mobile link needs Cellular set to
                                            ' 1.
                                            strGet = cIniString.Config.Syousai & "mail/PhHtml/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & ".html"
                                            '会員限定公開物件
                                        ElseIf CInt(dr.Item("公開オプション")) = 2 Then
                                            strGet = cIniString.Config.Syousai & "kaiin/PhHtml/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & ".html"
                                        Else
                                            strGet = cIniString.Config.Syousai & "PhHtml/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & ".html"
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Else
                    'HTML向け
                    If (MailCategory = 0 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        ' HTML mail applies the same publication rules as the text branch, but
                        ' every SendType produces the PC page link wrapped in a table cell.
                        If CInt(dr.Item("公開オプション")) = 2 And cIniString.Config.AttestMode = 1 Or CInt(dr.Item("公開オプション")) <= 1 Then

                            '物件番号から格納フォルダを取り出す
                            PublishFileName = DetailPageFolder(CLng(dr.Item("物件番号")))

                            '会員公開物件
                            If CInt(dr.Item("公開オプション")) = 1 Then
                                strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & cIniString.Config.Syousai & "mail/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                            ElseIf CInt(dr.Item("公開オプション")) = 2 Then
                                '会員限定公開物件
                                strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & cIniString.Config.Syousai & "kaiin/syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                            Else
                                strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & cIniString.Config.Syousai & "syousai/" & PublishFileName & "/" & dr.Item("物件番号").ToString & IIf(CInt(dr.Item("種別")) = S_KYOJUU, "ssi.html", "dat.html").ToString & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                            End If
                        Else
                            ' When no link is allowed, a cell holding a full-width space is still
                            ' emitted. The row therefore keeps one cell under the header cell that
                            ' ReadTemplate always writes for HTML mail.
                            strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                        End If
                    Else
                        strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                    End If
                End If
                '詳細リンクヘッダー
            Case FIXED_KEY_SYOUSAI_HEADER
                ' Inside a property block the label appears only in text mail, and only when the
                ' link branch above would produce a URL. For HTML, "" is returned, and the key is
                ' then erased as dead.
                If (MailCategory = 0 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                    If (CInt(dr.Item("公開オプション")) = 2 And cIniString.Config.AttestMode = 1 Or CInt(dr.Item("公開オプション")) <= 1) AndAlso MailType = 0 Then
                        ' Operator precedence groups this as (SendType 1 and Cellular 1 and mobile
                        ' page allowed) or SendType 0. It mirrors the two SendType cases of the
                        ' text link.
                        If SendType = 1 And cIniString.Config.Cellular = 1 And (CInt(dr.Item("公開オプション")) <> 2 Or (CInt(dr.Item("公開オプション")) = 2 And cIniString.Config.PhDescriptionPageMake = 0)) Or SendType = 0 Then
                            strGet = "詳細 : "
                        End If
                    End If
                End If
            Case FIXED_KEY_DYN_LINK
                If MailType = 0 Then

                    If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        ' This reads as: (option 1 or 2, and AccountShow true) or option 0. Unlike
                        ' the detail link, mail category 1 is also allowed here.
                        If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) Then
                            Select Case SendType
                                Case 0
                                    ' The property number is converted with CLng and appended to
                                    ' the PC_Detail setting.
                                    strGet = cIniString.Dyn.PC_Detail & CLng(dr.Item("物件番号"))
                                ' Mobile text mail gets no dynamic link, so strGet stays empty.
                                ' The key then falls through to the normal path and is later
                                ' erased.
                                Case 1
                                    '携帯メールの場合
                            End Select

                        End If
                    End If
                Else
                    If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) Then
                            ' The HTML link quotes the href value and uses the same PC_Detail base
                            ' for every SendType.
                            strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & """" & cIniString.Dyn.PC_Detail & dr.Item("物件番号").ToString & """" & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                        Else
                            strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                        End If
                    Else
                        strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                    End If
                End If
            Case FIXED_KEY_DYN_HEADER
                If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                    If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) AndAlso MailType = 0 Then
                        strGet = "詳細 : "
                    End If
                End If
            Case FIXED_KEY_SMF_LINK
                If MailType = 0 Then
                    If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) Then
                            ' The smartphone link uses the SMF_Detail base. For text mail it is
                            ' produced for every SendType, unlike the dynamic link.
                            strGet = cIniString.Dyn.SMF_Detail & CLng(dr.Item("物件番号"))
                        End If
                    End If
                Else
                    If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                        If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) Then
                            strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & """" & cIniString.Dyn.SMF_Detail & dr.Item("物件番号").ToString & """" & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                        Else
                            strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                        End If
                    Else
                        strGet = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                    End If
                End If

            Case FIXED_KEY_SMF_HEADER
                If (MailCategory = 0 Or MailCategory = 1 Or MailCategory = 2 Or MailCategory = 4) And CBool(dr.Item("HP公開")) Then
                    ' The label is emitted only for text mail and only when the text link above
                    ' would exist.
                    If ((CInt(dr.Item("公開オプション")) = 1 Or CInt(dr.Item("公開オプション")) = 2) And cIniString.Dyn.AccountShow Or CInt(dr.Item("公開オプション")) = 0) AndAlso MailType = 0 Then
                        'スマートフォン用
                        strGet = "スマートフォン" & " : "
                    End If
                End If
            ' No branch text: strGet stays empty. The normal path finds no column for this key,
            ' and the key is erased in cleanup.
            Case FIXED_KEY_BUKKENNO
                '物件Noチェックの場合は初期化のまま何もせず返す
            Case FIXED_KEY_ENSEN_HEADER
                strGet = cIniString.Config.TrainNm
            Case FIXED_KEY_EKI_HEADER
                strGet = cIniString.Config.StationNm
            Case FIXED_KEY_NUM_HEADER
                strGet = IIf(cIniString.Config.BCodeMode = 0, "物件番号", "物件コード").ToString
            Case FIXED_KEY_FREE1_HEADER
                strGet = cIniString.Config.BukkenFree1Name
            Case FIXED_KEY_FREE2_HEADER
                strGet = cIniString.Config.BukkenFree2Name
            Case FIXED_KEY_FREE3_HEADER
                strGet = cIniString.Config.BukkenFree3Name
            Case FIXED_KEY_NEAR_HEADER
                ' HTML mail gets nothing here. In text mail, the bus-stop category replaces the
                ' default word 最寄 when it is set.
                If MailType = 0 Then
                    strGet = IIf(dr.Item("バス停種別").ToString <> "", dr.Item("バス停種別").ToString, "最寄").ToString
                End If

            Case FIXED_KEY_NEARFACILITIES
                ' For example, 名 "X", 手段 "徒歩", 時間 5 and 距離 200 give "Xより徒歩５分 200m", with the
                ' minutes turned into full-width digits. If any of the three bus fields is
                ' missing, only the name is kept, with no "より".
                strNearFacility = Trim(dr.Item("バス停名").ToString)
                strTraffic = Trim(dr.Item("バス停手段").ToString)
                lngTime = Val(dr.Item("バス停時間").ToString)

                If (strNearFacility <> "") And (strTraffic <> "") And (lngTime > 0) Then
                    strNearFacility = strNearFacility & IIf(strNearFacility <> "", "より", "").ToString
                    strTraffic = strTraffic & StrConv(lngTime, VbStrConv.Wide, 0) & "分"
                Else
                    strTraffic = ""
                End If

                strNearFacility = strNearFacility & strTraffic

                ' The distance is appended only when some facility text exists. 最寄施設距離 must be
                ' numeric for CInt.
                If Not strNearFacility = "" And CInt(dr.Item("最寄施設距離").ToString) > 0 Then
                    strNearFacility = strNearFacility & " " & Trim(dr.Item("最寄施設距離").ToString) & "m"
                End If
                strGet = IIf(strNearFacility = "", "---", strNearFacility).ToString

            Case FIXED_KEY_ADDRESS
                ' The two address parts are joined with no separator.
                strGet = IIf(dr.Item("住所1").ToString & dr.Item("住所2").ToString <> "", dr.Item("住所1").ToString & dr.Item("住所2").ToString, "---").ToString

            Case FIXED_KEY_BEFOREPAY
                ' Uses the connection opened by GetBukkenFieldData, which is still open during
                ' this loop.
                strGet = GetbeforePay(Cn, dr.Item("物件番号").ToString)

            Case FIXED_KEY_LAYOUT
                ' For example, 部屋数 2, 間取 "LDK" and 間取予備 "S" give "2LDK＋S". A room count of 0 gives
                ' "---", and the spare part is then not appended.
                strGet = IIf(CInt(dr.Item("部屋数")) <> 0 And dr.Item("間取").ToString <> "", dr.Item("部屋数").ToString & dr.Item("間取").ToString, "---").ToString
                If strGet <> "---" And Not String.IsNullOrEmpty(dr.Item("間取予備").ToString) Then strGet = strGet & "＋" & dr.Item("間取予備").ToString

            Case FIXED_KEY_DELIVERY

                ' Only an empty timing, or 期日指定, together with a set 引渡年月 is computed. Any other
                ' timing text is shown as it is.
                strDelivery = Trim(dr.Item("引渡時期").ToString)
                strYearMonth = Trim(dr.Item("引渡年月").ToString)

                If (strDelivery = "" Or strDelivery = "期日指定") And strYearMonth <> "" Then
                    ' Both sides are zero-padded "yyyy/MM/dd" strings, so string order matches
                    ' date order. A date earlier than today shows 即時, and today's date counts as
                    ' upcoming.
                    If Format(Now(), "yyyy/MM/dd") > Format(CDate(strYearMonth), "yyyy/MM/dd") Then
                        strDelivery = "即時"
                    Else
                        ' Expects a yyyy/MM/dd layout. Characters 6 and 7 give the month, and the
                        ' last two characters give the day used by DaysGetSeason; day 15, for
                        ' example, yields 中旬 after the era year and "月".
                        strMonth = strYearMonth.Substring(5, 2)
                        strSeason = DaysGetSeason(strYearMonth.Substring(strYearMonth.Length - 2, 2))
                        strDelivery = ConvWareki(CDate(strYearMonth)) & strMonth & "月" & strSeason
                    End If
                End If

                strGet = IIf(strDelivery = "", "---", strDelivery).ToString

                '車両制限設定
            Case FIXED_KEY_VEHICLE_RESTRICTION
                strRestriction = ""
                ' Each positive measure is added with a leading space except the first. For
                ' example, 車長 500 and 重量 2 give "車長 500cm 重量 2ｔ".
                If Val(dr.Item("車長").ToString) > 0 Then
                    strRestriction = strRestriction & "車長 " & Val(dr.Item("車長").ToString) & "cm"
                End If
                If Val(dr.Item("車幅").ToString) > 0 Then
                    strRestriction = strRestriction & IIf(strRestriction <> "", " ", "").ToString
                    strRestriction = strRestriction & "車幅 " & Val(dr.Item("車幅").ToString) & "cm"
                End If
                If Val(dr.Item("車高").ToString) > 0 Then
                    strRestriction = strRestriction & IIf(strRestriction <> "", " ", "").ToString
                    strRestriction = strRestriction & "車高 " & Val(dr.Item("車高").ToString) & "cm"
                End If
                If Val(dr.Item("重量").ToString) > 0 Then
                    strRestriction = strRestriction & IIf(strRestriction <> "", " ", "").ToString
                    strRestriction = strRestriction & "重量 " & Val(dr.Item("重量").ToString) & "ｔ"
                End If

                strGet = IIf(strRestriction = "", "---", strRestriction).ToString

            Case FIXED_KEY_PARTS_FONT_COLOR
                'HTML向け
                If MailType = 1 Then
                    ' Index is the row number from 1, so rows 1, 3, 5 take the odd-line colour and
                    ' rows 2, 4 the even-line colour. Text mail returns "", and the key is erased.
                    If Index Mod 2 = 0 Then
                        strGet = "#" & cIniString.Config.EkiEvenLineFont
                    Else
                        strGet = "#" & cIniString.Config.EkiOddLineFont
                    End If
                End If

            Case FIXED_KEY_PARTS_BACK_COLOR
                'HTML向け
                If MailType = 1 Then
                    If Index Mod 2 = 0 Then
                        strGet = "#" & cIniString.Config.EkiEvenLine
                    Else
                        strGet = "#" & cIniString.Config.EkiOddLine
                    End If
                End If
            Case FIXED_KEY_MAIL
                strGet = cIniString.Config.Email
            Case "[[ %Number% ]]"
                'コピペ用*********************************************************
                strGet = dr.Item("物件番号")
                ' The raw number is converted to text implicitly, because Option Strict is Off,
                ' and then gets the configured prefix or suffix.
                strGet = GetBukkenNoAdd(strGet)
                '*****************************************************************
            Case "[[ %Code% ]]"
                'コピペ用*********************************************************
                strGet = dr.Item("物件コード")
                '*****************************************************************
            Case "[[ %階/階迄/階建% ]]"
                ' KaiStrMake returns a full-width space when all three floor values are 0, and
                ' that case is shown as "---".
                strGet = KaiStrMake(CInt(dr.Item("階")), CInt(dr.Item("階迄")), CInt(dr.Item("階建")))
                strGet = IIf(strGet = "　", "---", strGet).ToString
            Case "[[ %徒歩距離% ]]"
                ' Distance in metres takes priority. For example, 距離 0 with 徒歩 7 gives "7分", and
                ' both at zero give "---".
                strGet = IIf(Val(dr.Item("距離")) > 0, Val(dr.Item("距離")) & "ｍ", IIf(Val(dr.Item("徒歩").ToString) > 0, dr.Item("徒歩").ToString & "分", "---")).ToString
            Case "[[ %徒歩距離2% ]]"
                strGet = IIf(Val(dr.Item("距離2")) > 0, Val(dr.Item("距離2")) & "ｍ", IIf(Val(dr.Item("徒歩2").ToString) > 0, dr.Item("徒歩2").ToString & "分", "---")).ToString
            Case "[[ %徒歩距離3% ]]"
                strGet = IIf(Val(dr.Item("距離3")) > 0, Val(dr.Item("距離3")) & "ｍ", IIf(Val(dr.Item("徒歩3").ToString) > 0, dr.Item("徒歩3").ToString & "分", "---")).ToString
            Case "[[ %徒歩距離ヘッダ% ]]"
                ' Uses the same rule as the value keys, so each header names whichever measure the
                ' matching value shows.
                strGet = IIf(Val(dr.Item("距離")) > 0, "距離", "徒歩").ToString
            Case "[[ %徒歩距離ヘッダ2% ]]"
                strGet = IIf(Val(dr.Item("距離2")) > 0, "距離2", "徒歩2").ToString
            Case "[[ %徒歩距離ヘッダ3% ]]"
                strGet = IIf(Val(dr.Item("距離3")) > 0, "距離3", "徒歩3").ToString
            Case "[[ %種目% ]]"
                ' Parking properties get 駐車場. Otherwise the code is decoded into 種目 names, and an
                ' empty result gives "---".
                strGet = GetStrSyumoku(CInt(dr.Item("種別")), dr.Item("種目コード").ToString, True)
                strGet = IIf(strGet <> "", strGet, "---").ToString
            Case "[[ %面積(坪)% ]]"
                ' Converts square metres to tsubo and truncates to two decimals. For example, 33
                ' gives "9.98坪".
                strGet = IIf(Val(dr.Item("面積㎡")) <> 0, VBVarOmit(Val(dr.Item("面積㎡")) * FUJITUBO, 2) & "坪", "---").ToString
            Case "[[ %保証会社詳細% ]]"
                ' 3 gives 必須 and 1 gives 可, each followed by the company name and fee when
                ' present. 2 gives 不可. Anything else gives "---".
                If Val(dr.Item("保証会社利用").ToString) = 3 Or Val(dr.Item("保証会社利用").ToString) = 1 Then
                    If Val(dr.Item("保証会社利用").ToString) = 3 Then
                        strGet = "必須"
                    Else
                        strGet = "可"
                    End If

                    If dr.Item("保証会社名").ToString <> "" Then
                        strGet = strGet & " " & dr.Item("保証会社名").ToString
                    End If
                    If dr.Item("保証会社利用料").ToString <> "" Then
                        strGet = strGet & " " & dr.Item("保証会社利用料").ToString
                    End If
                ElseIf Val(dr.Item("保証会社利用").ToString) = 2 Then
                    strGet = "不可"
                Else
                    strGet = "---"
                End If

            Case "[[ %築年数% ]]"
                ' ConvChikunen is called with empty delimiters, so the result is bare text such as
                ' "築2年".
                strGet = IIf(dr.Item("西暦築年月").ToString <> "" And ConvChikunen(dr.Item("西暦築年月").ToString, "", "") <> "", ConvChikunen(dr.Item("西暦築年月").ToString, "", ""), "---").ToString
            Case "[[ %和暦築年月(築年数)% ]]"
                strGet = TikuDateKanjiConv(dr.Item("和暦築年月").ToString).ToString
                strGet = IIf(strGet <> "", strGet, "---").ToString
                ' The age is appended in parentheses, for example "平成12年04月 ( 築N年 )", only when
                ' the Western date column is also set.
                strGet = IIf(strGet <> "---" And dr.Item("西暦築年月").ToString <> "", strGet & ConvChikunen(dr.Item("西暦築年月").ToString, " ( ", " )"), strGet).ToString
            Case "[[ %西暦築年月(築年数)% ]]"
                strGet = dr.Item("西暦築年月").ToString
                If strGet <> "" Then
                    ' A 7-character value ending in "00" means the month is unknown, so only the
                    ' year is shown. ConvChikunen treats such a value as month 01 when it computes
                    ' the age.
                    If Len(strGet) = 7 AndAlso Right(strGet, 2) = "00" Then
                        strGet = Left(strGet, 4) & "年"
                        If ConvChikunen(dr.Item("西暦築年月").ToString, " ( ", " )") <> "" Then
                            strGet = strGet & ConvChikunen(dr.Item("西暦築年月").ToString, " ( ", " )")
                        End If
                    ElseIf Len(strGet) = 7 AndAlso IsDate(dr.Item("西暦築年月").ToString) Then
                        strGet = Format(CDate(dr.Item("西暦築年月").ToString), "yyyy年MM月")
                        strGet = IIf(ConvChikunen(dr.Item("西暦築年月").ToString, " ( ", " )") <> "", strGet & ConvChikunen(dr.Item("西暦築年月").ToString, " ( ", " )"), strGet).ToString
                    Else
                        strGet = "---"
                    End If
                Else
                    ' An empty value reaches TikuDateKanjiConv, which returns either the
                    ' configured no-input text or "---".
                    strGet = TikuDateKanjiConv(dr.Item("西暦築年月").ToString)
                    If strGet = "" Then strGet = "---"
                End If
            Case "[[ %YoutubeURL% ]]"
                'Youtube URL文字取得
                strGet = dr.Item("YoutubeID").ToString
                If strGet <> "" Then
                    ' The stored ID is appended to a fixed watch-page address. An empty ID gives
                    ' "---".
                    strGet = "https://www.youtube.com/watch?v=" & dr.Item("YoutubeID").ToString
                Else
                    strGet = "---"
                End If

            Case FIXED_KEY_TOU_HEADER
                '棟詳細リンクヘッダー文字列取得
                If MailType = 0 Then
                    'リンク先URLを求め、あれば表示
                    strGet = GetTouPageURL(dr.Item("物件番号").ToString, Cn)
                    ' The text-mail label appears only when a public building page exists. In HTML
                    ' mail the header cell comes from ReadTemplate.
                    strGet = If(strGet = "", "", "関連物件 : ")
                End If

            Case FIXED_KEY_TOU_LINK
                '初期化
                Buf = ""

                '棟詳細リンク文字列取得
                'テキスト向け
                '************************************************************
                If MailType = 0 Then
                    ' Queries the building table again, separately from the header lookup. A
                    ' property with both keys therefore causes two queries.
                    strGet = GetTouPageURL(dr.Item("物件番号").ToString, Cn)
                    strGet = If(strGet = "", "", strGet)
                    'HTML向け
                    'コピペ用*******************************************************************************************
                Else
                    Buf = GetTouPageURL(dr.Item("物件番号").ToString, Cn)
                    If Buf <> "" Then
                        ' The href is not quoted. The cell is blank when there is no public
                        ' building page, so the HTML row keeps its cell count.
                        Buf = "<TD" & " align=" & """" & "middle" & """" & ">" & "<FONT" & " size=" & """" & "2" & """" & ">" & "<A" & " href=" & Buf & " target=" & """" & "_blank" & """" & ">" & "詳細" & "</A></FONT></TD>"
                    Else
                        Buf = "<TD" & " align=" & """" & "middle" & """" & ">" & "　" & "</TD>"
                    End If

                    strGet = Buf
                    'コピペ用*******************************************************************************************
                End If
                '************************************************************

        End Select


        Return strGet
    End Function

    ''' <summary>
    ''' 物件情報が該当する項目に求めるデータ取り出し
    ''' </summary>
    ''' <param name="Cn">データベースコネクションオブジェクト</param>
    ''' <param name="Key">固定キー文字列</param>
    ''' <param name="Dr">物件データロー</param>
    ''' <returns>物件情報が書かれた文字列を返しています</returns>
    ''' <remarks></remarks>
    Private Function GetBukkenFieldNormalData(Cn As OleDb.OleDbConnection, Key As String, Dr As DataRow) As String
        ' Formats one column of the property row for display. Keys that name no known case and no
        ' column return "", and so do excluded fields. Most other fields use "---" for missing,
        ' zero or negative values. Several money fields can show configured text in place of zero.
        Dim strFIELD_NAME As String = ""
        Dim RetText As String = ""


        'マッチキーから、対応するフィールド名を取得
        strFIELD_NAME = GetFixedKeyToName(Key)

        Select Case strFIELD_NAME
            Case "物件分類"
                ' 物件分類 codes 0 to 3 map to fixed labels. Any other code gives "---".
                Select Case CInt(dr.Item(strFIELD_NAME))
                    Case 0
                        RetText = "通常"
                    Case 1
                        RetText = "商談中"
                    Case 2
                        RetText = "成約済"
                    Case 3
                        RetText = "部屋止"
                    Case Else
                        RetText = "---"
                End Select
            Case "郵便番号"
                RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "", dr.Item(strFIELD_NAME).ToString, "---").ToString
            Case "礼金", "敷金", "保証金"
                ' A value and its 単位 column must both be non-empty. For example, 礼金 1 with "ヶ月"
                ' gives "1ヶ月".
                RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "" And dr.Item(strFIELD_NAME & "単位").ToString <> "", dr.Item(strFIELD_NAME).ToString & dr.Item(strFIELD_NAME & "単位").ToString, "---").ToString
                ' A value of exactly "0" with a unit set can be replaced by the configured zero
                ' text when that setting's flag is non-zero. Otherwise "0ヶ月" stays.
                If dr.Item(strFIELD_NAME).ToString = "0" And dr.Item(strFIELD_NAME & "単位").ToString <> "" Then
                    '0表示有り
                    Select Case strFIELD_NAME
                        'Mod 20070717 礼金、敷金0表示追加
                        Case "礼金"
                            RetText = IIf(cIniString.Config.intReikinZero <> 0, cIniString.Config.strReikinZero, RetText).ToString
                        Case "敷金"
                            'Mod 20070717 敷金、保証金0表示追加(短縮名→正式名)
                            RetText = IIf(cIniString.Config.intShikikinZero <> 0, cIniString.Config.strShikikinZero, RetText).ToString
                        Case "保証金"
                            RetText = IIf(cIniString.Config.intHosyoukinZero <> 0, cIniString.Config.strHosyoukinZero, RetText).ToString
                    End Select
                End If
            Case "調整費用"
                RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "" And dr.Item(strFIELD_NAME & "単位").ToString <> "", dr.Item(strFIELD_NAME).ToString & dr.Item(strFIELD_NAME & "単位").ToString, "---").ToString
            Case "契約タイプ"
                '駐車場の場合はハイフン表示
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    ' Contract type "0" is 普通借家, and any other value is 定期借家.
                    RetText = IIf(dr.Item(strFIELD_NAME).ToString = "0", "普通借家", "定期借家").ToString
                Else
                    RetText = "---"
                End If
            Case "契約更新期間"
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    ' Only fixed-term contracts (type "1") show this period. For example, 2 years
                    ' and 6 months gives "2年6ヶ月". Zero years and zero months give "", which erases
                    ' the key.
                    If dr.Item("契約タイプ").ToString = "1" Then
                        '定期借家
                        RetText = IIf(CInt(dr.Item(strFIELD_NAME).ToString) > 0, dr.Item(strFIELD_NAME).ToString & "年", "").ToString & IIf(CInt(dr.Item(strFIELD_NAME & "ヶ月").ToString) > 0, dr.Item(strFIELD_NAME & "ヶ月").ToString & "ヶ月", "").ToString
                    Else
                        RetText = "---"
                    End If
                Else
                    RetText = "---"
                End If
            Case "更新期間"
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    ' Only ordinary contracts (type "0") show the renewal period. Fixed-term
                    ' contracts and parking give "---".
                    If dr.Item("契約タイプ").ToString = "0" Then
                        '普通借家
                        RetText = IIf(CInt(dr.Item(strFIELD_NAME).ToString) > 0, dr.Item(strFIELD_NAME).ToString & "年", "---").ToString
                    Else
                        RetText = "---"
                    End If
                Else
                    RetText = "---"
                End If
            Case "更新料金"
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    If dr.Item("契約タイプ").ToString = "0" Then
                        '普通借家
                        If dr.Item(strFIELD_NAME & "単位").ToString = "円" Then
                            ' Yen amounts get thousands separators, and 0 is still shown. A value
                            ' of -1 gives "---".
                            RetText = IIf(CInt(dr.Item(strFIELD_NAME).ToString) >= 0, Format(CInt(dr.Item(strFIELD_NAME).ToString), "###,###,##0") & dr.Item(strFIELD_NAME & "単位").ToString, "---").ToString
                        ElseIf dr.Item(strFIELD_NAME & "単位").ToString = "ヶ月" Then
                            ' Month counts keep up to two decimals. For example, 1.5 gives
                            ' "1.5ヶ月".
                            RetText = IIf(CDbl(dr.Item(strFIELD_NAME).ToString) >= 0, Format(Format(CDbl(dr.Item(strFIELD_NAME).ToString), "##0.##"), "") & dr.Item(strFIELD_NAME & "単位").ToString, "---").ToString
                        Else
                            RetText = "---"
                        End If
                    Else
                        '定期借家
                        RetText = "---"
                    End If
                Else
                    RetText = "---"
                End If

            Case "めやす賃料"
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    ' Even a positive amount is hidden as "---" when めやす表示 is not a true value
                    ' according to StringToBool.
                    RetText = IIf(CInt(dr.Item(strFIELD_NAME).ToString) > 0, Format(CInt(dr.Item(strFIELD_NAME).ToString), "###,###,##0円"), "---").ToString
                    If Not StringToBool(dr.Item("めやす表示").ToString) Then
                        RetText = "---"
                    End If
                Else
                    RetText = "---"
                End If
            Case "敷引_償却"
                If dr.Item(strFIELD_NAME).ToString <> "" And dr.Item(strFIELD_NAME & "単位").ToString <> "" Then
                    '0表示有り
                    If StrComp(dr.Item(strFIELD_NAME & "単位").ToString, "実費", CompareMethod.Binary) = 0 Then
                        ' A unit of 実費 is shown alone, whatever the amount.
                        RetText = "実費"
                    ElseIf dr.Item(strFIELD_NAME).ToString = "0" Then
                        ' A zero amount can take the configured 敷引 zero text, the same way the
                        ' deposits do.
                        RetText = IIf(cIniString.Config.intShikibkiZero <> 0, cIniString.Config.strShikibkiZero, dr.Item(strFIELD_NAME).ToString & dr.Item(strFIELD_NAME & "単位").ToString).ToString
                    Else
                        RetText = dr.Item(strFIELD_NAME).ToString & dr.Item(strFIELD_NAME & "単位").ToString
                    End If
                Else
                    RetText = "---"
                End If
            Case "客付"
                ' Unlike the deposits, either part being non-empty is enough, so a unit without a
                ' value is still shown.
                RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "" Or dr.Item(strFIELD_NAME & "単位").ToString <> "", dr.Item(strFIELD_NAME).ToString & dr.Item(strFIELD_NAME & "単位").ToString, "---").ToString
            Case "広告料"
                ' The unit is read from 広告単位, not from a column named after the field.
                RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "" Or dr.Item("広告単位").ToString <> "", dr.Item(strFIELD_NAME).ToString & dr.Item("広告単位").ToString, "---").ToString
                If dr.Item(strFIELD_NAME).ToString = "0" And dr.Item("広告単位").ToString <> "" Then
                    '0表示有り
                    RetText = IIf(cIniString.Config.intKoukokuZero <> 0, cIniString.Config.strKoukokuZero, RetText).ToString
                End If
            Case "火災保険料", "入居費用"
                'Mod 20070717
                RetText = IIf(Val(dr.Item(strFIELD_NAME)) > 0, Format(Val(dr.Item(strFIELD_NAME)), "###,##0") & "円", "---").ToString
            Case "駐車場料金"

                ' ReturnZeroOrNothing gives "" for negatives, "-" or the configured zero text for
                ' 0, and a yen amount otherwise. The "-" is then widened to "---". A negative
                ' value therefore erases the key instead of showing a dash.
                RetText = ReturnZeroOrNothing(CInt(dr.Item(strFIELD_NAME).ToString), "", , ZERO_NOTATION_TYPE.ZERO_TYUUSYA)
                RetText = IIf(RetText = "-", "---", RetText).ToString

            Case "共益費_管理費"

                RetText = ReturnZeroOrNothing(CInt(dr.Item(strFIELD_NAME).ToString), "", , ZERO_NOTATION_TYPE.ZERO_KANRIHI)
                RetText = IIf(RetText = "-", "---", RetText).ToString

            Case "坪管理費"

                RetText = ReturnZeroOrNothing(CInt(dr.Item(strFIELD_NAME).ToString), "", , ZERO_NOTATION_TYPE.ZERO_TSUBOKANRIHI)
                RetText = IIf(RetText = "-", "---", RetText).ToString

            Case "賃料"
                ' A missing rent shows the ChangingChinryo text when one is configured.
                RetText = IIf(Val(dr.Item(strFIELD_NAME)) > 0, Format(Val(dr.Item(strFIELD_NAME)), "###,##0") & "円", "---").ToString
                '賃料未設定時の表記が設定されている場合は置き換える
                If Not cIniString.Config.ChangingChinryo = "" Then
                    RetText = IIf(RetText = "---", cIniString.Config.ChangingChinryo, RetText).ToString
                End If

            Case "坪賃料"
                ' Residential properties never show a tsubo rent.
                If Val(dr.Item("種別")) = S_KYOJUU Then
                    RetText = "---"
                Else
                    'Mod 20070717
                    RetText = IIf(Val(dr.Item(strFIELD_NAME)) > 0, Format(Val(dr.Item(strFIELD_NAME)), "###,##0") & "円", "---").ToString
                    '坪賃料未設定時の表記が設定されている場合は置き換える
                    If Not cIniString.Config.ChangingTuboChinryo = "" Then
                        RetText = IIf(RetText = "---", cIniString.Config.ChangingTuboChinryo, RetText).ToString
                    End If
                End If

            Case "諸費用額1", "諸費用額2", "諸費用額3", "諸費用額4"
                ' Expense amounts are formatted only when present and not negative. The 諸費用
                ' columns exist only when GetBukkenSQLParts added the matching join.
                If dr.Item(strFIELD_NAME).ToString <> "" And Val(dr.Item(strFIELD_NAME).ToString) > -1 Then
                    RetText = ReturnZeroOrNothing(CInt(dr.Item(strFIELD_NAME).ToString), "", , ZERO_NOTATION_TYPE.ZERO_SYOHIYOU)
                    RetText = IIf(RetText = "-", "---", RetText).ToString
                Else
                    RetText = "---"
                End If

            Case "面積㎡"
                RetText = IIf(Val(dr.Item(strFIELD_NAME)) > 0, dr.Item(strFIELD_NAME).ToString & "平米", "---").ToString

            Case "物件番号", "物件コード"
                ' Both keys follow BCodeMode, so a template with either key shows the same value.
                If cIniString.Config.BCodeMode = 0 Then
                    RetText = GetBukkenNoAdd(dr.Item("物件番号").ToString)
                Else
                    RetText = dr.Item("物件コード").ToString
                End If
            Case "公開オプション"
                Select Case CInt(dr.Item(strFIELD_NAME))
                    Case 0
                        RetText = "一般公開"
                    Case 1
                        RetText = "メール公開"
                    Case 2
                        RetText = "会員公開"
                    Case 3
                        RetText = "ラフ公開"
                    Case Else
                        RetText = "---"
                End Select
            Case "徒歩", "バス", "徒歩2", "バス2", "徒歩3", "バス3", "バス停時間"
                ' Minute fields print the stored text followed by 分 when positive.
                RetText = IIf(Val(dr.Item(strFIELD_NAME).ToString) > 0, dr.Item(strFIELD_NAME).ToString & "分", "---").ToString
            Case "距離", "距離2", "距離3"
                RetText = IIf(Val(dr.Item(strFIELD_NAME)) > 0, dr.Item(strFIELD_NAME).ToString & "ｍ", "---").ToString
            Case "広告可"
                RetText = IIf(CBool(dr.Item(strFIELD_NAME)) = True, "広告可", "広告不可").ToString
            Case "HP公開"
                RetText = IIf(CBool(dr.Item(strFIELD_NAME)) = True, "公開", "未公開").ToString
            Case "ポータル公開"
                Select Case dr.Item(strFIELD_NAME).ToString
                    ' Values other than "0" and "1" leave RetText empty, which erases the key.
                    Case "0"
                        RetText = "未公開"
                    Case "1"
                        RetText = "公開"
                End Select
            Case "和暦築年月"
                RetText = TikuDateKanjiConv(dr.Item(strFIELD_NAME).ToString)
            Case "西暦築年月"
                RetText = dr.Item(strFIELD_NAME).ToString
                ' A value that does not parse as a date is read as an era code by
                ' TikuDateKanjiConv.
                If RetText <> "" AndAlso IsDate(dr.Item(strFIELD_NAME).ToString) Then
                    RetText = Format(CDate(dr.Item(strFIELD_NAME).ToString), "yyyy年MM月")
                Else
                    '変換ができなかった場合、和暦に切り替え
                    RetText = TikuDateKanjiConv(dr.Item(strFIELD_NAME).ToString)
                End If
            Case "引渡年月"
                If dr.Item(strFIELD_NAME).ToString <> "" Then
                    ' Expects a yyyy/MM/dd layout. For example, a day of 25 gives the year, the
                    ' month and 下旬.
                    RetText = Left(Trim(dr.Item(strFIELD_NAME).ToString), 4) & "年" & Mid(Trim(dr.Item(strFIELD_NAME).ToString), 6, 2) & "月" & DaysGetSeason(Right(Trim(dr.Item(strFIELD_NAME).ToString), 2))
                Else
                    RetText = "---"
                End If
            Case "階建", "階", "階迄"
                ' FlrNumChng writes basement floors with a B prefix, for example -2 gives "B2". A
                ' value of 0 gives "", which is shown as "---".
                RetText = FlrNumChng(CInt(dr.Item(strFIELD_NAME)))
                RetText = IIf(RetText = "", "---", RetText).ToString
            Case "総戸数"
                ' Parking counts use 区画 instead of 戸.
                If Val(dr.Item("種別").ToString) <> P_PARKING Then
                    '戸数なのか区画なのか
                    RetText = IIf(Val(dr.Item(strFIELD_NAME).ToString) <> 0, CStr(Val(dr.Item(strFIELD_NAME).ToString)) & "戸", "---").ToString
                Else
                    RetText = IIf(Val(dr.Item(strFIELD_NAME).ToString) <> 0, CStr(Val(dr.Item(strFIELD_NAME).ToString)) & "区画", "---").ToString
                End If
            Case "評価点"
                ' Non-numeric text becomes 0 through Val, so this field never shows "---".
                RetText = Val(dr.Item(strFIELD_NAME).ToString).ToString
            Case "保証会社利用"
                If Val(dr.Item("保証会社利用").ToString) = 3 Then
                    RetText = "必須"
                ElseIf Val(dr.Item("保証会社利用").ToString) = 2 Then
                    RetText = "不可"
                ElseIf Val(dr.Item("保証会社利用").ToString) = 1 Then
                    RetText = "可"
                Else
                    RetText = "---"
                End If
            Case "小学校区"
                If dr.Item(strFIELD_NAME).ToString <> "" Then
                    RetText = dr.Item(strFIELD_NAME).ToString & IIf(Val(dr.Item("小学校距離").ToString) > 0, " " & Val(dr.Item("小学校距離").ToString) & "m", "").ToString
                Else
                    RetText = "---"
                End If
            Case "中学校区"
                If dr.Item(strFIELD_NAME).ToString <> "" Then
                    RetText = dr.Item(strFIELD_NAME).ToString & IIf(Val(dr.Item("中学校距離").ToString) > 0, " " & Val(dr.Item("中学校距離").ToString) & "m", "").ToString
                Else
                    RetText = "---"
                End If
            Case "小学校距離", "中学校距離", "最寄施設距離"
                If Val(dr.Item(strFIELD_NAME).ToString) <> 0 Then
                    RetText = dr.Item(strFIELD_NAME).ToString & "m"
                Else
                    RetText = "---"
                End If
            Case "確認予定日"
                If dr.Item(strFIELD_NAME).ToString <> "" Then
                    RetText = Format(CDate(dr.Item(strFIELD_NAME).ToString), "yyyy/MM/dd")
                Else
                    RetText = "---"
                End If

            Case "確認日", "登録日"
                If IsDate(dr.Item(strFIELD_NAME).ToString) Then
                    RetText = Format(CDate(dr.Item(strFIELD_NAME).ToString), "yyyy/MM/dd")
                Else
                    RetText = "---"
                End If
            Case "車長", "車幅", "車高"
                If Val(dr.Item(strFIELD_NAME).ToString) > 0 Then
                    RetText = dr.Item(strFIELD_NAME).ToString & "cm"
                Else
                    RetText = "---"
                End If
            Case "重量"
                If Val(dr.Item(strFIELD_NAME).ToString) > 0 Then
                    RetText = dr.Item(strFIELD_NAME).ToString & "ｔ"
                Else
                    RetText = "---"
                End If
            Case "Webコメント", "携帯Webコメント", "フリーテキスト"
                If dr.Item(strFIELD_NAME).ToString <> "" Then
                    ' Removes everything that looks like an HTML tag, so comment markup does not
                    ' reach the mail.
                    RetText = System.Text.RegularExpressions.Regex.Replace(dr.Item(strFIELD_NAME).ToString, "\<.+?\>", "")
                Else
                    RetText = "---"
                End If
            Case Else
                ' These fields are internal codes or notes, so RetText stays "" and the key is
                ' replaced with nothing. The patterns ending or starting with * match whole
                ' families, such as every 単位 column.
                If strFIELD_NAME Like "物件情報更新" Or strFIELD_NAME Like "沿線番号*" Or strFIELD_NAME Like "沿線表示番号*" Or strFIELD_NAME Like "駅番号*" Or strFIELD_NAME Like "駅表示番号*" _
                    Or strFIELD_NAME Like "レインズ番号" Or strFIELD_NAME Like "メモ" Or strFIELD_NAME Like "*単位" Or strFIELD_NAME Like "仲介手数料" Or strFIELD_NAME Like "仲介手数料単位" _
                    Or strFIELD_NAME Like "種目コード" Or strFIELD_NAME Like "特色コード" Or strFIELD_NAME Like "特選コード" Or strFIELD_NAME Like "元付業者No" Or strFIELD_NAME Like "客付業者No" _
                    Or strFIELD_NAME Like "オーナーNo" Or strFIELD_NAME Like "間取番号" Or strFIELD_NAME Like "種別" Or strFIELD_NAME Like "画像有無コード" Or strFIELD_NAME Like "YoutubeID" _
                    Or strFIELD_NAME Like "画像公開方式" Then
                    '表示対象外の項目
                Else
                    Dim dt As DataTable
                    dt = Dr.Table

                    ' For fields without a case of their own, the column's data type decides how
                    ' "unset" looks. A field the table lacks returns "".
                    If dt.Columns.Contains(strFIELD_NAME) Then
                        If dt.Columns(strFIELD_NAME).DataType Is GetType(Int16) _
                           Or dt.Columns(strFIELD_NAME).DataType Is GetType(Int32) _
                           Or dt.Columns(strFIELD_NAME).DataType Is GetType(Int64) _
                           Or dt.Columns(strFIELD_NAME).DataType Is GetType(Single) Then
                            Select Case strFIELD_NAME
                                Case "部屋数"
                                    ' A room count of 0 counts as unset.
                                    RetText = IIf(CInt(dr.Item(strFIELD_NAME)) <> 0, dr.Item(strFIELD_NAME).ToString, "---").ToString
                                Case Else
                                    ' For other integer and Single columns, -1 is the unset value,
                                    ' so 0 is shown as "0".
                                    RetText = IIf(CInt(dr.Item(strFIELD_NAME)) <> -1, dr.Item(strFIELD_NAME).ToString, "---").ToString
                            End Select
                        ElseIf dt.Columns(strFIELD_NAME).DataType Is GetType(Double) Then
                            RetText = IIf(CDbl(dr.Item(strFIELD_NAME)) <> -1, dr.Item(strFIELD_NAME).ToString, "---").ToString
                        ElseIf dt.Columns(strFIELD_NAME).DataType Is GetType(String) Then
                            RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "", dr.Item(strFIELD_NAME).ToString, "---").ToString
                        ElseIf dt.Columns(strFIELD_NAME).DataType Is GetType(Boolean) Then
                            ' A true Boolean shows the value's own text. False gives "---".
                            RetText = IIf(CBool(dr.Item(strFIELD_NAME)) = True, dr.Item(strFIELD_NAME).ToString, "---").ToString
                        Else
                            RetText = IIf(dr.Item(strFIELD_NAME).ToString <> "", dr.Item(strFIELD_NAME).ToString, "---").ToString

                        End If
                    End If
                End If
        End Select
        Return RetText
    End Function

    ''' <summary>
    ''' 前回価格を取得する
    ''' </summary>
    ''' <param name="Cn">データベース</param>
    ''' <param name="BukkenNo">物件番号</param>
    ''' <returns>前価格</returns>
    ''' <remarks></remarks>
    Private Function GetbeforePay(Cn As OleDb.OleDbConnection, BukkenNo As String) As String
        ' Reads the newest price-history row, by highest ID, for the property, and formats its
        ' previous amount with its unit. For example, 85000 with "円" gives "85,000円". No row, or a
        ' failure, gives "---".
        Dim Dtkakaku As DataTable = Nothing

        Dim retString As String

        Try
            '価格履歴マスタから直近のもの取り出し
            Dtkakaku = clsDB.GetData(Cn, "価格履歴マスタ WHERE 物件No=" & CLng(BukkenNo) & " ORDER BY ID DESC")

            If Not Dtkakaku Is Nothing AndAlso Dtkakaku.Rows.Count > 0 Then
                'Bug-668対応******************************************************************
                retString = Format(CInt(Val(Dtkakaku.Rows(0).Item("金額変更前").ToString)), "###,##0") & Dtkakaku.Rows(0).Item("単位").ToString

            Else
                retString = "---"
            End If

            Return retString
        Catch ex As Exception
            cLog.WriteLog("【GetbeforeKakaku】" & ex.Message)
            Return "---"
        Finally
            If Dtkakaku IsNot Nothing Then
                Dtkakaku.Dispose()
                Dtkakaku = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' 物件情報の置き換えに使う文字列生成(年月部分)
    ''' </summary>
    ''' <param name="strTikuDate">文字に直したい西暦築年月</param>
    ''' <returns>漢字に変換された年月数</returns>
    ''' <remarks></remarks>
    Private Function TikuADDateKanjiConv(strTikuDate As String) As String

        ' Turns a "yyyy/MM"-style value into an era year. Years up to 1988 count from 1925 and
        ' later years from 1988; for example, 1980 gives 昭和55年 and 2005 gives 平成17年. Everything
        ' after the fifth character is read as the month, and month 0 omits the 月 part.
        Dim lngYear As Integer
        Dim lngMonth As Integer
        Dim strtmp As String = ""


        If strTikuDate <> "" Then
            lngYear = CInt(Left(strTikuDate, 4))
            If lngYear <= 1988 Then
                strtmp = "昭和"
                lngYear = lngYear - 1925
            Else
                strtmp = "平成"
                lngYear = lngYear - 1988
            End If
            If Len(strTikuDate) >= 5 Then
                lngMonth = CInt(Right(strTikuDate, Len(strTikuDate) - 5))
            End If
            strtmp = strtmp & Format(lngYear, "00") & "年" & IIf(lngMonth > 0, Format(lngMonth, "00") & "月", "").ToString
        End If

        TikuADDateKanjiConv = strtmp

    End Function

    ''' <summary>
    ''' 物件情報の置き換えに使う文字列生成(年月部分)
    ''' </summary>
    ''' <param name="strTikuDate">文字に直したい和暦築年月</param>
    ''' <returns>漢字に変換された年月数</returns>
    ''' <remarks></remarks>
    Private Function TikuDateKanjiConv(strTikuDate As String) As String
        ' Reads a stored era code. The first letter S or H selects the era, characters 2 and 3
        ' give the year, and characters 5 and 6 give the month. For example, "H12/04" gives
        ' "平成12年04月", "S55/00" gives "昭和55年", and any other first letter gives no era prefix.
        Dim ChangeString As String
        Dim FirstChar As String

        ChangeString = ""
        If strTikuDate <> "" Then
            'S、Hの文字列を比較して決定
            FirstChar = Left(strTikuDate, 1)

            Select Case FirstChar
                Case "S"
                    ChangeString = "昭和"
                Case "H"
                    ChangeString = "平成"
            End Select

            ChangeString = ChangeString & Format(Mid(strTikuDate, 2, 2)) & "年" & IIf(Mid(strTikuDate, 5, 2) <> "00", Format(Mid(strTikuDate, 5, 2)) & "月", "").ToString
        Else
            ' An empty value shows the configured no-input text when intTikunenNoInput is 1, and
            ' "---" otherwise.
            If cIniString.Config.intTikunenNoInput = 1 Then
                ChangeString = cIniString.Config.strTikunenNoInput
            Else
                ChangeString = "---"
            End If
        End If

        TikuDateKanjiConv = ChangeString

    End Function

    ''' <summary>
    ''' 格納フォルダは物件番号を5000で割った値で決定
    ''' </summary>
    ''' <param name="BukkenNo">物件番号</param>
    ''' <returns>物件情報を格納するフォルダ名称</returns>
    ''' <remarks></remarks>
    Private Function DetailPageFolder(BukkenNo As Long) As String

        ' Integer division picks the folder. For example, 12345 gives "2" and 4999 gives "0". The
        ' result is converted to text implicitly.
        DetailPageFolder = BukkenNo \ 5000

    End Function

    ''' <summary>
    ''' 希望時期文字列取得
    ''' </summary>
    ''' <param name="strDay">希望時期日付文字列</param>
    ''' <returns>条件に該当する文字列</returns>
    ''' <remarks></remarks>
    Private Function DaysGetSeason(strDay As String) As String
        ' The day must be numeric. Days 1 to 10 give 上旬, 11 to 20 give 中旬, and the rest give 下旬.
        If CInt(strDay) <= 10 Then
            DaysGetSeason = "上旬"
        ElseIf CInt(strDay) <= 20 Then
            DaysGetSeason = "中旬"
        Else
            DaysGetSeason = "下旬"
        End If
    End Function

    ''' <summary>
    ''' 希望種目表示用文字列生成
    ''' </summary>
    ''' <param name="intSyubetu">種別</param>
    ''' <param name="strSyumokuCode">種目コード</param>
    ''' <param name="blnParking">駐車場の場合</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStrSyumoku(intSyubetu As Integer, strSyumokuCode As String, Optional blnParking As Boolean = False) As String
        ' Decodes a two-character 種目 code. The first character selects the first name in 表示順 order
        ' for the 種別, and the second character selects the second name. For example, "11" gives
        ' both names joined by "･", and "00" gives "". Parking gives 駐車場 only when blnParking is
        ' True.
        Dim strTitle1 As String
        Dim strTitle2 As String
        Dim strRet As String
        Dim Dr() As DataRow
        Dr = Nothing

        strTitle1 = ""
        strTitle2 = ""
        strRet = ""

        If intSyubetu <> P_PARKING Then

            ' The lookup reads two rows whenever any exist, so every non-parking 種別 needs at least
            ' two rows in DtSyumoku.
            Dr = cSendData.DtSyumoku.Select("種別 = " & intSyubetu, "表示順 ASC")

            If Not Dr Is Nothing Then
                If Dr.Length > 0 Then
                    strTitle1 = Dr(0).Item("名称").ToString
                    strTitle2 = Dr(1).Item("名称").ToString
                End If
            End If

            Select Case strSyumokuCode
                Case "00"
                    strRet = ""
                Case "01"
                    strRet = strTitle2
                Case "10"
                    strRet = strTitle1
                Case "11"
                    strRet = strTitle1 & "･" & strTitle2
            End Select
        ElseIf intSyubetu = P_PARKING Then
            If blnParking = True Then
                strRet = "駐車場"
            End If
        End If

        Return strRet
    End Function

    ''' <summary>
    ''' DBに入ってる間取番号から文字列生成
    ''' </summary>
    ''' <param name="MadoriNum">間取番号</param>
    ''' <returns>間取文字列</returns>
    ''' <remarks></remarks>
    Private Function ConvMadori(MadoriNum As Integer) As String
        ' The last two digits give the layout number looked up in DtMadori, and any leading digits
        ' give the count minus one. For example, 203 gives "3" followed by the name of layout 3,
        ' and 5 gives "1" followed by the name of layout 5. An unknown layout number gives "".
        Dim lngMaisu As Integer
        Dim lngMadoriNo As Integer
        Dim Dr() As DataRow = Nothing

        ConvMadori = ""

        If MadoriNum.ToString.Length > 2 Then
            lngMaisu = CInt(MadoriNum.ToString.Substring(0, MadoriNum.ToString.Length - 2)) + 1
        Else
            lngMaisu = 1
        End If
        lngMadoriNo = CInt(Right(MadoriNum.ToString, 2))

        Dr = cSendData.DtMadori.Select("間取番号 = " & lngMadoriNo)

        If Not Dr Is Nothing Then
            If Dr.Length > 0 Then
                ConvMadori = lngMaisu & Dr(0).Item("間取").ToString
            End If
        End If
    End Function

    ''' <summary>
    ''' 面積の坪数を求める
    ''' </summary>
    ''' <param name="strMenseki">面積数値</param>
    ''' <returns>坪面積</returns>
    ''' <remarks></remarks>
    Private Function ConvTuboMenseki(strMenseki As String) As String
        ' Multiplies square metres by FUJITUBO and truncates, without rounding, to two decimals
        ' through VBVarOmit. For example, 100 gives "30.25".
        ConvTuboMenseki = VBVarOmit(Val(strMenseki) * FUJITUBO, 2)
    End Function

    ''' <summary>
    ''' 数値を指定桁数で切り捨てて文字列にする関数
    ''' </summary>
    ''' <param name="vValue">処理する数値</param>
    ''' <param name="nPos">小数点以下の桁数</param>
    ''' <returns>フォーマット後の文字列</returns>
    ''' <remarks></remarks>
    Private Function VBVarOmit(vValue As Double, nPos As Long) As String
        ' Whole numbers are printed as they are. Other values are scaled by 10 to the power nPos,
        ' truncated with Fix and scaled back. For example, 9.989 with nPos 2 gives 9.98, not 9.99.
        Dim tmp As String
        Try
            If IsNumeric(vValue) Then
                If Val(vValue) = Fix(Val(vValue)) Then
                    tmp = vValue.ToString
                Else
                    tmp = (Fix(CDec(vValue * 10 ^ nPos)) / 10 ^ nPos).ToString
                End If
            Else
                tmp = vValue.ToString
            End If

            Return tmp
        Catch ex As Exception
            cLog.WriteLog("【KBreadSet】" & ex.Message)
            Return vValue.ToString
        End Try
    End Function

    ''' <summary>
    ''' データベースに入っている階数と階迄と階建からテキストに入る文字列を生成する
    ''' </summary>
    ''' <param name="Kai">階数</param>
    ''' <param name="Kaimade">階迄</param>
    ''' <param name="Kaidate">階建</param>
    ''' <returns>テキストに内容表示用階層文字列</returns>
    ''' <remarks></remarks>
    Public Function KaiStrMake(Kai As Integer, Kaimade As Integer, Kaidate As Integer) As String
        ' Combines floor, floor-to and storeys. For example, (3,0,10) gives "3／10", (3,5,10) gives
        ' "3～5／10", (0,0,10) gives "10階建", (3,5,0) gives "3～5階", and (3,0,0) gives "3階". All zeros
        ' give a full-width space, which callers check for.
        Dim strKai As String
        Dim strKaimade As String
        Dim strKaidate As String
        Dim strReturn As String

        strKai = FlrNumChng(Kai)
        strKaimade = FlrNumChng(Kaimade)
        strKaidate = FlrNumChng(Kaidate)
        strReturn = "　"

        If strKai = "" And strKaimade = "" And strKaidate = "" Then
            strReturn = "　"
        ElseIf strKaidate = "" Then
            If strKaimade = "" Then
                strReturn = strKai & "階"
            Else
                strReturn = strKai & "～" & strKaimade & "階"
            End If
        ElseIf strKai = "" Then
            strReturn = strKaidate & "階建"
        ElseIf strKaimade = "" Then
            strReturn = strKai & "／" & strKaidate
        Else
            strReturn = strKai & "～" & strKaimade & "／" & strKaidate
        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' データベースに取得してきた文字列を元に、テキストに書かれる形の文字列に変換する
    ''' </summary>
    ''' <param name="FlrNum">DBから取り出した文字列</param>
    ''' <returns>変換後の文字列</returns>
    ''' <remarks></remarks>
    Public Function FlrNumChng(FlrNum As Integer) As String
        Dim tempFlrStr As String

        tempFlrStr = ""
        If FlrNum = 0 Then
            tempFlrStr = ""
        ElseIf Left(FlrNum.ToString, 1) = "-" Then
            ' A negative value keeps its digits after a B, so -1 becomes "B1".
            tempFlrStr = "B" & CInt(FlrNum.ToString.Substring(1)).ToString
        Else
            tempFlrStr = FlrNum
        End If

        FlrNumChng = tempFlrStr

    End Function

    ''' <summary>
    ''' 金額が0以下の場合の表記を決める関数
    ''' </summary>
    ''' <param name="intData">物件のデータ</param>
    ''' <param name="strFieldName">物件のフィールド名称</param>
    ''' <param name="blnHpMode">HP向けのモードであるか</param>
    ''' <returns>返却値</returns>
    ''' <remarks></remarks>
    Public Function ReturnZeroOrNothing(intData As Integer, strFieldName As String, Optional blnHpMode As Boolean = False, Optional DataType As ZERO_NOTATION_TYPE = ZERO_NOTATION_TYPE.ZERO_ELSE) As String

        ' Negative amounts give "" so that callers can hide the value. Zero asks
        ' ReturnZeroNotathion with "-" as the default. Positive amounts are formatted with
        ' separators, for example 12000 gives "12,000円", or "￥12,000" in HP mode.
        If intData < 0 Then
            '表示しない
            ReturnZeroOrNothing = ""
        ElseIf intData = 0 Then
            '0表示するべきかどうか調べ、変換するべきだった場合、文字列がかわる
            ReturnZeroOrNothing = ReturnZeroNotathion(DataType, "-")
        Else
            If blnHpMode = False Then
                ReturnZeroOrNothing = Format(intData, "###,##0") & "円"
            Else
                ReturnZeroOrNothing = "￥" & Format(intData, "###,##0")
            End If
        End If

    End Function

    ''' <summary>
    ''' ゼロ表記に関わる文字列かどうか
    ''' </summary>
    ''' <param name="DataType">物件フィールド名称</param>
    ''' <param name="Data">文字列のデータ</param>
    ''' <returns>文字列</returns>
    ''' <remarks></remarks>
    Public Function ReturnZeroNotathion(DataType As ZERO_NOTATION_TYPE, Optional [Data] As String = "") As String
        ' When the selected flag is 0, Data is returned unchanged. Otherwise the configured zero
        ' text is returned. The two rent types force the flag to 1, so they always return their
        ' configured text, even when it is empty.
        Dim intZeroNotation As Integer
        Dim strZeroNotation As String

        ReturnZeroNotathion = ""
        strZeroNotation = ""

        '対象をデータ種別で判断した後、文字列を格納
        Select Case DataType
            Case ZERO_NOTATION_TYPE.ZERO_SHIKIKIN
                intZeroNotation = cIniString.Config.intShikikinZero
                strZeroNotation = cIniString.Config.strShikikinZero
            Case ZERO_NOTATION_TYPE.ZERO_REIKIN
                intZeroNotation = cIniString.Config.intReikinZero
                strZeroNotation = cIniString.Config.strReikinZero
            Case ZERO_NOTATION_TYPE.ZERO_HOSYOUKIN
                intZeroNotation = cIniString.Config.intHosyoukinZero
                strZeroNotation = cIniString.Config.strHosyoukinZero
            Case ZERO_NOTATION_TYPE.ZERO_SHIKIBIKI
                intZeroNotation = cIniString.Config.intShikibkiZero
                strZeroNotation = cIniString.Config.strShikibkiZero
            Case ZERO_NOTATION_TYPE.ZERO_TYUUKAI
                intZeroNotation = cIniString.Config.intTyuukaiZero
                strZeroNotation = cIniString.Config.strTyuukaiZero
            Case ZERO_NOTATION_TYPE.ZERO_KOUKOKU
                intZeroNotation = cIniString.Config.intKoukokuZero
                strZeroNotation = cIniString.Config.strKoukokuZero
            Case ZERO_NOTATION_TYPE.ZERO_TYUUSYA
                intZeroNotation = cIniString.Config.intTyuusyaZero
                strZeroNotation = cIniString.Config.strTyuusyaZero
            Case ZERO_NOTATION_TYPE.ZERO_KANRIHI
                intZeroNotation = cIniString.Config.intKanrihiZero
                strZeroNotation = cIniString.Config.strKanrihiZero
            Case ZERO_NOTATION_TYPE.ZERO_TSUBOKANRIHI
                intZeroNotation = cIniString.Config.intTsuboKanrihiZero
                strZeroNotation = cIniString.Config.strTsuboKanrihiZero
            Case ZERO_NOTATION_TYPE.ZERO_SYOHIYOU
                intZeroNotation = cIniString.Config.intSyohiyouZero
                strZeroNotation = cIniString.Config.strSyohiyouZero
            Case ZERO_NOTATION_TYPE.ZERO_CHINRYOU
                intZeroNotation = 1
                strZeroNotation = cIniString.Config.ChangingChinryo
            Case ZERO_NOTATION_TYPE.ZERO_TSUBOCHINRYOU
                intZeroNotation = 1
                strZeroNotation = cIniString.Config.ChangingTuboChinryo
            Case ZERO_NOTATION_TYPE.ZERO_ELSE
                intZeroNotation = 0
        End Select

        If intZeroNotation = 0 Then
            ReturnZeroNotathion = Data
        Else
            ReturnZeroNotathion = strZeroNotation
        End If
    End Function

    ''' <summary>
    ''' 文字列を真偽値に直す
    ''' </summary>
    ''' <param name="arg">文字列</param>
    ''' <returns>真偽値</returns>
    ''' <remarks></remarks>
    Public Function StringToBool(arg As String) As Boolean
        ' Blank input or text that CBool cannot convert gives False. For example, "True" or "-1"
        ' gives True, and "abc" gives False.
        If Trim(arg) <> "" Then
            Try
                StringToBool = CBool(arg)
            Catch ex As Exception
                StringToBool = False
            End Try
        Else
            StringToBool = False
        End If

    End Function

    ''' <summary>
    ''' 物件SQL部分共通パーツ(フィールド表示の物件情報テンプレートでも使用)
    ''' </summary>
    ''' <param name="MatchKey">配列化された固定キー</param>
    ''' <param name="JoinBefore">SQLのテーブル名</param>
    ''' <param name="JoinField">その指定キーにかんするテーブルのフィールド名称</param>
    ''' <param name="sqlJoin">Left Joinの何をどうJoinしているか</param>
    ''' <param name="GyosyaGet">業者情報取得するかどうか</param>
    ''' <remarks></remarks>
    Private Sub GetBukkenSQLParts(ByRef MatchKey() As String, ByRef JoinBefore As String, ByRef JoinField As String, ByRef sqlJoin As String, GyosyaGet As Boolean)
        ' Builds the extra join text for the keys present. Each of the four 諸費用 groups and the two
        ' optional vendor groups is joined at most once, on the first matching key. Every join
        ' after the first wraps the earlier text in parentheses by adding "(" to JoinBefore and ")
        ' " to sqlJoin. For example, groups 1 and 3 produce "(T_取扱物件 LEFT JOIN … ) LEFT JOIN …"
        ' once the caller assembles the query.
        Dim Key As String
        Dim strField As String

        ' JoinField is only appended to and never cleared, so callers pass it in empty, as
        ' GetBukkenFieldData does.
        JoinBefore = "" '接続前
        sqlJoin = "" '結合部分

        '諸費用1は特記的に検索
        For Each Key In MatchKey

            strField = GetFixedKeyToName(Key)

            If strField = "諸費用名1" Or strField = "諸費用額1" Then
                JoinField = ",諸費用名1,諸費用額1"
                sqlJoin = "LEFT JOIN Q_取扱物件諸費用1 ON T_取扱物件.物件番号=Q_取扱物件諸費用1.諸費用物件番号1"
                Exit For
            End If
        Next

        '諸費用2は特記的に検索
        For Each Key In MatchKey

            strField = GetFixedKeyToName(Key)

            If strField = "諸費用名2" Or strField = "諸費用額2" Then
                ' The first join needs no parenthesis. The second wraps the first, so JoinBefore
                ' is set to a single "(" here.
                If sqlJoin <> "" Then
                    JoinBefore = "("
                    sqlJoin = sqlJoin & ") "
                End If
                JoinField = JoinField & ",諸費用名2,諸費用額2"
                sqlJoin = sqlJoin & "LEFT JOIN Q_取扱物件諸費用2 ON T_取扱物件.物件番号=Q_取扱物件諸費用2.諸費用物件番号2"

                Exit For
            End If
        Next

        '諸費用3は特記的に検索
        For Each Key In MatchKey

            strField = GetFixedKeyToName(Key)

            If strField = "諸費用名3" Or strField = "諸費用額3" Then
                If sqlJoin <> "" Then
                    JoinBefore = JoinBefore & "("
                    sqlJoin = sqlJoin & ") "
                End If
                JoinField = JoinField & ",諸費用名3,諸費用額3"
                sqlJoin = sqlJoin & "LEFT JOIN Q_取扱物件諸費用3 ON T_取扱物件.物件番号=Q_取扱物件諸費用3.諸費用物件番号3"

                Exit For
            End If
        Next

        '諸費用4は特記的に検索
        For Each Key In MatchKey

            strField = GetFixedKeyToName(Key)

            If strField = "諸費用名4" Or strField = "諸費用額4" Then
                If sqlJoin <> "" Then
                    JoinBefore = JoinBefore & "("
                    sqlJoin = sqlJoin & ") "
                End If
                JoinField = JoinField & ",諸費用名4,諸費用額4"
                sqlJoin = sqlJoin & "LEFT JOIN Q_取扱物件諸費用4 ON T_取扱物件.物件番号=Q_取扱物件諸費用4.諸費用物件番号4"

                Exit For
            End If
        Next


        ' Vendor joins are added only when GyosyaGet is True. GetBukkenFieldData passes False.
        If GyosyaGet Then
            '業者情報取得する場合
            '業者情報も**************************************************************************
            '元付業者は特記的に検索
            For Each Key In MatchKey

                strField = GetFixedKeyToName(Key)
                If strField = "元付業者名" Or strField = "元付業者Tel" Or strField = "元付業者Fax" Or strField = "元付業者Email" Or strField = "元付業者URL" Or strField = "元付業者携帯電話" Then
                    If sqlJoin <> "" Then
                        JoinBefore = JoinBefore & "("
                        sqlJoin = sqlJoin & ") "
                    End If
                    JoinField = JoinField & ",元付業者名,元付業者Tel,元付業者Fax,元付業者Email,元付業者URL,元付業者携帯電話"
                    sqlJoin = sqlJoin & "LEFT JOIN Q_元付業者 ON T_取扱物件.元付業者No=Q_元付業者.元付業者番号"

                    Exit For
                End If
            Next

            '客付業者は特記的に検索
            For Each Key In MatchKey

                strField = GetFixedKeyToName(Key)
                If strField = "客付業者名" Or strField = "客付業者Tel" Or strField = "客付業者Fax" Or strField = "客付業者Email" Or strField = "客付業者URL" Or strField = "客付業者携帯電話" Then
                    If sqlJoin <> "" Then
                        JoinBefore = JoinBefore & "("
                        sqlJoin = sqlJoin & ") "
                    End If
                    JoinField = JoinField & ",客付業者名,客付業者Tel,客付業者Fax,客付業者Email,客付業者URL,客付業者携帯電話"
                    sqlJoin = sqlJoin & "LEFT JOIN Q_客付業者 ON T_取扱物件.客付業者No=Q_客付業者.客付業者番号"

                    Exit For
                End If
            Next
            '業者情報も**************************************************************************
        End If


    End Sub

    ''' <summary>
    ''' Keyから文字列を抜き去り、DBのフィールド名称にして返す関数
    ''' </summary>
    ''' <param name="Key">物件固定キー</param>
    ''' <returns>DBのフィールド名称</returns>
    ''' <remarks></remarks>
    Private Function GetFixedKeyToName(Key As String) As String

        ' Removes every "[", "]" and "%" and trims the spaces. For example, "[[ %賃料% ]]" gives
        ' "賃料" and "[[ %面積(坪)% ]]" gives "面積(坪)". The result is used both as a column name and as
        ' the Select Case label in GetBukkenFieldNormalData.
        Dim strFIELD_NAME As String

        strFIELD_NAME = Replace(Key, "[", "")
        strFIELD_NAME = Replace(strFIELD_NAME, "]", "")
        strFIELD_NAME = Replace(strFIELD_NAME, "%", "")
        strFIELD_NAME = Trim(strFIELD_NAME)


        GetFixedKeyToName = strFIELD_NAME

    End Function

    ''' <summary>
    ''' 西暦築年月を築年数に変換する関数
    ''' </summary>
    ''' <param name="strSeireki">西暦築年月文字列</param>
    ''' <param name="strDelimiter1">先頭区切り文字列</param>
    ''' <param name="strDelimiter2">後続区切り文字列</param>
    ''' <returns>区切り文字列付き築年数文字列</returns>
    ''' <remarks></remarks>
    Private Function ConvChikunen(strSeireki As String, Optional strDelimiter1 As String = " ( ", Optional strDelimiter2 As String = " )") As String
        ' Values shorter than 7 characters give "". A month of "00" is read as 01, so year-only
        ' values still parse. The age comes from the month difference to today: a negative
        ' difference gives 未完成, 11 months gives 築1年未満, and 30 months gives 築2年 because 30 \ 12 =
        ' 2. Any result is wrapped in the two delimiters.
        Dim intMonthDiff As Long
        Dim strChikunensu As String = ""
        ConvChikunen = ""

        If strSeireki = "" Or Len(strSeireki) < 7 Then
            Exit Function
        End If

        If Right(strSeireki, 2) = "00" Then
            strSeireki = Left(strSeireki, Len(strSeireki) - 2) & "01"
        End If

        If IsDate(strSeireki) Then
            ' DateDiff with "m" counts calendar month boundaries crossed, not whole months
            ' elapsed.
            intMonthDiff = DateDiff("m", CDate(strSeireki), Today)

            If intMonthDiff < 0 Then
                '未来(未完成)
                strChikunensu = "未完成"
            ElseIf intMonthDiff < 12 Then
                strChikunensu = "築1年未満"
            Else
                strChikunensu = "築" & intMonthDiff \ 12 & "年"
            End If

        End If

        If strChikunensu <> "" Then strChikunensu = strDelimiter1 & strChikunensu & strDelimiter2
        ConvChikunen = strChikunensu
    End Function

    ''' <summary>
    ''' 指定日付の年号を「○○年」の和暦にして返します
    ''' </summary>
    ''' <param name="arg"></param>
    ''' <returns>指定日付の年号</returns>
    ''' <remarks></remarks>
    Private Function ConvWareki(arg As Date) As String
        ' Formats the date with the Japanese calendar, giving the era name and a two-digit era
        ' year followed by 年.
        Dim cultJapan As System.Globalization.CultureInfo
        ConvWareki = ""

        cultJapan = New Globalization.CultureInfo("ja-JP", True)
        cultJapan.DateTimeFormat.Calendar = New System.Globalization.JapaneseCalendar

        ConvWareki = arg.ToString("ggyy年", cultJapan)

    End Function

    ''' <summary>
    ''' 物件番号の前後に追加文字列を付加
    ''' </summary>
    ''' <param name="strBukkenNo">処理対象物件番号</param>
    ''' <returns>前後に追加文字列が付加された物件番号</returns>
    ''' <remarks></remarks>
    Private Function GetBukkenNoAdd(strBukkenNo As String) As String
        ' BukkenAddMode 0 puts AddText in front of the number, and any other mode puts it after.
        ' For example, "A-" with 123 in mode 0 gives "A-123".
        If cIniString.Config.BukkenAddMode = 0 Then
            GetBukkenNoAdd = cIniString.Config.AddText & strBukkenNo

        Else '物件No後部分
            GetBukkenNoAdd = strBukkenNo & cIniString.Config.AddText
        End If

    End Function

    ''' <summary>
    ''' 物件番号から、その物件が属する棟の詳細ページURLを求める
    ''' </summary>
    ''' <param name="strNo">物件番号</param>
    ''' <param name="Cn">DBコネクション</param>
    ''' <returns>URL</returns>
    ''' <remarks></remarks>
    Private Function GetTouPageURL(strNo As String, Cn As OleDb.OleDbConnection) As String
        ' Finds a publicly shown building that contains the property and builds its page path from
        ' the first such row. For example, 棟番号 7 gives Syousai followed by "g/syousai/7dat.html".
        ' No building, or a failure, gives "", and callers use "" to decide between a link and a
        ' blank cell.
        Dim DtTou As DataTable = Nothing
        Dim FlString As String = String.Empty
        Dim Buf As String = String.Empty

        GetTouPageURL = ""

        Try
            Buf = "SELECT 棟マスタ.棟番号 " & _
                  "FROM 棟マスタ INNER JOIN 棟物件 ON 棟マスタ.棟番号 = 棟物件.棟番号 " & _
                  "WHERE 棟物件.物件番号=" & CLng(strNo) & " AND 棟マスタ.HP公開=TRUE"

            DtTou = clsDB.GetDataFromSql(Cn, Buf)

            If DtTou IsNot Nothing AndAlso DtTou.Rows.Count > 0 Then
                FlString = cIniString.Config.Syousai & TouFolder & "/" & SyouFilePath & "/" & DtTou.Rows(0).Item("棟番号").ToString & "dat.html"
            Else
                FlString = ""
            End If

            GetTouPageURL = FlString
        Catch ex As Exception
            cLog.WriteLog("【GetTouPageURL】" & ex.Message)
            Return String.Empty
        Finally
            If DtTou IsNot Nothing Then
                DtTou.Dispose()
                DtTou = Nothing
            End If
        End Try
    End Function

End Class
