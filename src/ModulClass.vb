''' <summary>
''' Shared state for the application lives here: the connection fields that LoadRegisty fills,
''' sqlcon, and adoConn, which picks the database type. ckTE and ckTh work as a pair. ckTE saves the
''' current culture name, and ckTh restores Thai only if ckTE saw th-TH.
''' </summary>
Module ModulClass
    Private TmpFormat As String
    Public TSVName As String
    Public TDBName As String
    Public TUID As String
    Public TPW As String
    Public TIP As String
    ''' <summary>
    ''' 1 selects the SQL Server path in SetODBC, and 2 selects the other driver; frmConfig keeps
    ''' this in step with its radio buttons.
    ''' </summary>
    Public adoConn As Byte = 1
    Public CkDigi As String = "#.00"
    Public sqlcon As String
    Public sycon As String
    Public sOleDB As String
    Public cmdsqlStr As String
    Public cExecute As connExecute

    Public sqlStr As String
    Public Com_name As String = System.Environment.MachineName
    Public ds_MENU As New DataSet
    Public Lang As String
    Public Ck_HasP As String
    Public Ck_HasKey As String

    Public Function ckTE() As String
        ' TmpFormat is set only here, so calling ckTh before ckTE changes nothing.
        TmpFormat = System.Globalization.CultureInfo.CurrentCulture.Name
        If TmpFormat = "th-TH" Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Else
        End If
    End Function

    Public Function ckTh() As String
        ' The culture is restored only when the ckTE call that ran earlier recorded th-TH.
        If TmpFormat = "th-TH" Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("th-TH")
        Else
        End If
    End Function

End Module
