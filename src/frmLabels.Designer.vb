<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLabels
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.butDelete = New System.Windows.Forms.Button()
        Me.butAdd = New System.Windows.Forms.Button()
        Me.butClose = New System.Windows.Forms.Button()
        Me.txtLabelID = New System.Windows.Forms.TextBox()
        Me.chkLabelEnabled = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLabelFileName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLabelName = New System.Windows.Forms.TextBox()
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.nudConnection = New System.Windows.Forms.NumericUpDown()
        Me.lblConnectionID = New System.Windows.Forms.Label()
        Me.nudPrintQuantity = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbLabelOrientation = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.butLabelSqlExport = New System.Windows.Forms.Button()
        Me.butLabelSqlImport = New System.Windows.Forms.Button()
        Me.txtLabelSql = New System.Windows.Forms.TextBox()
        Me.txtLabelSqlParamName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.butLabelXsltExport = New System.Windows.Forms.Button()
        Me.butLabelXsltImport = New System.Windows.Forms.Button()
        Me.txtLabelXslt = New System.Windows.Forms.TextBox()
        Me.butLabelFileNameBrowse = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.butOk = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lbLabelTypes = New System.Windows.Forms.ListBox()
        Me.pnlSettings.SuspendLayout()
        CType(Me.nudConnection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPrintQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(21, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "ID:"
        '
        'butDelete
        '
        Me.butDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butDelete.Enabled = False
        Me.butDelete.Image = My.Resources.Resources.imgDelete
        Me.butDelete.Location = New System.Drawing.Point(31, 523)
        Me.butDelete.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.butDelete.Name = "butDelete"
        Me.butDelete.Size = New System.Drawing.Size(25, 25)
        Me.butDelete.TabIndex = 2
        Me.butDelete.UseVisualStyleBackColor = True
        '
        'butAdd
        '
        Me.butAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butAdd.Image = My.Resources.Resources.imgInsert
        Me.butAdd.Location = New System.Drawing.Point(0, 523)
        Me.butAdd.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.butAdd.Name = "butAdd"
        Me.butAdd.Size = New System.Drawing.Size(25, 25)
        Me.butAdd.TabIndex = 1
        Me.butAdd.UseVisualStyleBackColor = True
        '
        'butClose
        '
        Me.butClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butClose.Location = New System.Drawing.Point(746, 566)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(75, 23)
        Me.butClose.TabIndex = 5
        Me.butClose.Text = "&Close"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'txtLabelID
        '
        Me.txtLabelID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelID.Location = New System.Drawing.Point(72, 0)
        Me.txtLabelID.Margin = New System.Windows.Forms.Padding(3, 0, 0, 3)
        Me.txtLabelID.Name = "txtLabelID"
        Me.txtLabelID.ReadOnly = True
        Me.txtLabelID.Size = New System.Drawing.Size(533, 20)
        Me.txtLabelID.TabIndex = 1
        '
        'chkLabelEnabled
        '
        Me.chkLabelEnabled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLabelEnabled.Location = New System.Drawing.Point(72, 130)
        Me.chkLabelEnabled.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.chkLabelEnabled.Name = "chkLabelEnabled"
        Me.chkLabelEnabled.Size = New System.Drawing.Size(533, 17)
        Me.chkLabelEnabled.TabIndex = 9
        Me.chkLabelEnabled.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 131)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Enabled:"
        '
        'txtLabelFileName
        '
        Me.txtLabelFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelFileName.Location = New System.Drawing.Point(72, 49)
        Me.txtLabelFileName.Name = "txtLabelFileName"
        Me.txtLabelFileName.Size = New System.Drawing.Size(452, 20)
        Me.txtLabelFileName.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "File Name:"
        '
        'txtLabelName
        '
        Me.txtLabelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelName.Location = New System.Drawing.Point(72, 23)
        Me.txtLabelName.Margin = New System.Windows.Forms.Padding(3, 0, 0, 3)
        Me.txtLabelName.Name = "txtLabelName"
        Me.txtLabelName.Size = New System.Drawing.Size(533, 20)
        Me.txtLabelName.TabIndex = 3
        '
        'pnlSettings
        '
        Me.pnlSettings.Controls.Add(Me.nudConnection)
        Me.pnlSettings.Controls.Add(Me.lblConnectionID)
        Me.pnlSettings.Controls.Add(Me.nudPrintQuantity)
        Me.pnlSettings.Controls.Add(Me.Label7)
        Me.pnlSettings.Controls.Add(Me.cmbLabelOrientation)
        Me.pnlSettings.Controls.Add(Me.Label5)
        Me.pnlSettings.Controls.Add(Me.TabControl1)
        Me.pnlSettings.Controls.Add(Me.butLabelFileNameBrowse)
        Me.pnlSettings.Controls.Add(Me.Label6)
        Me.pnlSettings.Controls.Add(Me.txtLabelID)
        Me.pnlSettings.Controls.Add(Me.chkLabelEnabled)
        Me.pnlSettings.Controls.Add(Me.Label4)
        Me.pnlSettings.Controls.Add(Me.txtLabelFileName)
        Me.pnlSettings.Controls.Add(Me.Label2)
        Me.pnlSettings.Controls.Add(Me.txtLabelName)
        Me.pnlSettings.Controls.Add(Me.Label1)
        Me.pnlSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSettings.Enabled = False
        Me.pnlSettings.Location = New System.Drawing.Point(0, 0)
        Me.pnlSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Size = New System.Drawing.Size(605, 548)
        Me.pnlSettings.TabIndex = 0
        '
        'nudConnection
        '
        Me.nudConnection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudConnection.Location = New System.Drawing.Point(73, 151)
        Me.nudConnection.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudConnection.Name = "nudConnection"
        Me.nudConnection.Size = New System.Drawing.Size(533, 20)
        Me.nudConnection.TabIndex = 18
        '
        'lblConnectionID
        '
        Me.lblConnectionID.AutoSize = True
        Me.lblConnectionID.Location = New System.Drawing.Point(3, 153)
        Me.lblConnectionID.Name = "lblConnectionID"
        Me.lblConnectionID.Size = New System.Drawing.Size(64, 13)
        Me.lblConnectionID.TabIndex = 16
        Me.lblConnectionID.Text = "Connection:"
        '
        'nudPrintQuantity
        '
        Me.nudPrintQuantity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudPrintQuantity.Location = New System.Drawing.Point(72, 104)
        Me.nudPrintQuantity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPrintQuantity.Name = "nudPrintQuantity"
        Me.nudPrintQuantity.Size = New System.Drawing.Size(533, 20)
        Me.nudPrintQuantity.TabIndex = 15
        Me.nudPrintQuantity.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(50, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Print Qty:"
        '
        'cmbLabelOrientation
        '
        Me.cmbLabelOrientation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLabelOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLabelOrientation.FormattingEnabled = True
        Me.cmbLabelOrientation.Items.AddRange(New Object() {"Portrait", "Landscape90", "Portrait180", "Landscape270"})
        Me.cmbLabelOrientation.Location = New System.Drawing.Point(72, 76)
        Me.cmbLabelOrientation.Name = "cmbLabelOrientation"
        Me.cmbLabelOrientation.Size = New System.Drawing.Size(533, 21)
        Me.cmbLabelOrientation.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Orientation:"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(3, 176)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(602, 372)
        Me.TabControl1.TabIndex = 11
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.butLabelSqlExport)
        Me.TabPage1.Controls.Add(Me.butLabelSqlImport)
        Me.TabPage1.Controls.Add(Me.txtLabelSql)
        Me.TabPage1.Controls.Add(Me.txtLabelSqlParamName)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(594, 346)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "SQL"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'butLabelSqlExport
        '
        Me.butLabelSqlExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butLabelSqlExport.Location = New System.Drawing.Point(87, 317)
        Me.butLabelSqlExport.Name = "butLabelSqlExport"
        Me.butLabelSqlExport.Size = New System.Drawing.Size(75, 23)
        Me.butLabelSqlExport.TabIndex = 7
        Me.butLabelSqlExport.Text = "&Export..."
        Me.butLabelSqlExport.UseVisualStyleBackColor = True
        '
        'butLabelSqlImport
        '
        Me.butLabelSqlImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butLabelSqlImport.Location = New System.Drawing.Point(6, 317)
        Me.butLabelSqlImport.Name = "butLabelSqlImport"
        Me.butLabelSqlImport.Size = New System.Drawing.Size(75, 23)
        Me.butLabelSqlImport.TabIndex = 6
        Me.butLabelSqlImport.Text = "&Import..."
        Me.butLabelSqlImport.UseVisualStyleBackColor = True
        '
        'txtLabelSql
        '
        Me.txtLabelSql.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelSql.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLabelSql.Location = New System.Drawing.Point(6, 32)
        Me.txtLabelSql.Multiline = True
        Me.txtLabelSql.Name = "txtLabelSql"
        Me.txtLabelSql.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLabelSql.Size = New System.Drawing.Size(582, 279)
        Me.txtLabelSql.TabIndex = 5
        '
        'txtLabelSqlParamName
        '
        Me.txtLabelSqlParamName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelSqlParamName.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLabelSqlParamName.Location = New System.Drawing.Point(101, 6)
        Me.txtLabelSqlParamName.Name = "txtLabelSqlParamName"
        Me.txtLabelSqlParamName.Size = New System.Drawing.Size(487, 20)
        Me.txtLabelSqlParamName.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Parameter Name:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.butLabelXsltExport)
        Me.TabPage2.Controls.Add(Me.butLabelXsltImport)
        Me.TabPage2.Controls.Add(Me.txtLabelXslt)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(594, 346)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "XML Stylesheet"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'butLabelXsltExport
        '
        Me.butLabelXsltExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butLabelXsltExport.Location = New System.Drawing.Point(87, 317)
        Me.butLabelXsltExport.Name = "butLabelXsltExport"
        Me.butLabelXsltExport.Size = New System.Drawing.Size(75, 23)
        Me.butLabelXsltExport.TabIndex = 10
        Me.butLabelXsltExport.Text = "&Export..."
        Me.butLabelXsltExport.UseVisualStyleBackColor = True
        '
        'butLabelXsltImport
        '
        Me.butLabelXsltImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butLabelXsltImport.Location = New System.Drawing.Point(6, 317)
        Me.butLabelXsltImport.Name = "butLabelXsltImport"
        Me.butLabelXsltImport.Size = New System.Drawing.Size(75, 23)
        Me.butLabelXsltImport.TabIndex = 9
        Me.butLabelXsltImport.Text = "&Import..."
        Me.butLabelXsltImport.UseVisualStyleBackColor = True
        '
        'txtLabelXslt
        '
        Me.txtLabelXslt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabelXslt.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLabelXslt.Location = New System.Drawing.Point(6, 6)
        Me.txtLabelXslt.Multiline = True
        Me.txtLabelXslt.Name = "txtLabelXslt"
        Me.txtLabelXslt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLabelXslt.Size = New System.Drawing.Size(582, 305)
        Me.txtLabelXslt.TabIndex = 8
        '
        'butLabelFileNameBrowse
        '
        Me.butLabelFileNameBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butLabelFileNameBrowse.Location = New System.Drawing.Point(530, 47)
        Me.butLabelFileNameBrowse.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.butLabelFileNameBrowse.Name = "butLabelFileNameBrowse"
        Me.butLabelFileNameBrowse.Size = New System.Drawing.Size(75, 23)
        Me.butLabelFileNameBrowse.TabIndex = 10
        Me.butLabelFileNameBrowse.Text = "&Browse..."
        Me.butLabelFileNameBrowse.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Name:"
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.Location = New System.Drawing.Point(665, 566)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.TabIndex = 4
        Me.butOk.Text = "&OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.butDelete)
        Me.SplitContainer1.Panel1.Controls.Add(Me.butAdd)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lbLabelTypes)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlSettings)
        Me.SplitContainer1.Size = New System.Drawing.Size(809, 548)
        Me.SplitContainer1.SplitterDistance = 200
        Me.SplitContainer1.TabIndex = 3
        '
        'lbLabelTypes
        '
        Me.lbLabelTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbLabelTypes.FormattingEnabled = True
        Me.lbLabelTypes.IntegralHeight = False
        Me.lbLabelTypes.Location = New System.Drawing.Point(0, 0)
        Me.lbLabelTypes.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.lbLabelTypes.Name = "lbLabelTypes"
        Me.lbLabelTypes.Size = New System.Drawing.Size(200, 517)
        Me.lbLabelTypes.TabIndex = 0
        '
        'frmLabels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(833, 601)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.butOk)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLabels"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Labels"
        Me.pnlSettings.ResumeLayout(False)
        Me.pnlSettings.PerformLayout()
        CType(Me.nudConnection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPrintQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents butDelete As System.Windows.Forms.Button
    Friend WithEvents butAdd As System.Windows.Forms.Button
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents txtLabelID As System.Windows.Forms.TextBox
    Friend WithEvents chkLabelEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtLabelFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLabelName As System.Windows.Forms.TextBox
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents lbLabelTypes As ListBox
    Friend WithEvents butLabelFileNameBrowse As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents txtLabelSql As TextBox
    Friend WithEvents txtLabelSqlParamName As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents butLabelSqlExport As Button
    Friend WithEvents butLabelSqlImport As Button
    Friend WithEvents butLabelXsltExport As Button
    Friend WithEvents butLabelXsltImport As Button
    Friend WithEvents txtLabelXslt As TextBox
    Friend WithEvents cmbLabelOrientation As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents nudPrintQuantity As NumericUpDown
    Friend WithEvents Label7 As Label
    Friend WithEvents lblConnectionID As Label
    Friend WithEvents nudConnection As NumericUpDown
End Class
