<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SNP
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

    Friend WithEvents gpbSNPData As System.Windows.Forms.GroupBox
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblBP1 As System.Windows.Forms.Label
    Friend WithEvents lblBP2 As System.Windows.Forms.Label
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents btnBatch As System.Windows.Forms.Button
    Friend WithEvents fbdRawData As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents rboABI As System.Windows.Forms.RadioButton
    Friend WithEvents rboRSD As System.Windows.Forms.RadioButton
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents cbSequence As System.Windows.Forms.ComboBox
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents miStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rboABD As System.Windows.Forms.RadioButton
    Friend WithEvents rboSCF As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SNP))
        Me.gpbSNPData = New System.Windows.Forms.GroupBox
        Me.rboABD = New System.Windows.Forms.RadioButton
        Me.btnRemove = New System.Windows.Forms.Button
        Me.cbSequence = New System.Windows.Forms.ComboBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.rboSCF = New System.Windows.Forms.RadioButton
        Me.rboRSD = New System.Windows.Forms.RadioButton
        Me.rboABI = New System.Windows.Forms.RadioButton
        Me.lblBP2 = New System.Windows.Forms.Label
        Me.lblBP1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtB = New System.Windows.Forms.TextBox
        Me.txtEnd = New System.Windows.Forms.TextBox
        Me.txtA = New System.Windows.Forms.TextBox
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.btnBatch = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnAccept = New System.Windows.Forms.Button
        Me.fbdRawData = New System.Windows.Forms.FolderBrowserDialog
        Me.miStrip = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.miOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.miSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.gpbSNPData.SuspendLayout()
        Me.miStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbSNPData
        '
        Me.gpbSNPData.Controls.Add(Me.rboABD)
        Me.gpbSNPData.Controls.Add(Me.btnRemove)
        Me.gpbSNPData.Controls.Add(Me.cbSequence)
        Me.gpbSNPData.Controls.Add(Me.btnAdd)
        Me.gpbSNPData.Controls.Add(Me.rboSCF)
        Me.gpbSNPData.Controls.Add(Me.rboRSD)
        Me.gpbSNPData.Controls.Add(Me.rboABI)
        Me.gpbSNPData.Controls.Add(Me.lblBP2)
        Me.gpbSNPData.Controls.Add(Me.lblBP1)
        Me.gpbSNPData.Controls.Add(Me.Label2)
        Me.gpbSNPData.Controls.Add(Me.Label1)
        Me.gpbSNPData.Controls.Add(Me.txtB)
        Me.gpbSNPData.Controls.Add(Me.txtEnd)
        Me.gpbSNPData.Controls.Add(Me.txtA)
        Me.gpbSNPData.Controls.Add(Me.txtStart)
        Me.gpbSNPData.Location = New System.Drawing.Point(10, 27)
        Me.gpbSNPData.Name = "gpbSNPData"
        Me.gpbSNPData.Size = New System.Drawing.Size(279, 216)
        Me.gpbSNPData.TabIndex = 0
        Me.gpbSNPData.TabStop = False
        Me.gpbSNPData.Text = "SNP Sequence"
        '
        'rboABD
        '
        Me.rboABD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rboABD.Location = New System.Drawing.Point(17, 144)
        Me.rboABD.Name = "rboABD"
        Me.rboABD.Size = New System.Drawing.Size(59, 24)
        Me.rboABD.TabIndex = 18
        Me.rboABD.Text = "*.abd"
        Me.rboABD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(121, 180)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(67, 24)
        Me.btnRemove.TabIndex = 17
        Me.btnRemove.Text = "Remove"
        '
        'cbSequence
        '
        Me.cbSequence.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSequence.Enabled = False
        Me.cbSequence.FormattingEnabled = True
        Me.cbSequence.Location = New System.Drawing.Point(204, 183)
        Me.cbSequence.Name = "cbSequence"
        Me.cbSequence.Size = New System.Drawing.Size(56, 21)
        Me.cbSequence.TabIndex = 16
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(19, 180)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(88, 24)
        Me.btnAdd.TabIndex = 15
        Me.btnAdd.Text = "Add"
        '
        'rboSCF
        '
        Me.rboSCF.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rboSCF.Checked = True
        Me.rboSCF.Location = New System.Drawing.Point(207, 144)
        Me.rboSCF.Name = "rboSCF"
        Me.rboSCF.Size = New System.Drawing.Size(53, 24)
        Me.rboSCF.TabIndex = 14
        Me.rboSCF.TabStop = True
        Me.rboSCF.Text = "*.scf"
        Me.rboSCF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rboRSD
        '
        Me.rboRSD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rboRSD.Location = New System.Drawing.Point(152, 144)
        Me.rboRSD.Name = "rboRSD"
        Me.rboRSD.Size = New System.Drawing.Size(49, 24)
        Me.rboRSD.TabIndex = 13
        Me.rboRSD.Text = "*.rsd"
        Me.rboRSD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rboABI
        '
        Me.rboABI.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rboABI.Location = New System.Drawing.Point(82, 144)
        Me.rboABI.Name = "rboABI"
        Me.rboABI.Size = New System.Drawing.Size(59, 24)
        Me.rboABI.TabIndex = 12
        Me.rboABI.Text = "*.ab1"
        Me.rboABI.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBP2
        '
        Me.lblBP2.Location = New System.Drawing.Point(158, 64)
        Me.lblBP2.Name = "lblBP2"
        Me.lblBP2.Size = New System.Drawing.Size(72, 16)
        Me.lblBP2.TabIndex = 5
        Me.lblBP2.Text = "Allele two."
        Me.lblBP2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBP1
        '
        Me.lblBP1.Location = New System.Drawing.Point(39, 64)
        Me.lblBP1.Name = "lblBP1"
        Me.lblBP1.Size = New System.Drawing.Size(72, 16)
        Me.lblBP1.TabIndex = 3
        Me.lblBP1.Text = "Allele one."
        Me.lblBP1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(72, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "3' sequence"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(75, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "5' sequence."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtB
        '
        Me.txtB.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtB.Location = New System.Drawing.Point(236, 64)
        Me.txtB.MaxLength = 1
        Me.txtB.Name = "txtB"
        Me.txtB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtB.Size = New System.Drawing.Size(24, 20)
        Me.txtB.TabIndex = 6
        '
        'txtEnd
        '
        Me.txtEnd.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEnd.Location = New System.Drawing.Point(172, 112)
        Me.txtEnd.MaxLength = 10
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEnd.Size = New System.Drawing.Size(88, 20)
        Me.txtEnd.TabIndex = 8
        '
        'txtA
        '
        Me.txtA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtA.Location = New System.Drawing.Point(128, 64)
        Me.txtA.MaxLength = 1
        Me.txtA.Name = "txtA"
        Me.txtA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtA.Size = New System.Drawing.Size(24, 20)
        Me.txtA.TabIndex = 4
        '
        'txtStart
        '
        Me.txtStart.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtStart.Location = New System.Drawing.Point(172, 16)
        Me.txtStart.MaxLength = 10
        Me.txtStart.Name = "txtStart"
        Me.txtStart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStart.Size = New System.Drawing.Size(88, 20)
        Me.txtStart.TabIndex = 2
        '
        'btnBatch
        '
        Me.btnBatch.Enabled = False
        Me.btnBatch.Location = New System.Drawing.Point(27, 253)
        Me.btnBatch.Name = "btnBatch"
        Me.btnBatch.Size = New System.Drawing.Size(88, 24)
        Me.btnBatch.TabIndex = 11
        Me.btnBatch.Text = "Run batch"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(212, 253)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        '
        'btnAccept
        '
        Me.btnAccept.Location = New System.Drawing.Point(129, 253)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(67, 24)
        Me.btnAccept.TabIndex = 9
        Me.btnAccept.Text = "Find"
        '
        'fbdRawData
        '
        Me.fbdRawData.ShowNewFolderButton = False
        '
        'miStrip
        '
        Me.miStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.miStrip.Location = New System.Drawing.Point(0, 0)
        Me.miStrip.Name = "miStrip"
        Me.miStrip.Size = New System.Drawing.Size(301, 24)
        Me.miStrip.TabIndex = 12
        Me.miStrip.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miOpen, Me.miSaveAs})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'miOpen
        '
        Me.miOpen.Name = "miOpen"
        Me.miOpen.Size = New System.Drawing.Size(121, 22)
        Me.miOpen.Text = "&Open"
        '
        'miSaveAs
        '
        Me.miSaveAs.Name = "miSaveAs"
        Me.miSaveAs.Size = New System.Drawing.Size(121, 22)
        Me.miSaveAs.Text = "&Save as..."
        '
        'SNP
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(301, 292)
        Me.Controls.Add(Me.gpbSNPData)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAccept)
        Me.Controls.Add(Me.btnBatch)
        Me.Controls.Add(Me.miStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.miStrip
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SNP"
        Me.ShowInTaskbar = False
        Me.Text = "SNP"
        Me.gpbSNPData.ResumeLayout(False)
        Me.gpbSNPData.PerformLayout()
        Me.miStrip.ResumeLayout(False)
        Me.miStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
