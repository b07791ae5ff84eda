<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDone = New System.Windows.Forms.Button()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.cbOpenEachReport = New System.Windows.Forms.CheckBox()
        Me.regMain = New System.Windows.Forms.TabControl()
        Me.pgMain = New System.Windows.Forms.TabPage()
        Me.btnAbort = New System.Windows.Forms.Button()
        Me.dgvFiles = New System.Windows.Forms.DataGridView()
        Me.colFileIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colFilename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFileSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colActionIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colAction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colResults = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReport = New System.Windows.Forms.DataGridViewImageColumn()
        Me.lblLink = New System.Windows.Forms.Label()
        Me.pbStatus = New System.Windows.Forms.ProgressBar()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.picHint = New System.Windows.Forms.PictureBox()
        Me.pgOptions = New System.Windows.Forms.TabPage()
        Me.grpMisc = New System.Windows.Forms.GroupBox()
        Me.ucCommOptions = New NorreVia.ucCommonOptions()
        Me.tmrWait = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.regMain.SuspendLayout()
        Me.pgMain.SuspendLayout()
        CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHint, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgOptions.SuspendLayout()
        Me.grpMisc.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDone
        '
        resources.ApplyResources(Me.btnDone, "btnDone")
        Me.btnDone.BackColor = System.Drawing.SystemColors.Control
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Tag = ""
        Me.ttForm.SetToolTip(Me.btnDone, resources.GetString("btnDone.ToolTip"))
        Me.btnDone.UseVisualStyleBackColor = False
        '
        'picLogo
        '
        resources.ApplyResources(Me.picLogo, "picLogo")
        Me.picLogo.Image = Global.NorreVia.My.Resources.Resources.OBVATOLogo
        Me.picLogo.Name = "picLogo"
        Me.picLogo.TabStop = False
        Me.picLogo.Tag = ""
        Me.ttForm.SetToolTip(Me.picLogo, resources.GetString("picLogo.ToolTip"))
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.BackColor = System.Drawing.SystemColors.Control
        Me.btnHelp.Image = Global.NorreVia.My.Resources.Resources.Help_16
        Me.btnHelp.Name = "btnHelp"
        Me.ttForm.SetToolTip(Me.btnHelp, resources.GetString("btnHelp.ToolTip"))
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Control
        Me.btnInfo.Image = Global.NorreVia.My.Resources.Resources.Info_16
        Me.btnInfo.Name = "btnInfo"
        Me.ttForm.SetToolTip(Me.btnInfo, resources.GetString("btnInfo.ToolTip"))
        Me.btnInfo.UseVisualStyleBackColor = False
        '
        'btnLicense
        '
        resources.ApplyResources(Me.btnLicense, "btnLicense")
        Me.btnLicense.BackColor = System.Drawing.SystemColors.Control
        Me.btnLicense.Image = Global.NorreVia.My.Resources.Resources.License_16
        Me.btnLicense.Name = "btnLicense"
        Me.ttForm.SetToolTip(Me.btnLicense, resources.GetString("btnLicense.ToolTip"))
        Me.btnLicense.UseVisualStyleBackColor = False
        '
        'cbOpenEachReport
        '
        resources.ApplyResources(Me.cbOpenEachReport, "cbOpenEachReport")
        Me.cbOpenEachReport.Name = "cbOpenEachReport"
        Me.ttForm.SetToolTip(Me.cbOpenEachReport, resources.GetString("cbOpenEachReport.ToolTip"))
        Me.cbOpenEachReport.UseVisualStyleBackColor = True
        '
        'regMain
        '
        resources.ApplyResources(Me.regMain, "regMain")
        Me.regMain.Controls.Add(Me.pgMain)
        Me.regMain.Controls.Add(Me.pgOptions)
        Me.regMain.Multiline = True
        Me.regMain.Name = "regMain"
        Me.regMain.SelectedIndex = 0
        Me.ttForm.SetToolTip(Me.regMain, resources.GetString("regMain.ToolTip"))
        '
        'pgMain
        '
        resources.ApplyResources(Me.pgMain, "pgMain")
        Me.pgMain.BackColor = System.Drawing.Color.White
        Me.pgMain.Controls.Add(Me.btnAbort)
        Me.pgMain.Controls.Add(Me.dgvFiles)
        Me.pgMain.Controls.Add(Me.lblLink)
        Me.pgMain.Controls.Add(Me.pbStatus)
        Me.pgMain.Controls.Add(Me.lblHint)
        Me.pgMain.Controls.Add(Me.picHint)
        Me.pgMain.Name = "pgMain"
        Me.ttForm.SetToolTip(Me.pgMain, resources.GetString("pgMain.ToolTip"))
        '
        'btnAbort
        '
        resources.ApplyResources(Me.btnAbort, "btnAbort")
        Me.btnAbort.Image = Global.NorreVia.My.Resources.Resources.CancelScan_20
        Me.btnAbort.Name = "btnAbort"
        Me.ttForm.SetToolTip(Me.btnAbort, resources.GetString("btnAbort.ToolTip"))
        Me.btnAbort.UseVisualStyleBackColor = True
        '
        'dgvFiles
        '
        resources.ApplyResources(Me.dgvFiles, "dgvFiles")
        Me.dgvFiles.AllowUserToAddRows = False
        Me.dgvFiles.AllowUserToDeleteRows = False
        Me.dgvFiles.AllowUserToResizeColumns = False
        Me.dgvFiles.AllowUserToResizeRows = False
        Me.dgvFiles.BackgroundColor = System.Drawing.Color.White
        Me.dgvFiles.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFiles.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFileIcon, Me.colFilename, Me.colFileSize, Me.colActionIcon, Me.colAction, Me.colResults, Me.colReport})
        Me.dgvFiles.Name = "dgvFiles"
        Me.dgvFiles.RowHeadersVisible = False
        Me.dgvFiles.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvFiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFiles.ShowCellErrors = False
        Me.dgvFiles.ShowEditingIcon = False
        Me.ttForm.SetToolTip(Me.dgvFiles, resources.GetString("dgvFiles.ToolTip"))
        '
        'colFileIcon
        '
        resources.ApplyResources(Me.colFileIcon, "colFileIcon")
        Me.colFileIcon.Name = "colFileIcon"
        Me.colFileIcon.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colFilename
        '
        Me.colFilename.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colFilename, "colFilename")
        Me.colFilename.Name = "colFilename"
        Me.colFilename.ReadOnly = True
        Me.colFilename.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colFileSize
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "###,###,### KB"
        Me.colFileSize.DefaultCellStyle = DataGridViewCellStyle11
        resources.ApplyResources(Me.colFileSize, "colFileSize")
        Me.colFileSize.Name = "colFileSize"
        Me.colFileSize.ReadOnly = True
        Me.colFileSize.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colActionIcon
        '
        resources.ApplyResources(Me.colActionIcon, "colActionIcon")
        Me.colActionIcon.Name = "colActionIcon"
        Me.colActionIcon.ReadOnly = True
        Me.colActionIcon.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colAction
        '
        Me.colAction.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colAction, "colAction")
        Me.colAction.Name = "colAction"
        Me.colAction.ReadOnly = True
        Me.colAction.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colResults
        '
        Me.colResults.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colResults, "colResults")
        Me.colResults.Name = "colResults"
        Me.colResults.ReadOnly = True
        Me.colResults.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colReport
        '
        resources.ApplyResources(Me.colReport, "colReport")
        Me.colReport.Name = "colReport"
        Me.colReport.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'lblLink
        '
        resources.ApplyResources(Me.lblLink, "lblLink")
        Me.lblLink.ForeColor = System.Drawing.Color.Blue
        Me.lblLink.Name = "lblLink"
        Me.ttForm.SetToolTip(Me.lblLink, resources.GetString("lblLink.ToolTip"))
        '
        'pbStatus
        '
        resources.ApplyResources(Me.pbStatus, "pbStatus")
        Me.pbStatus.Name = "pbStatus"
        Me.pbStatus.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ttForm.SetToolTip(Me.pbStatus, resources.GetString("pbStatus.ToolTip"))
        '
        'lblHint
        '
        resources.ApplyResources(Me.lblHint, "lblHint")
        Me.lblHint.Name = "lblHint"
        Me.ttForm.SetToolTip(Me.lblHint, resources.GetString("lblHint.ToolTip"))
        '
        'picHint
        '
        resources.ApplyResources(Me.picHint, "picHint")
        Me.picHint.Image = Global.NorreVia.My.Resources.Resources.TechSupp_32
        Me.picHint.Name = "picHint"
        Me.picHint.TabStop = False
        Me.ttForm.SetToolTip(Me.picHint, resources.GetString("picHint.ToolTip"))
        '
        'pgOptions
        '
        resources.ApplyResources(Me.pgOptions, "pgOptions")
        Me.pgOptions.BackColor = System.Drawing.Color.White
        Me.pgOptions.Controls.Add(Me.grpMisc)
        Me.pgOptions.Controls.Add(Me.ucCommOptions)
        Me.pgOptions.Name = "pgOptions"
        Me.ttForm.SetToolTip(Me.pgOptions, resources.GetString("pgOptions.ToolTip"))
        '
        'grpMisc
        '
        resources.ApplyResources(Me.grpMisc, "grpMisc")
        Me.grpMisc.Controls.Add(Me.cbOpenEachReport)
        Me.grpMisc.Name = "grpMisc"
        Me.grpMisc.TabStop = False
        Me.ttForm.SetToolTip(Me.grpMisc, resources.GetString("grpMisc.ToolTip"))
        '
        'ucCommOptions
        '
        resources.ApplyResources(Me.ucCommOptions, "ucCommOptions")
        Me.ucCommOptions.ArrangeVertically = False
        Me.ucCommOptions.BackColor = System.Drawing.Color.Transparent
        Me.ucCommOptions.HideLanguageSettings = False
        Me.ucCommOptions.Name = "ucCommOptions"
        Me.ttForm.SetToolTip(Me.ucCommOptions, resources.GetString("ucCommOptions.ToolTip"))
        '
        'tmrWait
        '
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.regMain)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnLicense)
        Me.Controls.Add(Me.btnDone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ttForm.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.regMain.ResumeLayout(False)
        Me.pgMain.ResumeLayout(False)
        Me.pgMain.PerformLayout()
        CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHint, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgOptions.ResumeLayout(False)
        Me.pgOptions.PerformLayout()
        Me.grpMisc.ResumeLayout(False)
        Me.grpMisc.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents regMain As System.Windows.Forms.TabControl
    Friend WithEvents pgMain As System.Windows.Forms.TabPage
    Friend WithEvents pgOptions As System.Windows.Forms.TabPage
    Friend WithEvents grpMisc As System.Windows.Forms.GroupBox
    Friend WithEvents ucCommOptions As ucCommonOptions
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents picHint As System.Windows.Forms.PictureBox
    Friend WithEvents pbStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents lblLink As System.Windows.Forms.Label
    Friend WithEvents dgvFiles As DataGridView
    Friend WithEvents btnAbort As Button
    Friend WithEvents cbOpenEachReport As CheckBox
    Friend WithEvents tmrWait As System.Windows.Forms.Timer
    Friend WithEvents colFileIcon As DataGridViewImageColumn
    Friend WithEvents colFilename As DataGridViewTextBoxColumn
    Friend WithEvents colFileSize As DataGridViewTextBoxColumn
    Friend WithEvents colActionIcon As DataGridViewImageColumn
    Friend WithEvents colAction As DataGridViewTextBoxColumn
    Friend WithEvents colResults As DataGridViewTextBoxColumn
    Friend WithEvents colReport As DataGridViewImageColumn
End Class
