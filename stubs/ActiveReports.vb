' Stand-in for the DataDynamics.ActiveReports report engine, a renderer that no registry serves.
' It runs the program's report code and turns the result into text: LoadLayout reads the layout
' resource (.rpx) into sections and controls, Run raises DataInitialize and then FetchData until
' EOF, binds each row's fields to the controls and raises Detail.Format; the page header's visible
' texts and each row's texts become the pages of the Document. Printing writes one text file per
' job into the PRINT folder beside the exe (a printer stand-in); the PDF export writes the
' document's text to the file, it is not a real PDF.
Imports System.Xml
Imports System.Globalization

Namespace DataDynamics.ActiveReports
    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    Public Class ARControl
        Public Name As String = ""
        Public Text As String = ""
        Public Visible As Boolean = True
        Public Left As Single
        Public Top As Single
        Public DataField As String = ""

        Friend Overridable Function fncOut() As String
            Return Text
        End Function
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        ''' <summary>
        ''' Only stored here: Run copies each row's field value into the box and never accumulates,
        ''' unlike ActiveReports, where a running summary adds up over the group or the whole
        ''' report.
        ''' </summary>
        Public SummaryRunning As SummaryRunning
    End Class

    Public Class Line
        Inherits ARControl

        Friend Overrides Function fncOut() As String
            Return New String("-"c, 100)
        End Function
    End Class

    Public Class Section
        Public Name As String = ""
        Public Visible As Boolean = True
        Public BackColor As Color
        Public Controls As New List(Of ARControl)

        ''' <summary>Visible texts, one line per Top, each placed at its Left (ten columns an inch).</summary>
        Friend Function fncText() As String
            Dim sb As New StringBuilder
            For Each grp In Controls.Where(Function(c) c.Visible AndAlso c.fncOut() <> "").GroupBy(Function(c) c.Top).OrderBy(Function(g) g.Key)
                Dim strLine As String = ""
                For Each ctl In grp.OrderBy(Function(c) c.Left)
                    strLine = strLine.PadRight(CInt(ctl.Left * 10)) & ctl.fncOut() & " "
                Next
                sb.AppendLine(strLine.TrimEnd())
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class ReportFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Friend mBookmarks As New List(Of String)

        Public Sub AddBookmark(ByVal strText As String)
            mBookmarks.Add(strText)
        End Sub

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Private mdicField As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal strName As String)
            mdicField(strName) = New Field
        End Sub

        Default Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                Return mdicField(strName)
            End Get
        End Property

        Friend Function fncValue(ByVal strName As String) As String
            If Not mdicField.ContainsKey(strName) Then Return ""
            Return Convert.ToString(mdicField(strName).Value)
        End Function
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean = True
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Global.DataDynamics.ActiveReports.Document.Document
        ''' <summary>
        ''' Pages break after a fixed 40 detail rows here, unlike ActiveReports, which breaks pages
        ''' by the printed height of the sections.
        ''' </summary>
        Private Const C_RowsPerPage As Integer = 40
        Private mdicSection As New Dictionary(Of String, Section)

        Public Function Sections(ByVal strName As String) As Section
            Return mdicSection(strName)
        End Function

        ''' <summary>Reads the layout: Section elements (Type, Name) holding Label, TextBox and Line elements.</summary>
        Public Sub LoadLayout(ByVal typReport As Type, ByVal strResource As String)
            Dim xmlLayout As New XmlDocument
            Using stm As Stream = typReport.Assembly.GetManifestResourceStream(strResource)
                xmlLayout.Load(stm)
            End Using
            For Each xSec As XmlElement In xmlLayout.DocumentElement.SelectNodes("Section")
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xSec.GetAttribute("Type"))), Section)
                sec.Name = xSec.GetAttribute("Name")
                For Each xCtl As XmlElement In xSec.ChildNodes.OfType(Of XmlElement)()
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xCtl.Name)), ARControl)
                    ctl.Name = xCtl.GetAttribute("Name")
                    ctl.Text = xCtl.GetAttribute("Text")
                    ctl.DataField = xCtl.GetAttribute("DataField")
                    ctl.Visible = xCtl.GetAttribute("Visible") <> "False"
                    Single.TryParse(xCtl.GetAttribute("Left"), NumberStyles.Float, CultureInfo.InvariantCulture, ctl.Left)
                    Single.TryParse(xCtl.GetAttribute("Top"), NumberStyles.Float, CultureInfo.InvariantCulture, ctl.Top)
                    sec.Controls.Add(ctl)
                Next
                mdicSection(sec.Name) = sec
            Next
        End Sub

        Public Sub Run()
            ' Only the first page header and the first Detail are rendered, even if a section's
            ' Visible is False; report, group and footer sections take no part, unlike
            ' ActiveReports, which prints every visible section.
            Dim secHead As Section = mdicSection.Values.OfType(Of PageHeader)().First()
            Dim secDetail As Detail = mdicSection.Values.OfType(Of Detail)().First()
            Dim sbPage As StringBuilder = Nothing
            Dim intRow As Integer = 0

            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim eArgs As New FetchEventArgs
                RaiseEvent FetchData(Me, eArgs)
                If eArgs.EOF Then Exit Do
                For Each ctl In secHead.Controls.Concat(secDetail.Controls).Where(Function(c) c.DataField <> "")
                    ctl.Text = Fields.fncValue(ctl.DataField)
                Next
                secDetail.subFormat()
                If intRow Mod C_RowsPerPage = 0 Then
                    If sbPage IsNot Nothing Then Document.Pages.Add(sbPage.ToString())
                    sbPage = New StringBuilder(secHead.fncText())
                End If
                sbPage.Append(secDetail.fncText())
                intRow += 1
            Loop
            If sbPage IsNot Nothing Then Document.Pages.Add(sbPage.ToString())
        End Sub
    End Class
End Namespace

Namespace DataDynamics.ActiveReports.Document
    ''' <summary>The run's pages as text, printed to a text file named after the printer.</summary>
    Public Class Document
        Public Pages As New List(Of String)
        Public PrinterName As String = ""

        Public ReadOnly Property Text As String
            Get
                Return String.Join(vbFormFeed, Pages)
            End Get
        End Property

        Public Sub Print()
            Dim strDir As String = Path.Combine(Application.StartupPath, "PRINT")
            Directory.CreateDirectory(strDir)
            File.WriteAllText(Path.Combine(strDir, If(PrinterName = "", "default", PrinterName) & "_" & Now.ToString("yyyyMMddHHmmssfff") & ".txt"), Text)
        End Sub
    End Class

    ''' <summary>Shows a document's text.</summary>
    Public Class Viewer
        Inherits System.Windows.Forms.TextBox

        Public Sub New()
            Me.Multiline = True
            Me.ReadOnly = True
            Me.WordWrap = False
            Me.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Me.Font = New Font(FontFamily.GenericMonospace, 10)
        End Sub

        Public WriteOnly Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Set(value As Global.DataDynamics.ActiveReports.Document.Document)
                Me.Lines = value.Text.Replace(vbCr, "").Split(New Char() {ChrW(12), ChrW(10)})
            End Set
        End Property

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Me.Select(0, 0)
        End Sub
    End Class

    Public Class PdfExport
        Public Sub Export(ByVal doc As Document, ByVal strFile As String)
            File.WriteAllText(strFile, doc.Text)
        End Sub
    End Class
End Namespace
