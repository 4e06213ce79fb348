''' <summary>
''' The About window fills its labels when it is constructed, using version and revision values from
''' shared module state (monitor, hardware, bootloader, display interface, ECU), and lets the user
''' open the website link or close the window. Double-clicking the super-user label toggles a shared
''' flag that controls a configuration menu on the main form.
''' </summary>
Public Class frmAbout

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' This runs after InitializeComponent because it writes to controls the designer creates.
        SetupWindow()
    End Sub

    Private Sub FrmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs)
        System.Diagnostics.Process.Start("http://www.vendor-site.example/")
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

    Private Sub LnkWebsiteUrl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkWebsiteUrl.LinkClicked
        ' The label's own text is passed to the shell as the target to open.
        System.Diagnostics.Process.Start(lnkWebsiteUrl.Text)
    End Sub

    Private Sub Label_DoubleClick(sender As Object, e As EventArgs) Handles lblSuperUser.DoubleClick
        ' This toggles the shared flag, and only the configuration menu follows it. The message
        ' box then reports the new state.
        If superUserFlag Then
            superUserFlag = False
            frmMain.menuFTDIConfig.Visible = False
            frmMain.menuExtra.Visible = False
        Else
            superUserFlag = True
            frmMain.menuFTDIConfig.Visible = True
            frmMain.menuExtra.Visible = False
        End If
        MsgBox("Super User: " & superUserFlag)
    End Sub

    Private Async Sub SetupWindow()
        Me.Text = "About"
        Dim Ver As New Versions
        lblMonitor.Text = Ver.GetMonitorVersion
        lblMonitorVersion.Text = Ver.GetMonitorVersion
        Label3.Text = "Designed and developed for Contoso Racing by: Fabrikam Systems, Ltd."
        Label3.Visible = False

        ' Both of the first two build-date entries must be nonzero, so {0,5} shows "N/A".
        If buildDate(0) <> 0 And buildDate(1) <> 0 Then
            Label5.Visible = False
            lblHardwareRevLevel.Visible = True
            lblHardwareRevLevel.Text = hardwareRevLevel
        Else
            Label5.Text = ""
            lblHardwareRevLevel.Text = "N/A"
        End If

        If bootLoader(0) <> 0 Then ' Check to see if there's a valid bootloader version
            ' The three bytes are joined with dots, so {2,1,0} shows "2.1.0".
            lblBootLoaderVersion.Text = bootLoader(0) & "." & bootLoader(1) & "." & bootLoader(2)
            lblBootLoaderVersion.Visible = True
        Else
            lblBootLoaderVersion.Text = "N/A"
        End If

        lblDisplayVersion.Text = commInterfaceRevLevel.ToString
        lblECUVersion.Text = getECUVersion()

    End Sub

End Class
