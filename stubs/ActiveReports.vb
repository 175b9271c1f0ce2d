' A stand-in for the GrapeCity ActiveReports renderer (called members only): text pages, PDF through PDFsharp, spool-file printer.
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace GrapeCity.ActiveReports
    ' Page metrics in points: A4, margin, column width (half of the 10 pt monospaced font), line height.
    Friend Module Txt
        Public Const PW = 595, PH = 842, M = 30, CW = 5, LH = 14
        Function Wid(s As String) As Integer
            Return s.Sum(Function(c) If(AscW(c) > 255 AndAlso (AscW(c) < &HFF61 OrElse AscW(c) > &HFF9F), 2, 1))
        End Function
    End Module

    Public Class Field
        Public X, Y, W As Integer, DataField, Text, OutputFormat As String, Summary As Boolean
        Public Visible As Boolean = True
    End Class

    Public Class Section
        Public DataField As String
        Public ReadOnly Controls As New List(Of Field)
        Public Event Format(row As DataRow)

        Public Function Add(y As Integer, x As Integer, fld As String, Optional fmt As String = Nothing, Optional w As Integer = 0, Optional sum As Boolean = False) As Field
            Add = New Field With {.Y = y, .X = x, .DataField = fld, .OutputFormat = fmt, .W = w, .Summary = sum}
            Controls.Add(Add)
        End Function

        Public Function Lbl(y As Integer, x As Integer, t As String) As Field
            Lbl = Add(y, x, Nothing) : Lbl.Text = t
        End Function

        ' Renders the section at line y of page p; returns its height in lines.
        Friend Function Render(p As Page, y As Integer, row As DataRow, rows As List(Of DataRow)) As Integer
            RaiseEvent Format(row)
            Dim h = 0
            For Each f In Controls
                h = Math.Max(h, f.Y + 1)
                If Not f.Visible Then Continue For
                Dim v As Object = f.Text
                If f.DataField <> "" Then v = If(f.Summary, rows.Sum(Function(r) If(IsDBNull(r(f.DataField)), 0D, CDec(r(f.DataField)))), row(f.DataField))
                Dim s As String = If(IsDBNull(v), "", If(f.OutputFormat Is Nothing, CStr(v), Strings.Format(v, f.OutputFormat)))
                If s = "" Then Continue For
                If f.W > 0 Then
                    Do While Wid(s) > f.W : s = s.Remove(s.Length - 1) : Loop
                    If f.OutputFormat IsNot Nothing Then s = Space(f.W - Wid(s)) & s
                End If
                p.Add((f.X, y + f.Y, s))
            Next
            Return h
        End Function
    End Class

    ' A page: text items at (column, line).
    Public Class Page : Inherits List(Of (X As Integer, Y As Integer, T As String))
        Public Function Lines() As String()
            Dim a(Me.Max(Function(t) t.Y)) As String
            For Each t In OrderBy(Function(q) q.X)
                a(t.Y) &= Space(Math.Max(0, t.X - Wid(a(t.Y) & ""))) & t.T
            Next
            Return a
        End Function
    End Class

    Public Class DocPrinter
        Public PrinterName As String = ""
    End Class

    Public Class SectionDocument
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Printer As New DocPrinter
    End Class

    Public Class SectionReport
        Public ReadOnly PageHeader As New Section, GroupHeader As New Section, Detail As New Section, GroupFooter As New Section
        Public ReadOnly Document As New SectionDocument
        Public DataSource As Object
        ''' <summary>
        ''' Pages here break every RowsPerPage detail rows; ActiveReports breaks pages by section
        ''' heights against the paper size.
        ''' </summary>
        Public RowsPerPage As Integer = 40

        ' Rows in order; a change of the GroupHeader.DataField columns starts a new slip on a new page.
        Public Sub Run(Optional syncDocument As Boolean = False)
            Document.Pages.Clear()
            Dim rows = CType(DataSource, DataTable).Rows.Cast(Of DataRow).ToList(), i = 0
            Do While i < rows.Count
                Dim k = Key(rows(i)), g As New List(Of DataRow), p As Page = Nothing, y = 0
                Do While i < rows.Count AndAlso Key(rows(i)) = k : g.Add(rows(i)) : i += 1 : Loop
                For n = 0 To g.Count - 1
                    If n Mod RowsPerPage = 0 Then
                        p = New Page : Document.Pages.Add(p)
                        y = PageHeader.Render(p, 0, g(0), g)
                        y += GroupHeader.Render(p, y, g(0), g)
                    End If
                    y += Detail.Render(p, y, g(n), g)
                Next
                GroupFooter.Render(p, y, g(0), g)
            Loop
        End Sub

        Private Function Key(r As DataRow) As String
            Return String.Join(",", GroupHeader.DataField.Split(","c).Select(Function(c) r(c).ToString()))
        End Function
    End Class

    Public NotInheritable Class PrintExtension
        ' The printer is a text device: pages are appended to spool\<printer>.txt, each ended by a form feed line.
        Public Shared Sub Print(doc As SectionDocument, showPrintDialog As Boolean, showProgress As Boolean, usePrintingThread As Boolean)
            ' Appends the pages as text to spool\<printer>.txt and ignores showPrintDialog,
            ' showProgress and usePrintingThread; ActiveReports sends the document to the printer
            ' and shows a print dialog when showPrintDialog is True.
            Dim d = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "spool")
            Directory.CreateDirectory(d)
            Dim n = If(doc.Printer.PrinterName = "", "printer", System.Text.RegularExpressions.Regex.Replace(doc.Printer.PrinterName, "[\\/:*?""<>|]", "_"))
            Dim l As New List(Of String)
            For Each p In doc.Pages : l.AddRange(p.Lines()) : l.Add(ChrW(12)) : Next
            File.AppendAllLines(Path.Combine(d, n & ".txt"), l)
        End Sub
    End Class
