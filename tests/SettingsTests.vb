<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The start without working settings, and the settings dialog.</summary>
Public Class SettingsTests
    ''' <summary>
    ''' Expected entry from Answering, in its "caption: message" form, for the message box that
    ''' LoadRegisty shows.
    ''' </summary>
    Private Const CheckDatabaseFirst As String = "Error: ตรวจสอบการติดต่อฐานข้อมูลก่อน"

    <Fact>
    Public Sub LoadRegistyFailsWithoutSettingsAndWhenTheServerRefusesOrIsOffline()
        ' With no registry key at all, LoadRegisty shows that message once and returns True, which
        ' this test reads as failure.
        ClearSettings()
        Dim failed As Boolean
        Assert.Equal({CheckDatabaseFirst}, Answering(Sub() failed = LoadRegisty()))
        Assert.True(failed)

        SaveSettings("wrong")
        Assert.Equal({CheckDatabaseFirst}, Answering(Sub() failed = LoadRegisty()))
        Assert.True(failed)

        Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Tiger\HR", True).SetValue("ServerName", "localhost,1")
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Assert.Equal({CheckDatabaseFirst}, Answering(Sub() failed = LoadRegisty()))
        Assert.True(failed)
        Assert.InRange(clock.Elapsed.TotalSeconds, 0, 30)
    End Sub

    <Fact>
    Public Sub DialogOpensWithTheSavedSettings()
        SaveSettings("sa")
        Using dialog As New frmConfig
            dialog.Show()
            ' The password box shows "sa", so the dialog reverses the per-user protection that
            ' SaveSettings applied.
            Assert.Equal({Server, "HR", "sa", "sa", "localhost"}, {dialog.txtServer.Text, dialog.txtDataBaseName.Text, dialog.txtUserID.Text, dialog.txtPassword.Text, dialog.XtxtIP.Text})
            ' TypeDatabase "1" selects rd1.
            Assert.True(dialog.rd1.Checked)
            Assert.False(dialog.rd2.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectsOnlyForSql()
        Using dialog As New frmConfig
            dialog.txtServer.Text = "localhost,1"
            dialog.txtDataBaseName.Text = "master"
            dialog.txtUserID.Text = "sa"
            dialog.txtPassword.Text = "sa"
            ' In a new dialog neither kind is chosen, and Test reports success even against port
            ' 1.
            Assert.Equal({"Success: Connection Success"}, Answering(Sub() Raise(dialog.Button3, "OnClick")))

            dialog.rd1.Checked = True
            ' Once rd1 (SQL) is chosen, the same unreachable server fails.
            Assert.Equal({"Error: Connect Fail"}, Answering(Sub() Raise(dialog.Button3, "OnClick")))

            dialog.txtServer.Text = Server
            Assert.Equal({"Success: Connection Success"}, Answering(Sub() Raise(dialog.Button3, "OnClick")))

            dialog.txtPassword.Text = "wrong"
            Assert.Equal({"Error: Connect Fail"}, Answering(Sub() Raise(dialog.Button3, "OnClick")))
        End Using
    End Sub

    <Fact>
    Public Sub SetOdbcWritesTheDsnForSqlAndForProgress()
        Using dialog As New frmConfig
            Dim dsn As Func(Of String, Object) = Function(name) Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\CPerson").GetValue(name)
            dialog.rd1.Checked = True
            dialog.SetODBC("sqlhost ", "pw", "user", "HR ")
            Assert.EndsWith("\sqlsrv32.dll", dsn("Driver"))
            ' Server and database go into the DSN exactly as passed, trailing spaces kept.
            Assert.Equal({"sqlhost ", "HR "}, {dsn("Server"), dsn("Database")})

            dialog.rd2.Checked = True
            dialog.XtxtIP.Text = " localhost "
            dialog.SetODBC("engine", "pw", "user", "Balance")
            ' With rd2 the IP box is trimmed into CommLinks.
            Assert.Equal({"engine", "Balance", "SharedMemory,TCPIP{host = localhost}"}, {dsn("EngineName"), dsn("DataBaseName"), dsn("CommLinks")})
        End Using
    End Sub

    <Fact>
    Public Sub CloseClosesTheDialog()
        Dim dialog As New frmConfig
        dialog.Show()
        Raise(dialog.Button2, "OnClick")
        Assert.True(dialog.IsDisposed)
    End Sub
End Class
