''' <summary>
''' The customer-range screen. It lays itself out from the definitions the host shares with it,
''' checks each box when it is left and hands the function keys to the host through its events.
''' </summary>
Partial Public Class Frm顧客範囲
    Public mcnnMate As NpgsqlConnection
    Public gobjCommDB As CommDB
    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data
    Public Fkey(24) As Boolean
    Public mblnChk_Cancel As Boolean
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long

    Public Event Frm顧客範囲_Out(ByVal e As Integer)
    Public Event Frm顧客範囲_Lost(ByVal e As Integer)
    Public Event Frm顧客範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frm顧客範囲_ShownGo()

    Private Const C_日付項目 As Integer = 2
    ''' <summary>Position 2k - 1 is the From box of item k, 2k its To box.</summary>
    Private mtxtBox() As NnsTextBox.NnsTextBox

    Private Sub Frm顧客範囲_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.glngIni担当者 = mdlMT1055.glngIni担当者
        mtxtBox = {Nothing, txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt分類From, txt分類To, _
                   txt部門From, txt部門To, txt商品From, txt商品To, txt得意先From, txt得意先To, txt誕生基準日From, txt誕生基準日To, _
                   txt年齢From, txt年齢To, txt生年月日From, txt生年月日To, txt地区From, txt地区To, txtランクFrom, txtランクto, _
                   txt郵便From, txt郵便To, txt順位From, txt順位To}

        For intK As Integer = 1 To 14
            With gudt項目Data(intK)
                Dim lblName As New Label With {.AutoSize = True}
                lblName.Text = .mstrName.Trim
                lblName.Location = New Point(.mintPosX - 200, .mintPosY + 3)
                lblName.Visible = (.mintFlag = 1)
                Me.Controls.Add(lblName)
                For intP As Integer = 2 * intK - 1 To 2 * intK
                    Dim txtBox As NnsTextBox.NnsTextBox = mtxtBox(intP)
                    txtBox.Tag = intP
                    txtBox.MaxLength = .mintNnsMaxByte
                    txtBox.Width = (.mintNnsMaxByte + 3) * 9
                    txtBox.Location = New Point(.mintPosX + ((intP + 1) Mod 2) * (txtBox.Width + 20), .mintPosY)
                    txtBox.Visible = (.mintFlag = 1) And (intP Mod 2 = 1 Or .mintToTxtFlag = 1)
                    txtBox.TabIndex = .mintIndex * 2 + (intP + 1) Mod 2
                    AddHandler txtBox.Enter, AddressOf subTxt_Enter
                    AddHandler txtBox.Validating, AddressOf subTxt_Validating
                    Me.Controls.Add(txtBox)
                Next
            End With
        Next
        subInit_Value()

        For intI As Integer = 1 To UBound(gudtチェックボックス項目Data)
            subGroup(gudtチェックボックス項目Data(intI), If(intI = 1, New Object() {chk1_1, chk1_2}, {}), GetType(CheckBox))
        Next
        For intI As Integer = 1 To UBound(gudtラジオボックス項目Data)
            subGroup(gudtラジオボックス項目Data(intI), If(intI = 1, New Object() {rbn1_1, rbn1_2, rbn1_3, rbn1_4}, {}), GetType(RadioButton))
        Next
    End Sub

    Private Sub Frm顧客範囲_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        RaiseEvent Frm顧客範囲_ShownGo()
    End Sub

    ''' <summary>
    ''' Closing this screen ends the program. Mono ignores Close() on a disabled form, and the hidden
    ''' host is disabled, so once this screen's modal loop has ended the host is enabled and closed
    ''' as its handlers ask.
    ''' </summary>
    Private Sub Frm顧客範囲_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim tmrEnd As New Timer With {.Interval = 50}
        AddHandler tmrEnd.Tick, Sub()
                                    If Me.Modal Then Exit Sub
                                    tmrEnd.Dispose()
                                    For Each frmHost As mFrmMT1055 In Application.OpenForms.OfType(Of mFrmMT1055)().ToList()
                                        frmHost.Enabled = True
                                        frmHost.Close()
                                    Next
                                End Sub
        tmrEnd.Start()
    End Sub

    ''' <summary>
    ''' A titled group with its options 1 to 6 (the named controls first, new ones for the rest),
    ''' each shown where its flag is set and ticked as the definition says.
    ''' </summary>
    Private Sub subGroup(ByVal udtBox As udtボックス項目Data, ByVal objNamed() As Object, ByVal typOption As Type)
        Dim gbxGroup As New GroupBox With {.Text = udtBox.mstrGbxNm.Trim, .TabIndex = 100, .Visible = (udtBox.mintFlag = 1), _
                                           .Location = New Point(udtBox.mintLocationX, udtBox.mintLocationY), _
                                           .Size = New Size(udtBox.mintSizeWidth, udtBox.mintSizeHeight)}
        For intN As Integer = 1 To 6
            Dim objOption As Object = If(intN <= objNamed.Length, objNamed(intN - 1), Activator.CreateInstance(typOption))
            objOption.Text = fncBoxValue(udtBox, "mstrchkNm" & intN).Trim
            objOption.AutoSize = True
            objOption.Location = New Point(fncBoxValue(udtBox, "mintchkNm" & intN & "_X"), fncBoxValue(udtBox, "mintchkNm" & intN & "_Y"))
            objOption.Visible = fncBoxValue(udtBox, "mblnchkNm" & intN & "Flag")
            gbxGroup.Controls.Add(objOption)
            If fncBoxValue(udtBox, "mblnchkNm" & intN & "_Chk") Then objOption.Checked = True
        Next
        Me.Controls.Add(gbxGroup)
    End Sub

    Private Function fncBoxValue(ByVal udtBox As udtボックス項目Data, ByVal strField As String) As Object
        Return GetType(udtボックス項目Data).GetField(strField).GetValue(udtBox)
    End Function

    ''' <summary>
    ''' Every box back to its initial value: a date item holds the system date, the store boxes the
    ''' processing store when it is not 99999 (and they are then disabled).
    ''' </summary>
    Private Sub subInit_Value()
        For intP As Integer = 1 To 28
            With gudt項目Data((intP + 1) \ 2)
                If .mintNoteFlag = C_日付項目 Then
                    mtxtBox(intP).Text = Format(gobjCommDB.mintSYSDATE, "0000/00/00")
                Else
                    mtxtBox(intP).Text = If(intP Mod 2 = 1, .mlngInitFrom, .mlngInitTo)
                End If
            End With
        Next
        If gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = gintIni処理店舗
            txt店舗To.Text = gintIni処理店舗
            txt店舗From.Enabled = False
            txt店舗To.Enabled = False
        End If
    End Sub

    Private Sub subTxt_Enter(sender As Object, e As EventArgs)
        Dim intK As Integer = (CInt(sender.Tag) + 1) \ 2
        If gudt項目Data(intK).mintNoteFlag = C_日付項目 Then sender.Text = Replace(sender.Text, "/", "")
        CntFP.mcntFPstrMsg = gudt項目Data(intK).mstrMemo1.Trim
        CntFP.cntsubFP_Disp(5)
    End Sub

    ''' <summary>
    ''' A date item must hold a real date (typed yyyymmdd, shown yyyy/MM/dd) and any other item a
    ''' whole number; otherwise message 17 and the box keeps the focus.
    ''' </summary>
    Private Sub subTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim intP As Integer = CInt(sender.Tag)
        Dim datWork As Date
        Dim lngWork As Long
        Dim blnOK As Boolean

        If gudt項目Data((intP + 1) \ 2).mintNoteFlag = C_日付項目 Then
            blnOK = Date.TryParseExact(Replace(sender.Text, "/", ""), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, datWork)
            If blnOK Then sender.Text = Format(datWork, "yyyy/MM/dd")
        Else
            blnOK = Long.TryParse(sender.Text, lngWork)
        End If

        If blnOK = False Then
            mblnERR_On = True
            If gobjCommDB.FncGET_MSG(17, 17) = True Then
                CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
            End If
            CntFP.cntsubFP_Disp(5)
            e.Cancel = True
            Exit Sub
        End If
        mblnERR_On = False
        RaiseEvent Frm顧客範囲_Lost(intP)
    End Sub

    Private Sub rbn1_CheckedChanged(sender As Object, e As EventArgs) Handles rbn1_1.CheckedChanged, rbn1_2.CheckedChanged, rbn1_3.CheckedChanged, rbn1_4.CheckedChanged
        If sender.Checked Then RaiseEvent Frm顧客範囲_Rbn1Chg(1)
    End Sub

    Public Sub subFkey_Function()
        For intI As Integer = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    ''' <summary>F1 to F12 are keys 1 to 12, Shift+F1 to Shift+F12 keys 13 to 24.</summary>
    Private Sub Frm顧客範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            e.Handled = True
            subFkey_Go(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    Private Sub CntFP_cntFP_Click(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        subFkey_Go(intKey)
    End Sub

    ''' <summary>3 (中止) and 13 (担当者) act here; every other enabled key goes to the host.</summary>
    Private Sub subFkey_Go(ByVal intKey As Integer)
        If Fkey(intKey) = False Then Exit Sub

        Select Case intKey
            Case 3
                subInit_Value()
                mblnChk_Cancel = True
                mtxtBox.Skip(1).Where(Function(t) t.Visible And t.Enabled).OrderBy(Function(t) t.TabIndex).First().Focus()
            Case 13
                Dim strAns As String = InputBox("担当者番号を入力してください。（５桁以内）", Me.Text, Format(glngIni担当者, "00000"))
                If System.Text.RegularExpressions.Regex.IsMatch(strAns, "^[0-9]{1,5}$") Then
                    glngIni担当者 = CLng(strAns)
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                End If
            Case Else
                '入力中の項目は離れた時と同じくチェック
                If TypeOf Me.ActiveControl Is NnsTextBox.NnsTextBox Then subTxt_Validating(Me.ActiveControl, New System.ComponentModel.CancelEventArgs)
                RaiseEvent Frm顧客範囲_Out(intKey)
        End Select
    End Sub
End Class
