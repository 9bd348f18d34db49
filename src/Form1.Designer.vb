<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnFindServers = New System.Windows.Forms.Button()
        Me.cmbSQlServers = New System.Windows.Forms.ComboBox()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblServerInstance = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.MaskedTextBox()
        Me.btnTestCon = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.chkProSales = New System.Windows.Forms.CheckBox()
        Me.chkPCT = New System.Windows.Forms.CheckBox()
        Me.chkProCal = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.btnCreateProCal = New System.Windows.Forms.Button()
        Me.btnSelectTables = New System.Windows.Forms.Button()
        Me.btnCreateConString = New System.Windows.Forms.Button()
        Me.statusstrip = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stripProgBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.btnSelectSQL = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlMain.SuspendLayout()
        Me.statusstrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnFindServers
        '
        Me.btnFindServers.Location = New System.Drawing.Point(113, 39)
        Me.btnFindServers.Name = "btnFindServers"
        Me.btnFindServers.Size = New System.Drawing.Size(309, 43)
        Me.btnFindServers.TabIndex = 1
        Me.btnFindServers.Text = "Find SQL Servers"
        Me.btnFindServers.UseVisualStyleBackColor = True
        '
        'cmbSQlServers
        '
        Me.cmbSQlServers.Enabled = False
        Me.cmbSQlServers.FormattingEnabled = True
        Me.cmbSQlServers.Location = New System.Drawing.Point(113, 12)
        Me.cmbSQlServers.Name = "cmbSQlServers"
        Me.cmbSQlServers.Size = New System.Drawing.Size(309, 21)
        Me.cmbSQlServers.TabIndex = 2
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.Location = New System.Drawing.Point(142, 31)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(40, 13)
        Me.lblServerName.TabIndex = 3
        Me.lblServerName.Text = "Label1"
        '
        'lblServerInstance
        '
        Me.lblServerInstance.AutoSize = True
        Me.lblServerInstance.Location = New System.Drawing.Point(142, 47)
        Me.lblServerInstance.Name = "lblServerInstance"
        Me.lblServerInstance.Size = New System.Drawing.Size(40, 13)
        Me.lblServerInstance.TabIndex = 4
        Me.lblServerInstance.Text = "Label2"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(145, 63)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(141, 22)
        Me.txtUserName.TabIndex = 5
        Me.txtUserName.Text = "sa"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(145, 88)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(140, 22)
        Me.txtPassword.TabIndex = 6
        Me.txtPassword.Text = "YOUR_SA_PASSWORD"
        '
        'btnTestCon
        '
        Me.btnTestCon.Location = New System.Drawing.Point(93, 126)
        Me.btnTestCon.Name = "btnTestCon"
        Me.btnTestCon.Size = New System.Drawing.Size(131, 43)
        Me.btnTestCon.TabIndex = 7
        Me.btnTestCon.Text = "Test Connection to SQL Server"
        Me.btnTestCon.UseVisualStyleBackColor = True
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.SystemColors.Control
        Me.pnlMain.Controls.Add(Me.chkProSales)
        Me.pnlMain.Controls.Add(Me.chkPCT)
        Me.pnlMain.Controls.Add(Me.chkProCal)
        Me.pnlMain.Controls.Add(Me.Label3)
        Me.pnlMain.Controls.Add(Me.Label2)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Controls.Add(Me.lblUsername)
        Me.pnlMain.Controls.Add(Me.btnCreateProCal)
        Me.pnlMain.Controls.Add(Me.btnSelectTables)
        Me.pnlMain.Controls.Add(Me.btnCreateConString)
        Me.pnlMain.Controls.Add(Me.btnTestCon)
        Me.pnlMain.Controls.Add(Me.lblServerName)
        Me.pnlMain.Controls.Add(Me.lblServerInstance)
        Me.pnlMain.Controls.Add(Me.txtUserName)
        Me.pnlMain.Controls.Add(Me.txtPassword)
        Me.pnlMain.Location = New System.Drawing.Point(113, 137)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(309, 296)
        Me.pnlMain.TabIndex = 8
        Me.pnlMain.Visible = False
        '
        'chkProSales
        '
        Me.chkProSales.AutoSize = True
        Me.chkProSales.Location = New System.Drawing.Point(93, 221)
        Me.chkProSales.Name = "chkProSales"
        Me.chkProSales.Size = New System.Drawing.Size(69, 17)
        Me.chkProSales.TabIndex = 20
        Me.chkProSales.Text = "ProSales"
        Me.chkProSales.UseVisualStyleBackColor = True
        Me.chkProSales.Visible = False
        '
        'chkPCT
        '
        Me.chkPCT.AutoSize = True
        Me.chkPCT.Location = New System.Drawing.Point(93, 198)
        Me.chkPCT.Name = "chkPCT"
        Me.chkPCT.Size = New System.Drawing.Size(89, 17)
        Me.chkPCT.TabIndex = 19
        Me.chkPCT.Text = "ProCal-Track"
        Me.chkPCT.UseVisualStyleBackColor = True
        Me.chkPCT.Visible = False
        '
        'chkProCal
        '
        Me.chkProCal.AutoSize = True
        Me.chkProCal.Location = New System.Drawing.Point(93, 175)
        Me.chkProCal.Name = "chkProCal"
        Me.chkProCal.Size = New System.Drawing.Size(59, 17)
        Me.chkProCal.TabIndex = 18
        Me.chkProCal.Text = "ProCal"
        Me.chkProCal.UseVisualStyleBackColor = True
        Me.chkProCal.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(50, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Instance Name : "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(50, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Server Name : "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(50, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Password : "
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(50, 66)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(67, 13)
        Me.lblUsername.TabIndex = 14
        Me.lblUsername.Text = "Username : "
        '
        'btnCreateProCal
        '
        Me.btnCreateProCal.Location = New System.Drawing.Point(337, 69)
        Me.btnCreateProCal.Name = "btnCreateProCal"
        Me.btnCreateProCal.Size = New System.Drawing.Size(131, 23)
        Me.btnCreateProCal.TabIndex = 12
        Me.btnCreateProCal.Text = "Create ProCal DB"
        Me.btnCreateProCal.UseVisualStyleBackColor = True
        '
        'btnSelectTables
        '
        Me.btnSelectTables.Location = New System.Drawing.Point(337, 198)
        Me.btnSelectTables.Name = "btnSelectTables"
        Me.btnSelectTables.Size = New System.Drawing.Size(131, 32)
        Me.btnSelectTables.TabIndex = 11
        Me.btnSelectTables.Text = "Show Select Tables"
        Me.btnSelectTables.UseVisualStyleBackColor = True
        '
        'btnCreateConString
        '
        Me.btnCreateConString.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCreateConString.Location = New System.Drawing.Point(93, 244)
        Me.btnCreateConString.Name = "btnCreateConString"
        Me.btnCreateConString.Size = New System.Drawing.Size(131, 43)
        Me.btnCreateConString.TabIndex = 8
        Me.btnCreateConString.Text = "Create Connection Strings"
        Me.btnCreateConString.UseVisualStyleBackColor = True
        Me.btnCreateConString.Visible = False
        '
        'statusstrip
        '
        Me.statusstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.stripProgBar})
        Me.statusstrip.Location = New System.Drawing.Point(0, 435)
        Me.statusstrip.Name = "statusstrip"
        Me.statusstrip.Size = New System.Drawing.Size(535, 22)
        Me.statusstrip.TabIndex = 9
        Me.statusstrip.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(10, 17)
        Me.lblStatus.Text = " "
        '
        'stripProgBar
        '
        Me.stripProgBar.Name = "stripProgBar"
        Me.stripProgBar.Size = New System.Drawing.Size(100, 16)
        Me.stripProgBar.Visible = False
        '
        'btnSelectSQL
        '
        Me.btnSelectSQL.Location = New System.Drawing.Point(113, 88)
        Me.btnSelectSQL.Name = "btnSelectSQL"
        Me.btnSelectSQL.Size = New System.Drawing.Size(309, 43)
        Me.btnSelectSQL.TabIndex = 10
        Me.btnSelectSQL.Text = "Select SQL Server"
        Me.btnSelectSQL.UseVisualStyleBackColor = True
        Me.btnSelectSQL.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 457)
        Me.Controls.Add(Me.btnSelectSQL)
        Me.Controls.Add(Me.statusstrip)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.cmbSQlServers)
        Me.Controls.Add(Me.btnFindServers)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cyvonia Database Selector"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.statusstrip.ResumeLayout(False)
        Me.statusstrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnFindServers As System.Windows.Forms.Button
    Friend WithEvents cmbSQlServers As System.Windows.Forms.ComboBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblServerInstance As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btnTestCon As System.Windows.Forms.Button
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents btnCreateConString As System.Windows.Forms.Button
    Friend WithEvents statusstrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stripProgBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents btnSelectTables As System.Windows.Forms.Button
    Friend WithEvents btnCreateProCal As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents btnSelectSQL As System.Windows.Forms.Button
    Friend WithEvents chkProCal As System.Windows.Forms.CheckBox
    Friend WithEvents chkProSales As System.Windows.Forms.CheckBox
    Friend WithEvents chkPCT As System.Windows.Forms.CheckBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

End Class
