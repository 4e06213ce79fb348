Imports System.IO

''' <summary>
''' Appends timestamped lines to PELog.txt in the user's application-data folder, and can delete
''' that file. A newly created log starts with a header line before the message.
''' </summary>
Public Class ErrorLogging
    Public Function LogAppend(msg As String) As Boolean
        Try
            Dim documentsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim filePath As String = documentsPath & "\PELog.txt"

            Dim SW As StreamWriter
            If Not (File.Exists(filePath)) Then
                SW = File.CreateText(filePath)
                SW.WriteLine("Start Error Log for today")
            Else
                SW = File.AppendText(filePath)
            End If

            SW.WriteLine(msg & " - " & Date.Now)

            SW.Close()
        Catch ex As IOException
            ' Only IO errors are shown to the user; other exceptions go on to the caller.
            MsgBox("Error writing to log file.")
        End Try

    End Function

    Public Function LogDelete() As Boolean
        Try
            Dim documentsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim filePath As String = documentsPath & "\PELog.txt"

            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
        Catch ex As Exception
            'not sure what to do here
        End Try
    End Function


End Class
