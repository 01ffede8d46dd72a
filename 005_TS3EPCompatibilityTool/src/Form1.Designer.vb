<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Me.txtPackage = New System.Windows.Forms.TextBox
        Me.btnLocatePackage = New System.Windows.Forms.Button
        Me.grpEPSelector = New System.Windows.Forms.GroupBox
        Me.flow_EpSelector = New System.Windows.Forms.FlowLayoutPanel
        Me.btnConvert = New System.Windows.Forms.Button
        Me.PackageChooser = New System.Windows.Forms.OpenFileDialog
        Me.btnChooseDirectory = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.txtStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.progressStatus = New System.Windows.Forms.ToolStripProgressBar
        Me.FormUpdater = New System.Windows.Forms.Timer(Me.components)
        Me.FolderChooser = New System.Windows.Forms.FolderBrowserDialog
        Me.grpAdvancedOnly = New System.Windows.Forms.GroupBox
        Me.flow_AdvancedOnly = New System.Windows.Forms.FlowLayoutPanel
        Me.checkUseArbitraryBitFlags = New System.Windows.Forms.CheckBox
        Me.txtArbitraryBitFlags = New System.Windows.Forms.TextBox
        Me.radio_ADVDecimal = New System.Windows.Forms.RadioButton
        Me.radio_ADVHex = New System.Windows.Forms.RadioButton
        Me.grpEPSelector.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.grpAdvancedOnly.SuspendLayout()
        Me.flow_AdvancedOnly.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPackage
        '
        Me.txtPackage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPackage.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPackage.Location = New System.Drawing.Point(12, 12)
        Me.txtPackage.Name = "txtPackage"
        Me.txtPackage.Size = New System.Drawing.Size(635, 26)
        Me.txtPackage.TabIndex = 0
        '
        'btnLocatePackage
        '
        Me.btnLocatePackage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLocatePackage.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLocatePackage.Location = New System.Drawing.Point(653, 8)
        Me.btnLocatePackage.Name = "btnLocatePackage"
        Me.btnLocatePackage.Size = New System.Drawing.Size(114, 36)
        Me.btnLocatePackage.TabIndex = 1
        Me.btnLocatePackage.Text = "Choose File(s)"
        Me.btnLocatePackage.UseVisualStyleBackColor = True
        '
        'grpEPSelector
        '
        Me.grpEPSelector.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpEPSelector.Controls.Add(Me.flow_EpSelector)
        Me.grpEPSelector.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpEPSelector.Location = New System.Drawing.Point(12, 50)
        Me.grpEPSelector.Name = "grpEPSelector"
        Me.grpEPSelector.Size = New System.Drawing.Size(675, 146)
        Me.grpEPSelector.TabIndex = 2
        Me.grpEPSelector.TabStop = False
        Me.grpEPSelector.Text = "Set EPFlags for the following Expansion Packs:"
        '
        'flow_EpSelector
        '
        Me.flow_EpSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flow_EpSelector.Location = New System.Drawing.Point(3, 22)
        Me.flow_EpSelector.Name = "flow_EpSelector"
        Me.flow_EpSelector.Size = New System.Drawing.Size(669, 121)
        Me.flow_EpSelector.TabIndex = 3
        '
        'btnConvert
        '
        Me.btnConvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConvert.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnConvert.Location = New System.Drawing.Point(699, 50)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(190, 45)
        Me.btnConvert.TabIndex = 3
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'PackageChooser
        '
        Me.PackageChooser.Filter = "Package File|*.package"
        Me.PackageChooser.Multiselect = True
        Me.PackageChooser.SupportMultiDottedExtensions = True
        Me.PackageChooser.Title = "Please select the package file that you would like to convert."
        '
        'btnChooseDirectory
        '
        Me.btnChooseDirectory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChooseDirectory.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnChooseDirectory.Location = New System.Drawing.Point(773, 8)
        Me.btnChooseDirectory.Name = "btnChooseDirectory"
        Me.btnChooseDirectory.Size = New System.Drawing.Size(121, 36)
        Me.btnChooseDirectory.TabIndex = 4
        Me.btnChooseDirectory.Text = "Choose Directory"
        Me.btnChooseDirectory.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.txtStatus, Me.progressStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 199)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(898, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(56, 17)
        Me.lblStatus.Text = "Status:"
        '
        'txtStatus
        '
        Me.txtStatus.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(827, 17)
        Me.txtStatus.Spring = True
        Me.txtStatus.Text = "STATUS"
        '
        'progressStatus
        '
        Me.progressStatus.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.progressStatus.Name = "progressStatus"
        Me.progressStatus.Size = New System.Drawing.Size(100, 16)
        Me.progressStatus.Visible = False
        '
        'FormUpdater
        '
        '
        'grpAdvancedOnly
        '
        Me.grpAdvancedOnly.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAdvancedOnly.Controls.Add(Me.flow_AdvancedOnly)
        Me.grpAdvancedOnly.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAdvancedOnly.Location = New System.Drawing.Point(693, 105)
        Me.grpAdvancedOnly.Name = "grpAdvancedOnly"
        Me.grpAdvancedOnly.Size = New System.Drawing.Size(193, 91)
        Me.grpAdvancedOnly.TabIndex = 4
        Me.grpAdvancedOnly.TabStop = False
        Me.grpAdvancedOnly.Text = "Advanced Only"
        '
        'flow_AdvancedOnly
        '
        Me.flow_AdvancedOnly.Controls.Add(Me.checkUseArbitraryBitFlags)
        Me.flow_AdvancedOnly.Controls.Add(Me.txtArbitraryBitFlags)
        Me.flow_AdvancedOnly.Controls.Add(Me.radio_ADVDecimal)
        Me.flow_AdvancedOnly.Controls.Add(Me.radio_ADVHex)
        Me.flow_AdvancedOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flow_AdvancedOnly.Location = New System.Drawing.Point(3, 22)
        Me.flow_AdvancedOnly.Name = "flow_AdvancedOnly"
        Me.flow_AdvancedOnly.Size = New System.Drawing.Size(187, 66)
        Me.flow_AdvancedOnly.TabIndex = 3
        '
        'checkUseArbitraryBitFlags
        '
        Me.checkUseArbitraryBitFlags.AutoSize = True
        Me.checkUseArbitraryBitFlags.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkUseArbitraryBitFlags.Location = New System.Drawing.Point(3, 3)
        Me.checkUseArbitraryBitFlags.Name = "checkUseArbitraryBitFlags"
        Me.checkUseArbitraryBitFlags.Size = New System.Drawing.Size(162, 18)
        Me.checkUseArbitraryBitFlags.TabIndex = 2
        Me.checkUseArbitraryBitFlags.Text = "Use Arbitrary Hex Bit Flags?"
        Me.checkUseArbitraryBitFlags.UseVisualStyleBackColor = True
        '
        'txtArbitraryBitFlags
        '
        Me.txtArbitraryBitFlags.Location = New System.Drawing.Point(3, 27)
        Me.txtArbitraryBitFlags.Name = "txtArbitraryBitFlags"
        Me.txtArbitraryBitFlags.Size = New System.Drawing.Size(179, 26)
        Me.txtArbitraryBitFlags.TabIndex = 3
        Me.txtArbitraryBitFlags.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'radio_ADVDecimal
        '
        Me.radio_ADVDecimal.AutoSize = True
        Me.radio_ADVDecimal.Checked = True
        Me.radio_ADVDecimal.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.radio_ADVDecimal.Location = New System.Drawing.Point(3, 59)
        Me.radio_ADVDecimal.Name = "radio_ADVDecimal"
        Me.radio_ADVDecimal.Size = New System.Drawing.Size(73, 20)
        Me.radio_ADVDecimal.TabIndex = 0
        Me.radio_ADVDecimal.TabStop = True
        Me.radio_ADVDecimal.Text = "Decimal"
        Me.radio_ADVDecimal.UseVisualStyleBackColor = True
        Me.radio_ADVDecimal.Visible = False
        '
        'radio_ADVHex
        '
        Me.radio_ADVHex.AutoSize = True
        Me.radio_ADVHex.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.radio_ADVHex.Location = New System.Drawing.Point(82, 59)
        Me.radio_ADVHex.Name = "radio_ADVHex"
        Me.radio_ADVHex.Size = New System.Drawing.Size(49, 20)
        Me.radio_ADVHex.TabIndex = 1
        Me.radio_ADVHex.Text = "Hex"
        Me.radio_ADVHex.UseVisualStyleBackColor = True
        Me.radio_ADVHex.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(898, 221)
        Me.Controls.Add(Me.grpAdvancedOnly)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnChooseDirectory)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.grpEPSelector)
        Me.Controls.Add(Me.btnLocatePackage)
        Me.Controls.Add(Me.txtPackage)
        Me.MinimumSize = New System.Drawing.Size(785, 169)
        Me.Name = "Form1"
        Me.Text = "The Sims - EP Compatibility Conversion Tool"
        Me.grpEPSelector.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.grpAdvancedOnly.ResumeLayout(False)
        Me.flow_AdvancedOnly.ResumeLayout(False)
        Me.flow_AdvancedOnly.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPackage As System.Windows.Forms.TextBox
    Friend WithEvents btnLocatePackage As System.Windows.Forms.Button
    Friend WithEvents grpEPSelector As System.Windows.Forms.GroupBox
    Friend WithEvents flow_EpSelector As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents PackageChooser As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnChooseDirectory As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents txtStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents progressStatus As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents FormUpdater As System.Windows.Forms.Timer
    Friend WithEvents FolderChooser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents grpAdvancedOnly As System.Windows.Forms.GroupBox
    Friend WithEvents flow_AdvancedOnly As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents checkUseArbitraryBitFlags As System.Windows.Forms.CheckBox
    Friend WithEvents txtArbitraryBitFlags As System.Windows.Forms.TextBox
    Friend WithEvents radio_ADVDecimal As System.Windows.Forms.RadioButton
    Friend WithEvents radio_ADVHex As System.Windows.Forms.RadioButton

End Class
