Imports Microsoft.Win32
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Keeps the database connection settings in private module state and builds connections from them.
''' initializeConnectionObject picks the settings ini file, either in the application folder or in a
''' per-product folder read from the current user's registry, and decrypts the stored values with
''' fndecript. It must succeed before getConnection or getConnectionString are used, since both read
''' these fields. getLocalData and setLocalData read and write raw values in the same ini file
''' through the kernel32 profile-string functions.
''' </summary>
Module common_connection
    Private iniPath As String
    Private sql_username As String
    Private sql_password As String
    Private sql_datasource_name As String
    Private sql_type As String
    Private installation_type As String
    Private connection_string As String
    Private Client_datasource_name As String
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" Alias _
  "GetPrivateProfileString" _
  (ByVal lpAppName As String, _
  ByVal lpKeyName As String, _
  ByVal lpDefault As String, _
  ByVal lpReturnedString As StringBuilder, _
  ByVal nSize As Integer, _
  ByVal lpFileName As String) As Integer
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias _
  "WritePrivateProfileStringW" _
  (ByVal lpApplicationName As String, _
  ByVal lpKeyName As String, _
  ByVal lpString As String, _
  ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Opens a connection into con: an OleDbConnection with Windows authentication for the localdb
    ''' type, otherwise a SqlConnection with the stored user and password, where offline picks the
    ''' client data source instead of the server one.
    ''' </summary>
    Public Function getConnection(ByVal dbName As String, ByRef con As Object, Optional ByVal offline As Boolean = False) As Boolean
        Dim dsName As String
        Try
            If offline = True Then
                dsName = Client_datasource_name
            Else
                dsName = sql_datasource_name
            End If
            con = Nothing
            ' If the settings were never loaded, sql_type is Nothing and this call throws, so the
            ' error is logged and False is returned.
            If sql_type.ToLower = "localdb" Then
                con = New OleDbConnection
                con.connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Initial Catalog=" & dbName & ";Integrated Security=SSPI"
            Else
                con = New SqlConnection
                con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & dsName & ""
            End If
            If con IsNot Nothing Then
                con.open()
            End If
            getConnection = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "common_connection", "getConnection", True)
            getConnection = False
        End Try
    End Function

    ''' <summary>
    ''' env picks the format after trimming and uppercasing: VB.NET gives a SqlClient string, VB
    ''' (the default) an OLE DB provider string, and any other value returns the text below instead
    ''' of an empty string.
    ''' </summary>
    Public Function getConnectionString(ByVal DB_name As String, Optional ByVal env As String = "VB") As String
        Dim rString As String
        Try
            If Trim(UCase(env)) = "VB.NET" Then
                rString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & sql_datasource_name & ""
            ElseIf Trim(UCase(env)) = "VB" Then
                If LCase(sql_type) = "localdb" Then
                    rString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name
                Else
                    rString = "Provider=sqloledb.1;Persist Security Info=true; User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & DB_name & ";data source=" & sql_datasource_name & ""
                End If
            Else
                rString = "environment variable is not valid"
            End If

            getConnectionString = rString
        Catch ex As Exception
            MsgBox(ex.Message)
            getConnectionString = ""
        End Try
    End Function

    Public Function initializeConnectionObject(Optional ByVal pname As String = "") As Boolean
        Dim subkey As RegistryKey = Nothing
        ' A blank product name uses localdata.ini in the application folder; each recognized name
        ' reads its folder from a registry value under the current user.
        If pname = "" Then
            'for test
            iniPath = My.Application.Info.DirectoryPath & "\localdata.ini"
            'end of test
        Else
            'Get the Key reference.
            If Trim(UCase(pname)) = "RPOS7" Then
                subkey = Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If subkey IsNot Nothing Then
                    iniPath = subkey.GetValue("RPOS7PATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "RPOS6" Then
                subkey = Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If subkey IsNot Nothing Then
                    iniPath = subkey.GetValue("RPOSPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "NT" Then
                subkey = Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If subkey IsNot Nothing Then
                    iniPath = subkey.GetValue("NTPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "DE" Then
                subkey = Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If subkey IsNot Nothing Then
                    iniPath = subkey.GetValue("DEPATH") & "\localdata.ini"
                End If
            End If
            ' An unrecognized name or a missing registry key leaves iniPath as it was, so an
            ' earlier path or Nothing decides the existence check below.
            If subkey IsNot Nothing Then subkey.Close()
        End If

        If File.Exists(iniPath) Then
            ' Each value is decrypted with fndecript's default key, so the file must hold text
            ' encrypted with that same key.
            sql_username = fndecript(readIniValue(iniPath, "LOCAL", "username"))
            sql_password = fndecript(readIniValue(iniPath, "LOCAL", "password"))
            sql_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "datasourcename"))
            sql_type = fndecript(readIniValue(iniPath, "LOCAL", "sqltype"))
            installation_type = fndecript(readIniValue(iniPath, "LOCAL", "instype"))
            Client_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "clientdatasourcename"))
            Return True
        Else
            MsgBox("Product license information not available!")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Values come back as stored, without decryption, and iniPath must already be set.
    ''' </summary>
    Public Function getLocalData(ByVal key As String, Optional ByVal section As String = "LOCAL") As Object
        Dim strValue As String
        Try
            strValue = readIniValue(iniPath, section, key)
            getLocalData = strValue
        Catch ex As Exception
            MsgBox(ex.Message)
            getLocalData = Nothing
        End Try
    End Function

    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String

        Dim intCharCount As Integer
        ' A missing key yields the empty default, and a value is limited to what fits in the
        ' 255-character buffer.
        Dim stBuff As New StringBuilder(255)
        stBuff.Append(Space(255))
        intCharCount = stBuff.Capacity
        ' A request for the key PASSWORD, in any case, reads the ini key pwassword.
        If key.ToUpper = "PASSWORD" Then
            key = ("pwassword")
        End If
        GetPrivateProfileString(section, key, "", stBuff, intCharCount, iniPath)
        readIniValue = Trim(Left$(stBuff.ToString, intCharCount))

    End Function

    Public Function setLocalData(ByVal key As String, ByVal value As String, Optional ByVal section As String = "LOCAL") As Boolean
        ' Writes the value unencrypted and returns True when the API reports success with a
        ' nonzero result.
        setLocalData = WritePrivateProfileString(section, key, (value), iniPath) <> 0
    End Function

    ''' <summary>
    ''' Changes only the server data source; offline connections keep the client data source.
    ''' </summary>
    Public Sub OverrideDatasourceName(ByVal insname As String)
        sql_datasource_name = insname
    End Sub
End Module
