' clsSQLExcelAdapter's jobs as a product calls them, against the SQL Server stand-in that test.sh
' starts at 127.0.0.1 on the port in SQLSERVER_STANDIN_PORT. items.xlsx (the example's) holds
' Name, Qty, Sold: Pen, 3, 2026-01-05 (a date) and Ink's, 2.5, an empty cell.
Imports System.IO
Imports ClosedXML.Excel
Imports Example
Imports SQL_Excel_adapter
Imports Xunit

Public Class AdapterTests
    Private Shared ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "adapter-tests")).FullName
    Private Shared ReadOnly DataSource As String = "127.0.0.1," & Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT")
    Private Shared ReadOnly Items As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "items.xlsx")
    Private Shared ReadOnly LogFile As String = Application.StartupPath & "\logs\SQLExceladapter_log.txt"

    Shared Sub New()
        InstallProduct("RPOS7", Folder, DataSource)
        Adapter().ExportExceltoSQL("items", Items, "Items")
    End Sub

    Private Shared Function Adapter(Optional ByVal exportType As String = "", Optional ByVal product As String = "RPOS7",
                                    Optional ByVal dataBase As String = "tests") As clsSQLExcelAdapter
        Adapter = New clsSQLExcelAdapter
        Adapter.pBaseProductName = product
        Adapter.pdataBaseName = dataBase
        Adapter.pExporttype = exportType
    End Function

    Private Shared Function Query(ByVal sql As String) As DataTable
        Query = New DataTable
        Using fill As New SqlClient.SqlDataAdapter(sql, "User id=sa;password=sa;Initial Catalog=tests;data source=" & DataSource)
            fill.Fill(Query)
        End Using
    End Function

    Private Shared Function Output(ByVal extension As String) As String
        Return Path.Combine(Folder, Guid.NewGuid().ToString() & extension)
    End Function

    Private Shared Function LogLength() As Long
        Return If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
    End Function

    Private Shared Function LogSince(ByVal length As Long) As String
        Using log As New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            log.Position = length
            Return New StreamReader(log).ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub ImportMakesATableOfTheHeaderRowAndReplacesIt()
        ' A failed statement before must not stop the import: every call clears errflg on success.
        Adapter("csv").ExportSQLtoExcel("select Name from missing", Output(".csv"), "Stock")
        Assert.True(Adapter().ExportExceltoSQL("imported", Items, "Items"))
        Assert.True(Adapter().ExportExceltoSQL("imported", Items, "Items"))
        Dim table = Query("select * from imported")
        Assert.Equal({"Name", "Qty", "Sold", "tmp_rowid"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal({"Pen", "3"}, {table.Rows(0)(0), table.Rows(0)(1)})
        Assert.Equal(New Date(2026, 1, 5), CDate(table.Rows(0)("Sold")))
        Assert.Equal({"Ink`s", "2.5", DBNull.Value, 2L}, table.Rows(1).ItemArray)
        ' The table name is one identifier, even with a space in it.
        Assert.True(Adapter().ExportExceltoSQL("stock items", Items, "Items"))
        Assert.Equal(2, Query("select * from [stock items]").Rows.Count)
        ' A sheet with one column only makes a table of that column.
        Dim names = Output(".xlsx")
        Using book As New XLWorkbook
            book.AddWorksheet("Names").Cell("A1").Value = "Name"
            book.Worksheet("Names").Cell("A2").Value = "Pen"
            book.SaveAs(names)
        End Using
        Assert.True(Adapter().ExportExceltoSQL("names", names, "Names"))
        Assert.Equal({"Pen", 1L}, Query("select * from names").Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub ExportsExcelWithTheSheetNamedAsAsked()
        Dim file = Output(".xlsx")
        Assert.True(Adapter("Excel").ExportSQLtoExcel("select Name, tmp_rowid from items", file, "Stock"))
        Dim sheet = New XLWorkbook(file).Worksheet("Stock")
        Assert.Equal({"Name", "tmp_rowid", "Pen", "Ink`s"}, {sheet.Cell("A1").Value, sheet.Cell("B1").Value, sheet.Cell("A2").Value, sheet.Cell("A3").Value})
        Assert.Equal(XLDataType.Number, sheet.Cell("B3").DataType)
        Assert.Equal(2.0, sheet.Cell("B3").GetDouble())
    End Sub

    <Fact>
    Public Sub ExportsCsvWithTheDelimiterBetweenValues()
        Dim file = Output(".csv")
        Dim csv = Adapter("csv")
        csv.pCSVdelimiter = ";"
        Assert.True(csv.ExportSQLtoExcel("select Name, Qty, tmp_rowid from items", file, "Stock"))
        Assert.Equal({"Name;Qty;tmp_rowid", "Pen;3;1", "Ink`s;2.5;2"}, System.IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Public Sub ExportsPdfOfTheHeaderAndRows()
        Dim file = Output(".pdf")
        Assert.True(Adapter("pdf").ExportSQLtoExcel("select Name, Qty from items", file, "Stock"))
        Dim pdftotext = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & file & " -") With {.RedirectStandardOutput = True, .UseShellExecute = False})
        Dim lines = pdftotext.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"Name Qty", "Pen 3", "Ink`s 2.5"}, lines.Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))).Take(3))
    End Sub

    <Fact>
    Public Sub ConnectionSettingsComeFromTheProductsLocaldataIni()
        Dim ntFolder = Directory.CreateDirectory(Path.Combine(Folder, "nt")).FullName
        InstallProduct("NT", ntFolder, "127.0.0.1,1")
        Assert.False(Adapter("csv", "NT").ExportSQLtoExcel("select Name from items", Output(".csv"), "Stock"))
        Assert.True(Adapter("csv", "RPOS7").ExportSQLtoExcel("select Name from items", Output(".csv"), "Stock"))
    End Sub

    <Theory>
    <InlineData("export", "", "select Name from items", "out.csv", "Stock", "Source database Name is not defined")>
    <InlineData("export", "tests", "", "out.csv", "Stock", "SQL Password is not defined")>
    <InlineData("export", "tests", "select Name from items", "", "Stock", "Excel file Name is not defined")>
    <InlineData("export", "tests", "select Name from items", "out.csv", "", "Excel SheetName is empty")>
    <InlineData("export", "tests", "select Name from missing", "out.csv", "Stock", "specified Sql qry is wrong")>
    <InlineData("import", "tests", "imported", "items.xlsx", "Nosheet", "The Nosheet sheet is not available in the excel file")>
    Public Sub ErrorsReturnFalseAndAreLogged(ByVal job As String, ByVal dataBase As String, ByVal queryOrTable As String,
                                            ByVal fileName As String, ByVal sheet As String, ByVal message As String)
        Dim before = LogLength()
        Dim file = If(fileName = "", "", Path.Combine(If(job = "import", AppDomain.CurrentDomain.BaseDirectory, Folder), fileName))
        Dim target = Adapter("csv", dataBase:=dataBase)
        If job = "import" Then
            Assert.False(target.ExportExceltoSQL(queryOrTable, file, sheet))
        Else
            Assert.False(target.ExportSQLtoExcel(queryOrTable, file, sheet))
        End If
        Assert.Contains(message, LogSince(before))
    End Sub
End Class
