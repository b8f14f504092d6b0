''' <summary>
''' One short test a job of the calculator, through the form as the program shows it.
''' </summary>
Public Class JobTests
    Inherits CalcTest

    ''' <summary>
    ''' The list draws item index wide enough for its whole text.
    ''' </summary>
    Private Sub AssertWholeTextShows(ByVal index As Integer)
        Dim item As ListViewItem = f.ListView1.Items(index)
        ' NoPadding measures the bare text, so the item's drawn width must be at least that;
        ' Integer.MaxValue as the upper bound makes the check a lower bound only.
        Dim width As Integer = TextRenderer.MeasureText(item.Text, f.ListView1.Font, Drawing.Size.Empty, TextFormatFlags.NoPadding).Width
        Assert.InRange(f.ListView1.GetItemRect(index).Width, width, Integer.MaxValue)
    End Sub

    <Fact>
    Public Sub FirstStartShowsAnEmptySheet()
        ' Start resets the settings first, so nothing from an earlier session is shown.
        Start()
        Assert.Equal("", f.Question.Text.Trim)
        Assert.Empty(f.ListView1.Items)
    End Sub

    <Fact>
    Public Sub ClosingSavesTheSessionAndTheNextStartRestoresIt()
        Start()
        ' y is set to 5 and 3+4 is saved by Ctrl+Enter as S0, giving state that must survive a
        ' restart.
        TypeLine("y=5")
        TypeLine("3+4")
        Press(Keys.Control Or Keys.Enter)
        ' Radian mode and the caret position are also recorded, to be compared after the restart.
        f.CheckBox2.Checked = True
        Dim caret As Integer = f.Question.SelectionStart
        ' Ctrl+W closes the form, and IsDisposed confirms the close ran.
        Press(Keys.Control Or Keys.W)
        Assert.True(f.IsDisposed)
        ' Reload discards the in-memory settings and rereads the stored ones, so the next form
        ' sees only what closing wrote.
        Global.calc.My.MySettings.Default.Reload()

        ' fresh:=False skips the reset, so the stored session is loaded.
        Start(fresh:=False)
        Assert.Contains("3+4", f.Question.Text)
        Assert.Equal(caret, f.Question.SelectionStart)
        Assert.Equal("S0 : 7", f.ListView1.Items(0).Text)
        Assert.Equal("3+4", f.ListView1.Items(0).ToolTipText)
        AssertWholeTextShows(0)
        Assert.True(f.CheckBox2.Checked)
        ' 2*y giving 10 shows the y of 5 came back with the session.
        TypeLine("2*y")
        Assert.Equal("10", f.answer.Text)
    End Sub

    <Fact>
    Public Sub LiveAnswerShowsTheCaretLine()
        Start()
        ' The answer follows the caret line and keeps precedence: 3*4 first, then 2+12 = 14.
        TypeLine("2+3*4")
        Assert.Equal("14", f.answer.Text)
    End Sub

    <Fact>
    Public Sub CtrlRAndTheRadianIconSwitchMode()
        Start()
        ' In degree mode sin(30) is 0.5; Ctrl+R checks CheckBox2 and the same line becomes the
        ' sine of 30 radians rounded to 9 places, and the radian icon switches it back.
        TypeLine("sin(30)")
        Assert.Equal("0.5", f.answer.Text)
        Press(Keys.Control Or Keys.R)
        Assert.True(f.CheckBox2.Checked)
        Assert.Equal(Math.Round(Math.Sin(30), 9).ToString, f.answer.Text)
        Raise(f.PictureBox3, "OnClick", EventArgs.Empty)
        Assert.Equal("0.5", f.answer.Text)
    End Sub

    <Fact>
    Public Sub FractionIconShowsFractions()
        Start()
        TypeLine("0.75")
        ' The fraction icon checks CheckBox3, after which 0.75 shows as 3/4.
        Raise(f.PictureBox4, "OnClick", EventArgs.Empty)
        Assert.True(f.CheckBox3.Checked)
        Assert.Equal("3/4", f.answer.Text)
    End Sub

    <Fact>
    Public Sub AlwaysOnTopBoxKeepsTheWindowOnTop()
        Start()
        ' CheckBox1 drives TopMost, and a click on PictureBox5 clears it again.
        f.CheckBox1.Checked = True
        Assert.True(f.TopMost)
        Raise(f.PictureBox5, "OnClick", EventArgs.Empty)
        Assert.False(f.TopMost)
    End Sub

    <Fact>
    Public Sub QuadGivesRealAndUnrealRoots()
        Start()
        ' For x^2-3x+2 the real roots are 2 and 1; for x^2+2x+5 the discriminant is 4-20 = -16,
        ' giving -1±2i.
        TypeLine("quad(1,-3,2)")
        Assert.Equal("Roots: 2 or 1", f.answer.Text)
        TypeLine("quad(1,2,5)")
        Assert.Equal("Unreal roots: -1+2i , -1-2i", f.answer.Text)
    End Sub

    <Fact>
    Public Sub DerivativeAndItsF2Template()
        Start()
        ' The derivative of x^2 is 2x, 6 at x=3; the longer pump leaves time for it to be worked
        ' out.
        TypeLine("d(x^2,x=3)")
        Pump(1500)
        Assert.Equal("6", f.answer.Text)
        TypeLine("")
        ' On a blank line F2 inserts the derivative template with the caret after "d(", ready for
        ' the expression.
        Press(Keys.F2)
        Assert.Equal("d(,x=)", f.Question.Text.Trim)
        Assert.Equal(f.Question.Text.IndexOf("d(") + 2, f.Question.SelectionStart)
    End Sub

    <Fact>
    Public Sub YIsSetOnOneLineAndUsedOnAnother()
        Start()
        TypeLine("y=5")
        Pump(1500)
        ' Setting y answers "Set y= 5"; y=1+2 then stores 3, so the right side is evaluated and
        ' 2*y gives 6.
        Assert.Equal("Set y= 5", f.answer.Text)
        TypeLine("2*y")
        Assert.Equal("10", f.answer.Text)
        TypeLine("y=1+2")
        TypeLine("2*y")
        Assert.Equal("6", f.answer.Text)
    End Sub

    <Fact>
    Public Sub EquationsAndInequalitiesAreSolvedInTheBackground()
        Start()
        TypeLine("x^2=4")
        ' WaitFor pumps for up to 30 seconds until the text appears, since these results come from
        ' background work.
        Assert.Equal("x = 2 , -2", WaitFor("x ="))
        TypeLine("x^2>1")
        Assert.Equal("x < -1 or x > 1", WaitFor(" or "))
        ' A saved answer in an equation is solved with its value.
        TypeLine("9")
        f.SendSave()
        ' s0 holds 9, so x^2=s0 is solved as x^2=9 with roots 3 and -3.
        TypeLine("x^2=s0")
        Assert.Equal("x = 3 , -3", WaitFor("x ="))
    End Sub

    <Fact>
    Public Sub MoreRootsSearchesOnItsOwnThread()
        Start()
        ' Timer1 is stopped so that only the button's search can fill the answer.
        f.Timer1.Enabled = False
        TypeLine("x^2=4")
        f.Button4.PerformClick()
        Assert.StartsWith("x = ", WaitFor("x ="))
        Assert.Contains("-2", f.answer.Text)
        Pump(200)
        ' After the search and a further pump, the sheet must still be visible.
        Assert.True(f.Question.Visible)
    End Sub

    <Fact>
    Public Sub CtrlEnterSavesAnswersAndAQuadraticSavesTwo()
        Start()
        TypeLine("5*5")
        ' Ctrl+Enter stores 5*5 as S0 : 25 with the line as its tooltip.
        Press(Keys.Control Or Keys.Enter)
        Assert.Equal("S0 : 25", f.ListView1.Items(0).Text)
        Assert.Equal("5*5", f.ListView1.Items(0).ToolTipText)
        AssertWholeTextShows(0)
        TypeLine("quad(1,-3,2)")
        ' Ctrl+S saves a quadratic's two roots as separate items, so S1 and S2 follow S0 for three
        ' in all.
        Press(Keys.Control Or Keys.S)
        Assert.Equal(3, f.ListView1.Items.Count)
        Assert.Equal("S1 : 2", f.ListView1.Items(1).Text)
        Assert.Equal("S2 : 1", f.ListView1.Items(2).Text)
    End Sub

    <Fact>
    Public Sub SavedAnswersAreUsedByNameSpaceAndDoubleClick()
        Start()
        TypeLine("1+5")
        f.SendSave()
        ' s0 holds 6, so s0*2 gives 12.
        TypeLine("s0*2")
        Assert.Equal("12", f.answer.Text)
        TypeLine("")
        ' With an answer saved, Space on a blank line inserts the name s0.
        Press(Keys.Space)
        Assert.Equal("s0", f.Question.Text.Trim)
        TypeLine("")
        f.ListView1.Items(0).Selected = True
        ' Double-clicking the selected item puts its source line, not its value, back in the
        ' sheet.
        Raise(f.ListView1, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
        Assert.Equal("1+5", f.Question.Text.Trim)
    End Sub

    <Fact>
    Public Sub ClearIconEmptiesTheSavedAnswers()
        Start()
        TypeLine("7")
        f.SendSave()
        ' After the clear icon empties the list, the next save is numbered S0 again.
        Raise(f.PictureBox7, "OnClick", EventArgs.Empty)
        Assert.Empty(f.ListView1.Items)
        TypeLine("8")
        f.SendSave()
        Assert.Equal("S0 : 8", f.ListView1.Items(0).Text)
    End Sub

    ''' <summary>
    ''' Types line on a new sheet, sends one key-down and returns the trimmed sheet text.
    ''' </summary>
    Private Function Keyed(ByVal line As String, ByVal key As Keys) As String
        TypeLine(line)
        Press(key)
        Return f.Question.Text.Trim
    End Function

    <Fact>
    Public Sub EditingKeysTypeTheirText()
        Start()
        ' Each key types its text: F, J, G give the plain operators, H, F4 and F5 add brackets to
        ' fill, the semicolon key and F12 give brackets, and the period key on an empty line gives
        ' "0.".
        Assert.Equal("2+", Keyed("2", Keys.F))
        Assert.Equal("2-", Keyed("2", Keys.J))
        Assert.Equal("2*", Keyed("2", Keys.G))
        Assert.Equal("2/()", Keyed("2", Keys.H))
        Assert.Equal("(", Keyed("", Keys.OemSemicolon))
        Assert.Equal("2)", Keyed("2", Keys.F12))
        Assert.Equal("2^()", Keyed("2", Keys.F4))
        Assert.Equal("√()", Keyed("", Keys.F5))
        Assert.Equal("0.", Keyed("", Keys.OemPeriod))
        ' Enter leaves the text as it is and moves the caret past the 2 and the line break.
        Assert.Equal("2", Keyed("2", Keys.Enter))
        Assert.Equal(f.Question.Text.IndexOf("2") + 2, f.Question.SelectionStart)
        TypeLine("2+3")
        f.Question.Select(f.Question.Text.IndexOf("2"), 3)
        ' Ctrl+F1 wraps the selected 2+3 in brackets, D4 then appends "*", and Ctrl+N clears the
        ' sheet.
        Press(Keys.Control Or Keys.F1)
        Assert.Equal("(2+3)", f.Question.Text.Trim)
        Press(Keys.D4)
        Assert.Equal("(2+3)*", f.Question.Text.Trim)
        Press(Keys.Control Or Keys.N)
        Assert.Equal("", f.Question.Text.Trim)
    End Sub

    Private Function ColourAt(ByVal index As Integer) As Drawing.Color
        ' Reading a colour moves the selection onto the one character at index.
        f.Question.Select(index, 1)
        Return f.Question.SelectionColor
    End Function

    <Fact>
    Public Sub BracketsAreColouredByDepth()
        Start()
        TypeLine("(1+(2))")
        ' RefreshPath colours the sheet; the outer and inner brackets must differ in colour and
        ' neither may be white.
        f.RefreshPath()
        Dim outer As Integer = f.Question.Text.IndexOf("(")
        Dim inner As Integer = f.Question.Text.LastIndexOf("(")
        Assert.NotEqual(ColourAt(outer).ToArgb, ColourAt(inner).ToArgb)
        Assert.NotEqual(Drawing.Color.White.ToArgb, ColourAt(outer).ToArgb)
        Assert.NotEqual(Drawing.Color.White.ToArgb, ColourAt(inner).ToArgb)
    End Sub

    <Fact>
    Public Sub HelpIconOpensTheShortcutsAndHints()
        Start()
        Dim picture As Drawing.Image = f.PictureBox1.BackgroundImage
        ' Hovering shows a hint in the answer box and swaps the icon's picture for a different
        ' image object.
        Raise(f.PictureBox1, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal("Click for keyboard shortcuts", f.answer.Text)
        Assert.NotSame(picture, f.PictureBox1.BackgroundImage)
        Raise(f.PictureBox1, "OnClick", EventArgs.Empty)
        ' Single fails unless exactly one help form is open.
        Dim help As Form2 = Application.OpenForms.OfType(Of Form2).Single
        Assert.Contains("Ctrl+Enter", help.Label1.Text)
        help.Close()
    End Sub

    <Fact>
    Public Sub LinkIconOpensThePageInTheBrowser()
        Start()
        Dim opened As String = IO.Path.GetTempFileName()
        Dim browser As String = opened & ".sh"
        ' The script writes its first argument into the temporary file and stands in as the
        ' browser through the BROWSER variable, so the opened address can be read back.
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
        Process.Start("chmod", "+x " & browser).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", browser)
        Raise(f.PictureBox2, "OnClick", EventArgs.Empty)
        ' The file is polled up to 100 times, 100 ms apart, until the address arrives.
        For i As Integer = 1 To 100
            If IO.File.ReadAllText(opened) <> "" Then Exit For
            Pump(100)
        Next
        Assert.StartsWith("http://www.facebook.com/", IO.File.ReadAllText(opened))
    End Sub

    <Fact>
    Public Sub EscapeAndF9MinimiseAndF9Restores()
        Start()
        Dim key As IntPtr = Marshal.AllocHGlobal(20)
        Marshal.WriteInt32(key, Keys.F9)
        ' An F9 key-down through the hook minimises the window, and a second one restores it.
        f.KeyboardHookProc(0, CType(&H100, IntPtr), key)
        Pump(300)
        Assert.Equal(FormWindowState.Minimized, f.WindowState)
        f.KeyboardHookProc(0, CType(&H100, IntPtr), key)
        Pump(300)
        Assert.Equal(FormWindowState.Normal, f.WindowState)
        ' Escape on the form minimises it too.
        Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Pump(300)
        Assert.Equal(FormWindowState.Minimized, f.WindowState)
        Marshal.FreeHGlobal(key)
    End Sub

    ''' <summary>
    ''' Plays Windows' part in a hit test: the bare form answers HTCLIENT.
    ''' </summary>
    Private Class WindowsHitTest
        Inherits SimpleCalc
        ''' <summary>
        ''' 0x84 is the hit-test message; answering 1 (client area) lets the test see what
        ''' SimpleCalc's own WndProc turns that into.
        ''' </summary>
        Protected Overrides Sub DefWndProc(ByRef m As Message)
            If m.Msg = &H84 Then m.Result = CType(1, IntPtr) Else MyBase.DefWndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub BareBackgroundDragsTheWindow()
        ' The settings are reset directly, because Start would build a plain SimpleCalc and not
        ' this subclass.
        Global.calc.My.MySettings.Default.Reset()
        f = New WindowsHitTest
        f.Show()
        Dim hit As Message = Message.Create(f.Handle, &H84, IntPtr.Zero, IntPtr.Zero)
        ' Reflection copies the changed Message back into args, which is where the result is read
        ' from.
        Dim args As Object() = {hit}
        GetType(SimpleCalc).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
        ' A result of 2 marks the point as caption, so a drag on the bare background moves the
        ' window.
        Assert.Equal(New IntPtr(2), CType(args(0), Message).Result)
    End Sub

    <Fact>
    Public Sub LovecodeKeyShowsItsReply()
        Start()
        ' The line "love" is answered with a fixed reply rather than evaluated.
        TypeLine("love")
        Assert.Equal("Right back at you", f.answer.Text)
    End Sub
End Class
