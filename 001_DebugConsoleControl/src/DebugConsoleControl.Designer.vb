<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebugConsoleControl
    Inherits System.Windows.Forms.UserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DebugLogOutput = New System.Windows.Forms.ListView()
        Me.AutoScrollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.colLoggedData = New System.Windows.Forms.ColumnHeader()
        Me.AutoColumnSizeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'DebugLogOutput
        '
        Me.DebugLogOutput.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colLoggedData})
        Me.DebugLogOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DebugLogOutput.Location = New System.Drawing.Point(0, 0)
        Me.DebugLogOutput.Name = "DebugLogOutput"
        Me.DebugLogOutput.Size = New System.Drawing.Size(426, 322)
        Me.DebugLogOutput.TabIndex = 0
        Me.DebugLogOutput.UseCompatibleStateImageBehavior = False
        Me.DebugLogOutput.View = System.Windows.Forms.View.Details
        '
        'colLoggedData
        '
        Me.colLoggedData.Text = "Logged Data:"
        Me.colLoggedData.Width = 421
        '
        'AutoColumnSizeTimer
        '
        Me.AutoColumnSizeTimer.Enabled = True
        '
        'DebugConsoleControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DebugLogOutput)
        Me.Name = "DebugConsoleControl"
        Me.Size = New System.Drawing.Size(426, 322)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DebugLogOutput As System.Windows.Forms.ListView
    Friend WithEvents AutoScrollTimer As System.Windows.Forms.Timer
    Friend WithEvents colLoggedData As System.Windows.Forms.ColumnHeader
    Friend WithEvents AutoColumnSizeTimer As System.Windows.Forms.Timer

End Class
