Imports System.Reflection
''' <summary>
''' Provides a reversible character-shift cipher keyed by a password, and a shared error logger.
''' fnencrypt adds the code of a key character to each text character and fndecript subtracts it,
''' both keeping the low eight bits, so the same key restores the text. common_connection decrypts
''' its stored settings with fndecript's default key and reports connection failures through
''' WriteErrorLog.
''' </summary>
Module ModEncrypt
    Public hKey As System.Int64
    Public Const MSGERR_ERROR As Integer = 1
    Public Const KEY_ALL_ACCESS As Integer = 63
    Public Const REG_DWORD As Int64 = 4
    Public strname As String
    Public cmdvalue, cmdpatch

    Public dbvalue As Integer
    Public patchvalue As Integer ' version 3.26
    Public Clssublic As Object



    ''' <summary>
    ''' An empty key returns the text unchanged, and negative differences wrap through And &amp;HFF.
    ''' </summary>
    Public Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "ENCRYPTION_KEY")
        Dim w, x, b As Integer
        Dim temptext As String = ""
        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For x = 1 To Len(strtext)
                w = Asc(Mid(strtext, x, 1))
                ' Key characters start from the second one: with key AB, x=1 picks 1 Mod 2 + 1 = 2
                ' (B) and x=2 picks 1 (A); fnencrypt uses the same indexing, so the two stay in
                ' step.
                b = Asc(Mid(strpwd, x Mod Len(strpwd) + 1, 1))
                w = w - b
                temptext &= ChrW(w And &HFF)
            Next x
        Else
            temptext = strtext
        End If
        fndecript = temptext
    End Function

    Public Function fnencrypt(ByVal strtext As String, ByVal strpwd As String)
        Dim w, x, b As Integer
        Dim temptext As String = ""
        If Len(strpwd) = 0 Then strpwd = "ENCRYPTION_KEY"

        strpwd = UCase(strpwd)
        If Len(strpwd) Then
            For x = 1 To Len(strtext)
                w = Asc(Mid(strtext, x, 1))
                b = Asc(Mid(strpwd, x Mod Len(strpwd) + 1, 1))
                ' Sums above 255 wrap: 200 + 100 = 300 And &HFF = 44, and decrypting gives 44 -
                ' 100 = -56 And &HFF = 200.
                w = w + b
                temptext &= Chr(w And &HFF).ToString
            Next x
        Else
            temptext = strtext
        End If
        fnencrypt = temptext
    End Function

    Public Sub WriteErrorLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", Optional ByVal stoprun As Boolean = False)
        Try
            Dim appName As String
            appName = Assembly.GetExecutingAssembly.GetName.Name
            ' Entries are appended to logs\<assembly name>_log.txt under the startup folder; the
            ' folder is created first because File.Open does not create missing directories.
            Dim LogPath As String = Application.StartupPath & "\logs\" & appName & "_log.txt"
            Dim logFile As System.IO.FileInfo = New System.IO.FileInfo(LogPath)
            logFile.Directory.Create()
            logFile = Nothing
            Using objWriter As New System.IO.StreamWriter(System.IO.File.Open(LogPath, IO.FileMode.Append, IO.FileAccess.Write))
                Dim sbstring As New System.Text.StringBuilder
                sbstring.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                If isError Then sbstring.AppendLine("Form/Module :" & Formname & vbNewLine & "Procedure/Function : " & methodname)
                sbstring.AppendLine(Msg)
                sbstring.AppendLine("*********************************************************")
                sbstring.AppendLine()
                objWriter.WriteLine(sbstring.ToString)
            End Using
            If isError Then
                If IO.File.Exists(Application.StartupPath & "\showAlert.exe") Then
                    ' Inner double quotes become single quotes so the message stays one quoted
                    ' argument for the alert program.
                    Msg = """" & Replace(Msg, """", "'") & """"
                    appName = """" & appName & """"
                    Shell(Application.StartupPath & "\showAlert.exe " & Msg & " " & appName & " 1 1")
                End If
            End If
            Return
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & Msg)
        End Try

    End Sub
End Module
