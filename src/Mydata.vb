''' <summary>
''' Reads query results into a DataSet over the connection string that sqlcon holds when the
''' query runs, on a connection of its own.
''' </summary>
Public Class Mydata

    ''' <summary>
    ''' The database type and the text that the callers pass are not read: every query goes to SQL
    ''' Server over sqlcon.
    ''' </summary>
    Public Sub New(ByVal typeDatabase As Byte, ByVal connectionText As String)
    End Sub

    ''' <summary>
    ''' Fills the table tableName of ds with the rows of sql.
    ''' </summary>
    Public Sub GetDataset(ByVal ds As DataSet, ByVal sql As String, ByVal tableName As String, ByVal withSchema As Boolean)
        Using connection As SqlClient.SqlConnection = connExecute.OpenConnection()
            Using adapter As New SqlClient.SqlDataAdapter(sql, connection)
                adapter.Fill(ds, tableName)
            End Using
        End Using
    End Sub
End Class
