<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.lblMonitor = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblHardwareRevLevel = New System.Windows.Forms.Label()
        Me.lblDisplayVersion = New System.Windows.Forms.Label()
        Me.lblECUVersion = New System.Windows.Forms.Label()
        Me.lblMonitorVersion = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lnkWebsiteUrl = New System.Windows.Forms.LinkLabel()
        Me.lblSuperUser = New System.Windows.Forms.Label()
        Me.Maximizer6 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblBootLoaderVersion = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Maximizer6.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMonitor
        '
        Me.lblMonitor.AutoSize = True
        Me.lblMonitor.Location = New System.Drawing.Point(360, 454)
        Me.lblMonitor.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMonitor.Name = "lblMonitor"
        Me.lblMonitor.Size = New System.Drawing.Size(69, 17)
        Me.lblMonitor.TabIndex = 1
        Me.lblMonitor.Text = "lblMonitor"
        Me.lblMonitor.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(360, 490)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Label3"
        Me.Label3.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(360, 424)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(51, 17)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Label5"
        Me.Label5.Visible = False
        '
        'lblHardwareRevLevel
        '
        Me.lblHardwareRevLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblHardwareRevLevel.Location = New System.Drawing.Point(292, 75)
        Me.lblHardwareRevLevel.Name = "lblHardwareRevLevel"
        Me.lblHardwareRevLevel.Size = New System.Drawing.Size(20, 21)
        Me.lblHardwareRevLevel.TabIndex = 8
        Me.lblHardwareRevLevel.Text = "1"
        Me.lblHardwareRevLevel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDisplayVersion
        '
        Me.lblDisplayVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDisplayVersion.Location = New System.Drawing.Point(292, 97)
        Me.lblDisplayVersion.Name = "lblDisplayVersion"
        Me.lblDisplayVersion.Size = New System.Drawing.Size(20, 21)
        Me.lblDisplayVersion.TabIndex = 9
        Me.lblDisplayVersion.Text = "1"
        Me.lblDisplayVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblECUVersion
        '
        Me.lblECUVersion.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblECUVersion.Location = New System.Drawing.Point(268, 27)
        Me.lblECUVersion.Name = "lblECUVersion"
        Me.lblECUVersion.Size = New System.Drawing.Size(44, 19)
        Me.lblECUVersion.TabIndex = 10
        Me.lblECUVersion.Text = "0.0.0"
        Me.lblECUVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMonitorVersion
        '
        Me.lblMonitorVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMonitorVersion.AutoSize = True
        Me.lblMonitorVersion.Location = New System.Drawing.Point(15, 305)
        Me.lblMonitorVersion.Name = "lblMonitorVersion"
        Me.lblMonitorVersion.Size = New System.Drawing.Size(111, 17)
        Me.lblMonitorVersion.TabIndex = 11
        Me.lblMonitorVersion.Text = "Monitor Version:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = My.Resources.Resources.Splash_Screen_Max6
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(607, 271)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 12
        Me.PictureBox1.TabStop = False
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(280, 513)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(121, 39)
        Me.btnOk.TabIndex = 13
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'lnkWebsiteUrl
        '
        Me.lnkWebsiteUrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkWebsiteUrl.AutoSize = True
        Me.lnkWebsiteUrl.Location = New System.Drawing.Point(57, 524)
        Me.lnkWebsiteUrl.Name = "lnkWebsiteUrl"
        Me.lnkWebsiteUrl.Size = New System.Drawing.Size(161, 17)
        Me.lnkWebsiteUrl.TabIndex = 14
        Me.lnkWebsiteUrl.TabStop = True
        Me.lnkWebsiteUrl.Text = "www.vendor-site.example"
        '
        'lblSuperUser
        '
        Me.lblSuperUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSuperUser.BackColor = System.Drawing.SystemColors.Control
        Me.lblSuperUser.Location = New System.Drawing.Point(925, 531)
        Me.lblSuperUser.Name = "lblSuperUser"
        Me.lblSuperUser.Size = New System.Drawing.Size(126, 29)
        Me.lblSuperUser.TabIndex = 15
        '
        'Maximizer6
        '
        Me.Maximizer6.Controls.Add(Me.Label6)
        Me.Maximizer6.Controls.Add(Me.Label4)
        Me.Maximizer6.Controls.Add(Me.Label2)
        Me.Maximizer6.Controls.Add(Me.Label1)
        Me.Maximizer6.Controls.Add(Me.lblBootLoaderVersion)
        Me.Maximizer6.Controls.Add(Me.lblDisplayVersion)
        Me.Maximizer6.Controls.Add(Me.lblECUVersion)
        Me.Maximizer6.Controls.Add(Me.lblHardwareRevLevel)
        Me.Maximizer6.Location = New System.Drawing.Point(12, 341)
        Me.Maximizer6.Name = "Maximizer6"
        Me.Maximizer6.Size = New System.Drawing.Size(320, 130)
        Me.Maximizer6.TabIndex = 16
        Me.Maximizer6.TabStop = False
        Me.Maximizer6.Text = "Module Versions"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(45, 99)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 17)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Communication"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(45, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 17)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Hardware Revision"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(45, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 17)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Bootloader"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(45, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 17)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Firmware"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBootLoaderVersion
        '
        Me.lblBootLoaderVersion.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblBootLoaderVersion.Location = New System.Drawing.Point(268, 54)
        Me.lblBootLoaderVersion.Name = "lblBootLoaderVersion"
        Me.lblBootLoaderVersion.Size = New System.Drawing.Size(44, 17)
        Me.lblBootLoaderVersion.TabIndex = 11
        Me.lblBootLoaderVersion.Text = "0.0.0"
        Me.lblBootLoaderVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(642, 567)
        Me.Controls.Add(Me.Maximizer6)
        Me.Controls.Add(Me.lblSuperUser)
        Me.Controls.Add(Me.lnkWebsiteUrl)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblMonitorVersion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblMonitor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(539, 567)
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAbout"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Maximizer6.ResumeLayout(False)
        Me.Maximizer6.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMonitor As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblHardwareRevLevel As System.Windows.Forms.Label
    Friend WithEvents lblDisplayVersion As System.Windows.Forms.Label
    Friend WithEvents lblECUVersion As System.Windows.Forms.Label
    Friend WithEvents lblMonitorVersion As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lnkWebsiteUrl As System.Windows.Forms.LinkLabel
    Friend WithEvents lblSuperUser As System.Windows.Forms.Label
    Friend WithEvents Maximizer6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBootLoaderVersion As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
