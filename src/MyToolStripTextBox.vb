Imports System.Globalization
''' <summary>
''' Tool strip text box that accepts only digits, the current culture's decimal and group
''' separators, the negative sign and Backspace. Its text is centered.
''' </summary>
Public Class MyToolStripTextBox
    Inherits ToolStripTextBox
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim ok As Boolean

        Dim nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
        Dim DecimalSeparator As String = nfi.NumberDecimalSeparator
        Dim GroupSeparator As String = nfi.NumberGroupSeparator
        Dim NegativeSign As String = nfi.NegativeSign
        Dim keyInput As String = e.KeyChar.ToString()

        ok = True

        If Char.IsDigit(e.KeyChar) Then
            ' Digits are OK
        ElseIf keyInput.Equals(DecimalSeparator) OrElse keyInput.Equals(GroupSeparator) OrElse keyInput.Equals(NegativeSign) Then
            ' Decimal separator, group symbol, negative sign are OK, too
        ElseIf e.KeyChar = Chr(Keys.Back) Then
            ' Backspace key is OK
        Else
            ' Enter moves focus with a simulated Tab instead of being typed. All other rejected
            ' keys are swallowed.
            If e.KeyChar = Chr(Keys.Enter) Then                 'Enter was hit
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                ' And now setting Handled to true
                ' tells Windows that this KeyPress is completely
                ' processed and blocks further processing.
                e.Handled = True
            End If
        End If

        If ok Then
            MyBase.OnKeyPress(e)
        End If
    End Sub 'OnKeyPress
    '------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        Me.TextBoxTextAlign = HorizontalAlignment.Center

    End Sub
End Class
