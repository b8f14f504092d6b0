''' <summary>
''' One short test a job of the calculator, through the form as the program shows it.
''' </summary>
Public Class JobTests
    Inherits CalcTest

    <Fact>
    Public Sub LiveAnswerShowsTheCaretLine()
        Start()
        TypeLine("2+3*4")
        Assert.Equal("14", f.answer.Text)
    End Sub
End Class
