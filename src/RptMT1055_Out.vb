' Builds an ActiveReports customer list from the shared table gdtbMain, printing one detail row
' per table row. DataInitialize runs first: it fills the selection-condition and column-header
' labels from the shared range form and header data, registers the report fields and stamps the
' page-header values. FetchData then walks gdtbMain with the cursor mintI, filling the fields and
' advancing the progress dialog until it signals EOF. Detail_Format shades every other printed row
' and bookmarks each customer. The row count is captured when the report object is created, so
' gdtbMain must be loaded before construction.
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class RptMT1055_Out
    ''' <summary>
    ''' Zero-based cursor into gdtbMain used by FetchData; DataInitialize does not reset it.
    ''' </summary>
    Dim mintI As Integer = 0
    ''' <summary>
    ''' Row counter for alternate shading in Detail_Format; DataInitialize resets it to 0, so the
    ''' first detail row counts as even and is shaded.
    ''' </summary>
    Dim i As Integer = 1
    Dim mintGyo As Integer
    Dim mintDataMax As Integer
    ''' <summary>
    ''' Evaluated when the instance is created, so rows added to gdtbMain afterwards are not
    ''' fetched; FetchData stops once the cursor reaches this count.
    ''' </summary>
    Dim mintDitailMax As Integer = gdtbMain.Rows.Count
    Dim mintMaxPage As Integer
    Dim mintPage As Integer
    Dim mbln1LinePrint As Boolean
    Dim mRow_Main As DataRow

    ''' <summary>
    ''' Runs once before any FetchData; sets layout, condition and header labels, declares the
    ''' fields and fills the page-header values that stay the same for the whole report.
    ''' </summary>
    Private Sub RptMT1055_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        ' With a single total page, the page-number box and its label are hidden, Label6 moves to
        ' a fixed left position, and txtTotalPage sums across the whole report instead of per
        ' page.
        If gintIniTotalPage = 1 Then    '総ページ数＝1の時
            Label6.Left = 9.66F
            txtTotalPage.SummaryRunning = SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If

        ' Both helpers read shared state (the range form gFrm顧客範囲 and the header table) and only
        ' change label controls, not Fields.
        Call sub検索条件設定処理() '出力条件の対応コード名称を設定
   
        Call subヘッダー項目設定処理() 'ヘッダー項目名称を設定

        GrpFTENPO.Visible = False
        ReportFooter.Visible = False

        '帳票に渡す各ヘッダー、データの定義
        'ページヘッダー
        Me.Fields.Add("PGMID")      'プログラムID
        Me.Fields.Add("VER")        'バージョン
        Me.Fields.Add("SEQ")        '印字連番
        Me.Fields.Add("DATE")       '印字時間
        Me.Fields.Add("TITLE")      '見出し

        ' Detail fields; FetchData writes every one of these for each row.
        Me.Fields.Add("KYAKU_CD")
        Me.Fields.Add("KYAKU_NM")
        Me.Fields.Add("ADDR")
        Me.Fields.Add("TEL")
        Me.Fields.Add("K_TENPO")
        Me.Fields.Add("CHIKU_NM")
        Me.Fields.Add("RANK")
        Me.Fields.Add("KIKAN")
        Me.Fields.Add("UDATE")


        ' Resets the shading counter so shading starts on the first row, overriding the field
        ' initializer value of 1.
        i = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' The 0 placeholder keeps a zero sequence number from printing blank; no grouping
        ' separators are added.
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' Sets the progress dialog maximum to the row count; FetchData advances slot 1 of the same
        ' array after each row.
        gcntFP.mcntFPintPbar(0) = mintDitailMax
    End Sub

    ''' <summary>
    ''' Called by the engine for each record; hands over one gdtbMain row per call through the
    ''' Fields collection.
    ''' </summary>
    Private Sub RptMT1055_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        ' EOF once the cursor passes the last index; with an empty table (count 0) the first call
        ' ends the report at once, since 0 > -1.
        If mintI > mintDitailMax - 1 Then
            eArgs.EOF = True
            Exit Sub
        End If

        mRow_Main = gdtbMain.Rows(mintI)

        ' The title field is rewritten on every fetch from the shared gHeaderTitle.
        Fields("TITLE").Value = gHeaderTitle

        ' Numeric codes go through Format so they print without separators; the trailing 0 keeps a
        ' zero code visible.
        Fields("KYAKU_CD").Value = Format(mRow_Main("KYAKU_CD"), "############0")
        Fields("KYAKU_NM").Value = mRow_Main("KYAKU_NM")
        ' Each address part is trimmed before joining, with no separator between parts; all three
        ' columns must hold strings, since converting DBNull to String throws.
        Fields("ADDR").Value = CType(mRow_Main("ADDR1"), String).Trim & _
                                CType(mRow_Main("ADDR2"), String).Trim & _
                                CType(mRow_Main("ADDR3"), String).Trim
        Fields("TEL").Value = mRow_Main("TEL")
        Fields("K_TENPO").Value = Format(mRow_Main("K_TENPO"), "####0")
        Fields("CHIKU_NM").Value = mRow_Main("CHIKU_NM")
        Fields("RANK").Value = Format(mRow_Main("RANK"), "##0")

        Dim SysDate As Date
        Dim strWork As String

        ' mintSYSDATE is read as eight yyyyMMdd digits and rebuilt as yyyy/MM/dd text so CType can
        ' parse it as a Date; a value that does not parse this way throws here.
        strWork = Mid(gobjCommDB.mintSYSDATE, 1, 4) & "/" & _
                  Mid(gobjCommDB.mintSYSDATE, 5, 2) & "/" & _
                  Mid(gobjCommDB.mintSYSDATE, 7, 2)
        SysDate = CType(strWork, Date)

        ' UDATE is held as an eight-digit number; the 0000/00/00 pattern inserts slashes between
        ' year, month and day, giving text that IsDate can test.
        Fields("UDATE").Value = Format(mRow_Main("UDATE"), "0000/00/00")
        ' KIKAN is the day count from UDATE to the system date, so an update ten days before the
        ' system date prints 10 and a later UDATE prints a negative count; an unparsable UDATE
        ' leaves KIKAN blank.
        If IsDate(Fields("UDATE").Value) Then
            Fields("KIKAN").Value = Format(DateDiff(DateInterval.Day, CType( _
                Format(mRow_Main("UDATE"), "0000/00/00"), Date), SysDate), "##0")
        Else
            Fields("KIKAN").Value = ""
        End If

        ' The cursor advances only after the fields are filled, so the next call reads the
        ' following row; the progress dialog then shows the rows done so far.
        mintI = mintI + 1
        '進捗ダイアログの表示       'ADD 2013/11/26
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)

        ' EOF False tells the engine the fields hold a row to print.
        eArgs.EOF = False
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Adds a document-map bookmark per detail row, labelled with the customer code and name
        ' taken from the bound text boxes.
        Me.Detail.AddBookmark("(得意先：" & txtKYAKU_CD.Text & ")" & txtKYAKU_NM.Text)
        ' Even counts get a grey background and odd ones none; with i starting at 0, printed rows
        ' 1, 3, 5 and so on are shaded.
        If i Mod 2 = 0 Then
            Me.Detail.BackColor = System.Drawing.Color.Gainsboro
        Else
            Me.Detail.BackColor = Nothing
        End If

        i += 1
    End Sub

    Private Sub subヘッダー項目設定処理()
        '------------------------------------------------------------------------------
        '機能:帳票ヘッダー項目の再設定を行う
        '引数:なし
        '戻値:なし
        '備考:
        '------------------------------------------------------------------------------

        Dim mintRow As Integer  'データテーブル更新行番号

        ' Only entry 1 of the header data is used; its 30 names map one-to-one onto lblH1 to
        ' lblH30.
        mintRow = 1

        'ヘッダー項目名称の設定
        lblH1.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm1
        lblH2.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm2
        lblH3.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm3
        lblH4.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm4
        lblH5.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm5
        lblH6.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm6
        lblH7.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm7
        lblH8.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm8
        lblH9.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm9
        lblH10.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm10
        lblH11.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm11
        lblH12.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm12
        lblH13.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm13
        lblH14.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm14
        lblH15.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm15
        lblH16.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm16
        lblH17.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm17
        lblH18.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm18
        lblH19.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm19
        lblH20.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm20
        lblH21.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm21
        lblH22.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm22
        lblH23.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm23
        lblH24.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm24
        lblH25.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm25
        lblH26.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm26
        lblH27.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm27
        lblH28.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm28
        lblH29.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm29
        lblH30.Text = gudt帳票ヘッダー項目Data(mintRow).mstrHeaderNm30
    End Sub

    ''' <summary>
    ''' Fills the condition area from the range form: first collects the From/To texts of flagged
    ''' items, then places them on labels by each item's display index, then shows the radio-button
    ''' choice.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        '------------------------------------------------------------------------------
        '機能:条件プロパティへ選択条件の設定を行う
        '引数:なし
        '戻値:なし
        '備考:
        '------------------------------------------------------------------------------

        'ヘッダー:検索条件
        Dim mintFlagGyo As Integer = 0  '項目使用フラグのカウント用
        ' Index 0 stays empty; entries start at 1 and are appended only for flagged items, so an
        ' item's slot depends on how many earlier items are flagged.
        Dim mFromToDataAry() As FromToData '従属項目From-Toの配列

        ReDim mFromToDataAry(0)

        'Fromtoテーブル設定
        For mintI As Integer = 1 To 14
            ' For each of the 14 range items in fixed order, a flag of 1 appends that item's
            ' From/To textbox pair; if only items 2 and 7 are flagged, slot 1 holds the 年月 pair
            ' and slot 2 the 得意先 pair.
            With gFrm顧客範囲
                Select Case mintI
                    Case 1
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt店舗From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt店舗To.Text
                        End If
                    Case 2
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt年月From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt年月To.Text
                        End If
                    Case 3
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt日付From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt日付To.Text
                        End If
                    Case 4
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt分類From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt分類To.Text
                        End If
                    Case 5
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt部門From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt部門To.Text
                        End If
                    Case 6
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt商品From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt商品To.Text
                        End If
                    Case 7
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt得意先From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt得意先To.Text
                        End If
                    Case 8
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt誕生基準日From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt誕生基準日To.Text
                        End If
                    Case 9
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt年齢From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt年齢To.Text
                        End If
                    Case 10
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt生年月日From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt生年月日To.Text
                        End If
                    Case 11
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt地区From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt地区To.Text
                        End If
                    Case 12
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txtランクFrom.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txtランクto.Text
                        End If
                    Case 13
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt郵便From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt郵便To.Text
                        End If
                    Case 14
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            mintFlagGyo = mintFlagGyo + 1
                            ReDim Preserve mFromToDataAry(mintFlagGyo)
                            mFromToDataAry(mintFlagGyo).strFrom = gFrm顧客範囲.txt順位From.Text
                            mFromToDataAry(mintFlagGyo).strTo = gFrm顧客範囲.txt順位To.Text
                        End If
                End Select
            End With
        Next

        ' Places up to five conditions by each item's mintIndex rather than its loop position;
        ' indexes 1 to 5 read fixed slots 1, 3, 2, 4 and 5 of the array, which must already hold
        ' that many entries or the access throws.
        For mintI As Integer = 1 To 14
            With gFrm顧客範囲
                Select Case .gudt項目Data(mintI).mintIndex
                    Case 1
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            ' The To value and its separator label appear only for items whose
                            ' mintToTxtFlag is 1; the From side is shown for every flagged item.
                            If .gudt項目Data(mintI).mintToTxtFlag = 1 Then
                                lbl1Kara.Visible = True
                                lbl1To.Visible = True
                                lbl1To.Text = mFromToDataAry(1).strTo
                            End If
                            lbl1.Visible = True
                            lbl1From.Visible = True
                            ' Asterisks are removed from the stored item name before display.
                            lbl1.Text = Replace(.gudt項目Data(mintI).mstrName, "*", "")
                            lbl1From.Text = mFromToDataAry(1).strFrom
                        End If
                    Case 2
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            If .gudt項目Data(mintI).mintToTxtFlag = 1 Then
                                lbl2Kara.Visible = True
                                lbl2To.Visible = True
                                lbl2To.Text = mFromToDataAry(3).strTo
                            End If
                            lbl2.Visible = True
                            lbl2From.Visible = True
                            lbl2.Text = Replace(.gudt項目Data(mintI).mstrName, "*", "")
                            lbl2From.Text = mFromToDataAry(3).strFrom
                        End If
                    Case 3
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            If .gudt項目Data(mintI).mintToTxtFlag = 1 Then
                                lbl3Kara.Visible = True
                                lbl3To.Visible = True
                                lbl3To.Text = mFromToDataAry(2).strTo
                            End If
                            lbl3.Visible = True
                            lbl3From.Visible = True
                            lbl3.Text = Replace(.gudt項目Data(mintI).mstrName, "*", "")
                            lbl3From.Text = mFromToDataAry(2).strFrom
                        End If
                    Case 4
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            If .gudt項目Data(mintI).mintToTxtFlag = 1 Then
                                lbl4Kara.Visible = True
                                lbl4To.Visible = True
                                lbl4To.Text = mFromToDataAry(4).strTo
                            End If
                            lbl4.Visible = True
                            lbl4From.Visible = True
                            lbl4.Text = Replace(.gudt項目Data(mintI).mstrName, "*", "")
                            lbl4From.Text = mFromToDataAry(4).strFrom
                        End If
                    Case 5
                        If .gudt項目Data(mintI).mintFlag = 1 Then
                            If .gudt項目Data(mintI).mintToTxtFlag = 1 Then
                                lbl5Kara.Visible = True
                                lbl5To.Visible = True
                                lbl5To.Text = mFromToDataAry(5).strTo
                            End If
                            lbl5.Visible = True
                            lbl5From.Visible = True
                            lbl5.Text = Replace(.gudt項目Data(mintI).mstrName, "*", "")
                            lbl5From.Text = mFromToDataAry(5).strFrom
                        End If
                End Select
            End With
        Next

        'ラジオボタン
        For mintI As Integer = 1 To 2
            Select Case mintI
                Case 1
                    ' When the first radio group is flagged, lbl11 shows the group name, two
                    ' spaces and the choice picked by gintRbnFlag1 (1 to 4); any other value
                    ' leaves lbl11 visible with its existing text.
                    With gudtラジオボックス項目Data(mintI)
                        If .mintFlag = 1 Then

                            lbl11.Visible = True
                            If gintRbnFlag1 = 1 Then
                                lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                            ElseIf gintRbnFlag1 = 2 Then
                                lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                            ElseIf gintRbnFlag1 = 3 Then
                                lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                            ElseIf gintRbnFlag1 = 4 Then
                                lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                            End If
                        End If
                    End With

                Case 2

            End Select

        Next
    End Sub



End Class
