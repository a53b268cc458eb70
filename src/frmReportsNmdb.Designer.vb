<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportsNmdb
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbReportName = New System.Windows.Forms.ComboBox
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.lblReportName = New System.Windows.Forms.Label
        Me.lblReportsmdbHeader = New System.Windows.Forms.Label
        Me.btnProcess = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtmdbname = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.dbMDB = New System.Windows.Forms.RadioButton
        Me.dbSQL = New System.Windows.Forms.RadioButton
        Me.txtDB = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbReportName
        '
        Me.cmbReportName.FormattingEnabled = True
        Me.cmbReportName.Location = New System.Drawing.Point(178, 66)
        Me.cmbReportName.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbReportName.Name = "cmbReportName"
        Me.cmbReportName.Size = New System.Drawing.Size(286, 21)
        Me.cmbReportName.TabIndex = 0
        Me.cmbReportName.Text = "Select Report"
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(267, 215)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(2)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(56, 26)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(337, 215)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(2)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(56, 26)
        Me.btnReset.TabIndex = 4
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(16, 68)
        Me.lblReportName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(121, 13)
        Me.lblReportName.TabIndex = 7
        Me.lblReportName.Text = "Select Report Name"
        '
        'lblReportsmdbHeader
        '
        Me.lblReportsmdbHeader.AutoSize = True
        Me.lblReportsmdbHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportsmdbHeader.Location = New System.Drawing.Point(81, 9)
        Me.lblReportsmdbHeader.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblReportsmdbHeader.Name = "lblReportsmdbHeader"
        Me.lblReportsmdbHeader.Size = New System.Drawing.Size(258, 18)
        Me.lblReportsmdbHeader.TabIndex = 8
        Me.lblReportsmdbHeader.Text = "All Orders Report Name and database"
        '
        'btnProcess
        '
        Me.btnProcess.Location = New System.Drawing.Point(410, 215)
        Me.btnProcess.Margin = New System.Windows.Forms.Padding(2)
        Me.btnProcess.Name = "btnProcess"
        Me.btnProcess.Size = New System.Drawing.Size(56, 26)
        Me.btnProcess.TabIndex = 3
        Me.btnProcess.Text = "Process"
        Me.btnProcess.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDB)
        Me.GroupBox1.Controls.Add(Me.dbSQL)
        Me.GroupBox1.Controls.Add(Me.dbMDB)
        Me.GroupBox1.Controls.Add(Me.txtmdbname)
        Me.GroupBox1.Controls.Add(Me.btnBrowse)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 110)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(535, 100)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Database type"
        '
        'txtmdbname
        '
        Me.txtmdbname.Enabled = False
        Me.txtmdbname.Location = New System.Drawing.Point(196, 57)
        Me.txtmdbname.Margin = New System.Windows.Forms.Padding(2)
        Me.txtmdbname.Name = "txtmdbname"
        Me.txtmdbname.Size = New System.Drawing.Size(217, 20)
        Me.txtmdbname.TabIndex = 8
        '
        'btnBrowse
        '
        Me.btnBrowse.Enabled = False
        Me.btnBrowse.Location = New System.Drawing.Point(429, 52)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(2)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(64, 25)
        Me.btnBrowse.TabIndex = 7
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'dbMDB
        '
        Me.dbMDB.AutoSize = True
        Me.dbMDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dbMDB.Location = New System.Drawing.Point(15, 60)
        Me.dbMDB.Name = "dbMDB"
        Me.dbMDB.Size = New System.Drawing.Size(176, 17)
        Me.dbMDB.TabIndex = 10
        Me.dbMDB.Text = "*.mdb file to export data to"
        Me.dbMDB.UseVisualStyleBackColor = True
        '
        'dbSQL
        '
        Me.dbSQL.AutoSize = True
        Me.dbSQL.Checked = True
        Me.dbSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dbSQL.Location = New System.Drawing.Point(15, 37)
        Me.dbSQL.Name = "dbSQL"
        Me.dbSQL.Size = New System.Drawing.Size(107, 17)
        Me.dbSQL.TabIndex = 11
        Me.dbSQL.TabStop = True
        Me.dbSQL.Text = "SQL Database"
        Me.dbSQL.UseVisualStyleBackColor = True
        '
        'txtDB
        '
        Me.txtDB.Location = New System.Drawing.Point(196, 31)
        Me.txtDB.Name = "txtDB"
        Me.txtDB.Size = New System.Drawing.Size(217, 20)
        Me.txtDB.TabIndex = 12
        '
        'frmReportsNmdb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 259)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnProcess)
        Me.Controls.Add(Me.lblReportsmdbHeader)
        Me.Controls.Add(Me.lblReportName)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.cmbReportName)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmReportsNmdb"
        Me.Text = "numbercruncher - Select the report and the *.mdb file"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbReportName As System.Windows.Forms.ComboBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents lblReportsmdbHeader As System.Windows.Forms.Label
    Friend WithEvents btnProcess As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dbMDB As System.Windows.Forms.RadioButton
    Friend WithEvents txtmdbname As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents dbSQL As System.Windows.Forms.RadioButton
    Friend WithEvents txtDB As System.Windows.Forms.TextBox
End Class
