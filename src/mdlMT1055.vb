''' <summary>
''' The program's shared state: the objects created at start, the copies of the settings, the run
''' state and the definition arrays that the host form fills and the customer-range screen shares.
''' </summary>
Public Module mdlMT1055
    Public gobjCommDB As New CommDB
    Public gobjTenpo As New Tenpo
    Public gobjBunri As New Bunri
    Public gobjBumon As New Bumon
    Public gobjTanto As New Tanto
    Public gobjSyohn As New Syohn
    Public gobjKmf As New Kmf
    Public gobjZipmf As New Zipmf
    Public gobjSname As New Sname
    Public gobjSystm As New Systm
    Public gobjDM_Print As New DM_Print
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    ''' <summary>
    ''' Created when the module is first used; the settings form takes the screen-definition file
    ''' name and the header panel from it, and the print form takes its function-key panel.
    ''' </summary>
    Public gFrm顧客範囲 As New Frm顧客範囲
    Public mcnnMate As New NpgsqlConnection

    '設定ファイルの値
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    ''' <summary>
    ''' 99999 leaves the store boxes of the customer-range screen free; any other value is put into
    ''' both store boxes at each reset, and those boxes are disabled.
    ''' </summary>
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer
    Public gintIniDMType As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    ''' <summary>
    ''' Joined to the screen-definition file name by plain concatenation, so it must carry its own
    ''' trailing separator.
    ''' </summary>
    Public gstrAPL_PATH As String

    ''' <summary>
    ''' Starts the titles of the settings form and the print form.
    ''' </summary>
    Public Const gstrPGMID As String = "MT1055"
    Public gstrVER As String = "Ver 1.0.0"
    Public gstrName As String = "休眠リスト"
    Public gHeaderTitle As String

    'ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    '実行状態
    Public gintPrintType As Integer
    Public gintRbnFlag1 As Integer
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean
    ''' <summary>
    ''' Written by the settings screen's OK; with print type 2 the print form sends the report to
    ''' this printer.
    ''' </summary>
    Public gstrPrinterNm As String
    Public gdtbMain As New DataTable
    Public gdtbSname As New DataTable
    ''' <summary>
    ''' Assigned by the print form on each load, from gFrm顧客範囲.CntFP, before the report is run.
    ''' </summary>
    Public gcntFP As cntFkeyPanel86.cntFkeyPanel

    '画面定義
    Public gudt項目Data(14) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    ''' <summary>
    ''' Elements 0 to 3; in the customer-range screen, radio group 1 reuses the four named buttons,
    ''' and ticking any of them raises Rbn1Chg(1).
    ''' </summary>
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudtCommandData(5) As udtCommandData
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    ''' <summary>
    ''' One From/To item of the customer-range screen: item k owns boxes 2k - 1 (From) and 2k (To).
    ''' </summary>
    Public Structure udt項目Data
        Public mstrName As String
        ''' <summary>
        ''' 1 shows the item's label and From box; any other value hides the label and both boxes.
        ''' </summary>
        Public mintFlag As Integer
        Public mintKey As Integer
        ''' <summary>
        ''' Left edge of the From box; the label sits 200 px to its left and 3 px lower, and the To
        ''' box starts the From box's width plus 20 px to the right.
        ''' </summary>
        Public mintPosX As Integer
        Public mintPosY As Integer
        ''' <summary>
        ''' Tab order base: From gets TabIndex 2 × mintIndex and To gets 2 × mintIndex + 1, so index
        ''' 3 gives 6 and 7.
        ''' </summary>
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        ''' <summary>
        ''' 2 makes a date item: its boxes start at the system date shown as yyyy/MM/dd, lose the
        ''' slashes on entry and must parse as yyyyMMdd when left; any other value asks for a whole
        ''' number.
        ''' </summary>
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        ''' <summary>
        ''' 1 also shows the To box; otherwise only the From box appears.
        ''' </summary>
        Public mintToTxtFlag As Integer
        ''' <summary>
        ''' Initial From and To of a non-date item, set again when key 3 resets the screen.
        ''' </summary>
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        ''' <summary>
        ''' Max length of both boxes and their width of (n + 3) × 9 px: 8 gives 99 px, so the To box
        ''' starts 119 px to the right of the From box.
        ''' </summary>
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        ''' <summary>
        ''' Shown in the key panel's message area when either box of the item is entered.
        ''' </summary>
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    ''' <summary>A check-box or radio group and its options 1 to 6.</summary>
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        ''' <summary>
        ''' The customer-range screen reads the option fields by name through reflection (mstrchkNm,
        ''' mintchkNm_X and _Y, mblnchkNmFlag and mblnchkNm_Chk for options 1 to 6), so renaming a
        ''' field makes GetField return Nothing and the lookup fail at run time.
        ''' </summary>
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure udtCommandData
        Public mstrCommand As String
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure

    Public Structure FromToData
        Public strFrom As String
        Public strTo As String
    End Structure
End Module