End Namespace

Namespace GrapeCity.ActiveReports.Export.Pdf.Section
    <Flags> Public Enum PdfPermissions
        None = 0
        AllowPrint = 1
        AllowModifyContents = 2
        AllowCopy = 4
        AllowModifyAnnotations = 8
        AllowFillIn = 16
        AllowAccessibleReaders = 32
        AllowAssembly = 64
    End Enum

    Public Class PdfSecurity
        Public Permissions As PdfPermissions
    End Class

    Public Class PdfExport
        Public ReadOnly Security As New PdfSecurity

        Shared Sub New()
            GlobalFontSettings.FontResolver = New IpaGothic
        End Sub

        Public Sub Export(doc As SectionDocument, filePath As String)
            Dim pdf As New PdfDocument, f As New XFont("IPAGothic", 10)
            For Each p In doc.Pages
                Dim pg = pdf.AddPage()
                pg.Size = PdfSharp.PageSize.A4
                Using g = XGraphics.FromPdfPage(pg)
                    For Each t In p : g.DrawString(t.T, f, XBrushes.Black, M + t.X * CW, M + t.Y * LH, XStringFormats.TopLeft) : Next
                End Using
            Next
            pdf.Save(filePath)
        End Sub
    End Class

    ' Every face is IPA Gothic (monospaced, Japanese), as Debian's fonts-ipafont-gothic installs it.
    Friend Class IpaGothic : Implements IFontResolver
        Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("ipag")
        End Function
        Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes("/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf")
        End Function
    End Class
End Namespace

Namespace GrapeCity.ActiveReports.Viewer.Win
    ' Shows the document's pages as white sheets stacked vertically.
    Public Class Viewer : Inherits Panel
        Public Document As SectionDocument

        Sub New()
            AutoScroll = True : DoubleBuffered = True : BackColor = Color.Gray
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Document Is Nothing Then Return
            Dim gr = e.Graphics, k = gr.DpiX / 72, n = Document.Pages.Count
            Dim sz As New Size(CInt((PW + 20) * k), CInt((PH + 10) * n * k + 10))
            If AutoScrollMinSize <> sz Then AutoScrollMinSize = sz
            gr.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            gr.ScaleTransform(k, k)
            Using f As New Font("IPAGothic", 10, GraphicsUnit.Pixel)
                For i = 0 To n - 1
                    Dim top = 10 + i * (PH + 10)
                    gr.FillRectangle(Brushes.White, 10, top, PW, PH)
                    For Each t In Document.Pages(i) : gr.DrawString(t.T, f, Brushes.Black, 10 + M + t.X * CW, top + M + t.Y * LH) : Next
                Next
            End Using
        End Sub
    End Class
End Namespace
