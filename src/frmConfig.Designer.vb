<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtServer As mdobler.XPCommonControls.XPTextBox
    Friend WithEvents txtDataBaseName As mdobler.XPCommonControls.XPTextBox
    Friend WithEvents txtUserID As mdobler.XPCommonControls.XPTextBox
    Friend WithEvents txtPassword As mdobler.XPCommonControls.XPTextBox
    Friend WithEvents XpGradientPanel1 As mdobler.XPCommonControls.XPGradientPanel
    Friend WithEvents rd2 As System.Windows.Forms.RadioButton
    Friend WithEvents rd1 As System.Windows.Forms.RadioButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents XtxtIP As mdobler.XPCommonControls.XPTextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
		Me.Button2 = New System.Windows.Forms.Button()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.txtServer = New mdobler.XPCommonControls.XPTextBox()
		Me.txtDataBaseName = New mdobler.XPCommonControls.XPTextBox()
		Me.txtUserID = New mdobler.XPCommonControls.XPTextBox()
		Me.txtPassword = New mdobler.XPCommonControls.XPTextBox()
		Me.XpGradientPanel1 = New mdobler.XPCommonControls.XPGradientPanel()
		Me.XtxtIP = New mdobler.XPCommonControls.XPTextBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.Button3 = New System.Windows.Forms.Button()
		Me.rd1 = New System.Windows.Forms.RadioButton()
		Me.rd2 = New System.Windows.Forms.RadioButton()
		Me.XpGradientPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Button2
		'
		Me.Button2.BackColor = System.Drawing.Color.PapayaWhip
		resources.ApplyResources(Me.Button2, "Button2")
		Me.Button2.Name = "Button2"
		Me.Button2.UseVisualStyleBackColor = False
		'
		'Button1
		'
		Me.Button1.BackColor = System.Drawing.Color.PapayaWhip
		resources.ApplyResources(Me.Button1, "Button1")
		Me.Button1.Name = "Button1"
		Me.Button1.UseVisualStyleBackColor = False
		'
		'Label4
		'
		resources.ApplyResources(Me.Label4, "Label4")
		Me.Label4.Name = "Label4"
		'
		'Label3
		'
		resources.ApplyResources(Me.Label3, "Label3")
		Me.Label3.Name = "Label3"
		'
		'Label2
		'
		resources.ApplyResources(Me.Label2, "Label2")
		Me.Label2.Name = "Label2"
		'
		'Label1
		'
		resources.ApplyResources(Me.Label1, "Label1")
		Me.Label1.Name = "Label1"
		'
		'txtServer
		'
		resources.ApplyResources(Me.txtServer, "txtServer")
		Me.txtServer.Name = "txtServer"
		'
		'txtDataBaseName
		'
		resources.ApplyResources(Me.txtDataBaseName, "txtDataBaseName")
		Me.txtDataBaseName.Name = "txtDataBaseName"
		'
		'txtUserID
		'
		resources.ApplyResources(Me.txtUserID, "txtUserID")
		Me.txtUserID.Name = "txtUserID"
		'
		'txtPassword
		'
		resources.ApplyResources(Me.txtPassword, "txtPassword")
		Me.txtPassword.Name = "txtPassword"
		'
		'XpGradientPanel1
		'
		Me.XpGradientPanel1.BackColor = System.Drawing.Color.Transparent
		Me.XpGradientPanel1.Controls.Add(Me.XtxtIP)
		Me.XpGradientPanel1.Controls.Add(Me.Label5)
		Me.XpGradientPanel1.Controls.Add(Me.Button3)
		Me.XpGradientPanel1.Controls.Add(Me.rd1)
		Me.XpGradientPanel1.Controls.Add(Me.rd2)
		Me.XpGradientPanel1.Controls.Add(Me.Label2)
		Me.XpGradientPanel1.Controls.Add(Me.txtPassword)
		Me.XpGradientPanel1.Controls.Add(Me.Button2)
		Me.XpGradientPanel1.Controls.Add(Me.Button1)
		Me.XpGradientPanel1.Controls.Add(Me.Label1)
		Me.XpGradientPanel1.Controls.Add(Me.txtUserID)
		Me.XpGradientPanel1.Controls.Add(Me.Label4)
		Me.XpGradientPanel1.Controls.Add(Me.txtServer)
		Me.XpGradientPanel1.Controls.Add(Me.Label3)
		Me.XpGradientPanel1.Controls.Add(Me.txtDataBaseName)
		resources.ApplyResources(Me.XpGradientPanel1, "XpGradientPanel1")
		Me.XpGradientPanel1.EndColor = System.Drawing.Color.LightSkyBlue
		Me.XpGradientPanel1.Name = "XpGradientPanel1"
		Me.XpGradientPanel1.StartColor = System.Drawing.Color.White
		'
		'XtxtIP
		'
		resources.ApplyResources(Me.XtxtIP, "XtxtIP")
		Me.XtxtIP.Name = "XtxtIP"
		'
		'Label5
		'
		resources.ApplyResources(Me.Label5, "Label5")
		Me.Label5.Name = "Label5"
		'
		'Button3
		'
		Me.Button3.BackColor = System.Drawing.Color.PapayaWhip
		resources.ApplyResources(Me.Button3, "Button3")
		Me.Button3.Name = "Button3"
		Me.Button3.UseVisualStyleBackColor = False
		'
		'rd1
		'
		resources.ApplyResources(Me.rd1, "rd1")
		Me.rd1.Name = "rd1"
		'
		'rd2
		'
		Me.rd2.Checked = True
		resources.ApplyResources(Me.rd2, "rd2")
		Me.rd2.Name = "rd2"
		Me.rd2.TabStop = True
		'
		'frmConfig
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.Color.PowderBlue
		Me.Controls.Add(Me.XpGradientPanel1)
		Me.Name = "frmConfig"
		Me.XpGradientPanel1.ResumeLayout(False)
		Me.XpGradientPanel1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
End Class
