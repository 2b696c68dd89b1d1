' Runs the dormant-customer list screen. Load connects to the core database, copies the startup
' settings into globals, and reads the screen-definition XML, creating it first if it is absent.
' It then splits the definition's comma-separated strings into the shared item, checkbox, radio
' and report-header arrays. Shown hands those arrays to gFrm顧客範囲, sets up its header and function
' keys and shows it modally; this form closes as soon as that dialog returns. Keys pressed there
' arrive in gFrm顧客範囲_Out, which checks the input, fills gdtbMain through sub顧客実行処理, keeps the
' first N rows and sorts them, then previews, prints, writes PDF or CSV, or issues DM.
Option Strict Off
Option Explicit On

Imports NnsTextBox					'「TextBox拡張」
Imports cntFkeyPanel86.cntFkeyPanel
Imports cntHaedPanel86.cntHeader
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Public Class mFrmMT1055
#Region "変数宣言"
    ''' <summary>
    ''' Set only when Load opened the connection itself. FormClosed closes the connection only in
    ''' that case, so a connection that was already open is left to whoever opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean
	''' <summary>
	''' Relative to the startup folder. subXml_画面定義_Read prefixes gstrAPL_PATH, and Shown passes the
	''' same relative name on to gFrm顧客範囲.
	''' </summary>
	Private mstr画面定義_File As String = "\INI\MT1055_休眠リスト.xml"             'ソフトウェア定義ファイル名のカタログ
	Private mstrXml画面定義_File As String                  'ソフトウェア定義XML出力先フルパスファイル名
	''' <summary>
	''' Reading and writing of the definition file both use this encoding, so a definition edited by
	''' hand has to be saved in Shift_JIS as well.
	''' </summary>
	Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the deserialized definition. XmlData is a structure, so Nothing here is just its
    ''' default value with every string Nothing, and subXML_NoFile can fill it through With without
    ''' creating an instance first.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing                       'ソフトウェア定義のXMLデータクラスデータ保存NO2
    ''' <summary>
    ''' XmlSerializer maps each public field of XmlData to an XML element of the same name.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Row count fetched by sub顧客実行処理, taken before the top-N cut. The output keys in gFrm顧客範囲_Out
    ''' act only when it is above zero.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Dim mTxtBox As NnsTextBox.NnsTextBox
    Dim mintTag As Integer
    ''' <summary>
    ''' Raw command line captured in Load. subＣｏｍｍａｎｄ項目定義変換処理 later splits it on commas into
    ''' gudtCommandData.
    ''' </summary>
    Dim mstrCommand As String

    '★ステータスバーに表示するMessageを定義
    Private Const C_F終了 As Integer = 1
    Private Const C_F中止 As Integer = 3
    Private Const C_F印刷 As Integer = 5
    Private Const C_F即印刷 As Integer = 6
    Private Const C_FＰＤＦ As Integer = 7
    Private Const C_FＣＳＶ As Integer = 8
    Private Const C_FＤＭ As Integer = 9
    Private Const C_F実行 As Integer = 12
    Private Const C_F担当 As Integer = 13
    Private Const C_F設定 As Integer = 17

    ''' <summary>
    ''' Slots in gudt項目Data, one per entry field. Slot 0 holds the title line parsed from Xmlタイトル.
    ''' </summary>
    Private Const C_店舗 As Integer = 1
    Private Const C_年月 As Integer = 2
    Private Const C_日付 As Integer = 3
    Private Const C_分類 As Integer = 4
    Private Const C_部門 As Integer = 5
    Private Const C_商品 As Integer = 6
    Private Const C_得意先 As Integer = 7
    Private Const C_誕生基準日 As Integer = 8
    Private Const C_年齢 As Integer = 9
    Private Const C_生年月日 As Integer = 10
    Private Const C_地区 As Integer = 11
    Private Const C_ランク As Integer = 12
    Private Const C_郵便 As Integer = 13
    Private Const C_順位 As Integer = 14
    Private Const C_担当者変更 As Integer = 91

    ''' <summary>
    ''' Slots in gudtチェックボックス項目Data and gudtラジオボックス項目Data. Only slots 1 and up are filled by the
    ''' definition converters.
    ''' </summary>
    Private Const C_チェック1 As Integer = 1
    Private Const C_チェック2 As Integer = 2

    Private Const C_ラジオ1 As Integer = 1
    Private Const C_ラジオ2 As Integer = 2
    Private Const C_ラジオ3 As Integer = 3

    ''' <summary>
    ''' Slots 1 to 4 of gudt帳票ヘッダー項目Data, one for each report header line A to D of the definition.
    ''' </summary>
    Private Const C_ヘッダー1 As Integer = 1
    Private Const C_ヘッダー2 As Integer = 2
    Private Const C_ヘッダー3 As Integer = 3
    Private Const C_ヘッダー4 As Integer = 4


    ''' <summary>
    ''' Offset added to key indexes. With 0 the index equals the key number itself, e.g. C_F中止 +
    ''' C_基本 = 3.
    ''' </summary>
    Private Const C_基本 As Integer = 0
    Private Const C_バラ As Integer = 1

    ''' <summary>
    ''' Odd numbers are the From box of a field and the next even number its To box, e.g. store 1/2
    ''' and dormant period 17/18. Shown copies key flags 1 through 24 with this range, and
    ''' gFrm顧客範囲_Lost receives these numbers.
    ''' </summary>
    Private Const C_店舗F As Integer = 1
    Private Const C_年月F As Integer = 3
    Private Const C_日付F As Integer = 5
    Private Const C_分類F As Integer = 7
    Private Const C_部門F As Integer = 9
    Private Const C_商品F As Integer = 11
    Private Const C_得意先F As Integer = 13
    Private Const C_誕生基準日F As Integer = 15
    Private Const C_年齢F As Integer = 17
    Private Const C_生年月日F As Integer = 19
    Private Const C_地区F As Integer = 21
    Private Const C_ランクF As Integer = 23
    Private Const C_郵便F As Integer = 25
    Private Const C_順位F As Integer = 27
    Private Const C_店舗T As Integer = 2
    Private Const C_年月T As Integer = 4
    Private Const C_日付T As Integer = 6
    Private Const C_分類T As Integer = 8
    Private Const C_部門T As Integer = 10
    Private Const C_商品T As Integer = 12
    Private Const C_得意先T As Integer = 14
    Private Const C_誕生基準日T As Integer = 16
    Private Const C_年齢T As Integer = 18
    Private Const C_生年月日T As Integer = 20
    Private Const C_地区T As Integer = 22
    Private Const C_ランクT As Integer = 24
    Private Const C_郵便T As Integer = 26
    Private Const C_順位T As Integer = 28
#End Region

	'プロジェクトをWindowsアプリケーション用のメイン フォームに設定してください
	<STAThread()> _
	Public Shared Sub Main()
		' Entry point when the project starts from this form. Application.Run keeps the message
		' loop alive until the form closes, which happens right after the range dialog in Shown
		' returns.
		Dim Frm As New mFrmMT1055
		Application.Run(Frm)
	End Sub

    ''' <summary>
    ''' Runs once, when Shown closes the form after the range dialog. The staff number, staff level
    ''' and last CSV folder are written into the startup settings object before the common shutdown
    ''' call runs.
    ''' </summary>
    Private Sub mFrmMT1055_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '担当者をセット
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' Staff number is padded to five digits just above, e.g. 42 becomes "00042"; the level is
        ' written as a single unpadded number.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        ' gstrIniCSV_WRITE_PATHLast is updated by subＣＳＶ書出処理 only after a complete successful
        ' write. The folder last written this session is therefore what gets stored back.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '共通終了処理
        gobjCommDB.psb共通終了()

        ' Only a connection this form opened is closed; see mblnDBOpen.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        'インスタンス解放
        gobjCommDB = Nothing
        ' The globals are released only after the shutdown call and the connection close, because
        ' both of those still go through gobjCommDB.
        gobjTenpo = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjZipmf = Nothing
        gobjSname = Nothing
        gobjDM_Print = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrm顧客範囲 = Nothing

    End Sub

    ''' <summary>
    ''' Order matters here. The startup path must be set before pfc共通開始 and before the definition
    ''' path is built. The connection must exist before it is handed to the helper objects.
    ''' mstrCommand must be captured before subXml_画面定義_Read, because parsing the definition also
    ''' parses the command line.
    ''' </summary>
    Private Sub mFrmMT1055_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'アプリケーションパスを取得
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '---------------------------------------------------------
        ' 共通処理開始処理（雛形No.2　変更禁止）
        '---------------------------------------------------------
        If gobjCommDB.pfc共通開始(Nothing) = False Then                        'ＩＮＩファイルの取得と設定をします。
            ' End stops the process at once without raising FormClosed, so none of the shutdown
            ' code runs on this path.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' An already open connection is reused and stored into gobjCommDB instead of opening a
        ' second one. mblnDBOpen records which of the two cases applied.
        If mcnnMate.State = System.Data.ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() = False Then                  '基幹系ＤＢ(mate)接続をします。
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate                          '基幹ＤＢ
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate                          '基幹ＤＢ
            mblnDBOpen = False
        End If

        ' Every helper object and subordinate form receives the same connection object and the
        ' same gobjCommDB instance.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjZipmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate

        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrm顧客範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjZipmf.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjDM_Print.mobjcommdb = gobjCommDB
        gFrm顧客範囲.gobjCommDB = gobjCommDB

        '開始日付時刻取得
        gobjCommDB.pfcGetSysdate()
        ' Start stamp taken from gobjCommDB. mintSYSDATE is also read later as an eight-digit
        ' yyyymmdd number for day arithmetic in the CSV rows and field-exit handling.
        gintSTART_Date = gobjCommDB.mintSYSDATE                 '開始日付
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time            '開始時間

        ' Copies the startup settings into module globals. Later code reads only the globals, and
        ' FormClosed writes three of them back.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage
        gintIniDMType = gobjCommDB.Xml初期設定.XmlDMType

        ''実行条件
        mstrCommand = Command()

        ' Parsing the definition also fills gudtCommandData from mstrCommand, so the command line
        ' must already be captured. Command() returns the arguments as one string; e.g. "3" later
        ' selects option 3 of radio group 2 when that group is enabled.
        subXml_画面定義_Read()      'ソフトウェア定義Read処理

        'システムマスター処理
        gobjSystm.subシステム_Clear_All()
        ' The system master is cleared, keyed by company in element 0, then fetched. The fiscal
        ' start and closing day are read back from that same element.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        subGetSnameNM()
    End Sub

    ''' <summary>
    ''' Runs once the main form is visible and does all of its work through gFrm顧客範囲. The ShowDialog
    ''' call blocks this handler until the range form closes.
    ''' </summary>
    Private Sub FrmMT1055_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim intLoopCnt As Integer

        'Ｆｒｍマスター拡張画面起動
        With gFrm顧客範囲
            ' These four handlers are how the range form reports key presses, field exits, radio
            ' changes and its own first display back to this form.
            AddHandler .Frm顧客範囲_Out, AddressOf gFrm顧客範囲_Out      'Frm顧客範囲_OutEventHandlerメソッドを追加
            AddHandler .Frm顧客範囲_Lost, AddressOf gFrm顧客範囲_Lost    'Frm顧客範囲_LostEventHandlerメソッドを追加
            AddHandler .Frm顧客範囲_Rbn1Chg, AddressOf gFrm顧客範囲_Rbn1Chg
            AddHandler .Frm顧客範囲_ShownGo, AddressOf gFrm顧客範囲_ShownGo

            'MT****.XMLの変換処理（各Sheetの情報を連番セット）
            .mstr画面定義_File = mstr画面定義_File
            ' The assignment after each ReDim makes the form's field refer to the same array
            ' object as the module global. Values set through either name are therefore seen by
            ' both, including the defaults written further down.
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            ' Title comes from Memo1 of slot 0. With the default definition TrimEnd leaves "休 眠 リ
            ' ス ト", and the window caption below removes full-width and half-width spaces, giving
            ' the program ID followed by "休眠リスト".
            .gudt項目Data = gudt項目Data

            'ヘッダータイトルとグリッドタイトル名称
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            '＊＊＊＊＊＊＊＊＊
            '処理タイトルをセット
            '＊＊＊＊＊＊＊＊＊
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            '--------------------------------------
            'Headerコントロールに値をセット
            '--------------------------------------
            .CntHP.mcntHP_Init()
            ' Header slots 0 to 8 hold the title, name, version, then label/value pairs for store,
            ' terminal and staff. Slot 11 takes the printer from the definition only when it is
            ' not blank.
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"                 '機能概略
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")  '初期店舗
            .CntHP.mcntHP_NAME(5) = "端末番号:"                 '機能概略
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")  '初期端末
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            '初期担当者
            If Len(Me.mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = Me.mXml画面定義.Xmlプリンター         '初期プリンター
            End If
            .CntHP.mcntHP_Disp()

            '--------------------------------------
            'Fｋeyコントロールに値をセット
            '--------------------------------------
            .CntFP.mcntFP_Init()

            ' Each key has an enable flag, a key label, a button caption and two colours, all
            ' indexed by key number. Keys 13 and 17 carry the staff and settings buttons.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F中止 + C_基本) = False
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止 + C_基本) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止 + C_基本) = Color.Red

            .CntFP.mcntFPintF_FUNC(C_F印刷 + C_基本) = True
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示

            .CntFP.mcntFPintF_FUNC(C_F即印刷 + C_基本) = True
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ + C_基本) = True
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ + C_基本) = True
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(C_FＤＭ + C_基本) = True
            .CntFP.mcntFPstrL_NAME(C_FＤＭ) = "F9"
            .CntFP.mcntFPstrB_NAME(C_FＤＭ) = "ＤＭ発行"
            .CntFP.mcntFPcolBColor(C_FＤＭ) = Color.White
            .CntFP.mcntFPcolFColor(C_FＤＭ) = Color.Black

            '----------------------------
            '【担当者】
            '----------------------------
            .CntFP.mcntFPintF_FUNC(C_F担当 + C_基本) = False
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定 + C_基本) = False
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            ' Copies the panel's enable flags for keys 1 to 24 into Fkey. Keys 3, 13 and 17 are
            ' still disabled at this point and are switched on a few lines below.
            For intLoopCnt = C_基本 + C_店舗F To C_基本 + C_ランクT
                .Fkey(intLoopCnt) = gFrm顧客範囲.CntFP.mcntFPintF_FUNC(intLoopCnt)
            Next
            .CntFP.cntsubFP_Disp(C_基本 + C_店舗F)
            .mblnChk_Cancel = False

            ' Redisplays the staff number with leading zeros, e.g. 42 shows as "00042" instead of
            ' the "42" written earlier with the "####0" format.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These nine keys are forced on after the copy. subFkey_Function then applies the Fkey
            ' flags to the panel.
            .Fkey(C_F終了 + C_基本) = True        '終了
            .Fkey(C_F中止 + C_基本) = True        '中止
            .Fkey(C_F印刷 + C_基本) = True        '表示
            .Fkey(C_F即印刷 + C_基本) = True    '即印字
            .Fkey(C_FＰＤＦ + C_基本) = True
            .Fkey(C_FＣＳＶ + C_基本) = True
            .Fkey(C_FＤＭ + C_基本) = True
            .Fkey(C_F担当 + C_基本) = True
            .Fkey(C_F設定 + C_基本) = True

            .subFkey_Function()

            'チェックボックスとラジオボタンにデフォルト値をセット
            .gudtチェックボックス項目Data(C_基本 + C_チェック1).mblnchkNm1_Chk = True
            ' Defaults written through the shared arrays before the dialog opens. Both store
            ' options of checkbox group 1 and the first option of radio groups 1 and 3 start
            ' checked; subCommand_処理 may then check an option of group 2.
            .gudtチェックボックス項目Data(C_基本 + C_チェック1).mblnchkNm2_Chk = True
            .gudtラジオボックス項目Data(C_基本 + C_ラジオ1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(C_基本 + C_ラジオ3).mblnchkNm1_Chk = True
            Call subCommand_処理()

            ' Modal. When it returns the range form has closed, so this form closes too, which
            ' raises FormClosed and ends Application.Run.
            Call .ShowDialog()
            Me.Close()
        End With
    End Sub

    ''' <summary>
    ''' Applies the first command-line value to radio group 2, but only when that group's definition
    ''' flag is 1. The default definition has 0 in that field, so with it nothing is changed.
    ''' </summary>
    Private Sub subCommand_処理()
        With gFrm顧客範囲

            'ラジオボックスの処理（連番で動作が異なる）
            Select Case .gudtラジオボックス項目Data(C_ラジオ2).mintFlag
                Case C_チェック1                        '連番１
                    ' An empty command line also ends up here. VB Split of "" gives one empty
                    ' element, and comparing "" with Nothing is True, so option 6 is checked.
                    If gudtCommandData(C_ラジオ1).mstrCommand = Nothing Then
                        .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    ElseIf Not IsNumeric(gudtCommandData(C_ラジオ1).mstrCommand) Then
                        .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    ElseIf CInt(gudtCommandData(C_ラジオ1).mstrCommand) = 0 Then
                        .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    Else
                        ' Values 1 to 6 check the option with the same number, e.g. "3" checks
                        ' option 3. Any other number falls back to option 6, as do empty,
                        ' non-numeric and zero values.
                        Select Case CInt(gudtCommandData(C_ラジオ1).mstrCommand)
                            Case 1  '会社
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = True
                            Case 2  '事業所店舗
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm2_Chk = True
                            Case 3  '事業所店舗
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm3_Chk = True
                            Case 4  '事業所店舗
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm4_Chk = True
                            Case 5  '事業所店舗
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm5_Chk = True
                            Case 6  '事業所店舗
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                            Case Else
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                        End Select
                    End If
                Case Else

            End Select
        End With
    End Sub

#Region "XML関連処理"
    ''' <summary>
    ''' Reads the screen definition from the INI folder under the startup path, or writes the
    ''' defaults there when the file is absent. In either case the strings are then parsed into the
    ''' shared arrays.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        '日程への定義書とXML取り込み処理（連番製）========================================================================================

        'XML出力先参照ファイルセット
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If System.IO.File.Exists(mstrXml画面定義_File) Then                     'マスター存在チェック
            '画面定義ファイルが存在している場合（情報のXML取り込み処理）
            Dim objStreamReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)                            'XMLファイル読み込み準備

            'XmlDataデータクラスへの情報取り込み処理（逆シリアル化）実行
            Try
                ' An exception in Deserialize, or one thrown while parsing in subXml_to_項目Data,
                ' lands in the Catch. That branch shows message 90, closes the reader and closes
                ' the form, leaving the arrays partly filled.
                mXml画面定義 = CType(serializer.Deserialize(objStreamReader), XmlData)    'XMLファイル読み込み実行
                objStreamReader.Close()
                Call subXml_to_項目Data()       'XMLファイル内容被仕向け処理実行
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                objStreamReader.Close()     'ストリームを閉じる
                Call Me.Close()
            End Try
        Else
            '画面定義ファイルが存在しない場合（XML新規作成処理）
            Call subXML_NoFile()        'XMLファイル新規作成処理実行
            ' The defaults were just written from memory, so they are parsed from mXml画面定義 without
            ' rereading the file.
            Call subXml_to_項目Data()
        End If

    End Sub
    ''' <summary>
    ''' Fills every definition string with defaults and serializes them to the definition path, so
    ''' the next start reads that file instead. The StreamWriter is opened with append False, so an
    ''' existing file would be overwritten, and the INI folder must already exist for the write to
    ''' succeed.
    ''' </summary>
    Private Sub subXML_NoFile()
        'MT****.XMLの仮作成処理
        With mXml画面定義
            ' Column legend for the item lines below. The positions match the indexes sub各項目定義変換処理
            ' reads, and position 0 of every line is ignored.
            .Xml名称 = "Dummy,Name               ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
            .Xmlタイトル = "Dummy,               ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,休 眠 リ ス ト                                             ,                  ,"
            ' Store field: key 3, placed at 220,124, numeric range 0 to 99999 taken from
            ' InitFrom/InitTo, at most 5 bytes of input.
            .Xml店舗 = "Dummy,店舗コード*:       ,0001,003,0220,0124,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
            .Xml年月 = "Dummy,基準年月*:         ,0000,000,0220,0176,0000,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
            .Xml日付 = "Dummy,最終売上日*:       ,0001,001,0220,0232,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000008,00000000,最終売上日を設定してください。                                   ,                  ,"
            .Xml分類 = "Dummy,分類*:             ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
            .Xml部門 = "Dummy,部門*:             ,0000,006,0220,0432,0000,0001,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
            .Xml商品 = "Dummy,商品*:             ,0000,010,0220,0482,0000,0001,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
            .Xml得意先 = "Dummy,得意先*:         ,0000,012,0220,0382,0000,0001,0022,00000,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xml誕生基準日 = "Dummy,誕生基準日*: ,0000,000,0220,0257,0000,0001,0900,00000,0002,誕生基準日            ,000000000,0000000000000,0000099999999,0000000008,00000000,誕生基準日を設定してください。　０－９９９９９９９９９         ,                  ,"
            ' The 年齢 slot serves as the dormant period in days, range 0 to 999. gFrm顧客範囲_Lost
            ' converts it to and from the last-sale date.
            .Xml年齢 = "Dummy,休眠期間 : 　  　　,0001,007,0220,0202,0002,0001,0999,00000,0000,年齢　　　            ,000000000,0000000000000,0000000000999,0000000003,00000001,休眠期間を設定してください。　０－９９９         ,                  ,"
            .Xml生年月日 = "Dummy,生年月日*: 　　,0000,023,0220,0282,0000,0001,0900,00000,0000,生年月日　            ,000000001,0000000000000,0000099999999,0000000008,00000000,生年月日を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xml地区 = "Dummy,地区 :         　　,0001,022,0220,0307,0004,0001,0999,00000,0000,地区　                ,000000001,0000000000000,0000000099999,0000000005,00000001,地区を設定してください。　０－９９９９９         ,                  ,"
            .Xmlランク = "Dummy,ランク :         ,0000,024,0220,0332,0000,0001,0999,00000,0000,ランク　              ,000000001,0000000000000,0000000000099,0000000002,00000001,ランクを設定してください。　０－９９         ,                  ,"
            .Xml郵便 = "Dummy,郵便番号*:         ,0000,025,0220,0432,0000,0001,0241,00000,0000,郵便　                ,000000001,0000000000000,0000009999999,0000000008,00000000,郵便番号を設定してください。0-9999999 郵便局（上３桁)で検索できます。         ,                  ,"
            ' The 順位 slot holds the top-N count. sub顧客実行処理 passes its From box to sub印刷対象ﾃﾞｰﾀ抽出,
            ' where 0 means all rows.
            .Xml順位 = "Dummy,上位何名 :         ,0001,008,0220,0357,0005,0001,0999,00000,0000,順位　　              ,000000000,0000000000000,0000000000999,0000000003,00000000,上位何名を設定してください。　０－９９９         ,                  ,"

            ' Checkbox and radio lines: usage label, flag, group caption, X, Y, width, height,
            ' then six options of flag, X, Y and caption. Positions after 30 are not read.
            .Xmlチェック1 = "Use     ,0,顧客店舗,220,530,590,052,1,152,020,個別店舗  ,1,388,022,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
            .Xmlチェック2 = "使用禁止,0,顧客店舗,222,400,590,062,1,152,024,個別店舗  ,1,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

            ' Radio group 1 offers the four sort orders. gFrm顧客範囲_Rbn1Chg turns them into
            ' gintRbnFlag1 values 1 to 4.
            .Xmlラジオ1 = "　Use     ,1,ソート順,220,420,750,052,1,150,020,最終売上日,1,300,020,得意先番号,1,450,020,店舗,1,600,020,地区,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
            .Xmlラジオ2 = "　使用禁止,0,期間指定,220,114,590,052,1,040,040,日 次     ,1,040,080,週        ,1,040,120,月　次    ,1,040,160,４半期    ,1,040,200,年　次    ,1,040,240,期間指定,,,"
            .Xmlラジオ3 = "　仕様禁止,0,集計順位,820,340,190,240,1,040,030,商品番号  ,1,040,070,日次数量  ,1,040,110,日次金額  ,1,040,150,月次数量  ,1,040,190,月次金額  ,0,060,240,NotUse  ,,,"

            ' Report header lines. Positions 1 to 30 are read, so each line needs at least 31
            ' comma-separated fields.
            .Xml帳票ヘッダーA = "Dummy,得意先番号,得意先名称,住所,電話番号,店舗,地区,ﾗﾝｸ,休眠期間,最終売上日,,,,,,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

            .Xmlプリンター = ""
        End With

        'XMLデータファイルを作成する StreamWriter を作成します
        Dim objStreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        'シリアル化し、XMLファイルに書き込む
        serializer.Serialize(objStreamWriter, mXml画面定義)
        'ファイルを閉じる
        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Splits each definition string on commas and passes it, with its slot constant, to the
    ''' matching converter. Under Option Strict Off, text such as "0220" becomes the integer 220 on
    ''' assignment, while a blank field where a number is expected throws.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String

        gudt項目Data(0).mintHome = 14

        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, C_店舗)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, C_年月)

        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, C_日付)

        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, C_分類)

        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, C_部門)

        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, C_商品)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, C_得意先)

        strData = Split(mXml画面定義.Xml誕生基準日, ",")
        Call sub各項目定義変換処理(strData, C_誕生基準日)

        strData = Split(mXml画面定義.Xml年齢, ",")
        Call sub各項目定義変換処理(strData, C_年齢)

        strData = Split(mXml画面定義.Xml生年月日, ",")
        Call sub各項目定義変換処理(strData, C_生年月日)

        strData = Split(mXml画面定義.Xml地区, ",")
        Call sub各項目定義変換処理(strData, C_地区)

        strData = Split(mXml画面定義.Xmlランク, ",")
        Call sub各項目定義変換処理(strData, C_ランク)

        strData = Split(mXml画面定義.Xml郵便, ",")
        Call sub各項目定義変換処理(strData, C_郵便)

        strData = Split(mXml画面定義.Xml順位, ",")
        Call sub各項目定義変換処理(strData, C_順位)

        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)

        'プリンター
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' The command line is parsed last, after every definition string.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)


        Exit Sub

    End Sub

    ''' <summary>
    ''' Copies up to the first five comma-separated command values into gudtCommandData slots 1 to
    ''' 5. Further values are ignored, and slots without a value keep their previous content.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)

            Select Case intI
                Case 0
                    gudtCommandData(C_ラジオ1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(C_ラジオ2).mstrCommand = strData(1)

                Case 2
                    gudtCommandData(C_ラジオ3).mstrCommand = strData(2)

                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)

                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)


            End Select

        Next

    End Sub

    ''' <summary>
    ''' Fills header names 1 to 30 of slot intI. Position 0 of the line is ignored, and a line with
    ''' fewer than 31 fields raises an index error.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub
    ''' <summary>
    ''' Maps one checkbox line. Field 1 is the flag, 2 the group caption, 3 to 6 the location and
    ''' size, then four fields per option for six options, ending at position 30. Option flags such
    ''' as "1" convert to True under Option Strict Off.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub
    ''' <summary>
    ''' Same layout as the checkbox converter, writing into the radio array. For example, the
    ''' default radio-1 line gives option 1 the caption "最終売上日" at X 150, Y 20.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub

    ''' <summary>
    ''' Maps one item line by position. For example, the default store line gives the name "店舗コード*:
    ''' " with its padding kept, flag 1, key 3 and InitTo 99999.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = strData(12)
            .mlngInitFrom = strData(13)
            .mlngInitTo = strData(14)
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With

    End Sub
