''' <summary>
''' A list view that turns on double buffering at construction to reduce redraw flicker.
''' </summary>
Public Class myListView
    Inherits ListView
    Public Sub New()
        MyBase.New()
        DoubleBuffered = True 'Reduce flickering
    End Sub
End Class
