' Wraps one SqlConnection that all three methods share: connect must return True before Run is
' called, Run returns a reader over that open connection, and Disconnect closes it.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

Public Class clsDatos
    'Variables
    Private sqlConn As New SqlConnection
    Public Function Run(ByVal strSQL As String) As SqlDataReader

        Dim sqlCmd As SqlCommand
        sqlCmd = sqlConn.CreateCommand
        sqlCmd.CommandText = strSQL
        ' The reader stays tied to sqlConn, so it must be fully read before Disconnect closes the
        ' connection.
        Run = sqlCmd.ExecuteReader()

    End Function
    Public Function connect(ByVal strconn As String) As Boolean
        'Assign the string connecting to the connection object and then attempt to open it
        sqlConn.ConnectionString = strconn
        Try
            sqlConn.Open()
            connect = True
        Catch Ex As System.Exception
            MsgBox(Err.Description & vbNewLine & Err.LastDllError & vbNewLine & strconn)
            connect = False
        End Try
    End Function
    Public Sub Disconnect()
        sqlConn.Close()

    End Sub

End Class
