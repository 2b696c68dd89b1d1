''' <summary>
''' The print form. It makes the report when it opens (the report counts gdtbMain's rows when it is
''' created) and, by gintPrintType, shows it in the viewer (1), prints it to gstrPrinterNm (2) or
''' exports it to the file chosen in the dialog (3).
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private mViewer As New DataDynamics.ActiveReports.Document.Viewer With {.Dock = DockStyle.Fill}

    Private Sub mFrmRptPrint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim rpt As RptMT1055_Out

        Me.Text = gstrPGMID & gHeaderTitle
        Me.Size = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(mViewer)

        '進捗バーは画面のファンクションキーパネルに表示
        gcntFP = gFrm顧客範囲.CntFP
        rpt = New RptMT1055_Out
        rpt.Run()

        ' Types 2 and 3 end the dialog once it is up, by its DialogResult: Mono ignores Close() here,
        ' and a dialog ended inside Load leaves the screen without the keyboard focus.
        Select Case gintPrintType
            Case 1  '表示
                mViewer.Document = rpt.Document
            Case 2  '即印字
                rpt.Document.PrinterName = gstrPrinterNm
                rpt.Document.Print()
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = DialogResult.OK))
            Case 3  'ＰＤＦ
                Call New DataDynamics.ActiveReports.Document.PdfExport().Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = DialogResult.OK))
        End Select
    End Sub
End Class
