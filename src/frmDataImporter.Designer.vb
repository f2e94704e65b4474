<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataImporter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataImporter))
        Me.lblImportFrom = New System.Windows.Forms.Label()
        Me.btnSelectSource = New System.Windows.Forms.Button()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.dlgOpenSource = New System.Windows.Forms.OpenFileDialog()
        Me.PanelWelcome = New System.Windows.Forms.Panel()
        Me.btnClearDefaults = New System.Windows.Forms.Button()
        Me.cmbSourceType = New System.Windows.Forms.ComboBox()
        Me.PanelSelectSource = New System.Windows.Forms.Panel()
        Me.lblSelectSource = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.PanelImportTable = New System.Windows.Forms.Panel()
        Me.txtImportSettingsInfo = New System.Windows.Forms.TextBox()
        Me.txtAuthorItBoilerplateTopic = New System.Windows.Forms.TextBox()
        Me.cmbImportTable = New System.Windows.Forms.ComboBox()
        Me.lblBoilerplateTopic = New System.Windows.Forms.Label()
        Me.lblImportTable = New System.Windows.Forms.Label()
        Me.lblIDField = New System.Windows.Forms.Label()
        Me.cmbIDColumn = New System.Windows.Forms.ComboBox()
        Me.PanelMappings = New System.Windows.Forms.Panel()
        Me.cmbAuthorITMappingWorksheet = New System.Windows.Forms.ComboBox()
        Me.lblMappingTable = New System.Windows.Forms.Label()
        Me.picBanner = New System.Windows.Forms.PictureBox()
        Me.lblPluginName = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.lnkHelp = New System.Windows.Forms.LinkLabel()
        Me.lnkMoreInfo = New System.Windows.Forms.LinkLabel()
        Me.PanelWelcome.SuspendLayout()
        Me.PanelSelectSource.SuspendLayout()
        Me.PanelImportTable.SuspendLayout()
        Me.PanelMappings.SuspendLayout()
        CType(Me.picBanner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblImportFrom
        '
        Me.lblImportFrom.AutoSize = True
        Me.lblImportFrom.Location = New System.Drawing.Point(5, 9)
        Me.lblImportFrom.Name = "lblImportFrom"
        Me.lblImportFrom.Size = New System.Drawing.Size(65, 13)
        Me.lblImportFrom.TabIndex = 0
        Me.lblImportFrom.Text = "Import From:"
        '
        'btnSelectSource
        '
        Me.btnSelectSource.Location = New System.Drawing.Point(582, 30)
        Me.btnSelectSource.Name = "btnSelectSource"
        Me.btnSelectSource.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectSource.TabIndex = 2
        Me.btnSelectSource.Text = "Select..."
        Me.btnSelectSource.UseVisualStyleBackColor = True
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(6, 30)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(570, 20)
        Me.txtSource.TabIndex = 3
        '
        'dlgOpenSource
        '
        Me.dlgOpenSource.Filter = "Excel files|*.xls;*.xlsx"
        '
        'PanelWelcome
        '
        Me.PanelWelcome.Controls.Add(Me.btnClearDefaults)
        Me.PanelWelcome.Controls.Add(Me.cmbSourceType)
        Me.PanelWelcome.Controls.Add(Me.lblImportFrom)
        Me.PanelWelcome.Location = New System.Drawing.Point(10, 120)
        Me.PanelWelcome.Name = "PanelWelcome"
        Me.PanelWelcome.Size = New System.Drawing.Size(662, 43)
        Me.PanelWelcome.TabIndex = 5
        '
        'btnClearDefaults
        '
        Me.btnClearDefaults.Location = New System.Drawing.Point(562, 6)
        Me.btnClearDefaults.Name = "btnClearDefaults"
        Me.btnClearDefaults.Size = New System.Drawing.Size(84, 23)
        Me.btnClearDefaults.TabIndex = 15
        Me.btnClearDefaults.Text = "Clear Defaults"
        Me.btnClearDefaults.UseVisualStyleBackColor = True
        '
        'cmbSourceType
        '
        Me.cmbSourceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceType.FormattingEnabled = True
        Me.cmbSourceType.Location = New System.Drawing.Point(72, 6)
        Me.cmbSourceType.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbSourceType.Name = "cmbSourceType"
        Me.cmbSourceType.Size = New System.Drawing.Size(337, 21)
        Me.cmbSourceType.TabIndex = 2
        '
        'PanelSelectSource
        '
        Me.PanelSelectSource.Controls.Add(Me.lblSelectSource)
        Me.PanelSelectSource.Controls.Add(Me.btnSelectSource)
        Me.PanelSelectSource.Controls.Add(Me.txtSource)
        Me.PanelSelectSource.Location = New System.Drawing.Point(10, 169)
        Me.PanelSelectSource.Name = "PanelSelectSource"
        Me.PanelSelectSource.Size = New System.Drawing.Size(662, 68)
        Me.PanelSelectSource.TabIndex = 6
        '
        'lblSelectSource
        '
        Me.lblSelectSource.AutoSize = True
        Me.lblSelectSource.Location = New System.Drawing.Point(3, 10)
        Me.lblSelectSource.Name = "lblSelectSource"
        Me.lblSelectSource.Size = New System.Drawing.Size(147, 13)
        Me.lblSelectSource.TabIndex = 4
        Me.lblSelectSource.Text = "Select Spreadsheet to Import:"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(592, 533)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(486, 533)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.TabIndex = 8
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(405, 533)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 9
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'PanelImportTable
        '
        Me.PanelImportTable.Controls.Add(Me.lnkMoreInfo)
        Me.PanelImportTable.Controls.Add(Me.txtImportSettingsInfo)
        Me.PanelImportTable.Controls.Add(Me.txtAuthorItBoilerplateTopic)
        Me.PanelImportTable.Controls.Add(Me.cmbImportTable)
        Me.PanelImportTable.Controls.Add(Me.lblBoilerplateTopic)
        Me.PanelImportTable.Controls.Add(Me.lblImportTable)
        Me.PanelImportTable.Controls.Add(Me.lblIDField)
        Me.PanelImportTable.Controls.Add(Me.cmbIDColumn)
        Me.PanelImportTable.Location = New System.Drawing.Point(10, 252)
        Me.PanelImportTable.Name = "PanelImportTable"
        Me.PanelImportTable.Size = New System.Drawing.Size(662, 109)
        Me.PanelImportTable.TabIndex = 10
        '
        'txtImportSettingsInfo
        '
        Me.txtImportSettingsInfo.BackColor = System.Drawing.Color.White
        Me.txtImportSettingsInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtImportSettingsInfo.Enabled = False
        Me.txtImportSettingsInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtImportSettingsInfo.Location = New System.Drawing.Point(392, 34)
        Me.txtImportSettingsInfo.Multiline = True
        Me.txtImportSettingsInfo.Name = "txtImportSettingsInfo"
        Me.txtImportSettingsInfo.Size = New System.Drawing.Size(265, 63)
        Me.txtImportSettingsInfo.TabIndex = 6
        Me.txtImportSettingsInfo.Text = resources.GetString("txtImportSettingsInfo.Text")
        '
        'txtAuthorItBoilerplateTopic
        '
        Me.txtAuthorItBoilerplateTopic.Location = New System.Drawing.Point(140, 61)
        Me.txtAuthorItBoilerplateTopic.Name = "txtAuthorItBoilerplateTopic"
        Me.txtAuthorItBoilerplateTopic.Size = New System.Drawing.Size(93, 20)
        Me.txtAuthorItBoilerplateTopic.TabIndex = 5
        '
        'cmbImportTable
        '
        Me.cmbImportTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImportTable.FormattingEnabled = True
        Me.cmbImportTable.Location = New System.Drawing.Point(140, 7)
        Me.cmbImportTable.Name = "cmbImportTable"
        Me.cmbImportTable.Size = New System.Drawing.Size(246, 21)
        Me.cmbImportTable.TabIndex = 1
        '
        'lblBoilerplateTopic
        '
        Me.lblBoilerplateTopic.AutoSize = True
        Me.lblBoilerplateTopic.Location = New System.Drawing.Point(3, 64)
        Me.lblBoilerplateTopic.Name = "lblBoilerplateTopic"
        Me.lblBoilerplateTopic.Size = New System.Drawing.Size(131, 13)
        Me.lblBoilerplateTopic.TabIndex = 4
        Me.lblBoilerplateTopic.Text = "Author-it Boilerplate Topic:"
        '
        'lblImportTable
        '
        Me.lblImportTable.AutoSize = True
        Me.lblImportTable.Location = New System.Drawing.Point(3, 10)
        Me.lblImportTable.Name = "lblImportTable"
        Me.lblImportTable.Size = New System.Drawing.Size(94, 13)
        Me.lblImportTable.TabIndex = 0
        Me.lblImportTable.Text = "Import Worksheet:"
        '
        'lblIDField
        '
        Me.lblIDField.AutoSize = True
        Me.lblIDField.Location = New System.Drawing.Point(3, 37)
        Me.lblIDField.Name = "lblIDField"
        Me.lblIDField.Size = New System.Drawing.Size(84, 13)
        Me.lblIDField.TabIndex = 0
        Me.lblIDField.Text = "Internal ID Field:"
        '
        'cmbIDColumn
        '
        Me.cmbIDColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIDColumn.FormattingEnabled = True
        Me.cmbIDColumn.Location = New System.Drawing.Point(140, 34)
        Me.cmbIDColumn.Name = "cmbIDColumn"
        Me.cmbIDColumn.Size = New System.Drawing.Size(246, 21)
        Me.cmbIDColumn.TabIndex = 1
        '
        'PanelMappings
        '
        Me.PanelMappings.Controls.Add(Me.cmbAuthorITMappingWorksheet)
        Me.PanelMappings.Controls.Add(Me.lblMappingTable)
        Me.PanelMappings.Location = New System.Drawing.Point(10, 367)
        Me.PanelMappings.Name = "PanelMappings"
        Me.PanelMappings.Size = New System.Drawing.Size(662, 58)
        Me.PanelMappings.TabIndex = 11
        '
        'cmbAuthorITMappingWorksheet
        '
        Me.cmbAuthorITMappingWorksheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAuthorITMappingWorksheet.FormattingEnabled = True
        Me.cmbAuthorITMappingWorksheet.Location = New System.Drawing.Point(190, 6)
        Me.cmbAuthorITMappingWorksheet.Name = "cmbAuthorITMappingWorksheet"
        Me.cmbAuthorITMappingWorksheet.Size = New System.Drawing.Size(219, 21)
        Me.cmbAuthorITMappingWorksheet.TabIndex = 3
        '
        'lblMappingTable
        '
        Me.lblMappingTable.AutoSize = True
        Me.lblMappingTable.Location = New System.Drawing.Point(3, 9)
        Me.lblMappingTable.Name = "lblMappingTable"
        Me.lblMappingTable.Size = New System.Drawing.Size(182, 13)
        Me.lblMappingTable.TabIndex = 2
        Me.lblMappingTable.Text = "Author-it Object Mapping Worksheet:"
        '
        'picBanner
        '
        Me.picBanner.Image = CType(resources.GetObject("picBanner.Image"), System.Drawing.Image)
        Me.picBanner.Location = New System.Drawing.Point(-15, -1)
        Me.picBanner.Name = "picBanner"
        Me.picBanner.Size = New System.Drawing.Size(700, 111)
        Me.picBanner.TabIndex = 12
        Me.picBanner.TabStop = False
        '
        'lblPluginName
        '
        Me.lblPluginName.AutoSize = True
        Me.lblPluginName.Font = New System.Drawing.Font("Segoe UI Light", 16.0!)
        Me.lblPluginName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(116, Byte), Integer))
        Me.lblPluginName.Location = New System.Drawing.Point(12, 9)
        Me.lblPluginName.Name = "lblPluginName"
        Me.lblPluginName.Size = New System.Drawing.Size(232, 30)
        Me.lblPluginName.TabIndex = 13
        Me.lblPluginName.Text = "Author-it Data Importer"
        '
        'lblStep
        '
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Segoe UI Light", 20.25!)
        Me.lblStep.Location = New System.Drawing.Point(12, 39)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(94, 37)
        Me.lblStep.TabIndex = 14
        Me.lblStep.Text = "0. Step"
        '
        'lnkHelp
        '
        Me.lnkHelp.AutoSize = True
        Me.lnkHelp.Location = New System.Drawing.Point(7, 533)
        Me.lnkHelp.Name = "lnkHelp"
        Me.lnkHelp.Size = New System.Drawing.Size(29, 13)
        Me.lnkHelp.TabIndex = 11
        Me.lnkHelp.TabStop = True
        Me.lnkHelp.Text = "Help"
        '
        'lnkMoreInfo
        '
        Me.lnkMoreInfo.AutoSize = True
        Me.lnkMoreInfo.Location = New System.Drawing.Point(389, 87)
        Me.lnkMoreInfo.Name = "lnkMoreInfo"
        Me.lnkMoreInfo.Size = New System.Drawing.Size(52, 13)
        Me.lnkMoreInfo.TabIndex = 7
        Me.lnkMoreInfo.TabStop = True
        Me.lnkMoreInfo.Text = "More Info"
        '
        'frmDataImporter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(683, 566)
        Me.Controls.Add(Me.lnkHelp)
        Me.Controls.Add(Me.lblStep)
        Me.Controls.Add(Me.lblPluginName)
        Me.Controls.Add(Me.picBanner)
        Me.Controls.Add(Me.PanelWelcome)
        Me.Controls.Add(Me.PanelMappings)
        Me.Controls.Add(Me.PanelImportTable)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.PanelSelectSource)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(699, 605)
        Me.MinimumSize = New System.Drawing.Size(699, 605)
        Me.Name = "frmDataImporter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmRunMerge"
        Me.PanelWelcome.ResumeLayout(False)
        Me.PanelWelcome.PerformLayout()
        Me.PanelSelectSource.ResumeLayout(False)
        Me.PanelSelectSource.PerformLayout()
        Me.PanelImportTable.ResumeLayout(False)
        Me.PanelImportTable.PerformLayout()
        Me.PanelMappings.ResumeLayout(False)
        Me.PanelMappings.PerformLayout()
        CType(Me.picBanner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblImportFrom As Label
    Friend WithEvents btnSelectSource As Button
    Friend WithEvents txtSource As TextBox
    Friend WithEvents dlgOpenSource As OpenFileDialog
    Friend WithEvents PanelWelcome As Panel
    Friend WithEvents PanelSelectSource As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnNext As Button
    Friend WithEvents btnBack As Button
    Friend WithEvents PanelImportTable As Panel
    Friend WithEvents cmbImportTable As ComboBox
    Friend WithEvents lblImportTable As Label
    Friend WithEvents PanelMappings As Panel
    Friend WithEvents txtAuthorItBoilerplateTopic As TextBox
    Friend WithEvents lblBoilerplateTopic As Label
    Friend WithEvents cmbAuthorITMappingWorksheet As ComboBox
    Friend WithEvents lblMappingTable As Label
    Friend WithEvents cmbIDColumn As ComboBox
    Friend WithEvents lblIDField As Label
    Friend WithEvents picBanner As PictureBox
    Friend WithEvents lblPluginName As Label
    Friend WithEvents lblStep As Label
    Friend WithEvents lblSelectSource As Label
    Friend WithEvents txtImportSettingsInfo As TextBox
    Friend WithEvents cmbSourceType As ComboBox
    Friend WithEvents lnkHelp As LinkLabel
    Friend WithEvents btnClearDefaults As Button
    Friend WithEvents lnkMoreInfo As LinkLabel
End Class
