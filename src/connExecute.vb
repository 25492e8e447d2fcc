''' <summary>
''' Runs one statement on the connection string that sqlcon holds when the statement's connection
''' is made, inside a transaction when BeginTransaction comes first. Each '?' of sqlStr stands for
''' the next parameter that sqlParameter_Value adds.
''' </summary>
Public Class connExecute
    Public sqlStr As String
    Private conn As SqlClient.SqlConnection
    Private cmd As SqlClient.SqlCommand
    Private tran As SqlClient.SqlTransaction

    ''' <summary>
    ''' An open connection on sqlcon, outside SqlClient's pool: a pool replays a failed login for
    ''' a while, so the database that CkAddTable has just made could not be opened.
    ''' </summary>
    Friend Shared Function OpenConnection() As SqlClient.SqlConnection
        OpenConnection = New SqlClient.SqlConnection(sqlcon & ";Pooling=false")
        OpenConnection.Open()
    End Function

    Public Sub BeginTransaction()
        conn = OpenConnection()
        tran = conn.BeginTransaction()
    End Sub

    Public Sub cmdConnection()
        If conn Is Nothing Then conn = OpenConnection()
        cmd = New SqlClient.SqlCommand(sqlStr, conn)
    End Sub

    ''' <summary>
    ''' Puts the name in place of the next '?' and adds the value under it; type "D" makes it a
    ''' date.
    ''' </summary>
    Public Sub sqlParameter_Value(ByVal name As String, ByVal type As String, ByVal value As Object)
        Dim mark As Integer = cmd.CommandText.IndexOf("?"c)
        cmd.CommandText = cmd.CommandText.Substring(0, mark) & name & cmd.CommandText.Substring(mark + 1)
        Dim parameter As SqlClient.SqlParameter = cmd.Parameters.AddWithValue(name, value)
        If type = "D" Then parameter.SqlDbType = SqlDbType.DateTime
    End Sub

    Public Sub Transaction()
        cmd.Transaction = tran
    End Sub

    ''' <summary>
    ''' Without a transaction the connection closes after the statement; a failure closes it too,
    ''' which rolls back the transaction.
    ''' </summary>
    Public Sub ExecuteNonQuery()
        Try
            cmd.ExecuteNonQuery()
        Catch
            conn.Close()
            Throw
        End Try
        If tran Is Nothing Then conn.Close()
    End Sub

    Public Sub Commit()
        tran.Commit()
        conn.Close()
    End Sub
End Class
