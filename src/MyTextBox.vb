Imports System.Globalization
''' <summary>
''' Numeric text box that, on losing focus, clamps the parsed value into myMinValue..myMaxValue and
''' shows it with myFormat.
''' </summary>
Public Class MyTextBox
    Inherits TextBox
    Private _myMaxValue As Single = 100
    Private _myMinValue As Single = 0
    Private _myValue As Single = 0
    Private _myFormat As String = "F1"
    Private SpaceOK As Boolean = False

    '   Property-------------------------------------------------------------------------
    '   To make this work in design view
    '   you have to re-declare it here

    Property myMaxValue() As Single
        Get
            Return _myMaxValue
        End Get
        Set(value As Single)
            _myMaxValue = value
        End Set
    End Property

    Property myMinValue() As Single
        Get
            Return _myMinValue
        End Get
        Set(value As Single)
            _myMinValue = value
        End Set
    End Property

    Property myValue() As Single
        Get
            Return _myValue
        End Get
        Set(value As Single)
            _myValue = value
        End Set
    End Property

    Property myFormat() As String
        Get
            Return _myFormat
        End Get
        Set(value As String)
            _myFormat = value
        End Set
    End Property

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Down moves to the next control and Up to the previous one.
        If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Then    'Down or Up array key is pressed
            e.Handled = True
            If e.KeyValue = Keys.Down Then
                SendKeys.Send("{TAB}")
            Else
                SendKeys.Send("+{TAB}")
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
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
            ' Escape restores the last accepted value. The key is not marked handled, so it still
            ' goes on to the base class.
            If e.KeyChar = Chr(Keys.Escape) Then        'Escape key was pressed (undo)
                Me.Text = Format(myValue, myFormat)
            ElseIf e.KeyChar = Chr(Keys.Enter) Then                 'Enter was hit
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

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        UpdateValue()

        MyBase.OnLostFocus(e)
    End Sub

    ''' <summary>
    ''' Text that cannot be parsed counts as 0 before clamping. With the defaults, "150" becomes
    ''' "100.0". With a minimum of 5, "abc" becomes "5.0".
    ''' </summary>
    Private Sub UpdateValue()

        Dim tmpSingle As Single
        Dim thevalue As Single

        Try
            ' Parsed with the current culture, so group separators are accepted. Empty text throws
            ' and becomes 0.
            tmpSingle = Single.Parse(Me.Text)
        Catch
            tmpSingle = 0
        End Try

        If tmpSingle > _myMaxValue Then
            thevalue = _myMaxValue
        Else
            If tmpSingle < _myMinValue Then
                thevalue = _myMinValue
            Else
                thevalue = tmpSingle
            End If
        End If
        myValue = thevalue
        Me.Text = Format(_myValue, _myFormat)
    End Sub


    ''' <summary>
    ''' Throws on any text that is not a whole number, e.g. "12.0" as produced by the default "F1"
    ''' format.
    ''' </summary>
    Public ReadOnly Property IntValue() As Integer
        Get
            Return Int32.Parse(Me.Text)
        End Get
    End Property

    ''' <summary>
    ''' The value goes through Single first, so it only keeps Single precision, about 7 significant
    ''' digits.
    ''' </summary>
    Public ReadOnly Property SingleValue() As Decimal
        Get
            Dim d As Single
            d = System.Single.Parse(Me.Text)
            Return d
        End Get
    End Property

End Class
