Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs test code on one long-lived UI thread, as the program runs on its own, and answers the
''' message boxes and dialogs that the program opens: each message box is recorded and closed,
''' and a dialog awaited with WhenOpen is handed to the test's action.
''' </summary>
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Pending As New Dictionary(Of String, Action(Of Form))
    Private Host As Control

    Private Sub Start()
        If Host IsNot Nothing Then Exit Sub
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Host = New Control()
                                Host.CreateControl()
                                Dim answerer As New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler answerer.Tick, AddressOf Answer
                                answerer.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Runs the action on the UI thread and rethrows what it threw. A UI thread that a window's
    ''' failure ended answers no more, which fails the test instead of waiting for ever.
    ''' </summary>
    Public Sub Run(action As Action)
        Start()
        Dim failure As Exception = Nothing
        Dim done As IAsyncResult = Host.BeginInvoke(Sub()
                                                        Try
                                                            action()
                                                        Catch ex As Exception
                                                            failure = ex
                                                        End Try
                                                    End Sub)
        If Not done.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException("The UI thread did not answer.")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>When a form of that type opens (a modal dialog), runs the action on it once.</summary>
    Public Sub WhenOpen(formType As String, action As Action(Of Form))
        Pending(formType) = action
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf Pending.ContainsKey(f.GetType().Name) AndAlso f.Visible Then
                Dim action As Action(Of Form) = Pending(f.GetType().Name)
                Pending.Remove(f.GetType().Name)
                Host.BeginInvoke(Sub() action(f))
            End If
        Next
    End Sub

    ''' <summary>Lets the UI thread process its messages for a while (balloons, timers, repaints).</summary>
    Public Sub Pump(milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop Until Now > until
    End Sub
End Module
