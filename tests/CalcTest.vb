<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts SimpleCalc as the program does, on a fresh session, and closes it after each test.
''' </summary>
Public MustInherit Class CalcTest
    Implements IDisposable

    Protected f As SimpleCalc

    Protected Sub Start(Optional ByVal fresh As Boolean = True)
        If fresh Then Global.calc.My.MySettings.Default.Reset()
        ' Every control call from another thread throws, as under a debugger.
        Control.CheckForIllegalCrossThreadCalls = True
        f = New SimpleCalc
        f.Show()
        f.Activate()
        Pump()
    End Sub

    Protected Sub Pump(Optional ByVal ms As Integer = 50)
        Dim t As DateTime = DateTime.Now
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While (DateTime.Now - t).TotalMilliseconds < ms
    End Sub

    ''' <summary>
    ''' Types line on a new sheet, leaving the caret at its end, which evaluates it.
    ''' </summary>
    Protected Sub TypeLine(ByVal line As String)
        f.NewFile()
        f.Question.SelectedText = line
        Pump()
    End Sub

    ''' <summary>
    ''' Pumps until answer holds text, for the background solvers, and returns answer.
    ''' </summary>
    Protected Function WaitFor(ByVal text As String) As String
        Dim t As DateTime = DateTime.Now
        While Not f.answer.Text.Contains(text) AndAlso (DateTime.Now - t).TotalSeconds < 30
            Pump()
        End While
        Return f.answer.Text
    End Function

    ''' <summary>
    ''' Raises an event of a control the way Windows Forms does, through its protected On* method:
    ''' Raise(f.PictureBox7, "OnClick", EventArgs.Empty) runs the handlers of PictureBox7.Click.
    ''' </summary>
    Protected Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        target.GetType().GetMethod(onMethod, flags, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
        Pump()
    End Sub

    ''' <summary>
    ''' A key-down in the sheet, as the program receives it: Press(Keys.Control Or Keys.Enter).
    ''' </summary>
    Protected Sub Press(ByVal key As Keys)
        Raise(f.Question, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close()
    End Sub
End Class
