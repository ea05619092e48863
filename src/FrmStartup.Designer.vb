<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStartup
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.txtPasswordBypass = New System.Windows.Forms.TextBox()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.TextBoxFilePath = New System.Windows.Forms.TextBox()
        Me.ComboBoxSoftwareSelection = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DataGridViewRequrments = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnRepair = New System.Windows.Forms.Button()
        Me.btnChangePath = New System.Windows.Forms.Button()
        CType(Me.DataGridViewRequrments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(17, 17)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(52, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Starting..."
        '
        'btnNext
        '
        Me.btnNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!)
        Me.btnNext.Location = New System.Drawing.Point(108, 412)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(111, 40)
        Me.btnNext.TabIndex = 13
        Me.btnNext.Text = "Next"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'txtPasswordBypass
        '
        Me.txtPasswordBypass.Location = New System.Drawing.Point(278, 47)
        Me.txtPasswordBypass.Name = "txtPasswordBypass"
        Me.txtPasswordBypass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordBypass.Size = New System.Drawing.Size(258, 20)
        Me.txtPasswordBypass.TabIndex = 9
        '
        'lblPrompt
        '
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.Location = New System.Drawing.Point(105, 47)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(152, 13)
        Me.lblPrompt.TabIndex = 8
        Me.lblPrompt.Text = "Enter admin/bypass password:"
        '
        'TextBoxFilePath
        '
        Me.TextBoxFilePath.Location = New System.Drawing.Point(278, 85)
        Me.TextBoxFilePath.Name = "TextBoxFilePath"
        Me.TextBoxFilePath.Size = New System.Drawing.Size(258, 20)
        Me.TextBoxFilePath.TabIndex = 15
        '
        'btnChangePath
        '
        Me.btnChangePath.Location = New System.Drawing.Point(542, 83)
        Me.btnChangePath.Name = "btnChangePath"
        Me.btnChangePath.Size = New System.Drawing.Size(75, 23)
        Me.btnChangePath.TabIndex = 17
        Me.btnChangePath.Text = "Change"
        Me.btnChangePath.UseVisualStyleBackColor = True
        '
        'ComboBoxSoftwareSelection
        '
        Me.ComboBoxSoftwareSelection.FormattingEnabled = True
        Me.ComboBoxSoftwareSelection.Items.AddRange(New Object() {"PMS", "TMS", "LHMS"})
        Me.ComboBoxSoftwareSelection.Location = New System.Drawing.Point(278, 112)
        Me.ComboBoxSoftwareSelection.Name = "ComboBoxSoftwareSelection"
        Me.ComboBoxSoftwareSelection.Size = New System.Drawing.Size(258, 21)
        Me.ComboBoxSoftwareSelection.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(105, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Software"
        '
        'DataGridViewRequrments
        '
        Me.DataGridViewRequrments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewRequrments.Location = New System.Drawing.Point(33, 143)
        Me.DataGridViewRequrments.Name = "DataGridViewRequrments"
        Me.DataGridViewRequrments.Size = New System.Drawing.Size(661, 219)
        Me.DataGridViewRequrments.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(105, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "File path"
        '
        'btnRepair
        '
        Me.btnRepair.BackColor = System.Drawing.Color.DarkOliveGreen
        Me.btnRepair.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!)
        Me.btnRepair.Location = New System.Drawing.Point(465, 412)
        Me.btnRepair.Name = "btnRepair"
        Me.btnRepair.Size = New System.Drawing.Size(150, 40)
        Me.btnRepair.TabIndex = 16
        Me.btnRepair.Text = "View List"
        Me.btnRepair.UseVisualStyleBackColor = False
        '
        'FrmStartup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(727, 498)
        Me.Controls.Add(Me.btnRepair)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.txtPasswordBypass)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.btnChangePath)
        Me.Controls.Add(Me.TextBoxFilePath)
        Me.Controls.Add(Me.ComboBoxSoftwareSelection)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DataGridViewRequrments)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmStartup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Startup Checks"
        CType(Me.DataGridViewRequrments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblStatus As Label
    Friend WithEvents btnNext As Button
    Friend WithEvents txtPasswordBypass As TextBox
    Friend WithEvents lblPrompt As Label
    Friend WithEvents TextBoxFilePath As TextBox
    Friend WithEvents ComboBoxSoftwareSelection As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents DataGridViewRequrments As DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents btnRepair As Button
    Friend WithEvents btnChangePath As Button

End Class
