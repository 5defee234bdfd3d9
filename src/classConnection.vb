Imports System.Data.SqlClient

''' <summary>
''' Runs SQL on one database through the shared SQLCMD. Every call sets errflg and errdesc: cleared on
''' success, set with the error's text on failure.
''' </summary>
Public Class classConnection
    Private ReadOnly dataBaseName As String
    Private con As Object

    Public Sub New(ByVal dbName As String)
        dataBaseName = dbName
    End Sub

    ''' <summary>Runs a statement and returns its row count, or -1 on failure. closeCon closes the
    ''' connection afterwards; with a transaction the statement runs on that transaction's connection.</summary>
    Public Function ExecuteQry(ByVal qry As String, ByVal closeCon As Boolean, ByVal trans As SqlTransaction, ByVal timeOut As Integer) As Integer
        Try
            prepare(qry, trans, timeOut)
            ExecuteQry = SQLCMD.ExecuteNonQuery()
            errflg = False
            errdesc = ""
        Catch ex As Exception
            errflg = True
            errdesc = ex.Message
            ExecuteQry = -1
        Finally
            If closeCon AndAlso con IsNot Nothing Then con.Close()
        End Try
    End Function

    ''' <summary>Returns the query's rows, or Nothing on failure. Without a transaction the connection
    ''' is closed afterwards.</summary>
    Public Function GetDataTable(ByVal qry As String, ByVal trans As SqlTransaction) As DataTable
        Try
            prepare(qry, trans, SQLCMD.CommandTimeout)
            GetDataTable = New DataTable
            Call New SqlDataAdapter(SQLCMD).Fill(GetDataTable)
            errflg = False
            errdesc = ""
        Catch ex As Exception
            errflg = True
            errdesc = ex.Message
            GetDataTable = Nothing
        Finally
            If trans Is Nothing AndAlso con IsNot Nothing Then con.Close()
        End Try
    End Function

    Private Sub prepare(ByVal qry As String, ByVal trans As SqlTransaction, ByVal timeOut As Integer)
        If trans IsNot Nothing Then
            con = trans.Connection
        ElseIf con Is Nothing OrElse con.State <> ConnectionState.Open Then
            If Not getConnection(dataBaseName, con) Then Throw New Exception("No connection to the database " & dataBaseName)
        End If
        SQLCMD.Connection = con
        SQLCMD.Transaction = trans
        SQLCMD.CommandText = qry
        SQLCMD.CommandTimeout = timeOut
    End Sub
End Class
