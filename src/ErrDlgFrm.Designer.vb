<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrDlgFrm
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
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrDlgFrm))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.GBErrRaised = New System.Windows.Forms.GroupBox()
        Me.TBNotify = New System.Windows.Forms.TextBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TBErrInfo = New System.Windows.Forms.TextBox()
        Me.BtnSendViaEmail = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.GBErrRaised.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnSendViaEmail)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnExit)
        Me.SplitContainer1.Size = New System.Drawing.Size(478, 410)
        Me.SplitContainer1.SplitterDistance = 351
        Me.SplitContainer1.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.Panel1.BackgroundImage = Global.ixtatec.My.Resources.Resources.fail
        Me.SplitContainer2.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.Panel2.Controls.Add(Me.GBErrRaised)
        Me.SplitContainer2.Size = New System.Drawing.Size(478, 351)
        Me.SplitContainer2.SplitterDistance = 144
        Me.SplitContainer2.TabIndex = 0
        '
        'GBErrRaised
        '
        Me.GBErrRaised.BackColor = System.Drawing.Color.White
        Me.GBErrRaised.Controls.Add(Me.TBNotify)
        Me.GBErrRaised.Controls.Add(Me.ListView1)
        Me.GBErrRaised.Controls.Add(Me.TBErrInfo)
        Me.GBErrRaised.Location = New System.Drawing.Point(7, 6)
        Me.GBErrRaised.Name = "GBErrRaised"
        Me.GBErrRaised.Size = New System.Drawing.Size(316, 339)
        Me.GBErrRaised.TabIndex = 1
        Me.GBErrRaised.TabStop = False
        Me.GBErrRaised.Text = "{GBErrRaisedText}"
        '
        'TBNotify
        '
        Me.TBNotify.BackColor = System.Drawing.Color.White
        Me.TBNotify.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TBNotify.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TBNotify.Location = New System.Drawing.Point(7, 257)
        Me.TBNotify.Multiline = True
        Me.TBNotify.Name = "TBNotify"
        Me.TBNotify.ReadOnly = True
        Me.TBNotify.Size = New System.Drawing.Size(303, 76)
        Me.TBNotify.TabIndex = 3
        Me.TBNotify.Text = "{TBNotifyText}"
        Me.TBNotify.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.ListView1.BackColor = System.Drawing.Color.White
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListView1.HotTracking = True
        Me.ListView1.HoverSelection = True
        Me.ListView1.Location = New System.Drawing.Point(6, 91)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowGroups = False
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(304, 160)
        Me.ListView1.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.ListView1, "Примечание: Большенство выявленных проблем могут носить локальный характер, а не яв" & _
                "ляться ошибками в работе самого Центра управления.")
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 300
        '
        'TBErrInfo
        '
        Me.TBErrInfo.BackColor = System.Drawing.Color.White
        Me.TBErrInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TBErrInfo.Location = New System.Drawing.Point(7, 19)
        Me.TBErrInfo.Multiline = True
        Me.TBErrInfo.Name = "TBErrInfo"
        Me.TBErrInfo.ReadOnly = True
        Me.TBErrInfo.Size = New System.Drawing.Size(303, 66)
        Me.TBErrInfo.TabIndex = 0
        Me.TBErrInfo.Text = "{TBErrInfoText}"
        Me.TBErrInfo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'BtnSendViaEmail
        '
        Me.BtnSendViaEmail.FlatAppearance.BorderSize = 0
        Me.BtnSendViaEmail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSendViaEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnSendViaEmail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnSendViaEmail.Image = Global.ixtatec.My.Resources.Resources.button_nextbackquit_basic
        Me.BtnSendViaEmail.Location = New System.Drawing.Point(360, 12)
        Me.BtnSendViaEmail.Name = "BtnSendViaEmail"
        Me.BtnSendViaEmail.Size = New System.Drawing.Size(111, 29)
        Me.BtnSendViaEmail.TabIndex = 3
        Me.BtnSendViaEmail.Text = "{BtnSendViaEmailText}"
        Me.ToolTip1.SetToolTip(Me.BtnSendViaEmail, "{BtnSendViaEmailToolTip}")
        Me.BtnSendViaEmail.UseVisualStyleBackColor = False
        '
        'BtnExit
        '
        Me.BtnExit.FlatAppearance.BorderSize = 0
        Me.BtnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BtnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.BtnExit.Image = Global.ixtatec.My.Resources.Resources.button_nextbackquit_basic
        Me.BtnExit.Location = New System.Drawing.Point(12, 12)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(111, 29)
        Me.BtnExit.TabIndex = 1
        Me.BtnExit.Text = "{BtnExitText}"
        Me.BtnExit.UseVisualStyleBackColor = False
        '
        'ErrDlgFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 410)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ErrDlgFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "{frmHeaderText}"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.GBErrRaised.ResumeLayout(False)
        Me.GBErrRaised.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents GBErrRaised As System.Windows.Forms.GroupBox
    Friend WithEvents TBNotify As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TBErrInfo As System.Windows.Forms.TextBox
    Friend WithEvents BtnSendViaEmail As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
