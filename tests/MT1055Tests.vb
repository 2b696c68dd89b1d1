''' <summary>One test a job, through the program as Main starts it, then the rules the jobs rest on.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class MT1055Tests
    ''' <summary>
    ''' Path without an extension: tests hand it to gobjCommDB.mstrTest_File_Name and then look for
    ''' ".CSV" or ".PDF" beside it.
    ''' </summary>
    Private ReadOnly mstrOut As String = Path.Combine(Path.GetTempPath(), "mt1055_test")

    <OneTimeSetUp>
    Public Sub subOnce()
        ' Built once for all tests, none of which write to it; udate values come from fncDate, so
        ' customers are 100, 400 and 5 days dormant, 1003 has no sale (0) and 2001 belongs to
        ' company 2.
        subCreateDb()
    End Sub

    <SetUp>
    Public Sub subEach()
        ' Settings with processing store 99999 each time, so a test that writes another store
        ' leaves no trace.
        subWriteSettings()
        ' Without a definition file the program writes a fresh one; the start test asserts this.
        If File.Exists(mstrDef) Then File.Delete(mstrDef)
        ' fncPrinted uses SingleOrDefault, so any file left over from an earlier test would make
        ' it throw.
        If Directory.Exists(mstrPrint) Then Directory.Delete(mstrPrint, True)
        For Each strFile As String In {mstrOut & ".CSV", mstrOut & ".PDF"}
            If File.Exists(strFile) Then File.Delete(strFile)
        Next
        ' Dialogs get Nothing unless a test sets an answer.
        mstrAnswer = Nothing
    End Sub

    ''' <summary>The customer codes of an F8 CSV run.</summary>
    Private Function fncCsvCodes(ByVal frm As Frm顧客範囲) As String()
        frm.gobjCommDB.mstrTest_File_Name = mstrOut
        subKey(frm, Keys.F8)
        Return File.ReadAllLines(mstrOut & ".CSV", SJIS).Skip(3).Select(Function(l) l.Split(","c)(0)).ToArray()
    End Function

    <Test>
    Public Sub Start_ReadsSettingsMastersAndDefinitionAndLaysOutScreen()
        subRun(Sub(frm)
                   Assert.That(frm.Text, [Is].EqualTo("MT1055休眠リスト"))
                   ' Slot 8 holds the operator, five digits with leading zeros.
                   Assert.That(frm.CntHP.mcntHP_NAME(8), [Is].EqualTo("00001"))
                   Assert.That({frm.txt店舗From.Visible, frm.txt店舗To.Visible, frm.txt年齢From.Visible, frm.txt年齢To.Visible, frm.txt年月From.Visible},
                               [Is].EqualTo({True, True, True, False, False}))
                   Assert.That(frm.txt日付From.Text, [Is].EqualTo(Today.ToString("yyyy/MM/dd")))
                   Assert.That(frm.rbn1_1.Checked And frm.rbn1_1.Text = "最終売上日" And frm.chk1_1.Checked, [Is].True)
                   ' Two name-master districts means only company 1's rows were loaded; company
                   ' 2's row is left out.
                   Assert.That(gint期首 & "/" & gint締日 & "/" & gdtbSname.Rows.Count, [Is].EqualTo("4/31/2"))
               End Sub)
        Assert.That(File.ReadAllText(mstrDef, SJIS), Does.Contain("上位何名"))

        ' Renaming a caption in the written definition and running again shows that the screen
        ' reads its labels from the file rather than rewriting it.
        File.WriteAllText(mstrDef, File.ReadAllText(mstrDef, SJIS).Replace("上位何名", "上位人数"), SJIS)
        subRun(Sub(frm) Assert.That(frm.Controls.OfType(Of Label)().Select(Function(l) l.Text), Has.Member("上位人数 :")))
    End Sub

    <Test>
    Public Sub Start_UnreadableDefinitionGivesMessage90()
        File.WriteAllText(mstrDef, "<XmlData>")
        Try
            subRun(Sub(frm)
                   End Sub)
        Catch ex As Exception
            ' Under Mono, Close() inside Load does not stop Shown, which then fails on the empty definition.
            For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' Forms left open by the failed run are disposed so the next test's
                ' Application.Run starts with none.
                frm.Dispose()
            Next
        End Try
        ' subAnswer records the message text from the message form's string fields.
        Assert.That(mlstMsgBox, Has.Member("画面定義ファイルが読めません。"))
    End Sub

    <Test>
    Public Sub Lost_DormantDaysAndLastSaleDateKeptInStep()
        subRun(Sub(frm)
                   ' Dormant days and the date are linked: 30 days gives today minus 30; a date 10
                   ' days back gives 10.
                   fncLeave(frm.txt年齢From, "30")
                   Assert.That(Replace(frm.txt日付From.Text, "/", ""), [Is].EqualTo(CStr(fncDate(30))))
                   fncLeave(frm.txt日付From, CStr(fncDate(10)))
                   Assert.That(frm.txt年齢From.Text, [Is].EqualTo("10"))
                   ' A date 3 days in the future gives 0, not -3.
                   fncLeave(frm.txt日付From, CStr(fncDate(-3)))
                   Assert.That(frm.txt年齢From.Text, [Is].EqualTo("0"))
               End Sub)
    End Sub

    <Test>
    Public Sub TopN_CutsInQueryOrderThenSorts()
        subRun(Sub(frm)
                   frm.rbn1_2.Checked = True
                   ' The query returns 1002 (400 days), 1001 (100) and 1004 (5), oldest first;
                   ' this sort puts them in code order.
                   Assert.That(fncCsvCodes(frm), [Is].EqualTo({"1001", "1002", "1004"}))
                   frm.rbn1_1.Checked = True
                   ' Top 2 takes 1002 and 1001 in query order, then the last-sale sort, newest
                   ' first, gives 1001, 1002, so 1004 never enters.
                   frm.txt順位From.Text = "2"
                   Assert.That(fncCsvCodes(frm), [Is].EqualTo({"1001", "1002"}))
               End Sub)
    End Sub

    <Test>
    Public Sub F5_PreviewShowsCustomersUnderCaptionsAndConditions()
        subRun(Sub(frm) subKey(frm, Keys.F5))
        Assert.That(mstrViewer, Does.Contain("得意先番号").[And].Contain("ソート順  最終売上日").[And].Contain("店舗コード:").[And].Contain("休眠期間"))
        ' The columns are code, name, joined address, phone, store, district name, rank, dormant
        ' days and the date as yyyy/mm/dd.
        Assert.That(mstrViewer, Does.Match("1001 +山田太郎 +東京都千代田区1-1 +03-1111 +1 +中央地区 +3 +100 +" & Format(fncDate(100), "0000/00/00")))
        ' 佐藤次郎 has udate 0 and 他社顧客 is company 2, so neither appears.
        Assert.That(mstrViewer, Does.Contain("鈴木花子").[And].Contain("高橋三郎").[And].[Not].Contain("佐藤次郎").[And].[Not].Contain("他社顧客"))
    End Sub

    <Test>
    Public Sub F6_PrintsToThePrinterFolder()
        subRun(Sub(frm) subKey(frm, Keys.F6))
        ' With no printer set, the run prints to "default"; an empty addr3 leaves the address as
        ' 札幌市中央区.
        Assert.That(fncPrinted("default"), Does.Match("1002 +鈴木花子 +札幌市中央区 +011-222 +2 +北地区 +1 +400 "))
    End Sub

    <Test>
    Public Sub F7_WritesTheChosenFileAndNothingWhenCancelled()
        subRun(Sub(frm)
                   frm.gobjCommDB.mstrTest_File_Name = mstrOut
                   subKey(frm, Keys.F7)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("ＰＤＦファイルを書き出しました。"))
                   Assert.That(File.ReadAllText(mstrOut & ".PDF"), Does.Contain("山田太郎").[And].Contain("得意先番号"))
                   File.Delete(mstrOut & ".PDF")
                   ' An empty file name acts as a cancelled save dialog: a message and no file.
                   frm.gobjCommDB.mstrTest_File_Name = ""
                   subKey(frm, Keys.F7)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("処理を中止しました。"))
               End Sub)
        Assert.That(File.Exists(mstrOut & ".PDF"), [Is].False)
    End Sub

    <Test>
    Public Sub F8_WritesHeaderTitlesAndOneLinePerCustomer()
        subRun(Sub(frm)
                   frm.gobjCommDB.mstrTest_File_Name = mstrOut
                   subKey(frm, Keys.F8)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("ＣＳＶファイルを書き出しました。"))
                   ' The folder of the chosen file is kept as the last CSV path.
                   Assert.That(gstrIniCSV_WRITE_PATHLast, [Is].EqualTo(Path.GetDirectoryName(mstrOut)))
               End Sub)
        Dim strLines() As String = File.ReadAllLines(mstrOut & ".CSV", SJIS)
        Assert.That(strLines(0), [Is].EqualTo("休眠リスト(MT1055)"))
        Assert.That(strLines(2), [Is].EqualTo("得意先番号,得意先名称,住所,電話番号,店舗,地区,ﾗﾝｸ,休眠期間,最終売上日"))
        ' Newest last sale first, so 1004 leads; an empty phone stays an empty field, and each
        ' line ends with a comma.
        Assert.That(strLines.Skip(3), [Is].EqualTo({"1004,高橋三郎,東京都港区,,1,中央地区,2,5," & fncDate(5) & ",",
                                                  "1001,山田太郎,東京都千代田区1-1,03-1111,1,中央地区,3,100," & fncDate(100) & ",",
                                                  "1002,鈴木花子,札幌市中央区,011-222,2,北地区,1,400," & fncDate(400) & ","}))
    End Sub

    <Test>
    Public Sub F9_IssuesOneDmPiecePerCustomer()
        subRun(Sub(frm) subKey(frm, Keys.F9))
        ' Pages are split by form feed, one per customer, in list order, so the first piece is
        ' 1004's.
        Dim strPieces() As String = fncPrinted("default").Split(ChrW(12))
        Assert.That(strPieces.Length, [Is].EqualTo(3))
        Assert.That(strPieces(0), Does.Contain("〒100-0003").[And].Contain("東京都港区").[And].Contain("高橋三郎 様").[And].Contain("担当者:00001"))
    End Sub

    <Test>
    Public Sub ShiftF5_PrinterKeptInTheDefinitionFile()
        ' The printer input box opened by Shift+F5 receives this answer.
        mstrAnswer = "TESTPRN"
        subRun(Sub(frm)
                   subKey(frm, Keys.F5 Or Keys.Shift)
                   Assert.That(frm.CntHP.mcntHP_NAME(11), [Is].EqualTo("TESTPRN"))
                   subKey(frm, Keys.F6)
               End Sub)
        Assert.That(fncPrinted("TESTPRN"), Does.Contain("山田太郎"))
        ' A new run shows the same printer, so it was stored in the definition file.
        subRun(Sub(frm) Assert.That(frm.CntHP.mcntHP_NAME(11), [Is].EqualTo("TESTPRN")))
    End Sub

    <Test>
    Public Sub ShiftF1_OperatorKeptInTheSettingsAfterF1()
        subRun(Sub(frm)
                   ' "12a" is not a number, so the operator stays 00001.
                   mstrAnswer = "12a"
                   subKey(frm, Keys.F1 Or Keys.Shift)
                   Assert.That(frm.CntHP.mcntHP_NAME(8), [Is].EqualTo("00001"))
                   mstrAnswer = "42"
                   subKey(frm, Keys.F1 Or Keys.Shift)
                   ' 42 is padded to 00042.
                   Assert.That(frm.CntHP.mcntHP_NAME(8), [Is].EqualTo("00042"))
               End Sub)
        ' The operator is written to the settings only once F1 ends the run.
        Assert.That(File.ReadAllText(Path.Combine(mstrDir, "INI", "初期設定.xml"), SJIS), Does.Contain("<Xml担当者>00042<"))
        subRun(Sub(frm) Assert.That(frm.CntHP.mcntHP_NAME(8), [Is].EqualTo("00042")))
    End Sub

    <Test>
    Public Sub F3_PutsBoxesBackAndSkipsOneRecalculation()
        subRun(Sub(frm)
                   frm.txt店舗From.Text = "5"
                   frm.txt年齢From.Text = "30"
                   subKey(frm, Keys.F3)
                   ' F3 sets the store and days boxes to 0 and the date to today.
                   Assert.That({frm.txt店舗From.Text, frm.txt年齢From.Text, Replace(frm.txt日付From.Text, "/", "")}, [Is].EqualTo({"0", "0", CStr(fncDate(0))}))
                   fncLeave(frm.txt年齢From, "30")
                   ' The first leave after F3 does not recalculate the date; the second turns 30
                   ' days into today minus 30.
                   Assert.That(Replace(frm.txt日付From.Text, "/", ""), [Is].EqualTo(CStr(fncDate(0))))
                   fncLeave(frm.txt年齢From, "30")
                   Assert.That(Replace(frm.txt日付From.Text, "/", ""), [Is].EqualTo(CStr(fncDate(30))))
               End Sub)
    End Sub

    <Test>
    Public Sub Refusals_LettersNoStoreCheckAndNoCustomers()
        subRun(Sub(frm)
                   frm.txt地区From.Focus()
                   ' Letters keep the focus in the box and show the re-entry message.
                   Assert.That(fncLeave(frm.txt地区From, "abc"), [Is].True)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("再入力してください。"))
                   ' Month 13 is not a date, so the box is refused.
                   Assert.That(fncLeave(frm.txt日付From, "20261340"), [Is].True)
                   frm.CntFP.mcntFPstrMsg = ""
                   subKey(frm, Keys.F5)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("再入力してください。"))
                   ' Or, not OrElse, so both boxes are validated and cleared of their refusal.
                   Assert.That(fncLeave(frm.txt日付From, CStr(fncDate(0))) Or fncLeave(frm.txt地区From, "0"), [Is].False)
                   frm.txt地区From.Text = "xyz"
                   frm.CntFP.mcntFPstrMsg = ""
                   ' F5 checks the boxes again itself, so text set without leaving the box is
                   ' still refused.
                   subKey(frm, Keys.F5)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("再入力してください。"))
                   fncLeave(frm.txt地区From, "0")

                   frm.chk1_1.Checked = False
                   frm.chk1_2.Checked = False
                   frm.CntFP.mcntFPstrMsg = ""
                   ' With both checkboxes of group 1 off, F5 is refused.
                   subKey(frm, Keys.F5)
                   Assert.That(frm.CntFP.mcntFPstrMsg, [Is].EqualTo("再入力してください。"))

                   frm.chk1_2.Checked = True
                   ' District 3 has no customers, so F5 gives the no-data message.
                   fncLeave(frm.txt地区From, "3")
                   subKey(frm, Keys.F5)
                   Assert.That(mlstMsgBox, Has.Member("該当するデータがありません。"))
               End Sub)
        ' No preview was ever opened.
        Assert.That(mstrViewer, [Is].Null)
    End Sub

    <Test>
    Public Sub ProcessingStore_HoldsTheStoreBoxesAndLimitsTheList()
        ' With processing store 2, the store boxes are fixed at 2 and disabled, leaving only 1002,
        ' whose home store is 2.
        subWriteSettings("2")
        subRun(Sub(frm)
                   Assert.That(frm.txt店舗From.Text & "-" & frm.txt店舗To.Text & "-" & frm.txt店舗From.Enabled, [Is].EqualTo("2-2-False"))
                   Assert.That(fncCsvCodes(frm), [Is].EqualTo({"1002"}))
               End Sub)
    End Sub

    <Test>
    Public Sub CommandLine_ChoosesPeriodOptionWhenRadioGroup2InUse()
        ' The first run writes the definition file that the next line edits.
        subRun(Sub(frm)
               End Sub)
        ' Changing the 期間指定 entry's 使用禁止 value from 0 to 1 makes the next run check and show that
        ' button.
        File.WriteAllText(mstrDef, File.ReadAllText(mstrDef, SJIS).Replace("使用禁止,0,期間指定", "使用禁止,1,期間指定"), SJIS)
        subRun(Sub(frm)
                   Assert.That(frm.gudtラジオボックス項目Data(2).mblnchkNm6_Chk, [Is].True)
                   Dim rbnPeriod As RadioButton = frm.Controls.OfType(Of GroupBox)().SelectMany(Function(g) g.Controls.OfType(Of RadioButton)()).First(Function(r) r.Text = "期間指定")
                   Assert.That(rbnPeriod.Checked And rbnPeriod.Visible, [Is].True)
               End Sub)
    End Sub
End Class
