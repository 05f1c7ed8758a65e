<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.lblSourceText = New System.Windows.Forms.Label()
        Me.txtSourceText = New System.Windows.Forms.TextBox()
        Me.lblSrcImages = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.lblTiffsSplit = New System.Windows.Forms.Label()
        Me.txtTiffsSplit = New System.Windows.Forms.TextBox()
        Me.lblTiffsSplitHint = New System.Windows.Forms.Label()
        Me.grpDestination = New System.Windows.Forms.GroupBox()
        Me.lblDestServer = New System.Windows.Forms.Label()
        Me.txtDestServer = New System.Windows.Forms.TextBox()
        Me.lblDestDatabase = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.lblDestUser = New System.Windows.Forms.Label()
        Me.txtDestUser = New System.Windows.Forms.TextBox()
        Me.lblDestPassword = New System.Windows.Forms.Label()
        Me.txtDestPassword = New System.Windows.Forms.TextBox()
        Me.grpImageFiles = New System.Windows.Forms.GroupBox()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.grpOptions = New System.Windows.Forms.GroupBox()
        Me.lblStartDoc = New System.Windows.Forms.Label()
        Me.txtStartDoc = New System.Windows.Forms.TextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.txtDate = New System.Windows.Forms.TextBox()
        Me.lblDepartments = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.grpSections = New System.Windows.Forms.GroupBox()
        Me.chkSubdivisions = New System.Windows.Forms.CheckBox()
        Me.chkInstruments = New System.Windows.Forms.CheckBox()
        Me.chkCustomers = New System.Windows.Forms.CheckBox()
        Me.chkDocuments = New System.Windows.Forms.CheckBox()
        Me.chkLegals = New System.Windows.Forms.CheckBox()
        Me.chkHistoricalIndex = New System.Windows.Forms.CheckBox()
        Me.chkAssumedNames = New System.Windows.Forms.CheckBox()
        Me.chkBirth = New System.Windows.Forms.CheckBox()
        Me.chkDeath = New System.Windows.Forms.CheckBox()
        Me.chkMarriage = New System.Windows.Forms.CheckBox()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.grpSource.SuspendLayout()
        Me.grpDestination.SuspendLayout()
        Me.grpImageFiles.SuspendLayout()
        Me.grpOptions.SuspendLayout()
        Me.grpSections.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.lblTiffsSplitHint)
        Me.grpSource.Controls.Add(Me.txtTiffsSplit)
        Me.grpSource.Controls.Add(Me.lblTiffsSplit)
        Me.grpSource.Controls.Add(Me.txtSrcImages)
        Me.grpSource.Controls.Add(Me.lblSrcImages)
        Me.grpSource.Controls.Add(Me.txtSourceText)
        Me.grpSource.Controls.Add(Me.lblSourceText)
        Me.grpSource.Location = New System.Drawing.Point(12, 12)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(300, 138)
        Me.grpSource.TabIndex = 0
        Me.grpSource.TabStop = False
        Me.grpSource.Text = "Source"
        '
        'lblSourceText
        '
        Me.lblSourceText.AutoSize = True
        Me.lblSourceText.Location = New System.Drawing.Point(10, 27)
        Me.lblSourceText.Name = "lblSourceText"
        Me.lblSourceText.Size = New System.Drawing.Size(106, 13)
        Me.lblSourceText.TabIndex = 0
        Me.lblSourceText.Text = "ODBC data source:"
        '
        'txtSourceText
        '
        Me.txtSourceText.Location = New System.Drawing.Point(124, 24)
        Me.txtSourceText.Name = "txtSourceText"
        Me.txtSourceText.Size = New System.Drawing.Size(164, 20)
        Me.txtSourceText.TabIndex = 1
        '
        'lblSrcImages
        '
        Me.lblSrcImages.AutoSize = True
        Me.lblSrcImages.Location = New System.Drawing.Point(10, 55)
        Me.lblSrcImages.Name = "lblSrcImages"
        Me.lblSrcImages.Size = New System.Drawing.Size(112, 13)
        Me.lblSrcImages.TabIndex = 2
        Me.lblSrcImages.Text = "Image root folder:"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(124, 52)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(164, 20)
        Me.txtSrcImages.TabIndex = 3
        '
        'lblTiffsSplit
        '
        Me.lblTiffsSplit.AutoSize = True
        Me.lblTiffsSplit.Location = New System.Drawing.Point(10, 83)
        Me.lblTiffsSplit.Name = "lblTiffsSplit"
        Me.lblTiffsSplit.Size = New System.Drawing.Size(124, 13)
        Me.lblTiffsSplit.TabIndex = 4
        Me.lblTiffsSplit.Text = "TIFFs already split:"
        '
        'txtTiffsSplit
        '
        Me.txtTiffsSplit.Location = New System.Drawing.Point(124, 80)
        Me.txtTiffsSplit.Name = "txtTiffsSplit"
        Me.txtTiffsSplit.Size = New System.Drawing.Size(60, 20)
        Me.txtTiffsSplit.TabIndex = 5
        '
        'lblTiffsSplitHint
        '
        Me.lblTiffsSplitHint.AutoSize = True
        Me.lblTiffsSplitHint.Location = New System.Drawing.Point(190, 83)
        Me.lblTiffsSplitHint.Name = "lblTiffsSplitHint"
        Me.lblTiffsSplitHint.Size = New System.Drawing.Size(64, 13)
        Me.lblTiffsSplitHint.TabIndex = 6
        Me.lblTiffsSplitHint.Text = "(Yes / No)"
        '
        'grpDestination
        '
        Me.grpDestination.Controls.Add(Me.txtDestPassword)
        Me.grpDestination.Controls.Add(Me.lblDestPassword)
        Me.grpDestination.Controls.Add(Me.txtDestUser)
        Me.grpDestination.Controls.Add(Me.lblDestUser)
        Me.grpDestination.Controls.Add(Me.txtDestDatabase)
        Me.grpDestination.Controls.Add(Me.lblDestDatabase)
        Me.grpDestination.Controls.Add(Me.txtDestServer)
        Me.grpDestination.Controls.Add(Me.lblDestServer)
        Me.grpDestination.Location = New System.Drawing.Point(318, 12)
        Me.grpDestination.Name = "grpDestination"
        Me.grpDestination.Size = New System.Drawing.Size(294, 138)
        Me.grpDestination.TabIndex = 1
        Me.grpDestination.TabStop = False
        Me.grpDestination.Text = "Destination"
        '
        'lblDestServer
        '
        Me.lblDestServer.AutoSize = True
        Me.lblDestServer.Location = New System.Drawing.Point(10, 27)
        Me.lblDestServer.Name = "lblDestServer"
        Me.lblDestServer.Size = New System.Drawing.Size(46, 13)
        Me.lblDestServer.TabIndex = 0
        Me.lblDestServer.Text = "Server:"
        '
        'txtDestServer
        '
        Me.txtDestServer.Location = New System.Drawing.Point(100, 24)
        Me.txtDestServer.Name = "txtDestServer"
        Me.txtDestServer.Size = New System.Drawing.Size(182, 20)
        Me.txtDestServer.TabIndex = 1
        '
        'lblDestDatabase
        '
        Me.lblDestDatabase.AutoSize = True
        Me.lblDestDatabase.Location = New System.Drawing.Point(10, 55)
        Me.lblDestDatabase.Name = "lblDestDatabase"
        Me.lblDestDatabase.Size = New System.Drawing.Size(58, 13)
        Me.lblDestDatabase.TabIndex = 2
        Me.lblDestDatabase.Text = "Database:"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(100, 52)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(182, 20)
        Me.txtDestDatabase.TabIndex = 3
        '
        'lblDestUser
        '
        Me.lblDestUser.AutoSize = True
        Me.lblDestUser.Location = New System.Drawing.Point(10, 83)
        Me.lblDestUser.Name = "lblDestUser"
        Me.lblDestUser.Size = New System.Drawing.Size(34, 13)
        Me.lblDestUser.TabIndex = 4
        Me.lblDestUser.Text = "User:"
        '
        'txtDestUser
        '
        Me.txtDestUser.Location = New System.Drawing.Point(100, 80)
        Me.txtDestUser.Name = "txtDestUser"
        Me.txtDestUser.Size = New System.Drawing.Size(182, 20)
        Me.txtDestUser.TabIndex = 5
        '
        'lblDestPassword
        '
        Me.lblDestPassword.AutoSize = True
        Me.lblDestPassword.Location = New System.Drawing.Point(10, 111)
        Me.lblDestPassword.Name = "lblDestPassword"
        Me.lblDestPassword.Size = New System.Drawing.Size(58, 13)
        Me.lblDestPassword.TabIndex = 6
        Me.lblDestPassword.Text = "Password:"
        '
        'txtDestPassword
        '
        Me.txtDestPassword.Location = New System.Drawing.Point(100, 108)
        Me.txtDestPassword.Name = "txtDestPassword"
        Me.txtDestPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDestPassword.Size = New System.Drawing.Size(182, 20)
        Me.txtDestPassword.TabIndex = 7
        '
        'grpImageFiles
        '
        Me.grpImageFiles.Controls.Add(Me.radMove)
        Me.grpImageFiles.Controls.Add(Me.radCopySkip)
        Me.grpImageFiles.Controls.Add(Me.radCopy)
        Me.grpImageFiles.Location = New System.Drawing.Point(12, 156)
        Me.grpImageFiles.Name = "grpImageFiles"
        Me.grpImageFiles.Size = New System.Drawing.Size(300, 110)
        Me.grpImageFiles.TabIndex = 2
        Me.grpImageFiles.TabStop = False
        Me.grpImageFiles.Text = "Image files"
        '
        'radCopy
        '
        Me.radCopy.AutoSize = True
        Me.radCopy.Checked = True
        Me.radCopy.Location = New System.Drawing.Point(12, 24)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(170, 17)
        Me.radCopy.TabIndex = 0
        Me.radCopy.TabStop = True
        Me.radCopy.Text = "Copy (overwrite existing)"
        Me.radCopy.UseVisualStyleBackColor = True
        '
        'radCopySkip
        '
        Me.radCopySkip.AutoSize = True
        Me.radCopySkip.Location = New System.Drawing.Point(12, 49)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(140, 17)
        Me.radCopySkip.TabIndex = 1
        Me.radCopySkip.Text = "Copy (skip existing)"
        Me.radCopySkip.UseVisualStyleBackColor = True
        '
        'radMove
        '
        Me.radMove.AutoSize = True
        Me.radMove.Location = New System.Drawing.Point(12, 74)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(44, 17)
        Me.radMove.TabIndex = 2
        Me.radMove.Text = "Move"
        Me.radMove.UseVisualStyleBackColor = True
        '
        'grpOptions
        '
        Me.grpOptions.Controls.Add(Me.cboDepartments)
        Me.grpOptions.Controls.Add(Me.lblDepartments)
        Me.grpOptions.Controls.Add(Me.txtDate)
        Me.grpOptions.Controls.Add(Me.lblDate)
        Me.grpOptions.Controls.Add(Me.txtStartDoc)
        Me.grpOptions.Controls.Add(Me.lblStartDoc)
        Me.grpOptions.Location = New System.Drawing.Point(318, 156)
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.Size = New System.Drawing.Size(294, 110)
        Me.grpOptions.TabIndex = 3
        Me.grpOptions.TabStop = False
        Me.grpOptions.Text = "Options"
        '
        'lblStartDoc
        '
        Me.lblStartDoc.AutoSize = True
        Me.lblStartDoc.Location = New System.Drawing.Point(10, 27)
        Me.lblStartDoc.Name = "lblStartDoc"
        Me.lblStartDoc.Size = New System.Drawing.Size(130, 13)
        Me.lblStartDoc.TabIndex = 0
        Me.lblStartDoc.Text = "Start after document:"
        '
        'txtStartDoc
        '
        Me.txtStartDoc.Location = New System.Drawing.Point(130, 24)
        Me.txtStartDoc.Name = "txtStartDoc"
        Me.txtStartDoc.Size = New System.Drawing.Size(152, 20)
        Me.txtStartDoc.TabIndex = 1
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(10, 55)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(112, 13)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Filed before date:"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(130, 52)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(152, 20)
        Me.txtDate.TabIndex = 3
        '
        'lblDepartments
        '
        Me.lblDepartments.AutoSize = True
        Me.lblDepartments.Location = New System.Drawing.Point(10, 83)
        Me.lblDepartments.Name = "lblDepartments"
        Me.lblDepartments.Size = New System.Drawing.Size(70, 13)
        Me.lblDepartments.TabIndex = 4
        Me.lblDepartments.Text = "Department:"
        '
        'cboDepartments
        '
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(130, 80)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(152, 21)
        Me.cboDepartments.TabIndex = 5
        '
        'grpSections
        '
        Me.grpSections.Controls.Add(Me.chkImages)
        Me.grpSections.Controls.Add(Me.chkMarriage)
        Me.grpSections.Controls.Add(Me.chkDeath)
        Me.grpSections.Controls.Add(Me.chkBirth)
        Me.grpSections.Controls.Add(Me.chkAssumedNames)
        Me.grpSections.Controls.Add(Me.chkHistoricalIndex)
        Me.grpSections.Controls.Add(Me.chkLegals)
        Me.grpSections.Controls.Add(Me.chkDocuments)
        Me.grpSections.Controls.Add(Me.chkCustomers)
        Me.grpSections.Controls.Add(Me.chkInstruments)
        Me.grpSections.Controls.Add(Me.chkSubdivisions)
        Me.grpSections.Location = New System.Drawing.Point(12, 272)
        Me.grpSections.Name = "grpSections"
        Me.grpSections.Size = New System.Drawing.Size(600, 102)
        Me.grpSections.TabIndex = 4
        Me.grpSections.TabStop = False
        Me.grpSections.Text = "Sections to convert"
        '
        'chkSubdivisions
        '
        Me.chkSubdivisions.AutoSize = True
        Me.chkSubdivisions.Location = New System.Drawing.Point(16, 24)
        Me.chkSubdivisions.Name = "chkSubdivisions"
        Me.chkSubdivisions.Size = New System.Drawing.Size(92, 17)
        Me.chkSubdivisions.TabIndex = 0
        Me.chkSubdivisions.Text = "Subdivisions"
        Me.chkSubdivisions.UseVisualStyleBackColor = True
        '
        'chkInstruments
        '
        Me.chkInstruments.AutoSize = True
        Me.chkInstruments.Location = New System.Drawing.Point(162, 24)
        Me.chkInstruments.Name = "chkInstruments"
        Me.chkInstruments.Size = New System.Drawing.Size(86, 17)
        Me.chkInstruments.TabIndex = 1
        Me.chkInstruments.Text = "Instruments"
        Me.chkInstruments.UseVisualStyleBackColor = True
        '
        'chkCustomers
        '
        Me.chkCustomers.AutoSize = True
        Me.chkCustomers.Location = New System.Drawing.Point(308, 24)
        Me.chkCustomers.Name = "chkCustomers"
        Me.chkCustomers.Size = New System.Drawing.Size(74, 17)
        Me.chkCustomers.TabIndex = 2
        Me.chkCustomers.Text = "Customers"
        Me.chkCustomers.UseVisualStyleBackColor = True
        '
        'chkDocuments
        '
        Me.chkDocuments.AutoSize = True
        Me.chkDocuments.Location = New System.Drawing.Point(454, 24)
        Me.chkDocuments.Name = "chkDocuments"
        Me.chkDocuments.Size = New System.Drawing.Size(74, 17)
        Me.chkDocuments.TabIndex = 3
        Me.chkDocuments.Text = "Documents"
        Me.chkDocuments.UseVisualStyleBackColor = True
        '
        'chkLegals
        '
        Me.chkLegals.AutoSize = True
        Me.chkLegals.Location = New System.Drawing.Point(16, 49)
        Me.chkLegals.Name = "chkLegals"
        Me.chkLegals.Size = New System.Drawing.Size(56, 17)
        Me.chkLegals.TabIndex = 4
        Me.chkLegals.Text = "Legals"
        Me.chkLegals.UseVisualStyleBackColor = True
        '
        'chkHistoricalIndex
        '
        Me.chkHistoricalIndex.AutoSize = True
        Me.chkHistoricalIndex.Location = New System.Drawing.Point(162, 49)
        Me.chkHistoricalIndex.Name = "chkHistoricalIndex"
        Me.chkHistoricalIndex.Size = New System.Drawing.Size(116, 17)
        Me.chkHistoricalIndex.TabIndex = 5
        Me.chkHistoricalIndex.Text = "Historical Index"
        Me.chkHistoricalIndex.UseVisualStyleBackColor = True
        '
        'chkAssumedNames
        '
        Me.chkAssumedNames.AutoSize = True
        Me.chkAssumedNames.Location = New System.Drawing.Point(308, 49)
        Me.chkAssumedNames.Name = "chkAssumedNames"
        Me.chkAssumedNames.Size = New System.Drawing.Size(98, 17)
        Me.chkAssumedNames.TabIndex = 6
        Me.chkAssumedNames.Text = "Assumed Names"
        Me.chkAssumedNames.UseVisualStyleBackColor = True
        '
        'chkBirth
        '
        Me.chkBirth.AutoSize = True
        Me.chkBirth.Location = New System.Drawing.Point(454, 49)
        Me.chkBirth.Name = "chkBirth"
        Me.chkBirth.Size = New System.Drawing.Size(50, 17)
        Me.chkBirth.TabIndex = 7
        Me.chkBirth.Text = "Birth"
        Me.chkBirth.UseVisualStyleBackColor = True
        '
        'chkDeath
        '
        Me.chkDeath.AutoSize = True
        Me.chkDeath.Location = New System.Drawing.Point(16, 74)
        Me.chkDeath.Name = "chkDeath"
        Me.chkDeath.Size = New System.Drawing.Size(50, 17)
        Me.chkDeath.TabIndex = 8
        Me.chkDeath.Text = "Death"
        Me.chkDeath.UseVisualStyleBackColor = True
        '
        'chkMarriage
        '
        Me.chkMarriage.AutoSize = True
        Me.chkMarriage.Location = New System.Drawing.Point(162, 74)
        Me.chkMarriage.Name = "chkMarriage"
        Me.chkMarriage.Size = New System.Drawing.Size(122, 17)
        Me.chkMarriage.TabIndex = 9
        Me.chkMarriage.Text = "Marriage Licenses"
        Me.chkMarriage.UseVisualStyleBackColor = True
        '
        'chkImages
        '
        Me.chkImages.AutoSize = True
        Me.chkImages.Location = New System.Drawing.Point(308, 74)
        Me.chkImages.Name = "chkImages"
        Me.chkImages.Size = New System.Drawing.Size(56, 17)
        Me.chkImages.TabIndex = 10
        Me.chkImages.Text = "Images"
        Me.chkImages.UseVisualStyleBackColor = True
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(512, 382)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(100, 28)
        Me.btnConvert.TabIndex = 5
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 418)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(600, 20)
        Me.pbProgress.TabIndex = 6
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 444)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(600, 28)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "Ready"
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnConvert
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 481)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.grpSections)
        Me.Controls.Add(Me.grpOptions)
        Me.Controls.Add(Me.grpImageFiles)
        Me.Controls.Add(Me.grpDestination)
        Me.Controls.Add(Me.grpSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BellaRex Conversion"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDestination.ResumeLayout(False)
        Me.grpDestination.PerformLayout()
        Me.grpImageFiles.ResumeLayout(False)
        Me.grpImageFiles.PerformLayout()
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.grpSections.ResumeLayout(False)
        Me.grpSections.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents lblSourceText As System.Windows.Forms.Label
    Friend WithEvents txtSourceText As System.Windows.Forms.TextBox
    Friend WithEvents lblSrcImages As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents lblTiffsSplit As System.Windows.Forms.Label
    Friend WithEvents txtTiffsSplit As System.Windows.Forms.TextBox
    Friend WithEvents lblTiffsSplitHint As System.Windows.Forms.Label
    Friend WithEvents grpDestination As System.Windows.Forms.GroupBox
    Friend WithEvents lblDestServer As System.Windows.Forms.Label
    Friend WithEvents txtDestServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDestDatabase As System.Windows.Forms.Label
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents lblDestUser As System.Windows.Forms.Label
    Friend WithEvents txtDestUser As System.Windows.Forms.TextBox
    Friend WithEvents lblDestPassword As System.Windows.Forms.Label
    Friend WithEvents txtDestPassword As System.Windows.Forms.TextBox
    Friend WithEvents grpImageFiles As System.Windows.Forms.GroupBox
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents lblStartDoc As System.Windows.Forms.Label
    Friend WithEvents txtStartDoc As System.Windows.Forms.TextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents lblDepartments As System.Windows.Forms.Label
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents grpSections As System.Windows.Forms.GroupBox
    Friend WithEvents chkSubdivisions As System.Windows.Forms.CheckBox
    Friend WithEvents chkInstruments As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomers As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocuments As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegals As System.Windows.Forms.CheckBox
    Friend WithEvents chkHistoricalIndex As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssumedNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkBirth As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeath As System.Windows.Forms.CheckBox
    Friend WithEvents chkMarriage As System.Windows.Forms.CheckBox
    Friend WithEvents chkImages As System.Windows.Forms.CheckBox
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
