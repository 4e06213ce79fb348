''' <summary>
''' Holds an email address and a password as two plain string properties.
''' </summary>
Public Class Login
    Public Property EmailAddress As String
    Public Property Password As String
End Class
