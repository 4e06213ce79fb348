<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaterMethControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterMethControl))
        Me.topPanel = New System.Windows.Forms.Panel()
        Me.errorLabel = New System.Windows.Forms.Label()
        Me.undoButton = New System.Windows.Forms.Button()
        Me.stageEnable = New System.Windows.Forms.CheckBox()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.SmoothButton = New System.Windows.Forms.Button()
        Me.leftPanel = New System.Windows.Forms.Panel()
        Me.leftLabel1 = New System.Windows.Forms.Label()
        Me.leftLabel2 = New System.Windows.Forms.Label()
        Me.rightPanel = New System.Windows.Forms.Panel()
        Me.bottomPanel = New System.Windows.Forms.Panel()
        Me.bottomLabel1 = New System.Windows.Forms.Label()
        Me.bottomLabel2 = New System.Windows.Forms.Label()
        Me.bottomLabel3 = New System.Windows.Forms.Label()
        Me.infoLabel3 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.rampFrame = New brateLor.MyFrameBox()
        Me.topPanel.SuspendLayout()
        Me.leftPanel.SuspendLayout()
        Me.bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'topPanel
        '
        Me.topPanel.Controls.Add(Me.errorLabel)
        Me.topPanel.Controls.Add(Me.undoButton)
        Me.topPanel.Controls.Add(Me.stageEnable)
        Me.topPanel.Controls.Add(Me.rampFrame)
        Me.topPanel.Controls.Add(Me.ResetButton)
        Me.topPanel.Controls.Add(Me.SmoothButton)
        Me.topPanel.Location = New System.Drawing.Point(70, 28)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.Size = New System.Drawing.Size(846, 182)
        Me.topPanel.TabIndex = 0
        '
        'errorLabel
        '
        Me.errorLabel.AutoSize = True
        Me.errorLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.errorLabel.ForeColor = System.Drawing.Color.Red
        Me.errorLabel.Location = New System.Drawing.Point(173, 103)
        Me.errorLabel.Name = "errorLabel"
        Me.errorLabel.Size = New System.Drawing.Size(39, 13)
        Me.errorLabel.TabIndex = 26
        Me.errorLabel.Text = "Label1"
        '
        'undoButton
        '
        Me.undoButton.Location = New System.Drawing.Point(307, 41)
        Me.undoButton.Name = "undoButton"
        Me.undoButton.Size = New System.Drawing.Size(75, 23)
        Me.undoButton.TabIndex = 25
        Me.undoButton.Text = "undo"
        Me.undoButton.UseVisualStyleBackColor = True
        '
        'stageEnable
        '
        Me.stageEnable.AutoSize = True
        Me.stageEnable.Location = New System.Drawing.Point(33, 89)
        Me.stageEnable.Name = "stageEnable"
        Me.stageEnable.Size = New System.Drawing.Size(59, 17)
        Me.stageEnable.TabIndex = 23
        Me.stageEnable.Text = "Enable"
        Me.stageEnable.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.Location = New System.Drawing.Point(22, 41)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(119, 23)
        Me.ResetButton.TabIndex = 14
        Me.ResetButton.Text = "Reset to Straight Line"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'SmoothButton
        '
        Me.SmoothButton.AutoSize = True
        Me.SmoothButton.Location = New System.Drawing.Point(176, 41)
        Me.SmoothButton.Name = "SmoothButton"
        Me.SmoothButton.Size = New System.Drawing.Size(85, 23)
        Me.SmoothButton.TabIndex = 13
        Me.SmoothButton.Text = "Smooth Points"
        Me.SmoothButton.UseVisualStyleBackColor = True
        '
        'leftPanel
        '
        Me.leftPanel.Controls.Add(Me.leftLabel1)
        Me.leftPanel.Controls.Add(Me.leftLabel2)
        Me.leftPanel.Location = New System.Drawing.Point(287, 236)
        Me.leftPanel.Name = "leftPanel"
        Me.leftPanel.Size = New System.Drawing.Size(92, 137)
        Me.leftPanel.TabIndex = 1
        '
        'leftLabel1
        '
        Me.leftLabel1.AutoSize = True
        Me.leftLabel1.Location = New System.Drawing.Point(19, 54)
        Me.leftLabel1.Name = "leftLabel1"
        Me.leftLabel1.Size = New System.Drawing.Size(39, 13)
        Me.leftLabel1.TabIndex = 27
        Me.leftLabel1.Text = "Label1"
        '
        'leftLabel2
        '
        Me.leftLabel2.AutoSize = True
        Me.leftLabel2.Location = New System.Drawing.Point(19, 23)
        Me.leftLabel2.Name = "leftLabel2"
        Me.leftLabel2.Size = New System.Drawing.Size(39, 13)
        Me.leftLabel2.TabIndex = 28
        Me.leftLabel2.Text = "Label1"
        '
        'rightPanel
        '
        Me.rightPanel.Location = New System.Drawing.Point(420, 236)
        Me.rightPanel.Name = "rightPanel"
        Me.rightPanel.Size = New System.Drawing.Size(64, 157)
        Me.rightPanel.TabIndex = 2
        '
        'bottomPanel
        '
        Me.bottomPanel.Controls.Add(Me.bottomLabel1)
        Me.bottomPanel.Controls.Add(Me.bottomLabel2)
        Me.bottomPanel.Controls.Add(Me.bottomLabel3)
        Me.bottomPanel.Location = New System.Drawing.Point(185, 236)
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Size = New System.Drawing.Size(64, 137)
        Me.bottomPanel.TabIndex = 3
        '
        'bottomLabel1
        '
        Me.bottomLabel1.AutoSize = True
        Me.bottomLabel1.Location = New System.Drawing.Point(3, 26)
        Me.bottomLabel1.Name = "bottomLabel1"
        Me.bottomLabel1.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel1.TabIndex = 0
        Me.bottomLabel1.Text = "Label1"
        '
        'bottomLabel2
        '
        Me.bottomLabel2.AutoSize = True
        Me.bottomLabel2.Location = New System.Drawing.Point(3, 52)
        Me.bottomLabel2.Name = "bottomLabel2"
        Me.bottomLabel2.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel2.TabIndex = 1
        Me.bottomLabel2.Text = "Label1"
        '
        'bottomLabel3
        '
        Me.bottomLabel3.AutoSize = True
        Me.bottomLabel3.Location = New System.Drawing.Point(17, 80)
        Me.bottomLabel3.Name = "bottomLabel3"
        Me.bottomLabel3.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel3.TabIndex = 2
        Me.bottomLabel3.Text = "Label1"
        '
        'infoLabel3
        '
        Me.infoLabel3.AutoSize = True
        Me.infoLabel3.Location = New System.Drawing.Point(12, 155)
        Me.infoLabel3.Name = "infoLabel3"
        Me.infoLabel3.Size = New System.Drawing.Size(39, 13)
        Me.infoLabel3.TabIndex = 26
        Me.infoLabel3.Text = "Label1"
        '
        'Timer1
        '
        '
        'rampFrame
        '
        Me.rampFrame.BorderColor = System.Drawing.Color.Black
        Me.rampFrame.Location = New System.Drawing.Point(537, 41)
        Me.rampFrame.Name = "rampFrame"
        Me.rampFrame.Size = New System.Drawing.Size(206, 253)
        Me.rampFrame.TabIndex = 21
        Me.rampFrame.TabStop = False
        Me.rampFrame.Text = "Ramp Setup "
        '
        'frmWaterMethControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(998, 463)
        Me.Controls.Add(Me.infoLabel3)
        Me.Controls.Add(Me.rightPanel)
        Me.Controls.Add(Me.topPanel)
        Me.Controls.Add(Me.bottomPanel)
        Me.Controls.Add(Me.leftPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWaterMethControl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmWaterMethControl"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        Me.leftPanel.ResumeLayout(False)
        Me.leftPanel.PerformLayout()
        Me.bottomPanel.ResumeLayout(False)
        Me.bottomPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents topPanel As Panel
    Friend WithEvents leftPanel As Panel
    Friend WithEvents rightPanel As Panel
    Friend WithEvents bottomPanel As Panel
    Friend WithEvents bottomLabel1 As Label
    Friend WithEvents bottomLabel3 As Label
    Friend WithEvents bottomLabel2 As Label
    Friend WithEvents ResetButton As Button
    Friend WithEvents SmoothButton As Button
    Friend WithEvents rampFrame As MyFrameBox
    Friend WithEvents stageEnable As CheckBox
    Friend WithEvents infoLabel3 As Label
    Friend WithEvents leftLabel1 As Label
    Friend WithEvents leftLabel2 As Label
    Friend WithEvents undoButton As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents errorLabel As Label
End Class
