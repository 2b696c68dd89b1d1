Imports System.Reflection

''' <summary>
''' Runs the program as Main does, against a database of the tests' own, and answers its dialogs:
''' message boxes are recorded and closed, the preview is read and closed, an input box or the
''' settings screen gets mstrAnswer and OK; a print or PDF form still open fails the run.
''' </summary>
Public Module Harness
    Public Const C_DB As String = "Host=localhost;Port=5432;Username=mt1055;Password=mt1055;Database="
    Public ReadOnly mstrDir As String = Application.StartupPath
    Public ReadOnly mstrDef As String = Path.Combine(mstrDir, "INI", "MT1055_休眠リスト.xml")
    Public ReadOnly mstrPrint As String = Path.Combine(mstrDir, "PRINT")
    Public ReadOnly SJIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Public mlstMsgBox As New List(Of String)
    Public mstrViewer As String
    Public mstrAnswer As String
    Private mblnPrintLeftOpen As Boolean
    Private mfrmPrintSeen As Form

    Public Function fncDate(ByVal intDaysAgo As Integer) As Integer
        Return CInt(Today.AddDays(-intDaysAgo).ToString("yyyyMMdd"))
    End Function

    Public Sub subSql(ByVal strSQL As String, Optional ByVal strDb As String = "mt1055_test")
        Using cnn As New NpgsqlConnection(C_DB & strDb), cmd As New NpgsqlCommand(strSQL, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A new test database: the schema, two districts and four customers.</summary>
    Public Sub subCreateDb()
        subSql("DROP DATABASE IF EXISTS mt1055_test", "postgres")
        subSql("CREATE DATABASE mt1055_test", "postgres")
        subSql(File.ReadAllText(Path.Combine(mstrDir, "schema.sql")))
        subSql("INSERT INTO sname (kaisya, main, sub, nm) VALUES (1, 22, 1, '中央地区'), (1, 22, 2, '北地区'), (2, 22, 1, '他社');" & _
               "INSERT INTO kmf (kaisya, kyaku_cd, kyaku_nm, zip, addr1, addr2, addr3, tel, k_tenpo, chiku_cd, rank, udate) VALUES " & _
               "(1, 1001, '山田太郎', '100-0001', '東京都', '千代田区', '1-1', '03-1111', 1, 1, 3, " & fncDate(100) & ")," & _
               "(1, 1002, '鈴木花子', '060-0001', '札幌市', '中央区', '', '011-222', 2, 2, 1, " & fncDate(400) & ")," & _
               "(1, 1003, '佐藤次郎', '100-0002', '東京都', '', '', '', 1, 1, 2, 0)," & _
               "(1, 1004, '高橋三郎', '100-0003', '東京都', '港区', '', '', 1, 1, 2, " & fncDate(5) & ")," & _
               "(2, 2001, '他社顧客', '', '', '', '', '', 1, 1, 1, " & fncDate(50) & ")")
    End Sub

    ''' <summary>The settings file of the tests' database, with the given processing store.</summary>
    Public Sub subWriteSettings(Optional ByVal strStore As String = "99999")
        Dim strIni As String = File.ReadAllText(Path.Combine(mstrDir, "初期設定.template.xml"), SJIS)
        strIni = Text.RegularExpressions.Regex.Replace(strIni, "Database=\w+", "Database=mt1055_test")
        strIni = Text.RegularExpressions.Regex.Replace(strIni, "<Xml処理店舗>\d*<", "<Xml処理店舗>" & strStore & "<")
        File.WriteAllText(Path.Combine(mstrDir, "INI", "初期設定.xml"), strIni, SJIS)
    End Sub

    ''' <summary>Starts the program as Main does; act runs on the shown screen, then F1 ends it.</summary>
    Public Sub subRun(ByVal act As Action(Of Frm顧客範囲))
        Dim exAct As Exception = Nothing
        gobjCommDB = New CommDB : gobjTenpo = New Tenpo : gobjBunri = New Bunri : gobjBumon = New Bumon
        gobjTanto = New Tanto : gobjSyohn = New Syohn : gobjKmf = New Kmf : gobjZipmf = New Zipmf
        gobjSname = New Sname : gobjSystm = New Systm : gobjDM_Print = New DM_Print
        gFrmMs_Get = New FrmMs_Get : gFrm集計明細 = New Frm集計明細 : gFrm顧客範囲 = New Frm顧客範囲
        mcnnMate = New NpgsqlConnection : gdtbMain = New DataTable : gdtbSname = New DataTable
        ReDim gudtチェックボックス項目Data(2) : ReDim gudtラジオボックス項目Data(3) : gintRbnFlag1 = 0
        mlstMsgBox.Clear() : mstrViewer = Nothing : mblnPrintLeftOpen = False
        Dim frm As Frm顧客範囲 = gFrm顧客範囲
        AddHandler frm.Shown, Sub()
                                  Try
                                      ' Active, as a user's screen is, so the dialogs it opens are owned by it.
                                      Dim datEnd As Date = Now.AddSeconds(10)
                                      Do Until Form.ActiveForm Is frm
                                          If Now > datEnd Then Throw New Exception("The screen did not become active.")
                                          Application.DoEvents()
                                      Loop
                                      act(frm)
                                  Catch ex As Exception
                                      exAct = ex
                                  End Try
                                  subKey(frm, Keys.F1)
                              End Sub
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, AddressOf subAnswer
            tmr.Start()
            Application.Run(New mFrmMT1055)
        End Using
        If exAct IsNot Nothing Then Throw New Exception(exAct.Message, exAct)
        If mblnPrintLeftOpen Then Throw New Exception("A print form of type 2 or 3 was left open.")
    End Sub

    Private Sub subAnswer(sender As Object, e As EventArgs)
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf frm Is mFrmMT1055 OrElse TypeOf frm Is Frm顧客範囲 OrElse Not frm.Visible Then Continue For
            Dim ctlAll As List(Of Control) = fncControls(frm)
            If TypeOf frm Is mFrmRptPrint And gintPrintType <> 1 Then
                ' Printing and PDF end their form themselves: one still open at a second tick is left behind.
                If frm Is mfrmPrintSeen Then mblnPrintLeftOpen = True : frm.DialogResult = DialogResult.Cancel
                mfrmPrintSeen = frm
                Continue For
            ElseIf TypeOf frm Is mFrmRptPrint Then
                mstrViewer = ctlAll.OfType(Of TextBoxBase)().First().Text
            ElseIf ctlAll.Any(Function(c) TypeOf c Is TextBoxBase Or TypeOf c Is ComboBox) Then
                ctlAll.First(Function(c) TypeOf c Is TextBoxBase Or TypeOf c Is ComboBox).Text = mstrAnswer
                CType(frm.AcceptButton, Button).PerformClick()
                Continue For
            Else
                mlstMsgBox.AddRange(frm.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance) _
                    .Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(frm))))
            End If
            frm.Close()
        Next
    End Sub

    Private Function fncControls(ByVal ctl As Control) As List(Of Control)
        Dim lst As New List(Of Control)
        For Each ctlChild As Control In ctl.Controls
            lst.Add(ctlChild)
            lst.AddRange(fncControls(ctlChild))
        Next
        Return lst
    End Function

    ''' <summary>A function key as the screen receives it (Keys.F5 Or Keys.Shift for Shift+F5).</summary>
    Public Sub subKey(ByVal frm As Frm顧客範囲, ByVal keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(keyData)})
    End Sub

    ''' <summary>Leaves a box: its Validating event as the screen receives it. True when the box keeps the focus.</summary>
    Public Function fncLeave(ByVal txt As Control, ByVal strText As String) As Boolean
        Dim e As New ComponentModel.CancelEventArgs
        txt.Text = strText
        GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, {e})
        Return e.Cancel
    End Function

    ''' <summary>The lines of the one file printed to the printer (Nothing when none).</summary>
    Public Function fncPrinted(ByVal strPrinter As String) As String
        If Not Directory.Exists(mstrPrint) Then Return Nothing
        Return Directory.GetFiles(mstrPrint, strPrinter & "_*.txt").Select(Function(f) File.ReadAllText(f)).SingleOrDefault()
    End Function
End Module