#End Region

    ''' <summary>
    ''' Defines gdtbSname with a composite primary key of MAIN (Int32) and SUB (Int64) plus two name
    ''' columns, then lets gobjSname fill it for the configured company. It runs once from Load;
    ''' adding the same column names to the table a second time would throw.
    ''' </summary>
    Private Sub subGetSnameNM()
        Dim strSQL As String = ""
        Dim dcPk(1) As DataColumn

        dcPk(0) = gdtbSname.Columns.Add("MAIN", GetType(System.Int32))
        dcPk(1) = gdtbSname.Columns.Add("SUB", GetType(System.Int64))
        gdtbSname.PrimaryKey = dcPk
        gdtbSname.Columns.Add("NM", GetType(String))
        gdtbSname.Columns.Add("NM2", GetType(String))

        With gobjSname
            .mintKaisya = gintIni会社

            .fncSQL_DataTable_Index_Get(gdtbSname)

        End With

    End Sub

	'------------------------------------------------------------------------------------
	'   機能      : 対象ﾃﾞｰﾀをCSVファイルに書き出し処理
	'------------------------------------------------------------------------------------
	Private Sub subＣＳＶ書出処理()
        ' Shows the saving message and asks for the output file through pfcCSV_Write_Main. Status
        ' 0 writes the title line, column titles and rows; status 1, 2 or any other value only
        ' shows its own message.
        Dim intResult As Integer
        Dim blnRet As Boolean

		With gobjCommDB
			If .FncGET_MSG(26, 26) = True Then
				gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
			End If
		End With
		gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

		gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

		' Setting 1 starts the dialog in the folder used last time; any other value uses the
		' configured CSV folder.
		If gintIniCSV_WRITE_Last = 1 Then
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
		Else
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
		End If
		' Default file name is the title without spaces, "_", the program ID and ".csv".
		gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
		gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
		gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

		gobjCommDB.pfcCSV_Write_Main()
        intResult = gobjCommDB.mintCSV_Write_Status

        Select Case intResult
            Case 0  '       CSV書き出し 
                ' Rows are written only if both header lines succeeded. The last-used folder is
                ' remembered only after every row succeeded.
                blnRet = fncCSV_Write_Head()
                If blnRet = True Then
                    blnRet = fncCSV_Write_Item()

                    If blnRet = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

                        ' FormClosed picks this up and writes it back to the startup settings.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1  '       キャンセル時
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

            Case 2  'ファイルアクセス不能 
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

            Case Else   '  その他のエラー
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

        End Select
    End Sub

	'------------------------------------------------------------------------------------
	'   機能      : CSVファイルヘッダー情報書き込み処理
	'   返り値　　：true  正常終了
	'------------------------------------------------------------------------------------
	'　注　　　　：
	'------------------------------------------------------------------------------------
	Private Function fncCSV_Write_Head() As Boolean
        ' Writes the title line, then the column titles, returning False as soon as one write
        ' fails. The first write passes False to pfcCSV_Write_Item, and every later write passes
        ' True.
        Dim blnRet As Boolean
        Dim strhead1 As String                  ' "処理名称＆プログラムＩＤ"

        ' The title line is the title without spaces followed by the program ID in parentheses.
        strhead1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbNewLine

        blnRet = gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strhead1)          '見出し処理
        If blnRet = True Then
            blnRet = fncCSV_Write_Title()
            If blnRet = True Then
                Return True '見出し書き込み処理
            Else
                Return False                        'タイトル書き込み処理＝＞エラー
            End If

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With

            Return False                        'ヘッダー書き込み処理＝＞エラー

        End If
    End Function

	'------------------------------------------------------------------------------------
	'   機能      : CSVﾌｧｲﾙへのタイトル書き込み処理
	'------------------------------------------------------------------------------------
	'   返り値    : true:==>正常   false:==>異常
	'------------------------------------------------------------------------------------
	'　注　　　　：
	'------------------------------------------------------------------------------------
	Private Function fncCSV_Write_Title() As Boolean
		' Column titles are in the same order in which fncCSV_Write_Item writes the row fields.
		Dim strTitle As String

		strTitle = "得意先番号,得意先名称,"
		strTitle = strTitle & "住所,電話番号,店舗,地区,ﾗﾝｸ,休眠期間,最終売上日"

		If (gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strTitle)) = True Then
			Return True
		Else
			With gobjCommDB
				If .FncGET_MSG(20, 20) = True Then
					MsgBox(.mstrMsg_1)
				End If
			End With
			Return False
		End If
	End Function

	'------------------------------------------------------------------------------------
	'   機能      : CSVﾌｧｲﾙへデータ書き込み処理
	'------------------------------------------------------------------------------------
	'   返り値    : true:==>正常   false:==>異常
	'------------------------------------------------------------------------------------
	'　注　　　　：
	'------------------------------------------------------------------------------------
	Private Function fncCSV_Write_Item() As Boolean
		' Writes one line for each row of gdtbMain and returns True. The first failed write shows
		' message 20 and returns False, so later rows are not written.
		Dim intRecCnt As Integer    ' レコード数
        Dim strROW As String
        Dim datDate As Date
        Dim strSysDate As String


		intRecCnt = 0

		'---------------------------------------------------
		'  プログレスバー処理
		'---------------------------------------------------
		gFrm顧客範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count   'プログレスバーMAXセット
		' Progress bar maximum is the row count, and its value is the number of rows handled so
		' far.
		gFrm顧客範囲.CntFP.mcntFPintPbar(1) = intRecCnt

		fncCSV_Write_Item = True

		For Each dataRow As DataRow In gdtbMain.Rows
			intRecCnt = intRecCnt + 1
			gFrm顧客範囲.CntFP.mcntFPintPbar(1) = intRecCnt
			Call gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F即印刷)

			strROW = ""

			strROW = strROW & dataRow("KYAKU_CD").ToString & ","
			strROW = strROW & dataRow("KYAKU_NM").ToString & ","
			strROW = strROW & dataRow("ADDR").ToString & ","
			strROW = strROW & dataRow("TEL").ToString & ","
			strROW = strROW & dataRow("K_TENPO").ToString & ","
			strROW = strROW & dataRow("CHIKU_NM").ToString & ","
			strROW = strROW & dataRow("RANK").ToString & ","

            ' Rebuilds the system date from its eight digits as yyyy/mm/dd. The dormant days are
            ' that date minus UDATE, which is formatted the same way, so a last sale 45 days
            ' earlier writes 45.
            strSysDate = Mid(gobjCommDB.mintSYSDATE, 1, 4) & "/" & Mid(gobjCommDB.mintSYSDATE, 5, 2) & "/" & Mid(gobjCommDB.mintSYSDATE, 7, 2)
            datDate = CType(strSysDate, Date)
            strROW = strROW & DateDiff(DateInterval.Day, CType(Format(dataRow("UDATE"), "0000/00/00"), Date), datDate).ToString & ","

            ' The raw UDATE value follows the day count, so each row carries nine values and ends
            ' with a comma.
            strROW = strROW & dataRow("UDATE").ToString & ","

            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strROW) = True Then

			Else
				With gobjCommDB
					If .FncGET_MSG(20, 20) = True Then
						MsgBox(.mstrMsg_1)
					End If
				End With
				Return False
			End If

		Next

	End Function

	''' <summary>
	''' Handles a function key pressed on the range form, with e the key number. The progress bar
	''' and message are cleared first. The output keys all run the same check and fetch, then differ
	''' only in what they do with gdtbMain.
	''' </summary>
	Private Sub gFrm顧客範囲_Out(ByVal e As Integer)
        ' A new report form is created for each key press and disposed after its dialog, so it is
        ' shown at most once.
        Dim FrmMT1055_RPT As New mFrmRptPrint
        Dim intRet As Integer

        With gFrm顧客範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(C_F即印刷)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(C_F印刷)

            Select Case e

                Case C_F設定
                    Dim FrmSet As New FrmMT1055_設定
                    FrmSet.ShowDialog()
                    FrmSet.Dispose()
                    FrmSet = Nothing

                    Call .CntFP.cntsubFP_Disp(1)


                Case C_F終了
                    ' Takes back the staff number chosen on the range form so FormClosed can store
                    ' it.
                    glngIni担当者 = .glngIni担当者
                    Call .Close()
                    Call Me.Close()

                Case C_F印刷

                    If fnc実行条件チェック() = True Then
                        Call sub顧客実行処理()
                        If mdecRec_Cnt > 0 Then
                            ' gintPrintType is set before the report form opens: 1 for the F5
                            ' display, 2 for F6, 3 for PDF.
                            gintPrintType = 1
                            Call FrmMT1055_RPT.ShowDialog()
                            FrmMT1055_RPT.Dispose()
                            FrmMT1055_RPT = Nothing
                        End If

                    End If

                Case C_F即印刷
                    If fnc実行条件チェック() = True Then
                        Call sub顧客実行処理()
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 2
                            Call FrmMT1055_RPT.ShowDialog()
                            FrmMT1055_RPT.Dispose()
                            FrmMT1055_RPT = Nothing
                        End If

                    End If

                Case C_FＰＤＦ
                    If fnc実行条件チェック() = True Then
                        Call sub顧客実行処理()
                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

                            ' The report form is opened for PDF only when the save dialog returned
                            ' status 0. Cancel and errors leave just the status message.
                            intRet = subPDFFile_Out()       ' PDF書き出し
                            If intRet = 0 Then
                                gintPrintType = 3
                                Call FrmMT1055_RPT.ShowDialog()
                                FrmMT1055_RPT.Dispose()
                                FrmMT1055_RPT = Nothing
                            End If
                        Else
                            ' With no rows the status line is cleared; sub顧客実行処理 has already shown
                            ' message 15.
                            .CntFP.mcntFPstrMsg = ""
                            Call .CntFP.cntsubFP_Disp(C_F印刷)

                        End If
                    End If

                Case C_FＣＳＶ
                    If fnc実行条件チェック() = True Then
                        Call sub顧客実行処理()
                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            Call .CntFP.cntsubFP_Disp(C_F印刷)

                        End If
                    End If

                Case C_FＤＭ
                    If fnc実行条件チェック() = True Then
                        Call sub顧客実行処理()
                        If mdecRec_Cnt > 0 Then
                            Call SubＤＭ発行処理()
                        End If
                    End If

            End Select

        End With

    End Sub
    ''' <summary>
    ''' Returns False with message 17 when the range form's error flag is set or when neither store
    ''' checkbox is ticked. Otherwise it returns True.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        fnc実行条件チェック = True
        With gFrm顧客範囲

            ' Error flag kept by the range form; no output runs while it is set.
            If .mblnERR_On = True Then      'ＥＲＲ発生中なので終了
                With gobjCommDB
                    '再入力してください。
                    If .FncGET_MSG(17, 17) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                Call .CntFP.cntsubFP_Disp(C_F印刷)
                fnc実行条件チェック = False
                Exit Function
            End If

            ' At least one of the two store options has to be ticked.
            If (.chk1_1.Checked = False And .chk1_2.Checked = False) Then
                With gobjCommDB
                    '再入力してください。
                    If .FncGET_MSG(17, 17) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                Call .CntFP.cntsubFP_Disp(C_F印刷)
                fnc実行条件チェック = False
                Exit Function
            End If
        End With
    End Function

    ''' <summary>
    ''' Copies the customer code of every row of gdtbMain into gobjDM_Print, then starts the DM run.
    ''' </summary>
    Private Sub SubＤＭ発行処理()
        Dim intI As Integer
        ' Count read once at entry. ReDim gives count+1 slots, e.g. 3 rows fill indexes 0 to 2 and
        ' mintKyaku_Max is 3.
        Dim intKyakuCnt As Integer = gdtbMain.Rows.Count
        Dim dr As DataRow

        intI = 0

        '日付項目の準備
        With gobjDM_Print
            .mHeaderTitle = gHeaderTitle
            ' The staff number comes from the header text, e.g. "00042", which converts to 42
            ' under Option Strict Off.
            .mlng担当者 = gFrm顧客範囲.CntHP.mcntHP_NAME(8)
            .mintDMType = gintIniDMType
            .mintKaisya = gintIni会社
            ReDim .mlngKyaku(intKyakuCnt)

            For intI = 0 To (intKyakuCnt - 1)
                dr = gdtbMain.Rows(intI)
                .mlngKyaku(intI) = dr("KYAKU_CD")
            Next

            .mintKyaku_Max = intKyakuCnt
            ' This check runs after the copy. With zero rows the loop does nothing, only the
            ' message appears, and SubDM_print_GO is not called.
            If intKyakuCnt = 0 Then
                MsgBox("ＤＭ発行対象は、ありませんでした。")
                Exit Sub
            End If

            .SubDM_print_GO()

        End With

    End Sub

    ''' <summary>
    ''' Raised by the range form when it first shows. For any processing-store setting other than
    ''' 99999, the store field's ToTxtFlag is set to 0 and the dormant-period text is selected.
    ''' </summary>
    Private Sub gFrm顧客範囲_ShownGo()
        If gintIni処理店舗 <> 99999 Then
            gFrm顧客範囲.gudt項目Data(C_店舗).mintToTxtFlag = C_基本
            gFrm顧客範囲.txt年齢From.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Raised when a field on the range form loses focus, with e the field's From/To number. A set
    ''' mblnChk_Cancel skips the conversion once, and the flag is reset on every call.
    ''' </summary>
    Public Sub gFrm顧客範囲_Lost(ByVal e As Integer)
        Dim intSoSa_Nen As Double

        Dim datedate As Date
        Dim strSysdate As String

        If gFrm顧客範囲 Is Nothing Then
            Return      '集計明細がロードされてないのでEXIT
        End If

        With gFrm顧客範囲

            If .mblnChk_Cancel = False Then
                Select Case e
                    ' The From boxes of the dormant-days and last-sale-date fields are kept in
                    ' step with each other.
                    Case C_年齢F      '年齢連番
                        strSysdate = Mid(gobjCommDB.mintSYSDATE, 1, 4) & "/" & Mid(gobjCommDB.mintSYSDATE, 5, 2) & "/" & Mid(gobjCommDB.mintSYSDATE, 7, 2)
                        datedate = CType(strSysdate, Date)
                        ' The day count is negated and added to the system date, e.g. 30 gives the
                        ' date 30 days earlier. Non-numeric text makes CType throw.
                        intSoSa_Nen = CType(.txt年齢From.Text, Double) * -1
                        ' The Date becomes text in the current culture's short date format. Later
                        ' code strips "/" and reads the result as yyyymmdd, so that format has to
                        ' be year-month-day with slashes.
                        .txt日付From.Text = DateAdd(DateInterval.Day, intSoSa_Nen, datedate)
                        .txt日付From.Focus()

                    Case C_日付F      '年月日連番
                        strSysdate = Mid(gobjCommDB.mintSYSDATE, 1, 4) & "/" & Mid(gobjCommDB.mintSYSDATE, 5, 2) & "/" & Mid(gobjCommDB.mintSYSDATE, 7, 2)
                        datedate = CType(strSysdate, Date)
                        ' Compares yyyymmdd integers. A date on or after the system date gives 0
                        ' days, so the dormant count is never negative.
                        If CInt(Replace(.txt日付From.Text, "/", "")) >= gobjCommDB.mintSYSDATE Then
                            .txt年齢From.Text = "0"
                        Else
                            .txt年齢From.Text = DateDiff(DateInterval.Day, CType(.txt日付From.Text, Date), datedate)                '年齢連番
                        End If

                End Select
            End If
            .mblnChk_Cancel = False
        End With
    End Sub

    ''' <summary>
    ''' Maps the checked option of radio group 1 to gintRbnFlag1 values 1 to 4, the sort choice read
    ''' by sub印刷対象ﾃﾞｰﾀ抽出. If no option is checked the previous value stays; group 2 changes nothing
    ''' here.
    ''' </summary>
    Public Sub gFrm顧客範囲_Rbn1Chg(ByVal e As Integer)

        With gFrm顧客範囲

            Select Case e
                Case 1  '   raｄｉｏ１
                    If .rbn1_1.Checked = True Then
                        gintRbnFlag1 = 1
                    ElseIf .rbn1_2.Checked = True Then
                        gintRbnFlag1 = 2
                    ElseIf .rbn1_3.Checked = True Then
                        gintRbnFlag1 = 3
                    ElseIf .rbn1_4.Checked = True Then
                        gintRbnFlag1 = 4
                    End If


                Case 2  '   raｄｉｏ2

            End Select
        End With
    End Sub
    ''' <summary>
    ''' Uses the same save dialog as the CSV path, with a PDF name, filter and folder, and shows a
    ''' message for the status. It returns the status, and only 0 lets the caller open the report
    ''' for PDF output.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = (Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF")
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()
        Dim intResult As Integer = gobjCommDB.mintCSV_Write_Status

        Select Case intResult
            Case 0  '       PDF書き出し 
                '設定メッセージの処理
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

            Case 1  '       キャンセル時
                '設定メッセージの処理
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

            Case 2  'ファイルアクセス不能
                '設定メッセージの処理
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)

            Case Else   '  その他のエラー
                '設定メッセージの処理
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)
        End Select

        Return intResult

    End Function
    ''' <summary>
    ''' Fetches the dormant list into gdtbMain while stepping a four-step progress bar. mdecRec_Cnt
    ''' takes the fetched count before sub印刷対象ﾃﾞｰﾀ抽出 trims and sorts the table.
    ''' </summary>
    Private Sub sub顧客実行処理()
        With gFrm顧客範囲
            .CntFP.mcntFPintPbar(0) = 4
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(C_F即印刷)
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                .psbSleep(100)
            End With
            gFrm顧客範囲.CntFP.cntsubFP_Disp(C_F印刷)
            '------------------------------------------------------------

            gblnItemTenpo = gFrm顧客範囲.chk1_1.Checked                 '店舗固定チェック
            ' Store options are copied to globals before the query. The table is cleared and the
            ' count reset, so an empty fetch never shows rows from the previous run.
            gblnAllTenpo = gFrm顧客範囲.chk1_2.Checked                  '全店舗チェック

            gdtbMain.Clear()
            mdecRec_Cnt = 0

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(C_F即印刷)

            '1回のデータが4700件ぐらい？
            With gobjkmf
                .sub顧客_Clear_All()
                .mintKaisya = gintIni会社

                ' Each range box goes through CInt, so an empty or non-numeric box throws here.
                ' The date box text yyyy/mm/dd becomes the integer yyyymmdd.
                .fncSQL_休眠ﾘｽﾄ(CInt(gFrm顧客範囲.txt店舗From.Text), _
                                CInt(gFrm顧客範囲.txt店舗To.Text), _
                                CInt(gFrm顧客範囲.txt地区From.Text), _
                                CInt(gFrm顧客範囲.txt地区To.Text), _
                                CInt(Replace(gFrm顧客範囲.txt日付From.Text, "/", "")), _
                                gdtbMain)
                mdecRec_Cnt = gdtbMain.Rows.Count
            End With

            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(C_F即印刷)

            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(C_F即印刷)

            'マスタタイトル・店名取得処理
            Call sub印刷対象ﾃﾞｰﾀ抽出(CInt(gFrm顧客範囲.txt順位From.Text))

            .CntFP.mcntFPstrMsg = ""
            Call .CntFP.cntsubFP_Disp(C_F印刷)
            ' With nothing found, message 15 appears and focus returns to the store From box, or
            ' to the date box when the store box is disabled. The progress bar is then reset.
            If mdecRec_Cnt = 0 Then

                With gobjCommDB

                    If .FncGET_MSG(15, 15) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                If .txt店舗From.Enabled = True Then

                    .txt店舗From.Focus()
                Else

                    .txt日付From.Focus()
                End If


                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(C_F即印刷)

            End If
        End With

    End Sub

    ''' <summary>
    ''' Keeps the first intFromRank rows in fetched order, then sorts that subset by the order
    ''' chosen in radio group 1. The cut happens before the sort, so the kept rows are the first
    ''' ones the query returned, not the first in the chosen order.
    ''' </summary>
    Private Sub sub印刷対象ﾃﾞｰﾀ抽出(ByVal intFromRank As Integer)
        Dim intI As Integer
        Dim datanew As DataTable = gdtbMain.Clone
        Dim datasort As DataTable
        Dim drw As DataRow
        Dim dv As DataView

        Dim strOrder As String = ""

        ' gintRbnFlag1 1 to 4 sorts by last sale (newest first), customer, store or area. Any
        ' other value leaves strOrder empty, and the rows keep their fetched order.
        Select Case gintRbnFlag1

            Case 1
                strOrder = "UDATE DESC"
            Case 2
                strOrder = "KYAKU_CD ASC"
            Case 3
                strOrder = "K_TENPO ASC"
            Case 4
                strOrder = "CHIKU_CD ASC"
        End Select

        ' A top-N of 0 takes every record of gdtbMain as its N, so they are all sorted too.
        If intFromRank = 0 Then       ''全てのレコード
            intFromRank = gdtbMain.Rows.Count

        End If

        ''最初のレコードからintRankToまでのレコードを抽出
        intFromRank = intFromRank - 1
        ' The count was turned into a last index just above, e.g. 3 keeps indexes 0 to 2. A count
        ' larger than the table stops at its last row.
        For intI = 0 To intFromRank
            If gdtbMain.Rows.Count - 1 < intI Then
                Exit For
            Else
                drw = gdtbMain.Rows(intI)
                datanew.ImportRow(drw)

            End If

        Next

        ' ImportRow copied the rows, so clearing the old table does not touch the new one.
        ' gdtbMain is then replaced, so any reference still held to the old table sees it empty.
        gdtbMain.Clear()

        gdtbMain = datanew
        dv = gdtbMain.DefaultView
        datasort = gdtbMain.Clone
        ' Sorting the view of the trimmed table and importing its rows in view order yields a new
        ' table whose physical row order is the sorted order.
        dv.Sort = strOrder
        For Each dr As DataRowView In dv
            datasort.ImportRow(dr.Row)
        Next

        gdtbMain.Clear()
        gdtbMain = datasort
    End Sub

    ''' <summary>
    ''' Serialized shape of the screen definition, with each public field one comma-separated
    ''' definition string. Field names are element names in the XML, so a renamed field no longer
    ''' picks up its value from an existing definition.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml誕生基準日 As String
        Public Xml年齢 As String
        Public Xml生年月日 As String
        Public Xml地区 As String
        Public Xmlランク As String
        Public Xml順位 As String
        Public Xml郵便 As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String
    End Structure

End Class
