' On load, the form opens a connection with the shared database name, runs the shared query into a
' DataTable, binds it to the grid, and writes the grid to the shared output file as Excel, CSV or
' PDF depending on the shared export type, then closes. Each failure sets errorflg and goes to
' WriteLog instead of being rethrown. The globals in modVariable must be set before the form
' loads.
Imports System.IO
Public Class frmMain
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable
        Try
            Dim lCol, lRow As Integer
            errorflg = False
            conobj = New classConnection(dbname)
            dt = conobj.GetDataTable(OrgQryStr, Nothing)
            ' A null table is turned into an exception so that the catch block logs it and sets
            ' the flag.
            If dt Is Nothing Then Throw New Exception("specified Sql qry is wrong")
            lCol = dt.Columns.Count
            lRow = dt.Rows.Count
            ' ExportCSV reads cell values from the grid's rows, so the grid must be bound before
            ' any export runs.
            UGrid.DataSource = dt

            ' LCase makes the match case-insensitive; any other value exports nothing and leaves
            ' errorflg False.
            Select Case LCase(ExportType)
                Case "excel"
                    ExportExcel()
                Case "csv"
                    ExportCSV(dt, lRow, lCol)
                Case "pdf"
                    ExportPDF()
            End Select

            Me.Close()

        Catch ex As Exception
            errorflg = True
            WriteLog(ex.Message, True, "frmMain", "frmMain_Load")
        Finally
            ' Finally runs on the error path too, so the form closes whether loading and export
            ' succeed or not.
            Me.Close()
        End Try
    End Sub

    Public Sub ExportExcel()
        Try
            UGridExcelExporter.Export(UGrid, ExcelfileName)
        Catch ex As Exception
            errorflg = True
            ' InStr returns 0 when the text is absent; the match turns the locked-file IO message
            ' into a hint that the workbook is open elsewhere.
            If InStr(ex.Message, "because it is being used by another proces") Then
                WriteLog("Specified excel is open. Please verify the same", True, "frmMain", "ExportExcel")
            Else
                WriteLog(ex.Message, True, "frmMain", "ExportExcel")

            End If

        End Try
    End Sub

    Public Sub ExportPDF()
        Try
            ' The PDF goes to ExcelfileName, the same path used by all three formats, so the
            ' caller's path sets the extension.
            UGridDocumentExporter.Export(UGrid, ExcelfileName, Infragistics.Win.UltraWinGrid.DocumentExport.GridExportFileFormat.PDF)
        Catch ex As Exception
            errorflg = True
            WriteLog(ex.Message, True, "frmMain", "ExportPDF")
        End Try
    End Sub

    Public Sub ExportCSV(ByVal dt As DataTable, ByVal rowCount As Integer, ByVal colCount As Integer)
        Dim lineText As String
        Try
            ' False makes the writer overwrite any existing file instead of appending to it.
            Using fileobj As New StreamWriter(ExcelfileName, False)
                lineText = ""
                For lcol As Integer = 0 To colCount - 1
                    lineText = lineText & CsvValue(dt.Columns.Item(lcol).Caption) & delimiter
                Next
                ' Drops the trailing delimiter; with delimiter "," and captions A and B, "A,B,"
                ' becomes "A,B".
                lineText = Mid(lineText, 1, Len(lineText) - Len(delimiter))
                fileobj.WriteLine(lineText)
                For lrow As Integer = 0 To rowCount - 1
                    lineText = ""

                    For lcol As Integer = 0 To colCount - 1
                        ' Row and column counts come from dt, while values come from the grid
                        ' bound to that same table.
                        lineText = lineText & CsvValue(UGrid.Rows(lrow).Cells(lcol).Value.ToString) & delimiter
                    Next
                    lineText = Mid(lineText, 1, Len(lineText) - Len(delimiter))
                    fileobj.WriteLine(lineText)
                Next
            End Using
        Catch ex As Exception
            errorflg = True
            WriteLog(ex.Message, True, "frmMain", "ExportCSV")
        End Try
    End Sub

    ' A value that holds the delimiter, a double quote or a line break is put in double quotes, its own
    ' double quotes doubled, so that it stays one value of its row.
    Private Function CsvValue(ByVal value As String) As String
        ' With delimiter ",", a,b becomes "a,b" and 5"x becomes "5""x"; an empty delimiter skips
        ' only the delimiter test.
        If (delimiter <> "" AndAlso value.Contains(delimiter)) OrElse value.IndexOfAny({""""c, ChrW(13), ChrW(10)}) >= 0 Then
            Return """" & Replace(value, """", """""") & """"
        End If
        Return value
    End Function

    Private Sub UGridExcelExporter_BeginExport(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.BeginExportEventArgs) Handles UGridExcelExporter.BeginExport
        ' Names the first worksheet before rows are written.
        e.CurrentWorksheet.Workbook.Worksheets(0).Name = ExcelSheetName 'naming excelsheet
    End Sub

    Private Sub UGrid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGrid.InitializeLayout
        UGrid.DisplayLayout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center 'Centers the alignment horizontally
        UGrid.DisplayLayout.Override.HeaderAppearance.BackColor = Color.SkyBlue
        With UGrid.DisplayLayout.Appearance.FontData
            .SizeInPoints = 10 ''...font size 10
            .Name = "MS Sans Serif" ''...MS Sans Serif font
        End With
    End Sub

End Class
