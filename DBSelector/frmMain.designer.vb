<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cboDataSources = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.txtDBServer = New System.Windows.Forms.ComboBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.txtConnectionString = New System.Windows.Forms.TextBox()
        Me.grpSQLTools = New System.Windows.Forms.GroupBox()
        Me.btnCreateDatabase = New System.Windows.Forms.Button()
        Me.btnAttachDB = New System.Windows.Forms.Button()
        Me.btnClearDatabase = New System.Windows.Forms.Button()
        Me.grpConnectionTools = New System.Windows.Forms.GroupBox()
        Me.btnChangeLocalDBState = New System.Windows.Forms.Button()
        Me.btnTestNetwork = New System.Windows.Forms.Button()
        Me.btnOpenFirewallPort = New System.Windows.Forms.Button()
        Me.btnDBLocate = New System.Windows.Forms.Button()
        Me.optDBSQLite = New System.Windows.Forms.RadioButton()
        Me.optDBOracle = New System.Windows.Forms.RadioButton()
        Me.optDBMySQL = New System.Windows.Forms.RadioButton()
        Me.chkUseTrusted = New System.Windows.Forms.CheckBox()
        Me.optDBv2008 = New System.Windows.Forms.RadioButton()
        Me.optDBv2000 = New System.Windows.Forms.RadioButton()
        Me.lblLocalIP = New System.Windows.Forms.Label()
        Me.txtLocalIP = New System.Windows.Forms.TextBox()
        Me.lblPublicIP = New System.Windows.Forms.Label()
        Me.txtPublicIP = New System.Windows.Forms.TextBox()
        Me.txtDBPort = New System.Windows.Forms.TextBox()
        Me.lblDBPort = New System.Windows.Forms.Label()
        Me.txtDBPassword = New System.Windows.Forms.TextBox()
        Me.txtDBUserName = New System.Windows.Forms.TextBox()
        Me.txtDBName = New System.Windows.Forms.TextBox()
        Me.lblDBPassword = New System.Windows.Forms.Label()
        Me.lblDBUserName = New System.Windows.Forms.Label()
        Me.lblDBName = New System.Windows.Forms.Label()
        Me.lblDBServer = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpSQLTools.SuspendLayout()
        Me.grpConnectionTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboDataSources
        '
        Me.cboDataSources.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataSources.ItemHeight = 13
        Me.cboDataSources.Location = New System.Drawing.Point(389, 3)
        Me.cboDataSources.Name = "cboDataSources"
        Me.cboDataSources.Size = New System.Drawing.Size(174, 21)
        Me.cboDataSources.TabIndex = 81
        Me.cboDataSources.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(389, 30)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(174, 20)
        Me.TextBox1.TabIndex = 83
        Me.TextBox1.Text = "(local)\CyviNia"
        Me.TextBox1.Visible = False
        '
        'txtDBServer
        '
        Me.txtDBServer.FormattingEnabled = True
        Me.txtDBServer.Items.AddRange(New Object() {"(local)\CyviNia", "(local)\MelvaLor"})
        Me.txtDBServer.Location = New System.Drawing.Point(126, 69)
        Me.txtDBServer.Name = "txtDBServer"
        Me.txtDBServer.Size = New System.Drawing.Size(174, 21)
        Me.txtDBServer.TabIndex = 82
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.BackColor = System.Drawing.Color.Transparent
        Me.Label60.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label60.Location = New System.Drawing.Point(466, 292)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(61, 13)
        Me.Label60.TabIndex = 80
        Me.Label60.Text = "(advanced)"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.BackColor = System.Drawing.Color.Transparent
        Me.btnTestConnection.ForeColor = System.Drawing.Color.Red
        Me.btnTestConnection.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnTestConnection.Location = New System.Drawing.Point(306, 70)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(96, 23)
        Me.btnTestConnection.TabIndex = 62
        Me.btnTestConnection.Tag = "nc"
        Me.btnTestConnection.Text = "Test Connection"
        Me.btnTestConnection.UseVisualStyleBackColor = False
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.BackColor = System.Drawing.Color.Transparent
        Me.Label59.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label59.Location = New System.Drawing.Point(1, 292)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(115, 13)
        Me.Label59.TabIndex = 79
        Me.Label59.Text = "Custom Connect String"
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(126, 289)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Size = New System.Drawing.Size(334, 20)
        Me.txtConnectionString.TabIndex = 78
        '
        'grpSQLTools
        '
        Me.grpSQLTools.BackColor = System.Drawing.Color.Transparent
        Me.grpSQLTools.Controls.Add(Me.btnCreateDatabase)
        Me.grpSQLTools.Controls.Add(Me.btnAttachDB)
        Me.grpSQLTools.Controls.Add(Me.btnClearDatabase)
        Me.grpSQLTools.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpSQLTools.Location = New System.Drawing.Point(4, 328)
        Me.grpSQLTools.Name = "grpSQLTools"
        Me.grpSQLTools.Size = New System.Drawing.Size(560, 59)
        Me.grpSQLTools.TabIndex = 77
        Me.grpSQLTools.TabStop = False
        Me.grpSQLTools.Text = "SQL Tools"
        '
        'btnCreateDatabase
        '
        Me.btnCreateDatabase.BackColor = System.Drawing.Color.Transparent
        Me.btnCreateDatabase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCreateDatabase.Location = New System.Drawing.Point(6, 19)
        Me.btnCreateDatabase.Name = "btnCreateDatabase"
        Me.btnCreateDatabase.Size = New System.Drawing.Size(112, 23)
        Me.btnCreateDatabase.TabIndex = 29
        Me.btnCreateDatabase.Tag = "nc"
        Me.btnCreateDatabase.Text = "Create Database"
        Me.btnCreateDatabase.UseVisualStyleBackColor = False
        '
        'btnAttachDB
        '
        Me.btnAttachDB.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnAttachDB.BackColor = System.Drawing.Color.Transparent
        Me.btnAttachDB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAttachDB.Location = New System.Drawing.Point(224, 19)
        Me.btnAttachDB.Name = "btnAttachDB"
        Me.btnAttachDB.Size = New System.Drawing.Size(112, 23)
        Me.btnAttachDB.TabIndex = 30
        Me.btnAttachDB.Tag = "nc"
        Me.btnAttachDB.Text = "Attach Existing"
        Me.btnAttachDB.UseVisualStyleBackColor = False
        '
        'btnClearDatabase
        '
        Me.btnClearDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearDatabase.BackColor = System.Drawing.Color.Transparent
        Me.btnClearDatabase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClearDatabase.Location = New System.Drawing.Point(438, 19)
        Me.btnClearDatabase.Name = "btnClearDatabase"
        Me.btnClearDatabase.Size = New System.Drawing.Size(112, 23)
        Me.btnClearDatabase.TabIndex = 40
        Me.btnClearDatabase.Tag = "nc"
        Me.btnClearDatabase.Text = "Clear Database"
        Me.btnClearDatabase.UseVisualStyleBackColor = False
        '
        'grpConnectionTools
        '
        Me.grpConnectionTools.BackColor = System.Drawing.Color.Transparent
        Me.grpConnectionTools.Controls.Add(Me.btnChangeLocalDBState)
        Me.grpConnectionTools.Controls.Add(Me.btnTestNetwork)
        Me.grpConnectionTools.Controls.Add(Me.btnOpenFirewallPort)
        Me.grpConnectionTools.ForeColor = System.Drawing.Color.Blue
        Me.grpConnectionTools.Location = New System.Drawing.Point(415, 121)
        Me.grpConnectionTools.Name = "grpConnectionTools"
        Me.grpConnectionTools.Size = New System.Drawing.Size(148, 141)
        Me.grpConnectionTools.TabIndex = 76
        Me.grpConnectionTools.TabStop = False
        Me.grpConnectionTools.Text = "Connection Tools"
        '
        'btnChangeLocalDBState
        '
        Me.btnChangeLocalDBState.BackColor = System.Drawing.Color.Transparent
        Me.btnChangeLocalDBState.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnChangeLocalDBState.Location = New System.Drawing.Point(10, 90)
        Me.btnChangeLocalDBState.Name = "btnChangeLocalDBState"
        Me.btnChangeLocalDBState.Size = New System.Drawing.Size(132, 23)
        Me.btnChangeLocalDBState.TabIndex = 45
        Me.btnChangeLocalDBState.Tag = "nc"
        Me.btnChangeLocalDBState.Text = "Disable Local Database"
        Me.btnChangeLocalDBState.UseVisualStyleBackColor = False
        '
        'btnTestNetwork
        '
        Me.btnTestNetwork.BackColor = System.Drawing.Color.Transparent
        Me.btnTestNetwork.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnTestNetwork.Location = New System.Drawing.Point(10, 27)
        Me.btnTestNetwork.Name = "btnTestNetwork"
        Me.btnTestNetwork.Size = New System.Drawing.Size(132, 23)
        Me.btnTestNetwork.TabIndex = 43
        Me.btnTestNetwork.Tag = "nc"
        Me.btnTestNetwork.Text = "Test Network"
        Me.btnTestNetwork.UseVisualStyleBackColor = False
        '
        'btnOpenFirewallPort
        '
        Me.btnOpenFirewallPort.BackColor = System.Drawing.Color.Transparent
        Me.btnOpenFirewallPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOpenFirewallPort.Location = New System.Drawing.Point(10, 58)
        Me.btnOpenFirewallPort.Name = "btnOpenFirewallPort"
        Me.btnOpenFirewallPort.Size = New System.Drawing.Size(132, 23)
        Me.btnOpenFirewallPort.TabIndex = 44
        Me.btnOpenFirewallPort.Tag = "nc"
        Me.btnOpenFirewallPort.Text = "Open Firewall Port"
        Me.btnOpenFirewallPort.UseVisualStyleBackColor = False
        '
        'btnDBLocate
        '
        Me.btnDBLocate.BackColor = System.Drawing.Color.Transparent
        Me.btnDBLocate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDBLocate.Location = New System.Drawing.Point(408, 72)
        Me.btnDBLocate.Name = "btnDBLocate"
        Me.btnDBLocate.Size = New System.Drawing.Size(24, 20)
        Me.btnDBLocate.TabIndex = 75
        Me.btnDBLocate.UseVisualStyleBackColor = False
        Me.btnDBLocate.Visible = False
        '
        'optDBSQLite
        '
        Me.optDBSQLite.AutoSize = True
        Me.optDBSQLite.BackColor = System.Drawing.Color.Transparent
        Me.optDBSQLite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optDBSQLite.Location = New System.Drawing.Point(126, 143)
        Me.optDBSQLite.Name = "optDBSQLite"
        Me.optDBSQLite.Size = New System.Drawing.Size(88, 17)
        Me.optDBSQLite.TabIndex = 74
        Me.optDBSQLite.Text = "SQLite (Beta)"
        Me.optDBSQLite.UseVisualStyleBackColor = False
        Me.optDBSQLite.Visible = False
        '
        'optDBOracle
        '
        Me.optDBOracle.AutoSize = True
        Me.optDBOracle.BackColor = System.Drawing.Color.Transparent
        Me.optDBOracle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optDBOracle.Location = New System.Drawing.Point(223, 121)
        Me.optDBOracle.Name = "optDBOracle"
        Me.optDBOracle.Size = New System.Drawing.Size(92, 17)
        Me.optDBOracle.TabIndex = 73
        Me.optDBOracle.Text = "Oracle (Alpha)"
        Me.optDBOracle.UseVisualStyleBackColor = False
        '
        'optDBMySQL
        '
        Me.optDBMySQL.AutoSize = True
        Me.optDBMySQL.BackColor = System.Drawing.Color.Transparent
        Me.optDBMySQL.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optDBMySQL.Location = New System.Drawing.Point(126, 121)
        Me.optDBMySQL.Name = "optDBMySQL"
        Me.optDBMySQL.Size = New System.Drawing.Size(91, 17)
        Me.optDBMySQL.TabIndex = 72
        Me.optDBMySQL.Text = "MySQL (Beta)"
        Me.optDBMySQL.UseVisualStyleBackColor = False
        '
        'chkUseTrusted
        '
        Me.chkUseTrusted.AutoSize = True
        Me.chkUseTrusted.BackColor = System.Drawing.Color.Transparent
        Me.chkUseTrusted.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkUseTrusted.Location = New System.Drawing.Point(126, 240)
        Me.chkUseTrusted.Name = "chkUseTrusted"
        Me.chkUseTrusted.Size = New System.Drawing.Size(147, 17)
        Me.chkUseTrusted.TabIndex = 71
        Me.chkUseTrusted.Text = "Use Trusted Connection?"
        Me.chkUseTrusted.UseVisualStyleBackColor = False
        '
        'optDBv2008
        '
        Me.optDBv2008.AutoSize = True
        Me.optDBv2008.BackColor = System.Drawing.Color.Transparent
        Me.optDBv2008.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optDBv2008.Location = New System.Drawing.Point(221, 99)
        Me.optDBv2008.Name = "optDBv2008"
        Me.optDBv2008.Size = New System.Drawing.Size(79, 17)
        Me.optDBv2008.TabIndex = 70
        Me.optDBv2008.Text = "SQL v2008"
        Me.optDBv2008.UseVisualStyleBackColor = False
        '
        'optDBv2000
        '
        Me.optDBv2000.AutoSize = True
        Me.optDBv2000.BackColor = System.Drawing.Color.Transparent
        Me.optDBv2000.Checked = True
        Me.optDBv2000.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optDBv2000.Location = New System.Drawing.Point(126, 98)
        Me.optDBv2000.Name = "optDBv2000"
        Me.optDBv2000.Size = New System.Drawing.Size(79, 17)
        Me.optDBv2000.TabIndex = 69
        Me.optDBv2000.TabStop = True
        Me.optDBv2000.Text = "SQL v2000"
        Me.optDBv2000.UseVisualStyleBackColor = False
        '
        'lblLocalIP
        '
        Me.lblLocalIP.AutoSize = True
        Me.lblLocalIP.BackColor = System.Drawing.Color.Transparent
        Me.lblLocalIP.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLocalIP.Location = New System.Drawing.Point(1, 46)
        Me.lblLocalIP.Name = "lblLocalIP"
        Me.lblLocalIP.Size = New System.Drawing.Size(87, 13)
        Me.lblLocalIP.TabIndex = 68
        Me.lblLocalIP.Text = "Local IP Address"
        '
        'txtLocalIP
        '
        Me.txtLocalIP.Location = New System.Drawing.Point(126, 46)
        Me.txtLocalIP.Name = "txtLocalIP"
        Me.txtLocalIP.ReadOnly = True
        Me.txtLocalIP.Size = New System.Drawing.Size(174, 20)
        Me.txtLocalIP.TabIndex = 67
        Me.txtLocalIP.TabStop = False
        '
        'lblPublicIP
        '
        Me.lblPublicIP.AutoSize = True
        Me.lblPublicIP.BackColor = System.Drawing.Color.Transparent
        Me.lblPublicIP.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPublicIP.Location = New System.Drawing.Point(2, 19)
        Me.lblPublicIP.Name = "lblPublicIP"
        Me.lblPublicIP.Size = New System.Drawing.Size(90, 13)
        Me.lblPublicIP.TabIndex = 66
        Me.lblPublicIP.Text = "Public IP Address"
        '
        'txtPublicIP
        '
        Me.txtPublicIP.Location = New System.Drawing.Point(126, 19)
        Me.txtPublicIP.Name = "txtPublicIP"
        Me.txtPublicIP.ReadOnly = True
        Me.txtPublicIP.Size = New System.Drawing.Size(174, 20)
        Me.txtPublicIP.TabIndex = 65
        Me.txtPublicIP.TabStop = False
        '
        'txtDBPort
        '
        Me.txtDBPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtDBPort.Location = New System.Drawing.Point(126, 263)
        Me.txtDBPort.Name = "txtDBPort"
        Me.txtDBPort.ReadOnly = True
        Me.txtDBPort.Size = New System.Drawing.Size(62, 20)
        Me.txtDBPort.TabIndex = 64
        Me.txtDBPort.TabStop = False
        '
        'lblDBPort
        '
        Me.lblDBPort.AutoSize = True
        Me.lblDBPort.BackColor = System.Drawing.Color.Transparent
        Me.lblDBPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBPort.Location = New System.Drawing.Point(2, 263)
        Me.lblDBPort.Name = "lblDBPort"
        Me.lblDBPort.Size = New System.Drawing.Size(89, 13)
        Me.lblDBPort.TabIndex = 63
        Me.lblDBPort.Text = "Local Server Port"
        '
        'txtDBPassword
        '
        Me.txtDBPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtDBPassword.Location = New System.Drawing.Point(126, 214)
        Me.txtDBPassword.Name = "txtDBPassword"
        Me.txtDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDBPassword.Size = New System.Drawing.Size(174, 20)
        Me.txtDBPassword.TabIndex = 61
        Me.txtDBPassword.Text = "TCInstall"
        '
        'txtDBUserName
        '
        Me.txtDBUserName.Location = New System.Drawing.Point(126, 190)
        Me.txtDBUserName.Name = "txtDBUserName"
        Me.txtDBUserName.Size = New System.Drawing.Size(174, 20)
        Me.txtDBUserName.TabIndex = 60
        Me.txtDBUserName.Text = "sa"
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(126, 166)
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(174, 20)
        Me.txtDBName.TabIndex = 59
        Me.txtDBName.Tag = ""
        Me.txtDBName.Text = "MelvaLor"
        '
        'lblDBPassword
        '
        Me.lblDBPassword.AutoSize = True
        Me.lblDBPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblDBPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBPassword.Location = New System.Drawing.Point(2, 214)
        Me.lblDBPassword.Name = "lblDBPassword"
        Me.lblDBPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblDBPassword.TabIndex = 58
        Me.lblDBPassword.Text = "Password"
        '
        'lblDBUserName
        '
        Me.lblDBUserName.AutoSize = True
        Me.lblDBUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblDBUserName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBUserName.Location = New System.Drawing.Point(2, 190)
        Me.lblDBUserName.Name = "lblDBUserName"
        Me.lblDBUserName.Size = New System.Drawing.Size(43, 13)
        Me.lblDBUserName.TabIndex = 57
        Me.lblDBUserName.Text = "User ID"
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.BackColor = System.Drawing.Color.Transparent
        Me.lblDBName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBName.Location = New System.Drawing.Point(2, 166)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(84, 13)
        Me.lblDBName.TabIndex = 56
        Me.lblDBName.Text = "Database Name"
        '
        'lblDBServer
        '
        Me.lblDBServer.AutoSize = True
        Me.lblDBServer.BackColor = System.Drawing.Color.Transparent
        Me.lblDBServer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBServer.Location = New System.Drawing.Point(2, 72)
        Me.lblDBServer.Name = "lblDBServer"
        Me.lblDBServer.Size = New System.Drawing.Size(69, 13)
        Me.lblDBServer.TabIndex = 55
        Me.lblDBServer.Text = "Server Name"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnApply.Location = New System.Drawing.Point(488, 397)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 84
        Me.btnApply.Text = "&Apply"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(312, 397)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 85
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(400, 397)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 86
        Me.btnCancel.Text = "&Cancel"
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(568, 427)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cboDataSources)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.txtDBServer)
        Me.Controls.Add(Me.Label60)
        Me.Controls.Add(Me.btnTestConnection)
        Me.Controls.Add(Me.Label59)
        Me.Controls.Add(Me.txtConnectionString)
        Me.Controls.Add(Me.grpSQLTools)
        Me.Controls.Add(Me.grpConnectionTools)
        Me.Controls.Add(Me.btnDBLocate)
        Me.Controls.Add(Me.optDBSQLite)
        Me.Controls.Add(Me.optDBOracle)
        Me.Controls.Add(Me.optDBMySQL)
        Me.Controls.Add(Me.chkUseTrusted)
        Me.Controls.Add(Me.optDBv2008)
        Me.Controls.Add(Me.optDBv2000)
        Me.Controls.Add(Me.lblLocalIP)
        Me.Controls.Add(Me.txtLocalIP)
        Me.Controls.Add(Me.lblPublicIP)
        Me.Controls.Add(Me.txtPublicIP)
        Me.Controls.Add(Me.txtDBPort)
        Me.Controls.Add(Me.lblDBPort)
        Me.Controls.Add(Me.txtDBPassword)
        Me.Controls.Add(Me.txtDBUserName)
        Me.Controls.Add(Me.txtDBName)
        Me.Controls.Add(Me.lblDBPassword)
        Me.Controls.Add(Me.lblDBUserName)
        Me.Controls.Add(Me.lblDBName)
        Me.Controls.Add(Me.lblDBServer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Selector"
        Me.grpSQLTools.ResumeLayout(False)
        Me.grpConnectionTools.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboDataSources As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtDBServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents grpSQLTools As System.Windows.Forms.GroupBox
    Friend WithEvents btnCreateDatabase As System.Windows.Forms.Button
    Friend WithEvents btnAttachDB As System.Windows.Forms.Button
    Friend WithEvents btnClearDatabase As System.Windows.Forms.Button
    Friend WithEvents grpConnectionTools As System.Windows.Forms.GroupBox
    Friend WithEvents btnChangeLocalDBState As System.Windows.Forms.Button
    Friend WithEvents btnTestNetwork As System.Windows.Forms.Button
    Friend WithEvents btnOpenFirewallPort As System.Windows.Forms.Button
    Friend WithEvents btnDBLocate As System.Windows.Forms.Button
    Friend WithEvents optDBSQLite As System.Windows.Forms.RadioButton
    Friend WithEvents optDBOracle As System.Windows.Forms.RadioButton
    Friend WithEvents optDBMySQL As System.Windows.Forms.RadioButton
    Friend WithEvents chkUseTrusted As System.Windows.Forms.CheckBox
    Friend WithEvents optDBv2008 As System.Windows.Forms.RadioButton
    Friend WithEvents optDBv2000 As System.Windows.Forms.RadioButton
    Friend WithEvents lblLocalIP As System.Windows.Forms.Label
    Friend WithEvents txtLocalIP As System.Windows.Forms.TextBox
    Friend WithEvents lblPublicIP As System.Windows.Forms.Label
    Friend WithEvents txtPublicIP As System.Windows.Forms.TextBox
    Friend WithEvents txtDBPort As System.Windows.Forms.TextBox
    Friend WithEvents lblDBPort As System.Windows.Forms.Label
    Friend WithEvents txtDBPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtDBUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents lblDBPassword As System.Windows.Forms.Label
    Friend WithEvents lblDBUserName As System.Windows.Forms.Label
    Friend WithEvents lblDBName As System.Windows.Forms.Label
    Friend WithEvents lblDBServer As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
