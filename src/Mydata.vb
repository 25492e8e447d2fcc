''' <summary>
''' Reads query results into a DataSet over the connection string that sqlcon holds when the
''' query runs.
''' </summary>
Public Class Mydata

    Public Sub New(ByVal typeDatabase As Byte, ByVal connectionText As String)
    End Sub

    ''' <summary>
    ''' Fills the table tableName of ds with the rows of sql.
    ''' </summary>
    Public Sub GetDataset(ByVal ds As DataSet, ByVal sql As String, ByVal tableName As String, ByVal withSchema As Boolean)
        Using adapter As New SqlClient.SqlDataAdapter(sql, sqlcon)
            adapter.Fill(ds, tableName)
        End Using
    End Sub
End Class
