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
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtAlerts = New System.Windows.Forms.TextBox()
        Me.lblDir = New System.Windows.Forms.Label()
        Me.chkDistress = New System.Windows.Forms.CheckBox()
        Me.chkUrgency = New System.Windows.Forms.CheckBox()
        Me.chkSar = New System.Windows.Forms.CheckBox()
        Me.chkSafety = New System.Windows.Forms.CheckBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.cmdResumeAuto = New System.Windows.Forms.Button()
        Me.chkFTP = New System.Windows.Forms.CheckBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker4 = New System.ComponentModel.BackgroundWorker()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.txtSelectedFolder = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        '
        'txtAlerts
        '
        Me.txtAlerts.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAlerts.Location = New System.Drawing.Point(19, 213)
        Me.txtAlerts.Multiline = True
        Me.txtAlerts.Name = "txtAlerts"
        Me.txtAlerts.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtAlerts.Size = New System.Drawing.Size(614, 358)
        Me.txtAlerts.TabIndex = 1
        '
        'lblDir
        '
        Me.lblDir.Location = New System.Drawing.Point(350, -3)
        Me.lblDir.Name = "lblDir"
        Me.lblDir.Size = New System.Drawing.Size(218, 25)
        Me.lblDir.TabIndex = 2
        Me.lblDir.Text = "Label1"
        Me.lblDir.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkDistress
        '
        Me.chkDistress.AutoSize = True
        Me.chkDistress.Checked = True
        Me.chkDistress.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDistress.Location = New System.Drawing.Point(31, 191)
        Me.chkDistress.Name = "chkDistress"
        Me.chkDistress.Size = New System.Drawing.Size(63, 17)
        Me.chkDistress.TabIndex = 3
        Me.chkDistress.Text = "Distress"
        Me.chkDistress.UseVisualStyleBackColor = True
        '
        'chkUrgency
        '
        Me.chkUrgency.AutoSize = True
        Me.chkUrgency.Location = New System.Drawing.Point(154, 191)
        Me.chkUrgency.Name = "chkUrgency"
        Me.chkUrgency.Size = New System.Drawing.Size(66, 17)
        Me.chkUrgency.TabIndex = 4
        Me.chkUrgency.Text = "Urgency"
        Me.chkUrgency.UseVisualStyleBackColor = True
        '
        'chkSar
        '
        Me.chkSar.AutoSize = True
        Me.chkSar.Checked = True
        Me.chkSar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSar.Location = New System.Drawing.Point(100, 191)
        Me.chkSar.Name = "chkSar"
        Me.chkSar.Size = New System.Drawing.Size(48, 17)
        Me.chkSar.TabIndex = 6
        Me.chkSar.Text = "SAR"
        Me.chkSar.UseVisualStyleBackColor = True
        '
        'chkSafety
        '
        Me.chkSafety.AutoSize = True
        Me.chkSafety.Location = New System.Drawing.Point(226, 191)
        Me.chkSafety.Name = "chkSafety"
        Me.chkSafety.Size = New System.Drawing.Size(56, 17)
        Me.chkSafety.TabIndex = 7
        Me.chkSafety.Text = "Safety"
        Me.chkSafety.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(19, 44)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(594, 141)
        Me.DataGridView1.TabIndex = 8
        '
        'cmdResumeAuto
        '
        Me.cmdResumeAuto.Location = New System.Drawing.Point(288, 187)
        Me.cmdResumeAuto.Name = "cmdResumeAuto"
        Me.cmdResumeAuto.Size = New System.Drawing.Size(107, 23)
        Me.cmdResumeAuto.TabIndex = 9
        Me.cmdResumeAuto.Text = "Resume Auto"
        Me.cmdResumeAuto.UseVisualStyleBackColor = True
        '
        'chkFTP
        '
        Me.chkFTP.AutoSize = True
        Me.chkFTP.Location = New System.Drawing.Point(551, 191)
        Me.chkFTP.Name = "chkFTP"
        Me.chkFTP.Size = New System.Drawing.Size(82, 17)
        Me.chkFTP.TabIndex = 10
        Me.chkFTP.Text = "Enable FTP"
        Me.chkFTP.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 578)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(645, 22)
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel2.Text = "ToolStripStatusLabel2"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel3.Text = "ToolStripStatusLabel3"
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel4.Text = "ToolStripStatusLabel4"
        '
        'BackgroundWorker2
        '
        '
        'BackgroundWorker3
        '
        '
        'BackgroundWorker4
        '
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(504, 191)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(34, 17)
        Me.ListBox1.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(401, 187)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 23)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Missing Threshold"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSelectedFolder
        '
        Me.txtSelectedFolder.Location = New System.Drawing.Point(21, 25)
        Me.txtSelectedFolder.Name = "txtSelectedFolder"
        Me.txtSelectedFolder.Size = New System.Drawing.Size(237, 20)
        Me.txtSelectedFolder.TabIndex = 14
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(273, 25)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(63, 19)
        Me.cmdBrowse.TabIndex = 15
        Me.cmdBrowse.Text = "Browse"
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(18, -3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 25)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "WinSTDC Directory"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(645, 600)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtSelectedFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.chkFTP)
        Me.Controls.Add(Me.cmdResumeAuto)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.chkSafety)
        Me.Controls.Add(Me.chkSar)
        Me.Controls.Add(Me.chkUrgency)
        Me.Controls.Add(Me.chkDistress)
        Me.Controls.Add(Me.lblDir)
        Me.Controls.Add(Me.txtAlerts)
        Me.Name = "Form1"
        Me.Text = "INMARSAT Message Filter"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtAlerts As System.Windows.Forms.TextBox
    Friend WithEvents lblDir As System.Windows.Forms.Label
    Friend WithEvents chkDistress As System.Windows.Forms.CheckBox
    Friend WithEvents chkUrgency As System.Windows.Forms.CheckBox
    Friend WithEvents chkSar As System.Windows.Forms.CheckBox
    Friend WithEvents chkSafety As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdResumeAuto As System.Windows.Forms.Button
    Friend WithEvents chkFTP As System.Windows.Forms.CheckBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker4 As System.ComponentModel.BackgroundWorker
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtSelectedFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
