' Stand-in for Infragistics' Excel workbook library (Infragistics.Excel), with only the members
' that SQL_Excel_adapter calls. It reads and writes real .xlsx files through ClosedXML; indexes are
' 0-based, a number or date cell's Value is a Double, an empty cell's Value is Nothing.
Imports ClosedXML.Excel

Namespace Infragistics.Excel
    Public Class Workbook
        Friend ReadOnly Book As XLWorkbook
        Public ReadOnly Property Worksheets As WorksheetCollection

        Public Sub New()
            Me.New(New XLWorkbook)
        End Sub

        Private Sub New(ByVal book As XLWorkbook)
            Me.Book = book
            Worksheets = New WorksheetCollection(Me)
        End Sub

        Public Shared Function Load(ByVal fileName As String) As Workbook
            Return New Workbook(New XLWorkbook(fileName))
        End Function

        ' Through a stream, so that any file name takes the .xlsx format.
        Public Sub Save(ByVal fileName As String)
            Using file As New FileStream(fileName, FileMode.Create)
                Book.SaveAs(file)
            End Using
        End Sub
    End Class

    Public Class WorksheetCollection
        Private ReadOnly owner As Workbook

        Friend Sub New(ByVal owner As Workbook)
            Me.owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Worksheet
            Get
                Dim sheet As IXLWorksheet = Nothing
                If Not owner.Book.TryGetWorksheet(name, sheet) Then Throw New KeyNotFoundException("Key not found: " & name)
                Return New Worksheet(owner, sheet)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
            Get
                Return New Worksheet(owner, owner.Book.Worksheet(index + 1))
            End Get
        End Property

        Friend Function Add(ByVal name As String) As Worksheet
            Return New Worksheet(owner, owner.Book.Worksheets.Add(name))
        End Function
    End Class

    ' Rows of a sheet or cells of a row: any index gives an item, For Each visits those in use.
    Public Class IndexedCollection(Of T)
        Implements IEnumerable(Of T)
        Private ReadOnly itemAt As Func(Of Integer, T)
        Private ReadOnly used As Func(Of IEnumerable(Of T))

        Friend Sub New(ByVal itemAt As Func(Of Integer, T), ByVal used As Func(Of IEnumerable(Of T)))
            Me.itemAt = itemAt
            Me.used = used
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return itemAt(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return used().GetEnumerator()
        End Function

        Private Function GetUntypedEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly sheet As IXLWorksheet
        Public ReadOnly Property Workbook As Workbook
        Public ReadOnly Property Rows As IndexedCollection(Of WorksheetRow)

        Friend Sub New(ByVal book As Workbook, ByVal sheet As IXLWorksheet)
            Workbook = book
            Me.sheet = sheet
            Rows = New IndexedCollection(Of WorksheetRow)(Function(i) New WorksheetRow(sheet.Row(i + 1)),
                                                          Function() sheet.RowsUsed().Select(Function(r) New WorksheetRow(r)))
        End Sub

        Public Property Name As String
            Get
                Return sheet.Name
            End Get
            Set(ByVal value As String)
                sheet.Name = value
            End Set
        End Property
    End Class

    Public Class WorksheetRow
        Public ReadOnly Property Cells As IndexedCollection(Of WorksheetCell)

        Friend Sub New(ByVal row As IXLRow)
            Cells = New IndexedCollection(Of WorksheetCell)(Function(i) New WorksheetCell(row.Cell(i + 1)),
                                                            Function() row.CellsUsed().Select(Function(c) New WorksheetCell(c)))
        End Sub
    End Class

    Public Class WorksheetCellFormat
        Private ReadOnly format As IXLNumberFormat
        ' The codes of the built-in formats 0 to 22 (5 to 8 depend on the locale).
        Private Shared ReadOnly BuiltIn As String() = {"General", "0", "0.00", "#,##0", "#,##0.00", "", "", "", "",
            "0%", "0.00%", "0.00E+00", "# ?/?", "# ??/??", "m/d/yyyy", "d-mmm-yy", "d-mmm", "mmm-yy",
            "h:mm AM/PM", "h:mm:ss AM/PM", "h:mm", "h:mm:ss", "m/d/yyyy h:mm"}

        Friend Sub New(ByVal format As IXLNumberFormat)
            Me.format = format
        End Sub

        ' The number format code; a built-in format has only an id, so its code is looked up.
        Public ReadOnly Property FormatString As String
            Get
                If format.Format <> "" OrElse format.NumberFormatId >= BuiltIn.Length Then Return format.Format
                Return BuiltIn(format.NumberFormatId)
            End Get
        End Property
    End Class

    Public Class WorksheetCell
        Private ReadOnly cell As IXLCell

        Friend Sub New(ByVal cell As IXLCell)
            Me.cell = cell
        End Sub

        Public ReadOnly Property RowIndex As Integer
            Get
                Return cell.Address.RowNumber - 1
            End Get
        End Property

        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return cell.Address.ColumnNumber - 1
            End Get
        End Property

        Public ReadOnly Property CellFormat As WorksheetCellFormat
            Get
                Return New WorksheetCellFormat(cell.Style.NumberFormat)
            End Get
        End Property

        Public Property Value As Object
            Get
                If cell.IsEmpty() Then Return Nothing
                Select Case cell.DataType
                    Case XLDataType.Number
                        Return cell.GetDouble()
                    Case XLDataType.DateTime
                        Return cell.GetDateTime().ToOADate()
                    Case Else
                        Return cell.Value
                End Select
            End Get
            Set(ByVal value As Object)
                cell.SetValue(value)
            End Set
        End Property
    End Class
End Namespace
