''' <summary>
''' The settings screen: the printer of the screen definition. OK writes it into the definition
''' file, gstrPrinterNm and header slot 11; cancel changes nothing.
''' </summary>
Public Class FrmMT1055_設定
    Inherits Form

    Private cmbPrinter As New ComboBox With {.Location = New Point(100, 20), .Width = 280}
    ''' <summary>
    ''' Its DialogResult closes the dialog with OK once the Click handler returns, so btnOK_Click
    ''' does not close it itself.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(210, 60), .Size = New Size(80, 30), .DialogResult = DialogResult.OK}
    Private btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(300, 60), .Size = New Size(80, 30), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = gstrPGMID & " 設定"
        Me.ClientSize = New Size(400, 100)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.AddRange(New Control() {New Label With {.Text = "プリンター:", .Location = New Point(12, 23), .AutoSize = True}, cmbPrinter, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        For Each strPrinter As String In Printing.PrinterSettings.InstalledPrinters
            cmbPrinter.Items.Add(strPrinter)
        Next
        ' Set as Text rather than as a selected item, so a saved name that is not among the
        ' installed printers still shows, and OK writes back whatever the box holds.
        cmbPrinter.Text = gstrPrinterNm
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim serializer As New XmlSerializer(GetType(mFrmMT1055.XmlData))
        Dim Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim strFile As String = gstrAPL_PATH & gFrm顧客範囲.mstr画面定義_File
        Dim xml画面定義 As mFrmMT1055.XmlData

        ' The definition file is read whole and written back with only the printer changed.
        Using objStreamReader As New StreamReader(strFile, Shift_JIS)
            xml画面定義 = CType(serializer.Deserialize(objStreamReader), mFrmMT1055.XmlData)
        End Using
        xml画面定義.Xmlプリンター = cmbPrinter.Text.Trim
        Using objStreamWriter As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(objStreamWriter, xml画面定義)
        End Using

        ' Reached only after the file is written, so a read or write failure leaves the running
        ' printer and the header as they were.
        gstrPrinterNm = xml画面定義.Xmlプリンター
        gFrm顧客範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrm顧客範囲.CntHP.mcntHP_Disp()
    End Sub
End Class
