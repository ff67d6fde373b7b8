<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dbMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dbMain))
        Me.buttonStartConversion = New System.Windows.Forms.Button()
        Me.buttonOldDB = New System.Windows.Forms.Button()
        Me.OpenOldDbDialog = New System.Windows.Forms.OpenFileDialog()
        Me.logoPictureBox = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.buttonExit = New System.Windows.Forms.Button()
        Me.foundOldDbLabel = New System.Windows.Forms.Label()
        Me.foundOldDbBox = New System.Windows.Forms.TextBox()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        CType(Me.logoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'buttonStartConversion
        '
        Me.buttonStartConversion.Location = New System.Drawing.Point(224, 355)
        Me.buttonStartConversion.Name = "buttonStartConversion"
        Me.buttonStartConversion.Size = New System.Drawing.Size(178, 23)
        Me.buttonStartConversion.TabIndex = 0
        Me.buttonStartConversion.Text = "Start Conversion"
        Me.buttonStartConversion.UseVisualStyleBackColor = True
        '
        'buttonOldDB
        '
        Me.buttonOldDB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOldDB.Location = New System.Drawing.Point(39, 355)
        Me.buttonOldDB.Name = "buttonOldDB"
        Me.buttonOldDB.Size = New System.Drawing.Size(170, 23)
        Me.buttonOldDB.TabIndex = 1
        Me.buttonOldDB.Text = "Select old Cnv Database"
        Me.buttonOldDB.UseVisualStyleBackColor = True
        '
        'OpenOldDbDialog
        '
        Me.OpenOldDbDialog.DefaultExt = "mdb"
        Me.OpenOldDbDialog.FileName = "OpenOldDbDialog"
        Me.OpenOldDbDialog.InitialDirectory = "c:\Program Files\TorvaRen Systems"
        Me.OpenOldDbDialog.RestoreDirectory = True
        Me.OpenOldDbDialog.SupportMultiDottedExtensions = True
        '
        'logoPictureBox
        '
        Me.logoPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.logoPictureBox.Image = CType(resources.GetObject("logoPictureBox.Image"), System.Drawing.Image)
        Me.logoPictureBox.Location = New System.Drawing.Point(369, 12)
        Me.logoPictureBox.Name = "logoPictureBox"
        Me.logoPictureBox.Size = New System.Drawing.Size(50, 50)
        Me.logoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.logoPictureBox.TabIndex = 3
        Me.logoPictureBox.TabStop = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Location = New System.Drawing.Point(21, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(314, 33)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Convcto Database Upgrade"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 68)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(407, 202)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Cursor = System.Windows.Forms.Cursors.No
        Me.TextBox1.Location = New System.Drawing.Point(13, 19)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(377, 173)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'buttonExit
        '
        Me.buttonExit.Location = New System.Drawing.Point(224, 396)
        Me.buttonExit.Name = "buttonExit"
        Me.buttonExit.Size = New System.Drawing.Size(178, 31)
        Me.buttonExit.TabIndex = 6
        Me.buttonExit.Text = "Exit"
        Me.buttonExit.UseVisualStyleBackColor = True
        '
        'foundOldDbLabel
        '
        Me.foundOldDbLabel.AutoSize = True
        Me.foundOldDbLabel.ForeColor = System.Drawing.Color.OrangeRed
        Me.foundOldDbLabel.Location = New System.Drawing.Point(52, 307)
        Me.foundOldDbLabel.Name = "foundOldDbLabel"
        Me.foundOldDbLabel.Size = New System.Drawing.Size(0, 13)
        Me.foundOldDbLabel.TabIndex = 7
        '
        'foundOldDbBox
        '
        Me.foundOldDbBox.BackColor = System.Drawing.SystemColors.Control
        Me.foundOldDbBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.foundOldDbBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.foundOldDbBox.Location = New System.Drawing.Point(39, 276)
        Me.foundOldDbBox.Multiline = True
        Me.foundOldDbBox.Name = "foundOldDbBox"
        Me.foundOldDbBox.Size = New System.Drawing.Size(363, 44)
        Me.foundOldDbBox.TabIndex = 8
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(39, 326)
        Me.ProgressBar.Maximum = 90
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(363, 23)
        Me.ProgressBar.Step = 9
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar.TabIndex = 9
        Me.ProgressBar.Visible = False
        '
        'dbMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 448)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.foundOldDbBox)
        Me.Controls.Add(Me.foundOldDbLabel)
        Me.Controls.Add(Me.buttonExit)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.logoPictureBox)
        Me.Controls.Add(Me.buttonOldDB)
        Me.Controls.Add(Me.buttonStartConversion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dbMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cnv Database Update"
        Me.TopMost = True
        CType(Me.logoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents buttonStartConversion As System.Windows.Forms.Button
    Friend WithEvents buttonOldDB As System.Windows.Forms.Button
    Friend WithEvents OpenOldDbDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents logoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents buttonExit As System.Windows.Forms.Button
    Friend WithEvents foundOldDbLabel As System.Windows.Forms.Label
    Friend WithEvents foundOldDbBox As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar

End Class
