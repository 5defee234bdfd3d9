' Stand-in for Infragistics' Windows Forms grid (Infragistics.Win, UltraWinGrid) and its Excel and
' document exporters, with only the members that SQL_Excel_adapter calls. The grid binds a
' DataTable; the exporters write a real .xlsx (through ClosedXML) and a real PDF (through PDFsharp).
Imports Infragistics.Excel
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace Infragistics.Win
    Public Enum UIElementBorderStyle
        Solid
        Dotted
    End Enum

    Public Enum DefaultableBoolean
        [False]
    End Enum

    Public Enum GradientStyle
        Vertical
        Horizontal
    End Enum

    Public Enum GradientAlignment
        Element
    End Enum

    Public Enum TextTrimming
        EllipsisCharacter
    End Enum

    Public Enum HAlign
        Left
        Center
    End Enum

    Public Enum HeaderStyle
        WindowsXPCommand
    End Enum

    Public Class FontData
        Public Property Name As String
        Public Property SizeInPoints As Single
    End Class

    Public Class Appearance
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property BorderColor As Color
        Public Property ForeColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlign As HAlign
        Public ReadOnly Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(ByVal value As String)
                TextHAlign = [Enum].Parse(GetType(HAlign), value)
            End Set
        End Property
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid
    Public Enum CellClickAction
        EditAndSelectText
    End Enum

    Public Enum HeaderClickAction
        SortMulti
    End Enum

    Public Enum ScrollBounds
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        Immediate
    End Enum

    Public Enum ViewStyleBand
        OutlookGroupBy
    End Enum

    Public Class GroupByBox
        Public Property Appearance As Appearance
        Public Property BandLabelAppearance As Appearance
        Public Property PromptAppearance As Appearance
        Public Property BorderStyle As UIElementBorderStyle
    End Class

    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As Appearance
        Public Property ActiveRowAppearance As Appearance
        Public Property CardAreaAppearance As Appearance
        Public Property CellAppearance As Appearance
        Public Property GroupByRowAppearance As Appearance
        Public Property HeaderAppearance As New Appearance
        Public Property RowAppearance As Appearance
        Public Property TemplateAddRowAppearance As Appearance
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowSelectors As DefaultableBoolean
    End Class

    Public Class UltraGridLayout
        Public Property Appearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public ReadOnly Property Override As New UltraGridOverride
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property ViewStyleBand As ViewStyleBand
    End Class

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
    End Class

    Public Class UltraGridCell
        Public Property Value As Object
    End Class

    Public Class UltraGridRow
        Public ReadOnly Property Cells As New List(Of UltraGridCell)
    End Class

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Public Event InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        Public ReadOnly Property DisplayLayout As New UltraGridLayout
        Public ReadOnly Property Rows As New List(Of UltraGridRow)
        Private ReadOnly captions As New List(Of String)
        Private source As Object

        ' Binds a DataTable: a caption per column, a row of cells per data row.
        Public Property DataSource As Object
            Get
                Return source
            End Get
            Set(ByVal value As Object)
                source = value
                captions.Clear()
                Rows.Clear()
                Dim table As DataTable = value
                For Each column As DataColumn In table.Columns
                    captions.Add(column.Caption)
                Next
                For Each dataRow As DataRow In table.Rows
                    Dim row As New UltraGridRow
                    row.Cells.AddRange(dataRow.ItemArray.Select(Function(v) New UltraGridCell With {.Value = v}))
                    Rows.Add(row)
                Next
                RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs)
            End Set
        End Property

        ' What an exporter writes: the header of captions, then each row's values.
        Friend Iterator Function Lines() As IEnumerable(Of Object())
            Yield captions.ToArray()
            For Each row In Rows
                Yield row.Cells.Select(Function(c) c.Value).ToArray()
            Next
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid.ExcelExport
    Public Class BeginExportEventArgs
        Inherits EventArgs
        Public ReadOnly Property CurrentWorksheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet)
            CurrentWorksheet = sheet
        End Sub
    End Class

    Public Class UltraGridExcelExporter
        Inherits Component
        Public Event BeginExport(ByVal sender As Object, ByVal e As BeginExportEventArgs)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub Export(ByVal grid As UltraGrid, ByVal fileName As String)
            Dim book As New Workbook
            Dim sheet = book.Worksheets.Add("Sheet1")
            RaiseEvent BeginExport(Me, New BeginExportEventArgs(sheet))
            Dim r = 0
            For Each line In grid.Lines()
                For c = 0 To line.Length - 1
                    If Not IsDBNull(line(c)) Then sheet.Rows(r).Cells(c).Value = line(c)
                Next
                r += 1
            Next
            book.Save(fileName)
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid.DocumentExport
    Public Enum GridExportFileFormat
        PDF
    End Enum

    Public Class UltraGridDocumentExporter
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ' Writes the header and rows as a table of text, as many pages as it takes.
        Public Sub Export(ByVal grid As UltraGrid, ByVal fileName As String, ByVal format As GridExportFileFormat)
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New DejaVuFonts
            Dim document As New PdfDocument
            Dim font As New XFont("DejaVu Sans", 9)
            Dim gfx As XGraphics = Nothing
            Dim y As Double
            For Each line In grid.Lines()
                If gfx Is Nothing OrElse y > gfx.PageSize.Height - 40 Then
                    gfx = XGraphics.FromPdfPage(document.AddPage())
                    y = 40
                End If
                Dim width = (gfx.PageSize.Width - 80) / line.Length
                For c = 0 To line.Length - 1
                    gfx.DrawString(Convert.ToString(line(c)), font, XBrushes.Black, 40 + c * width, y)
                Next
                y += 14
            Next
            document.Save(fileName)
        End Sub
    End Class

    ' PDFsharp finds no fonts on Linux by itself: every family is drawn with the machine's DejaVu Sans.
    Friend Class DejaVuFonts
        Implements IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("DejaVuSans")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf")
        End Function
    End Class
End Namespace
