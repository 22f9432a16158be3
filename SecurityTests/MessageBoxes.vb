<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' MsgBox and ShowDialog are modal: these helpers act from a timer while they are open.
''' </summary>
Module MessageBoxes
    ''' <summary>
    ''' Runs action, closes every message box it opens and gives their texts in order.
    ''' </summary>
    Public Function CloseMessageBoxes(ByVal action As Action) As List(Of String)
        Dim lstTexts As New List(Of String)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = OpenMessageBox()
                                 If frm Is Nothing Then Return
                                 lstTexts.Add(MessageText(frm))
                                 frm.Close()
                             End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Stop()
        End Try
        Return lstTexts
    End Function

    ''' <summary>
    ''' Shows frm as a dialog, runs steps once it is up with no message box over it, then closes it
    ''' if steps left it open. A failed assertion in steps, or a message box that nobody closes
    ''' within 5 seconds, fails the test.
    ''' </summary>
    Public Sub ShowDialogWith(ByVal frm As Form, ByVal steps As Action)
        Dim failure As Exception = Nothing
        Dim bStarted As Boolean = False, nWaited As Integer = 0
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim msg As Form = OpenMessageBox()
                                 nWaited = If(msg Is Nothing, 0, nWaited + 1)
                                 If nWaited > 50 Then
                                     failure = New Exception("Message box left open: " & MessageText(msg))
                                     msg.Close()
                                 End If
                                 If bStarted Or Not frm.Visible Or msg IsNot Nothing Then Return
                                 bStarted = True
                                 Try
                                     steps()
                                 Catch ex As Exception
                                     If failure Is Nothing Then failure = ex
                                 End Try
                                 If frm.Visible Then frm.Close()
                             End Sub
        tmr.Start()
        frm.ShowDialog()
        tmr.Stop()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Function OpenMessageBox() As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = "MessageBoxForm")
    End Function

    Private Function MessageText(ByVal frm As Form) As String
        Return frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)
    End Function

    ''' <summary>
    ''' Pumps the form's messages until done gives True or 15 seconds pass.
    ''' </summary>
    Public Function WaitFor(ByVal done As Func(Of Boolean)) As Boolean
        Dim tmEnd As Date = Now.AddSeconds(15)
        While Not done() And Now < tmEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return done()
    End Function
End Module
