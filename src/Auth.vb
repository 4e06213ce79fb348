''' <summary>
''' Holds an access token, refresh token, expiry time and raw response text.
''' </summary>
Public Class Auth
    Public Property Token As String
    Public Property RefreshToken As String
    Public Property ExpiresAt As DateTime
    Public Property Response As String
End Class
