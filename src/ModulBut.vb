''' <summary>
''' LoadRegisty reads the connection settings from the HKLM key Software\Tiger\HR and decrypts the
''' stored password. It copies the values into the shared fields of ModulClass, builds sqlcon, and
''' opens and closes one SQL Server connection as a test. The return value is inverted: False means
''' everything worked, and True means some step failed after the error message was shown.
''' </summary>
Module ModulBut
    Function LoadRegisty() As Boolean
        LoadRegisty = False
        Try
            Dim regKey1 As Microsoft.Win32.RegistryKey
            regKey1 = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")
            Dim DName As String
            Dim UID As String
            Dim PW As String
            Dim SVName As String
            Dim IP As String

            SVName = regKey1.GetValue("ServerName")
            DName = regKey1.GetValue("DatabaseName")
            UID = regKey1.GetValue("UserID")
            ' Unprotect uses CurrentUser scope, so it only succeeds for the same Windows user
            ' whose frmConfig save encrypted the value.
            PW = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(regKey1.GetValue("Password")), Nothing, DataProtectionScope.CurrentUser))
            Try
                ' TypeDatabase is stored as "1" or "2"; if reading it throws, adoConn falls back
                ' to 2.
                adoConn = Val(regKey1.GetValue("TypeDatabase"))
            Catch ex As Exception
                adoConn = 2
            End Try
            Try
                IP = regKey1.GetValue("IPAddress")
            Catch ex As Exception
                IP = ""
            End Try
            regKey1.Close()
            TSVName = SVName
            TDBName = DName
            TUID = UID
            TPW = PW
            TIP = IP
            ' The five-second connect timeout makes an unreachable server fail quickly instead of
            ' waiting for the default timeout.
            sqlcon = "server=" & TSVName & ";database=" & TDBName & ";uid=" & TUID & ";pwd=" & TPW & ";connect timeout = 5"
            Dim con As System.Data.SqlClient.SqlConnection
            con = New System.Data.SqlClient.SqlConnection(sqlcon)

            con.Open()
            con.Close()
        Catch ex As Exception
            MessageBox.Show("ตรวจสอบการติดต่อฐานข้อมูลก่อน", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LoadRegisty = True
        End Try


    End Function

End Module
