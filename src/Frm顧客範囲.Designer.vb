<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm顧客範囲
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CntHP = New cntHaedPanel86.cntHeader
        Me.CntFP = New cntFkeyPanel86.cntFkeyPanel
        Me.SuspendLayout()
        Me.CntHP.Dock = System.Windows.Forms.DockStyle.Top
        Me.CntFP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ClientSize = New System.Drawing.Size(1000, 680)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.Add(Me.CntHP)
        Me.Controls.Add(Me.CntFP)
        Me.ResumeLayout(False)
    End Sub

    Public WithEvents CntHP As cntHaedPanel86.cntHeader
    Public WithEvents CntFP As cntFkeyPanel86.cntFkeyPanel
    Public txt店舗From As New NnsTextBox.NnsTextBox
    Public txt店舗To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox
    Public txt年月To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox
    Public txt日付To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox
    Public txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox
    Public txt部門To As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox
    Public txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox
    Public txt得意先To As New NnsTextBox.NnsTextBox
    Public txt誕生基準日From As New NnsTextBox.NnsTextBox
    Public txt誕生基準日To As New NnsTextBox.NnsTextBox
    Public txt年齢From As New NnsTextBox.NnsTextBox
    Public txt年齢To As New NnsTextBox.NnsTextBox
    Public txt生年月日From As New NnsTextBox.NnsTextBox
    Public txt生年月日To As New NnsTextBox.NnsTextBox
    Public txt地区From As New NnsTextBox.NnsTextBox
    Public txt地区To As New NnsTextBox.NnsTextBox
    Public txtランクFrom As New NnsTextBox.NnsTextBox
    Public txtランクto As New NnsTextBox.NnsTextBox
    Public txt郵便From As New NnsTextBox.NnsTextBox
    Public txt郵便To As New NnsTextBox.NnsTextBox
    Public txt順位From As New NnsTextBox.NnsTextBox
    Public txt順位To As New NnsTextBox.NnsTextBox
    Public chk1_1 As New CheckBox
    Public chk1_2 As New CheckBox
    Public WithEvents rbn1_1 As New RadioButton
    Public WithEvents rbn1_2 As New RadioButton
    Public WithEvents rbn1_3 As New RadioButton
    Public WithEvents rbn1_4 As New RadioButton
End Class
