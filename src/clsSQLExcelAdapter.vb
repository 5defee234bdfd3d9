Imports Infragistics.Excel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Imports a worksheet into a SQL Server table and starts exports through a dialog, working through
''' a connection object and settings held in shared state. Setting pBaseProductName loads the
''' connection settings, and setting pdataBaseName builds the connection object that
''' convertExceltoSQL sends its queries through, so both should be set before an import.
''' ExportSQLtoExcel stores its arguments in shared fields, shows frmMain modally and reads errorflg
''' once the dialog closes. Failures are logged through WriteLog and returned as False rather than
''' thrown.
''' </summary>
Public Class clsSQLExcelAdapter

    Public Const ClassId As String = ""
    Public Const InterfaceId As String = ""
    Public Const EventsId As String = ""

    Public Property pdataBaseName() As String
        Get
            pdataBaseName = dbname
        End Get
        Set(ByVal value As String)
            dbname = value
            ' A new connection object is created on every assignment, replacing the previous one.
            conobj = New classConnection(dbname)
        End Set
    End Property

    Public Property pBaseProductName() As String

        Get
            pBaseProductName = baseProdName
        End Get
        Set(ByVal value As String)
            ' Only a changed product name reloads the settings through initializeConnectionObject.
            If value <> baseProdName Then
                baseProdName = value
                initializeConnectionObject(baseProdName)
            End If
        End Set
    End Property

    Public Property pCSVdelimiter() As String

        Get
            pCSVdelimiter = delimiter
        End Get
        Set(ByVal value As String)
            delimiter = value
        End Set
    End Property

    Public Property pExporttype() As String

        Get
            pExporttype = ExportType
        End Get
        Set(ByVal value As String)
            ExportType = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub


    Public Function ExportSQLtoExcel(ByVal qryStr As String, ByVal ExcelName As String, ByVal SheetName As String) As Boolean
        Try
            ' Arguments are copied into shared fields before validation, so a rejected call still
            ' leaves them set.
            OrgQryStr = qryStr
            ExcelfileName = ExcelName
            ExcelSheetName = SheetName


            If dbname = "" Then
                Throw New Exception("Source database Name is not defined. Use ""pdataBaseName"" property ")
            End If

            If qryStr = "" Then
                Throw New Exception("SQL Password is not defined. use pSqlPassword property")
            End If

            If ExcelfileName = "" Then
                Throw New Exception("Excel file Name is not defined. Argument is blank")
            End If

            If ExcelSheetName = "" Then
                Throw New Exception("Excel SheetName is empty. use function Argumant is blank")
            End If
            Dim frm As New frmMain
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing

            ' The result depends only on errorflg after the dialog closes; ShowDialog's return
            ' value is not checked.
            If errorflg = True Then
                Return False
            End If

            Return True
        Catch ex As Exception
            WriteLog(ex.Message, True, "clsSQLExcelAdapter", "ExportSQLtoExcel", False)
            Return False
        End Try
    End Function

    Public Function ExportExceltoSQL(ByVal TempTableName As String, ByVal ExcelName As String, ByVal SheetName As String) As Boolean
        Try
            If dbname = "" Then
                Throw New Exception("Source database Name is not defined. Use ""pdataBaseName"" property ")
            End If

            If TempTableName = "" Then
                Throw New Exception("SQL Password is not defined. use pSqlPassword property")
            End If

            If ExcelName = "" Then
                Throw New Exception("Excel file Name is not defined. Argument is blank")
            End If

            If SheetName = "" Then
                Throw New Exception("Excel SheetName is empty. use function Argumant is blank")
            End If

            tempSheetName = SheetName
            Dim wbook As Workbook = Workbook.Load(ExcelName)

            If convertExceltoSQL(wbook.Worksheets(SheetName), TempTableName) = False Then
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Known exception texts are mapped to advice for the user: reading past the end of the
            ' stream is reported as a badly formatted template, and Key not found as the named
            ' sheet being absent.
            If ex.ToString.Contains("Attempted to read past the end of the stream") Then
                WriteLog("System suspects that the excel template is not formatted properly. Please delete / remove empty rows and columns in the sheets and try again.", True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            ElseIf ex.ToString.Contains("Key not found") Then
                WriteLog("The " & SheetName & " sheet is not available in the excel file. Kindly make sure that all sheets are available in the excel file and then proceed.", True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            Else
                WriteLog(ex.Message, True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the table from scratch: finds the used area, drops and recreates the table with one
    ''' varchar(8000) column per sheet column plus tmp_rowid, then inserts rows 1 to maxy, with row
    ''' 0 supplying the column names.
    ''' </summary>
    Public Function convertExceltoSQL(ByVal Wrksht As Worksheet, ByVal tablename As String) As Boolean
        Try
            Dim y As Integer
            Dim x As Integer
            Dim minx, maxx, cellno, miny, maxy As Integer
            Dim ycell As String
            Dim createQry As String
            ' Closing brackets are doubled so the name stays one bracketed identifier, e.g. a]b
            ' becomes [a]]b].
            Dim sqltable As String = "[" & Replace(tablename, "]", "]]") & "]"
            For Each Row As WorksheetRow In Wrksht.Rows
                For Each Cell As WorksheetCell In Row.Cells
                    ' Only non-empty cells widen the maxima; since they start at 0, a sheet whose
                    ' only value is in A1 gives maxx = maxy = 0.
                    If IsDBNull(Cell.Value) = False And Not (Cell.Value Is Nothing) Then
                        miny = Math.Min(miny, Cell.RowIndex)
                        maxy = Math.Max(maxy, Cell.RowIndex)
                        minx = Math.Min(minx, Cell.ColumnIndex)
                        maxx = Math.Max(maxx, Cell.ColumnIndex)
                    End If
                Next
                ' cellno ends as the widest used column over all rows, because maxx only grows.
                cellno = maxx
            Next
            'crate table
            conobj.ExecuteQry(" IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo]." & Replace(sqltable, "'", "''") & "') AND type in (N'U')) DROP TABLE [dbo]." & sqltable, True, Nothing, 30)
            ' The drop above makes a repeated import replace the table; its single quotes are
            ' doubled because the name sits inside N'...'. Any failure flagged in errflg is
            ' rethrown with errdesc.
            If errflg Then
                Throw New Exception(errdesc)
            End If
            createQry = "Create table " & sqltable & " ( "
            If cellno >= 0 Then
                For y = 0 To cellno
                    ' Header cells without a value get a generated name such as Empty_col_2, so
                    ' every column up to cellno is declared.
                    If Wrksht.Rows(0).Cells(y).Value Is Nothing Then
                        ycell = "Empty_col_" & y
                    Else
                        ycell = Wrksht.Rows(0).Cells(y).Value
                    End If
                    createQry = createQry & " [" & Replace(ycell, "]", "]]") & "]  varchar(8000),"
                Next
            End If
            ' Removes the trailing comma left by the loop before tmp_rowid is appended.
            createQry = Mid(createQry, 1, Len(createQry) - 1)
            conobj.ExecuteQry(createQry & ",tmp_rowid int)", True, Nothing, 30)
            If errflg Then
                Throw New Exception(errdesc)
            End If
            'create table end
            For x = 1 To maxy
                Dim insertQry As String
                Dim xDate As Object
                insertQry = " insert into " & sqltable & " values (  "
                For y = 0 To cellno
                    If Wrksht.Rows(x).Cells(y).Value Is Nothing Then
                        insertQry = insertQry & "NULL,"
                    ElseIf InStr(UCase(Wrksht.Rows(x).Cells(y).CellFormat.FormatString), "YY") Then
                        If InStr(Wrksht.Rows(x).Cells(y).Value, "/") <> 0 Or InStr(Wrksht.Rows(x).Cells(y).Value, "-") <> 0 Then
                            xDate = Replace(CStr(Wrksht.Rows(x).Cells(y).Value), "'", "''")
                        Else
                            xDate = DateTime.FromOADate(Wrksht.Rows(x).Cells(y).Value)
                        End If
                        insertQry = insertQry & "'" & xDate & "',"
                    Else
                        ' In other values a single quote becomes a backtick so it cannot end the
                        ' SQL string literal.
                        If InStr(Wrksht.Rows(x).Cells(y).Value.ToString, "&") <> 0 Or InStr(Wrksht.Rows(x).Cells(y).Value.ToString, "'") <> 0 Then
                            insertQry = insertQry & "'" & Replace(Wrksht.Rows(x).Cells(y).Value.ToString, "'", "`") & "',"
                        Else
                            insertQry = insertQry & "'" & Wrksht.Rows(x).Cells(y).Value.ToString & "',"
                        End If
                    End If
                Next
                ' The last value is the worksheet row index, which fills tmp_rowid.
                insertQry = insertQry & x
                conobj.ExecuteQry(insertQry & " )", True, Nothing, 30)
                If errflg Then
                    Throw New Exception(errdesc)
                End If
            Next

            Return True
        Catch ex As Exception
            ' On any failure the error is logged and False is returned.
            convertExceltoSQL = False
            WriteLog(ex.Message, True, "classConnection", "convertExcelToSQL", False)
        End Try
    End Function

End Class
