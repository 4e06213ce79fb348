Public Class frmMsg

  Private myButton(1) As Button
  Private myLabel As Label

  Public myMessageString As String
  Public myMessageType As myMsgBoxType
  Public myMessageAnswer As myMsgBoxAnswer

  Public Sub New()

    ' This call is required by the designer
    InitializeComponent()

    Dim i As Int32

    'create buttons
    For i = 0 To UBound(myButton)
      myButton(i) = New Button
      Me.Controls.Add(myButton(i))
      With myButton(i)
        .Width = 75
        ' The index stored in Tag is what the click handler reads: 0 means Yes and 1 means No, so
        ' an Ok button also records Yes.
        .Tag = i
        AddHandler .Click, AddressOf mybutton_click
      End With
    Next

    'create the label
    myLabel = New Label
    Me.Controls.Add(myLabel)
    With myLabel
      .Font = SystemFonts.MessageBoxFont
      ' AutoSize makes the label's Width and Height follow the text, which the sizing in Load
      ' relies on.
      .AutoSize = True
    End With

    ' Add code to set any properties and call methods on the newly instantiated
    Me.MinimizeBox = False
    Me.MaximizeBox = False
    Me.StartPosition = FormStartPosition.CenterParent
    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
    Return

  End Sub

  Private Sub mybutton_click(ByVal sender As Object, ByVal e As EventArgs)

    Select Case CInt(CType(sender, Button).Tag)
      Case 0
        Me.myMessageAnswer = myMsgBoxAnswer.Yes
      Case 1
        Me.myMessageAnswer = myMsgBoxAnswer.No
    End Select
    Me.Close()

    Return

  End Sub

  Private Sub frmMsg_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    Dim i As Int32, nvisBtn As Int32
    Dim butWidth As Single, labHeight As Single

    Me.Text = frmGlobal.msgBoxTitle
    If frmMain.WindowState = FormWindowState.Minimized Then
      frmMain.WindowState = FormWindowState.Normal
    End If

    'hide all buttons
    For i = 0 To UBound(myButton)
      myButton(i).Text = ""
      myButton(i).Visible = False
    Next

    'show buttons according to message type
    Select Case Me.myMessageType
      Case myMsgBoxType.Critical
        ' Critical plays the error sound and then shows the same single Ok button as Ok.
        System.Media.SystemSounds.Hand.Play()
        myButton(0).Text = "Ok"
        myButton(0).Visible = True
      Case myMsgBoxType.Ok
        myButton(0).Text = "Ok"
        myButton(0).Visible = True
      Case myMsgBoxType.YesNo
        myButton(0).Text = "Yes"
        myButton(1).Text = "No"
        myButton(0).Visible = True
        myButton(1).Visible = True
    End Select

    'count visible buttons
    nvisBtn = 0
    For i = 0 To UBound(myButton)
      If myButton(i).Visible = True Then
        nvisBtn = nvisBtn + 1
      End If
    Next

    'size message box
    myLabel.Text = Me.myMessageString
    ' Width is the label plus 20 pixels, with 200 as the minimum. For example, a 150 pixel label
    ' gives 200 and a 300 pixel label gives 320.
    butWidth = myLabel.Width + 20
    If butWidth < 200 Then butWidth = 200
    labHeight = myLabel.Height + 50
    Me.ClientSize = New Point(butWidth, labHeight)

    'position label vertically
    myLabel.Location = New Point((Me.ClientSize.Width / 2) - (myLabel.Width / 2), 10)

    'position buttons
    Select Case nvisBtn
      Case 1
        myButton(0).Location = New Point((Me.ClientSize.Width / 2) - (myButton(0).Width / 2), myLabel.Bottom + 10)
      Case 2
        ' Two buttons sit either side of the centre with a 10 pixel gap: button 0 ends 5 pixels
        ' left of centre and button 1 starts 5 pixels right of it.
        myButton(0).Location = New Point((Me.ClientSize.Width / 2) - (myButton(0).Width) - 5, myLabel.Bottom + 10)
        myButton(1).Location = New Point(Me.myButton(0).Right + 10, myButton(0).Top)
    End Select

    'show window
    Me.Visible = True

    Return

  End Sub

End Class
