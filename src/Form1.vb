' Watches for Rockey4ND hardware keys and records the result in the single status row of table
' ConFigMicroTime in database MicrosoftDataBase. Form1_Load loads the company code from
' TAM_ConfigProgramTime while sqlcon still points at the main database. It then points sqlcon at
' MicrosoftDataBase, makes sure the table exists, and writes a first status. Timer1 then calls
' ADD_Time, and ADD_Time uses ck_ to open every attached key and compare the prefix of its stored
' name with the company code. The form hides itself on first activation and is reached from the
' tray menu.
Imports System.Data.SqlClient
Imports System.ComponentModel
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Starts False in Form1_Load so that only the first Activated event hides the window.
    ''' </summary>
    Dim ckonLoad As Boolean
    ''' <summary>
    ''' Counts timer ticks so that ADD_Time runs only on every fourth tick.
    ''' </summary>
    Dim ckTimer As Integer
    ''' <summary>
    ''' Command codes passed as the first argument of each r4nd.Rockey call.
    ''' </summary>
    Const RY_FIND As Integer = 1
    Const RY_FIND_NEXT As Integer = 2
    Const RY_OPEN As Integer = 3
    Const RY_CLOSE As Integer = 4
    Const RY_READ As Integer = 5
    Const RY_WRITE As Integer = 6
    Const RY_RANDOM As Integer = 7
    Const RY_SEED As Integer = 8
    Const RY_WRITE_USERID As Integer = 9
    Const RY_READ_USERID As Integer = 10
    Const RY_SET_MOUDLE As Integer = 11
    Const RY_CHECK_MOUDLE As Integer = 12
    Const RY_WRITE_ARITHMETIC As Integer = 13
    Const RY_CALCULATE1 As Integer = 14
    Const RY_CALCULATE2 As Integer = 15
    Const RY_CALCULATE3 As Integer = 16
    Const RY_DECREASE As Integer = 17

    Dim r4nd As New Rockey4NDClass.Rockey4ND
    ''' <summary>
    ''' Handles of the opened keys: slot 0 comes from RY_FIND and later slots from RY_FIND_NEXT, 33
    ''' slots in all.
    ''' </summary>
    Dim m_HIndex(32) As UInt16
    Dim m_HandleNum As Integer = 0
    ''' <summary>
    ''' Company code before the first "-", set by Loadkey; an empty value makes ck_ reject every
    ''' key.
    ''' </summary>
    Dim keyCompany As String = ""
    Dim keyCompanyUSB As String = ""
    ''' <summary>
    ''' Set to 1 after the first key name is logged, so the name appears only once per run.
    ''' </summary>
    Dim ckLoadone As Integer = 0

    ''' <summary>
    ''' Returns "OK" when at least one key opens and every readable key matches keyCompany, and ""
    ''' otherwise. The same four p values are passed to find and open each key.
    ''' </summary>
    Function ck_() As String
        Dim retVal As UShort
        Dim lp1, lp2 As UInteger
        Dim j As Integer
        Dim DataBuffer(1000) As Byte
        Dim i As Integer
        Dim max_read As Integer = 0
        Dim p1, p2 As UInt16
        p1 = Convert.ToUInt16(&H6C17) : p2 = Convert.ToUInt16(&H6360)
        Dim p3, p4 As UInt16
        Dim KeyName() As String
        p3 = Convert.ToUInt16(&HAF03)
        p4 = Convert.ToUInt16(&H5F5C)
        retVal = r4nd.Rockey(RY_FIND, m_HIndex(0), lp1, lp2, p1, p2, p3, p4, DataBuffer)
        If retVal <> 0 Then
            ck_ = ""
            Exit Function
        End If
        ' Set before the checks below, so a key whose RY_READ fails is only logged and still
        ' leaves "OK".
        ck_ = "OK"

        retVal = r4nd.Rockey(RY_OPEN, m_HIndex(0), lp1, lp2, p1, p2, p3, p4, DataBuffer)
        If retVal <> 0 Then
            ck_ = ""
            Exit Function
        End If

        'call Rockey to find further keys and put their handles into m_HIndex array
        m_HandleNum = 1
        ' Opens keys one after another until RY_FIND_NEXT or RY_OPEN fails, so m_HandleNum ends as
        ' the number of keys opened.
        While retVal = 0
            retVal = r4nd.Rockey(RY_FIND_NEXT, m_HIndex(m_HandleNum), lp1, lp2, p1, p2, p3, p4, DataBuffer)
            If retVal <> 0 Then Exit While
            retVal = r4nd.Rockey(RY_OPEN, m_HIndex(m_HandleNum), lp1, lp2, p1, p2, p3, p4, DataBuffer)
            If retVal <> 0 Then
                Exit While
            End If
            m_HandleNum = m_HandleNum + 1
        End While
        ReDim KeyName(m_HandleNum)

        For j = 0 To m_HandleNum - 1
            ' Asks for 100 bytes from offset 0. After the call, p2 is taken as the byte count to
            ' scan.
            p1 = Convert.ToUInt16(0)
            p2 = Convert.ToUInt16(100)
            retVal = r4nd.Rockey(RY_READ, m_HIndex(j), lp1, lp2, p1, p2, p3, p4, DataBuffer)
            If retVal <> 0 Then
                ListBox1.Items.Add("RY_READ error")
            Else
                max_read = Convert.ToInt32(p2)
                ' Builds the name up to the first zero byte or the end of the range, whichever
                ' comes first.
                For i = 0 To max_read
                    If DataBuffer(i) = 0 Then Exit For
                    KeyName(j) = KeyName(j) & Convert.ToChar(DataBuffer(i))
                Next
                If ckLoadone = 0 Then
                    ListBox1.Items.Add(KeyName(j) & vbCrLf)
                    ckLoadone = 1
                End If
                If keyCompany = "" Then
                    ListBox1.Items.Add("ไม่สามารถโหลด Key จากฐานหลักได้")
                    ck_ = ""
                    Exit Function
                End If
                Try
                    ' Keeps only the part before the first "-", for example "ABC-01" becomes
                    ' "ABC", to compare with keyCompany.
                    keyCompanyUSB = KeyName(j).Trim.Split("-"c)(0)
                Catch ex As Exception
                    keyCompanyUSB = ""
                End Try
                If keyCompanyUSB <> keyCompany Then
                    ListBox1.Items.Add("รหัสบริษัทไม่ตรงกับฐานข้อมูล " & keyCompanyUSB)
                    ck_ = ""
                    Exit Function
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Checks the keys, then writes the result and the server and database names into
    ''' ConFigMicroTime. The UPDATE has no WHERE clause, so it changes every row of the table.
    ''' </summary>
    Sub ADD_Time()
        Dim COd As String
        ckTE()
        adoConn = 1
        Dim cExecute As connExecute
        COd = ck_()
        ' Clears the log once it holds more than 100 entries, so it does not grow without limit.
        If ListBox1.Items.Count > 100 Then ListBox1.Items.Clear()
        If Trim(COd) <> "" Then
            ' A value of "No" only logs a message and returns, with no database write and no
            ' change to the interval.
            If Ck_HasP = "No" Then
                ListBox1.Items.Add(Now & " :พบตัว Hasp  > Stanalond ")
                Return
            End If
            If Ck_HasP = "L" Then ListBox1.Items.Add(Now & " :พบตัว Hasp  > Lan")
            ' With the four-tick count this gives a check every 120 s when a key is found. A check
            ' with no key uses 3000 ms, which gives every 12 s.
            Timer1.Interval = 30000
            Try
                cExecute = New connExecute
                cExecute.BeginTransaction()
                cExecute.sqlStr = " update  ConFigMicroTime  set  CKUSB='" & Ck_HasP & "' , CKKey='" & Ck_HasKey & "' ,DateTime_= GETDATE() ,DB_Status='" & TDBName & "' ,Server_Status='" & TSVName & "'"
                cExecute.cmdConnection()
                cExecute.Transaction()
                cExecute.ExecuteNonQuery()
                cExecute.Commit()
                ListBox1.Items.Add(" :Database Time  ------>  " & Format(Now, "dd/MMM/yyyy HH:mm:ss"))
            Catch ex As Exception
                ListBox1.Items.Add(" :Database Error ")
            End Try
        Else
            ListBox1.Items.Add(Now & " ไม่พบตัว Hasp")
            Timer1.Interval = 3000
            Try
                cExecute = New connExecute
                cExecute.BeginTransaction()
                cExecute.sqlStr = " update  ConFigMicroTime  set  CKUSB='" & Ck_HasP & "' , CKKey='" & Ck_HasKey & "' ,DateTime_=?  ,DB_Status='" & TDBName & "' ,Server_Status='" & TSVName & "'"
                cExecute.cmdConnection()
                ' Passes DBNull.Value for the date placeholder, so the row shows no time when no
                ' key was found.
                cExecute.sqlParameter_Value("@p1", "D", DBNull.Value)
                cExecute.Transaction()
                cExecute.ExecuteNonQuery()
                cExecute.Commit()
            Catch ex As Exception
                ListBox1.Items.Add(" :Database Error")
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Ticks 1 to 3 only raise ckTimer from 0 to 3, and the fourth tick runs ADD_Time and resets
    ''' the count.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If ckTimer < 3 Then
            ckTimer += 1
        Else
            ADD_Time()
            ckTimer = 0
        End If
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Activate()
        Me.Show()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Me.Hide()
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Me.Close()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When LoadRegisty returns True, the config dialog is shown and the program ends, so the
        ' user must start it again.
        If LoadRegisty() Then
            Dim FFrmConfig As New frmConfig
            FFrmConfig.ShowDialog()
            End
        End If
        Loadkey()
        NotifyIcon1.Visible = True
        CkAddDataBase()
        sqlcon = "server=" & TSVName & ";database=MicrosoftDataBase;uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
        CkAddTable()
        Ck_HasP = ""
        Ck_HasKey = ""
        ckonLoad = False
        ADD_Time()
        Timer1.Start()
        ckTimer = 0
    End Sub
    ''' <summary>
    ''' A missing row keeps the old keyCompany, and any error clears it. The `&amp; ""` turns a
    ''' DBNull KeyCode into "".
    ''' </summary>
    Sub Loadkey()
        Try
            sqlcon = "server=" & TSVName & ";database=" & TDBName & ";uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
            Dim Ds As New DataSet
            Dim dataAccess As Mydata
            dataAccess = New Mydata(adoConn, "")
            sqlStr = "SELECT KeyCode FROM  TAM_ConfigProgramTime "
            dataAccess.GetDataset(Ds, sqlStr, "TAM_ConfigProgramTime", False)
            If Ds.Tables("TAM_ConfigProgramTime").Rows.Count > 0 Then
                keyCompany = Ds.Tables("TAM_ConfigProgramTime").Rows(0).Item("KeyCode") & ""
                keyCompany = keyCompany.Trim.Split("-"c)(0)
            End If
            Ds.Dispose()
        Catch ex As Exception
            keyCompany = ""
        End Try
    End Sub
    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If ckonLoad = False Then
            Me.Hide()
            ckonLoad = True
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Does nothing if the SELECT works. If the database cannot be opened, it creates the database
    ''' through master and then points sqlcon back at it. On any failure it then creates the table
    ''' and inserts row LoginID 1, which ADD_Time updates.
    ''' </summary>
    Sub CkAddTable()
        Dim RsUserData As New DataSet
        Dim dataAccess As Mydata
        dataAccess = New Mydata(adoConn, "")
        Try
            sqlStr = "SELECT * FROM  ConFigMicroTime  "
            dataAccess.GetDataset(RsUserData, sqlStr, "ConFigMicroTime", False)
        Catch ex As Exception
            ' Other errors, such as a missing table, skip creating the database and go straight to
            ' creating the table.
            If ex.Message.ToLower.Contains("cannot open database") Then
                ListBox1.Items.Add("หาฐานไม่พบ." & ex.Message)
                Try
                    sqlcon = "server=" & TSVName & ";database=master;uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
                    cExecute = New connExecute
                    cmdsqlStr = "CREATE DATABASE MicrosoftDataBase;"
                    cExecute.sqlStr = cmdsqlStr
                    cExecute.cmdConnection()
                    cExecute.ExecuteNonQuery()
                    sqlcon = "server=" & TSVName & ";database=MicrosoftDataBase;uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"

                Catch ex2 As Exception
                    ListBox1.Items.Add("สร้างฐานไม่ได้." & ex2.Message)
                    Exit Sub
                End Try

            End If
            Try
                cExecute = New connExecute
                cmdsqlStr = "   CREATE TABLE [ConFigMicroTime] ( [LoginID] [numeric](18, 0) NOT NULL ," & _
                "[CKUSB] [nvarchar] (50) COLLATE Thai_CI_AS NULL ," & _
                "[CKKey] [nvarchar] (50) COLLATE Thai_CI_AS NULL ," & _
                "[DateTime_] [datetime] NULL, [DB_Status] [nvarchar] (50) COLLATE Thai_CI_AS NULL, [Server_Status] [nvarchar] (50) COLLATE Thai_CI_AS NULL," & _
                vbTab & "CONSTRAINT [PK_ConFigMicroTime] PRIMARY KEY  CLUSTERED " & _
                "  (" & _
                "[LoginID]" & vbTab & _
                ")  ON [PRIMARY] " & _
                ") ON [PRIMARY]  "
                cExecute.sqlStr = cmdsqlStr
                cExecute.cmdConnection()
                cExecute.ExecuteNonQuery()
            Catch ex2 As Exception
                ListBox1.Items.Add("สร้าง table ไม่ได้." & ex2.Message)
                Exit Sub
            End Try
            Try
                cExecute = New connExecute
                cmdsqlStr = "   insert into [ConFigMicroTime] ( [LoginID] ) values (1)  "
                cExecute.sqlStr = cmdsqlStr
                cExecute.cmdConnection()
                cExecute.ExecuteNonQuery()
            Catch ex2 As Exception
                ' A failed insert is only logged, so the table can stay empty, and ADD_Time's
                ' UPDATE then changes no row.
                ListBox1.Items.Add("insert ไม่ได้." & ex2.Message)
            End Try
        End Try
    End Sub

    Sub CkAddDataBase()
    End Sub
    Sub DropDataBase()
        Try
            ' Any error is ignored, so a failed drop gives no message.
            cExecute = New connExecute
            cmdsqlStr = "Drop DATABASE MicrosoftDataBase;"
            cExecute.sqlStr = cmdsqlStr
            cExecute.cmdConnection()
            cExecute.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Drops MicrosoftDataBase through the main database connection, then rebuilds it. CkAddTable
    ''' sees "cannot open database" and creates the database, the table and row 1 again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        sqlcon = "server=" & TSVName & ";database=" & TDBName & ";uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
        DropDataBase()
        CkAddDataBase()
        sqlcon = "server=" & TSVName & ";database=MicrosoftDataBase;uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
        CkAddTable()
    End Sub

    ''' <summary>
    ''' Only edits the settings; the values already loaded are not read again until the next start.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim FFrmConfig As New frmConfig
        FFrmConfig.ShowDialog()
    End Sub
End Class
