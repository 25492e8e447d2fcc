''' <summary>The main database that the HR system would hold, made for the tray tests.</summary>
Public Class MainDatabase
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes one instance of this class for all TrayTests and disposes it after the last
    ''' test, which drops HR. Every test therefore finds this one KeyCode row.
    ''' </summary>
    Public Sub New()
        Execute("master", "CREATE DATABASE HR")
        Execute("HR", "CREATE TABLE TAM_ConfigProgramTime (KeyCode nvarchar(50))")
        Execute("HR", "INSERT INTO TAM_ConfigProgramTime (KeyCode) VALUES (@value)", "ABC-01")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Execute("master", "DROP DATABASE HR")
    End Sub
End Class

''' <summary>
''' The tray program started with good settings and first activated, as the window
''' manager does; no key is attached.
''' </summary>
Public Class TrayTests
    Implements IClassFixture(Of MainDatabase)
    Implements IDisposable

    Private Const NoKeyFound As String = " ไม่พบตัว Hasp"
    Private form As Form1

    Private Sub Start()
        SaveSettings("sa")
        form = New Form1
        form.Show()
        ' Lets the form handle its pending window messages before it is activated.
        Application.DoEvents()
        Raise(form, "OnActivated")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes a new TrayTests instance for each test, so this disposes only that test's
        ' form.
        form.Dispose()
    End Sub

    Private Function Checks() As Integer
        ' Count of key checks done so far.
        Return form.ListBox1.Items.Cast(Of Object)().Count(Function(item) item.ToString().EndsWith(NoKeyFound))
    End Function

    Private Function StatusRow() As DataRow
        Dim table As DataTable = Query("MicrosoftDataBase", "SELECT * FROM ConFigMicroTime")
        ' The status table must always hold exactly one row.
        Assert.Equal(1, table.Rows.Count)
        Return table.Rows(0)
    End Function

    <Fact>
    Public Sub FirstStartMakesTheStatusTableChecksStartsTheTimerAndHides()
        Try
            Execute("master", "DROP DATABASE MicrosoftDataBase")
        Catch ex As SqlClient.SqlException
        End Try
        Start()
        Assert.Equal(1L, StatusRow()("LoginID"))
        Assert.Equal(1, Checks())
        Assert.True(form.Timer1.Enabled)
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub CheckWithoutAKeyRecordsItAndComesBackIn3Seconds()
        Start()
        ' Stale values that the check must overwrite.
        Execute("MicrosoftDataBase", "UPDATE ConFigMicroTime SET DateTime_ = GETDATE(), DB_Status = @value", "old")
        ' A value other than 3000, so the last assertion shows that ADD_Time set the interval.
        form.Timer1.Interval = 30000
        form.ADD_Time()
        Dim row As DataRow = StatusRow()
        Assert.True(row.IsNull("DateTime_"))
        Assert.Equal({"", "", "HR", Server}, {row("CKUSB"), row("CKKey"), row("DB_Status"), row("Server_Status")})
        Assert.EndsWith(NoKeyFound, form.ListBox1.Items(form.ListBox1.Items.Count - 1).ToString())
        Assert.Equal(3000, form.Timer1.Interval)
    End Sub

    <Fact>
    Public Sub EveryFourthTickRepeatsTheCheck()
        Start()
        For tick As Integer = 1 To 3
            Raise(form.Timer1, "OnTick")
        Next
        ' Three ticks after the first check add none; the fourth makes 2.
        Assert.Equal(1, Checks())
        Raise(form.Timer1, "OnTick")
        Assert.Equal(2, Checks())
    End Sub

    <Fact>
    Public Sub TrayMenuAndHideButtonShowAndHideAndExitCloses()
        Start()
        ' MenuItem2 shows the form; Button2 and MenuItem3 hide it; MenuItem4 closes and disposes
        ' it.
        form.MenuItem2.PerformClick()
        Assert.True(form.Visible)
        Raise(form.Button2, "OnClick")
        Assert.False(form.Visible)
        form.MenuItem2.PerformClick()
        form.MenuItem3.PerformClick()
        Assert.False(form.Visible)
        form.MenuItem4.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub SetServerOpensTheSettingsDialog()
        Start()
        ' Button3 opens frmConfig modally. Answering records its class name and closes it.
        Assert.Equal({"frmConfig"}, Answering(Sub() Raise(form.Button3, "OnClick")))
    End Sub

    <Fact>
    Public Sub ClearDbMakesTheStatusDatabaseAnew()
        Start()
        Assert.Equal("HR", StatusRow()("DB_Status"))
        ' Button1 rebuilds the status database: one row again, LoginID 1 and DB_Status empty.
        Raise(form.Button1, "OnClick")
        Dim row As DataRow = StatusRow()
        Assert.Equal(1L, row("LoginID"))
        Assert.True(row.IsNull("DB_Status"))
    End Sub
End Class
