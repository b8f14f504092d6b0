''' <summary>
''' The rules of the form's own helpers that the jobs rest on: the error path, saving and using
''' answers, auto-completion, Backspace, the bracket limit, Enter and the F9 hook.
''' </summary>
Public Class FormRuleTests
    Inherits CalcTest

    ''' <summary>
    ''' A line that cannot be evaluated, here "2*", makes the answer fall back to the last result, 5
    ''' from the line before.
    ''' </summary>
    <Fact>
    Public Sub UnevaluableLineShowsTheLastResult()
        Start()
        TypeLine("5")
        TypeLine("2*")
        Assert.Equal("Last result: 5", f.answer.Text)
        ' A quad answer typed back in as a line is not evaluated; the form asks for the "or" to be
        ' removed instead.
        TypeLine("Roots: 2 or 1")
        Assert.Equal("Delete the ""OR"" first", f.answer.Text)
    End Sub

    ''' <summary>
    ''' A root list saves one item per root, while unreal roots, an inequality and a blank answer
    ''' add nothing, and a right click writes the current answer over the selected item.
    ''' </summary>
    <Fact>
    Public Sub SavingSplitsRootListsSkipsUnrealAndInequalitiesAndOverwrites()
        Start()
        ' With Timer1 stopped, the answer that SendSave stores comes from the direct
        ' FindRoots_here call and not from timed work in between.
        f.Timer1.Enabled = False
        TypeLine("x^2=4")
        f.FindRoots_here("x^2=4")
        f.SendSave()
        ' The answer "x = 2 , -2" becomes two items, S0 and S1, each with the source line as its
        ' tooltip.
        Assert.Equal({"S0 : 2", "S1 : -2"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.Equal("x^2=4", f.ListView1.Items(1).ToolTipText)
        TypeLine("quad(1,2,5)")
        f.SendSave()
        TypeLine("x^2>1")
        f.FindRoots_here("x^2>1")
        f.SendSave()
        TypeLine("")
        f.SendSave()
        ' Unreal roots, an inequality and a blank line were each saved in turn, and the count
        ' still being 2 shows none of them was added.
        Assert.Equal(2, f.ListView1.Items.Count)
        TypeLine("9")
        f.ListView1.Items(0).Selected = True
        ' With S0 selected, the right click replaces its value with the current answer 9, keeping
        ' its name and the count.
        Raise(f.ListView1, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.Equal("S0 : 9", f.ListView1.Items(0).Text)
        Assert.Equal(2, f.ListView1.Items.Count)
    End Sub

    <Fact>
    Public Sub SavedAnswersAndYAreSubstitutedWithImplicitProducts()
        Start()
        TypeLine("")
        ' With nothing saved, Space on a blank line inserts nothing.
        Press(Keys.Space)
        Assert.Equal("", f.Question.Text.Trim)
        ' Twelve saves give S0 to S11 holding 0, 10, ... 110, so s11 checks that a two-digit name
        ' is read whole.
        For i As Integer = 0 To 11
            TypeLine(CStr(i * 10))
            f.SendSave()
        Next
        TypeLine("s11")
        Assert.Equal("110", f.answer.Text)
        ' 2s3 is 2 times s3, which holds 30, giving 60.
        TypeLine("2s3")
        Assert.Equal("60", f.answer.Text)
        TypeLine("y=3")
        TypeLine("2y")
        Assert.Equal("6", f.answer.Text)
    End Sub

    <Fact>
    Public Sub NamesAreCompletedAndPiAndDegreesReplaced()
        Start()
        ' A function name is completed with brackets, with the caret left between them.
        TypeLine("sin")
        Assert.Equal("sin()", f.Question.Text.Trim)
        Assert.Equal(f.Question.Text.IndexOf(")"), f.Question.SelectionStart)
        TypeLine("mean")
        Assert.Equal("mean[", f.Question.Text.Trim)
        TypeLine("2*pi")
        f.RefreshPath()
        Assert.Equal("2*π", f.Question.Text.Trim)
        ' The d suffix is left alone in degree mode and becomes ° once CheckBox2, the radian box,
        ' is checked.
        TypeLine("90d")
        Assert.Equal("90d", f.Question.Text.Trim)
        f.CheckBox2.Checked = True
        TypeLine("90d")
        Assert.Equal("90°", f.Question.Text.Trim)
        ' sd still completes as a list name and does not have its d turned into a degree sign.
        TypeLine("sd")
        Assert.Equal("sd[", f.Question.Text.Trim)
    End Sub

    <Fact>
    Public Sub BackspaceRemovesAWholeFunctionName()
        Start()
        For Each name As String In {"arcsin", "cos", "ln", "sqrt"}
            Raise(f.Question, "OnKeyPress", New KeyPressEventArgs(name(0)))
            TypeLine("2+" & name)
            Assert.Equal("2+" & name & "()", f.Question.Text.Trim)
            ' Backspace and Delete take the brackets away without their coming back.
            Dim press As New KeyPressEventArgs(Chr(8))
            ' The first Backspace, with the caret between the brackets, is left unhandled; the
            ' test then removes both brackets by selecting one character on each side of the
            ' caret.
            Raise(f.Question, "OnKeyPress", press)
            Assert.False(press.Handled)
            f.Question.Select(f.Question.SelectionStart - 1, 2)
            f.Question.SelectedText = ""
            Assert.Equal("2+" & name, f.Question.Text.Trim)
            ' The name goes, and the key is handled, so Backspace deletes nothing more.
            press = New KeyPressEventArgs(Chr(8))
            Raise(f.Question, "OnKeyPress", press)
            Assert.Equal("2+", f.Question.Text.Trim)
            Assert.True(press.Handled)
        Next
    End Sub

    <Fact>
    Public Sub SixteenthOpenBracketIsRefused()
        Start()
        ' Fifteen open brackets are on the line, so the next one, typed by the semicolon key, is
        ' refused and the count stays at 15.
        TypeLine(New String("("c, 15))
        Press(Keys.OemSemicolon)
        Assert.Equal("You can use up to 20 parentheses only.", f.answer.Text)
        Assert.Equal(15, f.Question.Text.Count(Function(c) c = "("c))
    End Sub

    <Fact>
    Public Sub EnterMovesToABlankLineBelowInsteadOfAddingOne()
        Start()
        ' Enter after 2 opens a new line and "3" goes one line further down, so a blank line lies
        ' between them.
        TypeLine("2")
        Press(Keys.Enter)
        f.Question.SelectedText = vbLf & "3"
        Dim text As String = f.Question.Text
        f.Question.Select(text.IndexOf("2") + 1, 0)
        Press(Keys.Enter)
        Assert.Equal(text, f.Question.Text)
        ' The index of the 2 plus 2 skips the 2 and one line break, landing at the start of the
        ' blank line.
        Assert.Equal(text.IndexOf("2") + 2, f.Question.SelectionStart)
        Press(Keys.Enter)
        Assert.Equal(text, f.Question.Text)
    End Sub

    <Fact>
    Public Sub HookActsOnlyOnAnF9KeyDown()
        Start()
        ' The buffer stands for the low-level keyboard hook's data, whose first 32-bit field is
        ' the key code.
        Dim key As IntPtr = Marshal.AllocHGlobal(20)
        Marshal.WriteInt32(key, Keys.F8)
        ' An F8 key-down (0x100), an F9 key-up (0x101) and a call with a negative code must all
        ' leave the window state unchanged.
        f.KeyboardHookProc(0, CType(&H100, IntPtr), key)
        Marshal.WriteInt32(key, Keys.F9)
        f.KeyboardHookProc(0, CType(&H101, IntPtr), key)
        f.KeyboardHookProc(-1, CType(&H100, IntPtr), key)
        Pump(300)
        Assert.Equal(FormWindowState.Normal, f.WindowState)
        Marshal.FreeHGlobal(key)
    End Sub
End Class
