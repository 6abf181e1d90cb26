''' <summary>
''' A test of the program's windows: it starts from fresh settings and a start without arguments,
''' and closes what the program left open. All of them share the one UI thread, in turn.
''' </summary>
<Collection("UI")>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Public Sub New()
        TestEnv.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestEnv.CloseForms()
    End Sub
End Class
