<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WelcomeFrm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WelcomeFrm))
        Me.BtnSite = New System.Windows.Forms.Button()
        Me.BtnUpdates = New System.Windows.Forms.Button()
        Me.BtnPersCab = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnRecovery = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnSite
        '
        Me.BtnSite.FlatAppearance.BorderSize = 0
        Me.BtnSite.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnSite.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnSite.Image = My.Resources.Resources._12button_default
        Me.BtnSite.Location = New System.Drawing.Point(293, 175)
        Me.BtnSite.Name = "BtnSite"
        Me.BtnSite.Size = New System.Drawing.Size(173, 31)
        Me.BtnSite.TabIndex = 5
        Me.BtnSite.Tag = "http://www.vendor-site.example/"
        Me.BtnSite.Text = "Web-сайт"
        Me.BtnSite.UseVisualStyleBackColor = True
        '
        'BtnUpdates
        '
        Me.BtnUpdates.FlatAppearance.BorderSize = 0
        Me.BtnUpdates.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnUpdates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnUpdates.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnUpdates.Image = My.Resources.Resources._12button_default
        Me.BtnUpdates.Location = New System.Drawing.Point(293, 21)
        Me.BtnUpdates.Name = "BtnUpdates"
        Me.BtnUpdates.Size = New System.Drawing.Size(173, 31)
        Me.BtnUpdates.TabIndex = 3
        Me.BtnUpdates.Text = "Установка обновлений"
        Me.BtnUpdates.UseVisualStyleBackColor = True
        '
        'BtnPersCab
        '
        Me.BtnPersCab.FlatAppearance.BorderSize = 0
        Me.BtnPersCab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPersCab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnPersCab.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnPersCab.Image = My.Resources.Resources._12button_default
        Me.BtnPersCab.Location = New System.Drawing.Point(293, 73)
        Me.BtnPersCab.Name = "BtnPersCab"
        Me.BtnPersCab.Size = New System.Drawing.Size(173, 31)
        Me.BtnPersCab.TabIndex = 2
        Me.BtnPersCab.Text = "Личный кабинет"
        Me.BtnPersCab.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        Me.btnSettings.FlatAppearance.BorderSize = 0
        Me.btnSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnSettings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnSettings.Image = My.Resources.Resources._12button_default
        Me.btnSettings.Location = New System.Drawing.Point(293, 126)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(173, 31)
        Me.btnSettings.TabIndex = 7
        Me.btnSettings.Tag = ""
        Me.btnSettings.Text = "Персональные настройки"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnRecovery
        '
        Me.btnRecovery.FlatAppearance.BorderSize = 0
        Me.btnRecovery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRecovery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnRecovery.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnRecovery.Image = My.Resources.Resources._12button_default
        Me.btnRecovery.Location = New System.Drawing.Point(293, 271)
        Me.btnRecovery.Name = "btnRecovery"
        Me.btnRecovery.Size = New System.Drawing.Size(173, 31)
        Me.btnRecovery.TabIndex = 9
        Me.btnRecovery.Text = "Восстановление"
        Me.btnRecovery.UseVisualStyleBackColor = False
        '
        'BtnExit
        '
        Me.BtnExit.FlatAppearance.BorderSize = 0
        Me.BtnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnExit.Image = My.Resources.Resources._12button_default
        Me.BtnExit.Location = New System.Drawing.Point(291, 352)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(173, 31)
        Me.BtnExit.TabIndex = 6
        Me.BtnExit.Text = "Выход"
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = My.Resources.Resources._12pic
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(286, 410)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblVersion.Location = New System.Drawing.Point(201, 397)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(50, 13)
        Me.lblVersion.TabIndex = 8
        Me.lblVersion.Text = "Сборка: "
        '
        'WelcomeFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(478, 410)
        Me.Controls.Add(Me.btnRecovery)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnSite)
        Me.Controls.Add(Me.BtnUpdates)
        Me.Controls.Add(Me.BtnPersCab)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WelcomeFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Центр управления обновлениями bb update"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents BtnPersCab As System.Windows.Forms.Button
    Friend WithEvents BtnUpdates As System.Windows.Forms.Button
    Friend WithEvents BtnSite As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnRecovery As System.Windows.Forms.Button

End Class
