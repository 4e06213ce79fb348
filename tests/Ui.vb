Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a test's steps on one STA thread, as the program's UI thread runs them (the default
''' form instances of My.Forms belong to the thread that makes them), and answers every frmMsg
''' box those steps show, and closes every MsgBox, so that no test waits for a person. Each
''' frmMsg box's text is kept in Messages.
''' </summary>
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public Answer As myMsgBoxAnswer = myMsgBoxAnswer.Yes

    Public Sub Run(steps As Action)
        Dim failure As Exception = Nothing
        Messages.Clear()
        Answer = myMsgBoxAnswer.Yes
        Dim uiThread As New Thread(
            Sub()
                Dim closer As New System.Windows.Forms.Timer With {.Interval = 20}
                AddHandler closer.Tick, AddressOf answerBoxes
                closer.Start()
                Try
                    steps()
                Catch ex As Exception
                    failure = ex
                Finally
                    closer.Dispose()
                    For Each window In Application.OpenForms.Cast(Of Form).ToList()
                        window.Dispose()
                    Next
                End Try
            End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        If Not uiThread.Join(120000) Then Throw New TimeoutException("The test's steps did not end.")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ''' <summary>
    ''' The main window of the UI thread, as frmCom and the other windows reach it.
    ''' </summary>
    Public ReadOnly Property MainWindow As frmMain
        Get
            Return brateLor.My.MyProject.Forms.frmMain
        End Get
    End Property

    Private Sub answerBoxes(sender As Object, e As EventArgs)
        For Each box In Application.OpenForms.OfType(Of frmMsg)().ToList()
            If box.Visible Then
                Messages.Add(box.myMessageString)
                box.myMessageAnswer = Answer
                box.Close()
            End If
        Next
        ' MsgBox shows Windows Forms' own message box form.
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            box.Close()
        Next
    End Sub
End Module
