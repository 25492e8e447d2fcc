''' <summary>
''' What the tests share: the SQL Server stand-in that tests/run.sh starts, the program's registry
''' settings, clicks, and a watcher that reads and closes each modal form a handler opens.
''' </summary>
Module Fixture
    Public ReadOnly Server As String = "localhost," & Environment.GetEnvironmentVariable("SQLSERVER_PORT")

    ''' <summary>Saves the settings as the dialog's Save does, the password protected for this user.</summary>
    Sub SaveSettings(ByVal password As String)
        ClearSettings()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Tiger\HR")
        key.SetValue("ServerName", Server)
        key.SetValue("DatabaseName", "HR")
        key.SetValue("UserID", "sa")
        key.SetValue("Password", Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(password), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))
        key.SetValue("TypeDatabase", "1")
        key.SetValue("IPAddress", "localhost")
    End Sub

    Sub ClearSettings()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("Software\Tiger\HR", False)
    End Sub

    ''' <summary>
    ''' Runs action, closing each modal form that it opens; returns "caption: message" for a message
    ''' box and the class name for another form.
    ''' </summary>
    Function Answering(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Using watcher As New Timer With {.Interval = 100}
            AddHandler watcher.Tick,
                Sub()
                    For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If Not open.Modal Then Continue For
                        Dim message As FieldInfo = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        seen.Add(If(message Is Nothing, open.GetType().Name, open.Text & ": " & message.GetValue(open)))
                        open.Close()
                    Next
                End Sub
            watcher.Start()
            action()
        End Using
        Return seen
    End Function

    ''' <summary>
    ''' Raises an event of a control or timer through its On method (OnClick, OnActivated, OnTick),
    ''' as a user's click, the window manager or the clock does, shown or not.
    ''' </summary>
    Sub Raise(ByVal control As Component, ByVal onMethod As String)
        control.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Function Connection(ByVal database As String) As String
        Return "server=" & Server & ";database=" & database & ";uid=sa;pwd=sa"
    End Function

    Function Query(ByVal database As String, ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using adapter As New SqlClient.SqlDataAdapter(sql, Connection(database))
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>Runs sql, with value as its parameter @value when one is given.</summary>
    Sub Execute(ByVal database As String, ByVal sql As String, Optional ByVal value As Object = Nothing)
        Using connection As New SqlClient.SqlConnection(Fixture.Connection(database))
            connection.Open()
            Dim command As New SqlClient.SqlCommand(sql, connection)
            If value IsNot Nothing Then command.Parameters.AddWithValue("@value", value)
            command.ExecuteNonQuery()
        End Using
    End Sub
End Module
