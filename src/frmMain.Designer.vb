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
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSaveData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuResetDefaults = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWindows = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInputConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOutput1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOutput2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOutput3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOutput4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAfrControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWaterMeth = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWheelie = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHeater = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUpdateDisplay = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFTDIConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExtra = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuWindows, Me.menuUpdateDisplay, Me.menuFTDIConfig, Me.menuExtra, Me.menuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(640, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'menuFile
        '
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuConnect, Me.menuSaveData, Me.menuResetDefaults, Me.menuExit})
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Text = "File"
        '
        'menuConnect
        '
        Me.menuConnect.Name = "menuConnect"
        Me.menuConnect.Text = "Connect"
        '
        'menuSaveData
        '
        Me.menuSaveData.Name = "menuSaveData"
        Me.menuSaveData.Text = "Save Data"
        '
        'menuResetDefaults
        '
        Me.menuResetDefaults.Name = "menuResetDefaults"
        Me.menuResetDefaults.Text = "Reset to Defaults"
        '
        'menuExit
        '
        Me.menuExit.Name = "menuExit"
        Me.menuExit.Text = "Exit"
        '
        'menuWindows
        '
        Me.menuWindows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuInputConfig, Me.menuOutput1, Me.menuOutput2, Me.menuOutput3, Me.menuOutput4, Me.menuAfrControl, Me.menuWaterMeth, Me.menuWheelie, Me.menuHeater, Me.menuData})
        Me.menuWindows.Name = "menuWindows"
        Me.menuWindows.Text = "Windows"
        '
        'menuInputConfig
        '
        Me.menuInputConfig.Name = "menuInputConfig"
        Me.menuInputConfig.Text = "Input Config"
        '
        'menuOutput1
        '
        Me.menuOutput1.Name = "menuOutput1"
        Me.menuOutput1.Text = "Output 1"
        '
        'menuOutput2
        '
        Me.menuOutput2.Name = "menuOutput2"
        Me.menuOutput2.Text = "Output 2"
        '
        'menuOutput3
        '
        Me.menuOutput3.Name = "menuOutput3"
        Me.menuOutput3.Text = "Output 3"
        '
        'menuOutput4
        '
        Me.menuOutput4.Name = "menuOutput4"
        Me.menuOutput4.Text = "Output 4"
        '
        'menuAfrControl
        '
        Me.menuAfrControl.Name = "menuAfrControl"
        Me.menuAfrControl.Text = "AFR Control"
        '
        'menuWaterMeth
        '
        Me.menuWaterMeth.Name = "menuWaterMeth"
        Me.menuWaterMeth.Text = "Water/Meth"
        '
        'menuWheelie
        '
        Me.menuWheelie.Name = "menuWheelie"
        Me.menuWheelie.Text = "Wheelie"
        '
        'menuHeater
        '
        Me.menuHeater.Name = "menuHeater"
        Me.menuHeater.Text = "Heater Control"
        '
        'menuData
        '
        Me.menuData.Name = "menuData"
        Me.menuData.Text = "Data"
        '
        'menuUpdateDisplay
        '
        Me.menuUpdateDisplay.Name = "menuUpdateDisplay"
        Me.menuUpdateDisplay.Text = "Update Display"
        '
        'menuFTDIConfig
        '
        Me.menuFTDIConfig.Name = "menuFTDIConfig"
        Me.menuFTDIConfig.Text = "USB Config"
        Me.menuFTDIConfig.Visible = False
        '
        'menuExtra
        '
        Me.menuExtra.Name = "menuExtra"
        Me.menuExtra.Text = "Extra"
        Me.menuExtra.Visible = False
        '
        'menuHelp
        '
        Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAbout})
        Me.menuHelp.Name = "menuHelp"
        Me.menuHelp.Text = "Help"
        '
        'menuAbout
        '
        Me.menuAbout.Name = "menuAbout"
        Me.menuAbout.Text = "About"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 458)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(640, 22)
        Me.StatusStrip1.TabIndex = 1
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Text = ""
        '
        'Timer3
        '
        Me.Timer3.Interval = 250
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "brateLor"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuConnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSaveData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuResetDefaults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuInputConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOutput1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOutput2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOutput3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOutput4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAfrControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWaterMeth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWheelie As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHeater As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUpdateDisplay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFTDIConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExtra As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
End Class
