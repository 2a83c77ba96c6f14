Imports System.Data.OleDb
''' <summary>
''' The program's Access database bmzxdb.MDB beside the executable, reached through OleDb.
''' savedate, editdate, deldate and getable1 call it; ExecuteNonQuery gives a negative count when
''' the statement fails, which those callers test.
''' </summary>
Public Class ClassDB
    Private Shared conn As OleDbConnection

    Private Shared Function connect() As OleDbConnection
        If conn Is Nothing Then
            conn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IO.Path.Combine(Application.StartupPath, "bmzxdb.MDB"))
        End If
        If conn.State <> ConnectionState.Open Then conn.Open()
        Return conn
    End Function

    Public Shared Function GetDataSet(ByVal sql As String) As DataTable
        Dim ds As New DataSet
        Dim da As New OleDbDataAdapter(sql, connect())
        da.Fill(ds, "table")
        Return ds.Tables(0)
    End Function

    Public Shared Function ExecuteNonQuery(ByVal sql As String) As Integer
        Try
            Dim cmd As New OleDbCommand(sql, connect())
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Shared Sub disp()
        If conn IsNot Nothing Then
            conn.Close()
            conn.Dispose()
            conn = Nothing
        End If
    End Sub
End Class
