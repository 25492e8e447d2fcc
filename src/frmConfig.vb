' This form edits the database settings under HKLM Software\Tiger\HR. Loading the form fills the
' text boxes and radio buttons from that key. Saving trims the input, stores the password as
' Base64 DPAPI output, and writes the CPerson ODBC entry under HKCU through SetODBC. It then
' restarts the application so the new values are read on the next start. The test button only
' opens a real connection when rd1 is checked, and the radio handlers keep the shared adoConn
' current.
Imports Microsoft.Win32

Public Class frmConfig

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = 100
        Me.Left = 200
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            ' If the key is missing, OpenSubKey gives Nothing, and the empty Catch below leaves
            ' the form blank instead of reporting an error.
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")
            Dim DB As String
            Dim UID As String
            Dim PW As String
            Dim SVName As String
            Dim typeFDB As String
            Dim IP As String
            SVName = regKey.GetValue("ServerName")
            DB = regKey.GetValue("DatabaseName")
            UID = regKey.GetValue("UserID")
            ' This decrypts the Base64 value written in Button1_Click_1, which requires the same
            ' Windows user.
            PW = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(regKey.GetValue("Password")), Nothing, DataProtectionScope.CurrentUser))
            Try
                typeFDB = regKey.GetValue("TypeDatabase")
            Catch ex As Exception
                typeFDB = "2"
            End Try
            Try
                IP = regKey.GetValue("IPAddress")
            Catch ex As Exception
                IP = ""
            End Try
            regKey.Close()

            txtServer.Text = SVName
            txtDataBaseName.Text = DB
            txtUserID.Text = UID
            txtPassword.Text = PW
            XtxtIP.Text = IP
            ' The string is compared with numbers through implicit conversion; any value other
            ' than 1 or 2 leaves both radios unchecked.
            If typeFDB = 1 Then
                rd1.Checked = True
            End If
            If typeFDB = 2 Then
                rd2.Checked = True
            End If
        
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' adoConn must be set before SetODBC is called, because SetODBC chooses its branch from
        ' adoConn.
        If rd2.Checked = True Then
            adoConn = 2
        Else
            adoConn = 1
        End If
        Dim regKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key, or creates it if it is missing, with write access.
        regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Tiger\HR")
        Dim DB As String
        Dim UID As String
        Dim PW As String
        Dim SVName As String
        SVName = Trim(txtServer.Text)
        DB = Trim(txtDataBaseName.Text)
        UID = Trim(txtUserID.Text)
        PW = Trim(txtPassword.Text)
        If rd1.Checked = True Then
            regKey.SetValue("TypeDatabase", "1")
        End If
        If rd2.Checked = True Then
            regKey.SetValue("TypeDatabase", "2")
        End If
        regKey.SetValue("ServerName", SVName)
        regKey.SetValue("DatabaseName", DB)
        regKey.SetValue("UserID", UID)
        ' Only DPAPI output is stored, so the registry never holds the plain password.
        regKey.SetValue("Password", Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(PW), Nothing, DataProtectionScope.CurrentUser)))
        regKey.SetValue("Programmerby", "Example Developer")
        regKey.SetValue("IPAddress", XtxtIP.Text.Trim)
        regKey.Close()
        ' SetODBC branches on adoConn, which is set above from the radios.
        SetODBC(SVName, PW, UID, DB)
        MessageBox.Show("บันทึกเสร็จเรียบร้อย เข้าโปรแกรมใหม่", "การติดตั้งค่า", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        ' Restart launches a new instance, and End stops this one immediately, so nothing after
        ' this line runs.
        Application.Restart()
        End
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' SetODBC writes the DSN named CPerson for the current user. Type 1 stores the SQL Server
    ''' driver from the system folder together with the server and database. Type 2 stores the
    ''' driver DLL from the application folder along with its engine and link settings.
    ''' </summary>
    Sub SetODBC(ByVal TSVName As String, ByVal TPW As String, ByVal TUID As String, ByVal DataBaseN As String)
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\CPerson")
        Dim WinSystemDir As String
        If adoConn = 1 Then
            WinSystemDir = Environment.GetFolderPath(Environment.SpecialFolder.System)
            ' The driver path is written only when rd1 is checked, even though adoConn is already
            ' 1 here.
            If rd1.Checked = True Then
                regKey.SetValue("Driver", WinSystemDir & "\sqlsrv32.dll")
            End If
            regKey.SetValue("Server", TSVName)
            regKey.SetValue("Database", DataBaseN)
            regKey.SetValue("LasetUser", "")
        Else
            '----- Progess balance ------
            regKey.SetValue("AutoStop", "YES")
            regKey.SetValue("Compress", "No")
            regKey.SetValue("Driver", Application.StartupPath & "\dbodbc9.dll")
            regKey.SetValue("EngineName", TSVName)
            regKey.SetValue("DataBaseName", DataBaseN)
            regKey.SetValue("Integrated", "NO")
            regKey.SetValue("PWD", "")
            regKey.SetValue("UID", "")

            '----- Progess balance ------
            If XtxtIP.Text.Trim <> "" Then
                regKey.SetValue("CommLinks", "SharedMemory,TCPIP{host = " & XtxtIP.Text.Trim & "}")
            Else
                regKey.SetValue("CommLinks", "SharedMemory,TCPIP{" & XtxtIP.Text.Trim & "}")
            End If
        End If
        regKey.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try

            If rd1.Checked = True Then
                ' This overwrites the shared sqlcon with untrimmed values and no connect timeout,
                ' unlike the string LoadRegisty builds.
                sqlcon = "server=" & txtServer.Text & ";database=" & txtDataBaseName.Text & ";uid=" & txtUserID.Text & ";pwd=" & txtPassword.Text
                Dim cn As New SqlClient.SqlConnection(sqlcon)
                cn.Open()
                cn.Close()
            ElseIf rd2.Checked Then

            End If

            MessageBox.Show("Connection Success", "Success", MessageBoxButtons.OK, MessageBoxIcon.None)

        Catch ex As Exception
            MessageBox.Show("Connect Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Both radio handlers update adoConn as soon as the selection changes, even if the form is
    ''' closed without saving.
    ''' </summary>
    Private Sub rd2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rd2.CheckedChanged
        adoConn = 2
    End Sub

    Private Sub rd1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rd1.CheckedChanged
        adoConn = 1
    End Sub

End Class
