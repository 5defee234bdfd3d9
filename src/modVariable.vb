' Holds the shared settings that frmMain reads: database name, query, output path, sheet name,
' delimiter and export type, plus errorflg for recording failures. WriteLog appends a timestamped
' entry to a log file named after the assembly in the logs folder under the startup path. For
' errors, it launches showAlert.exe when that file exists. Any failure inside logging is
' swallowed.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.SqlClient
Module modVariable
    Public errflg As Boolean
    Public errdesc, tempSheetName As String
    Public AccountsDLL As Object
    Public SQLCMD As New SqlCommand, STR_MYAPP_PATH As String = My.Application.Info.DirectoryPath
    Public dbname, baseProdName As String
    Public conobj As classConnection
    Public OrgQryStr As String
    Public ExcelfileName As String, ExcelSheetName As String
    Public errorflg As Boolean
    Public delimiter As String 'in CSV case, this is used
    Public ExportType As String 'to determine excel export type: csv, pdf, excel

    Public Sub WriteLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, _
               Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", _
               Optional ByVal stoprun As Boolean = False)

        Try
            Dim appName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
            ' File.Open with Append creates the file but not the logs folder; if the folder is
            ' missing, the exception is swallowed and nothing is logged.
            Dim LogPath As String = Application.StartupPath + "\logs\" + appName + "_log.txt"
            Using errStreamWtr As New StreamWriter(File.Open(LogPath, FileMode.Append, FileAccess.Write))

                Dim str As New System.Text.StringBuilder

                str.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                If isError Then
                    str.AppendLine("Form/Module :" & Formname & vbNewLine & "Procedure/Function : " & methodname)
                End If
                str.AppendLine(Msg)
                str.AppendLine("*********************************************************")
                str.AppendLine()
                errStreamWtr.WriteLine(str.ToString)
            End Using

            If isError = True Then
                If (File.Exists(Application.StartupPath + "\showAlert.exe")) Then
                    ' Inner double quotes become single quotes so the whole message passes to
                    ' showAlert.exe as one quoted argument.
                    Msg = """" & Replace(Msg, """", "'") & """"
                    appName = """" & appName & """"
                    Shell(Application.StartupPath & "\showAlert.exe " & Msg & " " & appName & " 1 1", AppWinStyle.MinimizedFocus)
                End If
            End If


        Catch ex As Exception

        Finally
            ' Being in Finally, stoprun exits the application even when writing the log failed.
            If stoprun = True Then
                Application.Exit()
            End If
        End Try


    End Sub
End Module
