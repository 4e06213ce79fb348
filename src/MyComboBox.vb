''' <summary>
''' Owner-drawn drop-down list. The mouse wheel cannot change the selection while it is closed, and
''' arrow keys move focus.
''' </summary>
Public Class MyComboBox
    Inherits ComboBox
    Private _myFormatFlag As TextFormatFlags
    Private _selectedIndex As Integer = 0
    Private _onMouseWheel As Boolean = False
    Private _dropDownFlag As Boolean = False
    Private Sub MyComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown
        _dropDownFlag = True
    End Sub
    Private Sub MyComboBox_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDownClosed
        _dropDownFlag = False
    End Sub
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not _dropDownFlag Then
            _onMouseWheel = True 'setting this value tells OnSelectedIndexChanged method that this value change is due to a mouse wheel event
            ' Remembers the index before the wheel changes it, so OnSelectedIndexChanged can put
            ' it back.
            _selectedIndex = Me.SelectedIndex
        Else
            _onMouseWheel = False
        End If
        MyBase.OnMouseWheel(e)
        ' A wheel that leaves the index as it was raises no change, so the flag is cleared once this
        ' wheel message has been handled.
        Me.BeginInvoke(New MethodInvoker(Sub() _onMouseWheel = False))

    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        If _onMouseWheel = True Then 'to determine if the wheel mouse was used or not
            ' Restoring the index raises this method again. The nested call finds the index
            ' already matching and just clears the flag.
            If Not Me.SelectedIndex = _selectedIndex Then Me.SelectedIndex = _selectedIndex 'this event handler says what do do if wheel mouse was used
            _onMouseWheel = False  'reset value disables mouse wheel handler so you can use it on the form.
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If Not _dropDownFlag Then  'If drop down is open then we want to use the 4 arrow keys
            ' All four arrow keys move forward with Tab, including Up and Left.
            If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Or e.KeyValue = Keys.Left Or e.KeyValue = Keys.Right Then    'Arrow key was pressed
                e.Handled = True
                SendKeys.Send("{TAB}")
            Else
                MyBase.OnKeyDown(e)
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Public Sub New()
        ' set default properties
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        _myFormatFlag = TextFormatFlags.Default
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Items.Clear()
    End Sub
    Private Sub MyDrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
        e.DrawBackground()

        Dim itemString As String = ""

        ' Index is -1 when there is no item to draw, and an empty text is drawn then.
        If e.Index >= 0 Then
            itemString = Me.Items(e.Index).ToString()
        End If

        'Draw the text using TextRenderer
        TextRenderer.DrawText(e.Graphics, itemString, e.Font, e.Bounds, e.ForeColor, _myFormatFlag)

        e.DrawFocusRectangle()

    End Sub
    Property MyFormatFlag() As TextFormatFlags
        Get
            Return _myFormatFlag
        End Get
        Set(value As TextFormatFlags)
            _myFormatFlag = value
        End Set
    End Property
End Class
