<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUsbConfig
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
        Me.btnReset = New System.Windows.Forms.Button()
        Me.WriteEEprom = New System.Windows.Forms.Button()
        Me.btnReadEEprom = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.btnFindDevices = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(15, 114)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(137, 28)
        Me.btnReset.TabIndex = 9
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'WriteEEprom
        '
        Me.WriteEEprom.Location = New System.Drawing.Point(15, 69)
        Me.WriteEEprom.Margin = New System.Windows.Forms.Padding(4)
        Me.WriteEEprom.Name = "WriteEEprom"
        Me.WriteEEprom.Size = New System.Drawing.Size(137, 28)
        Me.WriteEEprom.TabIndex = 8
        Me.WriteEEprom.Text = "Write EEprom"
        Me.WriteEEprom.UseVisualStyleBackColor = True
        '
        'btnReadEEprom
        '
        Me.btnReadEEprom.Location = New System.Drawing.Point(15, 279)
        Me.btnReadEEprom.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReadEEprom.Name = "btnReadEEprom"
        Me.btnReadEEprom.Size = New System.Drawing.Size(137, 28)
        Me.btnReadEEprom.TabIndex = 7
        Me.btnReadEEprom.Text = "Read EEprom"
        Me.btnReadEEprom.UseVisualStyleBackColor = True
        '
        'txtResult
        '
        Me.txtResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResult.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.Location = New System.Drawing.Point(196, 25)
        Me.txtResult.Margin = New System.Windows.Forms.Padding(4)
        Me.txtResult.Multiline = True
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtResult.Size = New System.Drawing.Size(521, 628)
        Me.txtResult.TabIndex = 6
        '
        'btnFindDevices
        '
        Me.btnFindDevices.Location = New System.Drawing.Point(15, 25)
        Me.btnFindDevices.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFindDevices.Name = "btnFindDevices"
        Me.btnFindDevices.Size = New System.Drawing.Size(137, 28)
        Me.btnFindDevices.TabIndex = 5
        Me.btnFindDevices.Text = "Find Devices"
        Me.btnFindDevices.UseVisualStyleBackColor = True
        '
        'frmUsbConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(729, 674)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.WriteEEprom)
        Me.Controls.Add(Me.btnReadEEprom)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.btnFindDevices)
        Me.Name = "frmUsbConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "USB Config"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents WriteEEprom As System.Windows.Forms.Button
    Friend WithEvents btnReadEEprom As System.Windows.Forms.Button
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents btnFindDevices As System.Windows.Forms.Button
End Class
