''' <summary>
''' Version texts of this program, as the About window shows them.
''' </summary>
Public Class Versions
    Public Function GetMonitorVersion() As String
        Return My.Application.Info.Version.ToString
    End Function
End Class
