Imports calc

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts SimpleCalc as the program does, on a fresh session, and closes it after each test.
''' </summary>
Public MustInherit Class CalcTest
    Implements IDisposable

    Protected f As SimpleCalc

    Protected Function Start(Optional ByVal fresh As Boolean = True) As SimpleCalc
        If fresh Then Global.calc.My.MySettings.Default.Reset()
        f = New SimpleCalc
        f.Show()
        f.Activate()
        Pump()
        Return f
    End Function

    Protected Sub Pump(Optional ByVal ms As Integer = 50)
        Dim t As DateTime = DateTime.Now
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While (DateTime.Now - t).TotalMilliseconds < ms
    End Sub

    ''' <summary>
    ''' Puts line on the sheet with the caret at its end, which evaluates it.
    ''' </summary>
    Protected Sub TypeLine(ByVal line As String)
        f.Question.Text = line
        f.Question.Select(line.Length, 0)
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

    Public Sub Dispose() Implements IDisposable.Dispose
        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close()
    End Sub
End Class
