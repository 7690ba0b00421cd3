<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SNPImage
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

    Friend WithEvents picSnp As System.Windows.Forms.PictureBox
    Friend WithEvents sfRawData As System.Windows.Forms.SaveFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SNPImage))
        Me.picSnp = New System.Windows.Forms.PictureBox()
        Me.sfRawData = New System.Windows.Forms.SaveFileDialog()
        CType(Me.picSnp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picSnp
        '
        Me.picSnp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picSnp.Location = New System.Drawing.Point(0, 0)
        Me.picSnp.Name = "picSnp"
        Me.picSnp.Size = New System.Drawing.Size(292, 266)
        Me.picSnp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picSnp.TabIndex = 0
        Me.picSnp.TabStop = False
        '
        'SNPImage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.picSnp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SNPImage"
        Me.ShowInTaskbar = False
        Me.Text = "gSNP image."
        CType(Me.picSnp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
