''' <summary>
''' Free-text box where Up, Down and Enter move focus with Tab, and a typed comma is blocked.
''' </summary>
Public Class MyStringBox
    Inherits TextBox

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Then    'Down or Up array key is pressed
            e.Handled = True
            SendKeys.Send("{TAB}")
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim ok As Boolean

        Dim keyInput As String = e.KeyChar.ToString()

        ok = True

        If e.KeyChar = Chr(Keys.Enter) Then                 'Enter was hit
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If


        If e.KeyChar = "," Then                 'Comma was typed
            e.Handled = True                        ' pressed, but do nothing.
        End If


        If ok Then
            MyBase.OnKeyPress(e)
        End If
    End Sub 'OnKeyPress


End Class
