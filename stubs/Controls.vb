' Stand-ins for the suite's own Windows Forms control libraries, which are not here:
' NnsTextBox (the fields' text box), cntFkeyPanel86 (the function-key panel with its message line
' and progress bar) and cntHaedPanel86 (the screen header). Only the members the program calls.

Namespace NnsTextBox
    ''' <summary>The text box of the screen's fields; the program uses only what TextBox has.</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace

Namespace cntFkeyPanel86
    ''' <summary>
    ''' Keys 1 to 12 and their Shift row 13 to 24, a message line and a progress bar. The arrays
    ''' hold the state; cntsubFP_Disp shows it. A click on an enabled key raises cntFP_Click.
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl

        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        Public mcntFPintPbar(1) As Integer
        Public Event cntFP_Click(ByVal intKey As Integer)

        Private mbtnKey(24) As Button
        Private mlblMsg As New Label
        Private mpgbBar As New ProgressBar

        Public Sub New()
            Me.Height = 114
            mlblMsg.SetBounds(4, 4, 700, 20)
            mpgbBar.SetBounds(720, 4, 240, 18)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpgbBar)
            For intI As Integer = 1 To 24
                mbtnKey(intI) = New Button With {.Tag = intI, .Size = New Size(78, 40), _
                    .Location = New Point(4 + ((intI - 1) Mod 12) * 80, 28 + ((intI - 1) \ 12) * 42)}
                AddHandler mbtnKey(intI).Click, Sub(s, e) RaiseEvent cntFP_Click(CInt(CType(s, Button).Tag))
                Me.Controls.Add(mbtnKey(intI))
            Next
            mcntFP_Init()
            cntsubFP_Disp(0)
        End Sub

        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        ''' <summary>Shows the keys, the message and the progress bar as the arrays now hold them.</summary>
        Public Sub cntsubFP_Disp(ByVal intKey As Integer)
            For intI As Integer = 1 To 24
                With mbtnKey(intI)
                    .Text = mcntFPstrL_NAME(intI) & " " & mcntFPstrB_NAME(intI)
                    .Visible = mcntFPstrB_NAME(intI) <> ""
                    .Enabled = mcntFPintF_FUNC(intI)
                    .BackColor = mcntFPcolBColor(intI)
                    .ForeColor = mcntFPcolFColor(intI)
                End With
            Next
            mlblMsg.Text = mcntFPstrMsg
            mpgbBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
            mpgbBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpgbBar.Maximum)
            Me.Refresh()
        End Sub
    End Class
End Namespace

Namespace cntHaedPanel86
    ''' <summary>The screen header: slot 0 is the title, slots 1 to 11 follow in one line.</summary>
    Public Class cntHeader
        Inherits UserControl

        Public mcntHP_NAME(11) As String
        Private mlblName(11) As Label

        Public Sub New()
            Me.Height = 60
            Dim flpLine As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 24}
            For intI As Integer = 0 To 11
                mlblName(intI) = New Label With {.AutoSize = True}
                If intI = 0 Then
                    mlblName(0).Font = New Font(Me.Font.FontFamily, 16)
                    Me.Controls.Add(mlblName(0))
                Else
                    flpLine.Controls.Add(mlblName(intI))
                End If
            Next
            Me.Controls.Add(flpLine)
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 11
                mcntHP_NAME(intI) = ""
            Next
        End Sub

        Public Sub mcntHP_Disp()
            For intI As Integer = 0 To 11
                mlblName(intI).Text = mcntHP_NAME(intI)
            Next
        End Sub
    End Class
End Namespace
