' A product's part: it installs itself as the product's installer would, then calls clsSQLExcelAdapter.
' mono Example.exe PRODUCT DATASOURCE DATABASE excel|csv|pdf QUERY FILE SHEET [DELIMITER]
' mono Example.exe PRODUCT DATASOURCE DATABASE import TABLE FILE SHEET
' PRODUCT is RPOS7, RPOS6, NT or DE; DATASOURCE is host,port of the SQL Server.
Imports Microsoft.Win32
Imports System.IO
Imports SQL_Excel_adapter

Public Module Example
    Function Main(ByVal args As String()) As Integer
        InstallProduct(args(0), AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c), args(1))
        Dim adapter As New clsSQLExcelAdapter
        adapter.pBaseProductName = args(0)
        adapter.pdataBaseName = args(2)
        adapter.pExporttype = args(3)
        adapter.pCSVdelimiter = If(args.Length > 7, args(7), ",")
        Dim done As Boolean
        If args(3) = "import" Then
            done = adapter.ExportExceltoSQL(args(4), args(5), args(6))
        Else
            done = adapter.ExportSQLtoExcel(args(4), args(5), args(6))
        End If
        Console.WriteLine(done)
        Return If(done, 0, 1)
    End Function

    ' What the installer leaves: the product folder under HKCU\Software\Evvevo (RPOS6's value is
    ' RPOSPATH), and localdata.ini at folder & "\localdata.ini" with its values encrypted.
    Public Sub InstallProduct(ByVal product As String, ByVal folder As String, ByVal dataSource As String)
        Registry.CurrentUser.CreateSubKey("Software\Evvevo").SetValue(If(product = "RPOS6", "RPOS", product) & "PATH", folder)
        File.WriteAllText(folder & "\localdata.ini", "[LOCAL]" & vbLf & "username=" & Encrypt("sa") & vbLf & "pwassword=" & Encrypt("sa") &
                          vbLf & "datasourcename=" & Encrypt(dataSource) & vbLf & "sqltype=" & Encrypt("sqlserver") & vbLf)
    End Sub

    ' localdata.ini's encoding: each character shifted by one of the key's, as fndecript undoes it.
    Private Function Encrypt(ByVal text As String) As String
        Const key = "ENCRYPTION_KEY"
        Encrypt = ""
        For x = 1 To Len(text)
            Encrypt &= Chr((Asc(Mid(text, x, 1)) + Asc(Mid(key, x Mod Len(key) + 1, 1))) And &HFF)
        Next
    End Function
End Module
