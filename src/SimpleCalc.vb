' A line-by-line calculator form: the user types expressions into the rich-text box Question, and
' each time the caret moves Question_SelectionChanged rewrites the caret's line, passes it to m
' and shows what comes back in answer. Lines holding "=", ">" or "<" are instead picked up by
' Timer1_Tick and handed to BackgroundWorker1, whose FindRoots_here fills answer from m's root
' search. Results are kept in ListView1 as items "S0", "S1"…, numbered by the shared Count, and
' later lines can refer to them as s0, s1…. Key handlers turn letters into operators and
' auto-insert brackets, and RefreshPath recolours every bracket by depth by rewriting the RTF with
' \cfN tags drawn from a random colour table built in me_Load. Saved answers, window state,
' options and the whole document go to My.Settings in FormClosing and come back in me_Load;
' DoingBrackets keeps evaluation off while RefreshPath replaces the RTF.
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class SimpleCalc
    Dim mode As String = "normal"
    Dim posn As Integer = 0
    ''' <summary>
    ''' Number of random colours beyond the first: me_Load adds MAXCOLOR + 1 = 21 of them after the
    ''' white entry, and RefreshPath strips \cf0 through \cf20 before it re-tags.
    ''' </summary>
    Const MAXCOLOR As Integer = 20
    ''' <summary>
    ''' The RTF paragraph mark; RefreshPath cuts the RTF into segments at each occurrence of it.
    ''' </summary>
    Const nl As String = "\par"
    ''' <summary>
    ''' Step width for derivative's difference formula, and the offset FindRoots adds to its first
    ''' pass's starting points.
    ''' </summary>
    Const delta As Double = 0.0000001
    '----------------------------------------------
    <StructLayout(LayoutKind.Explicit)>
    Structure MARGINS
        ''' <summary>
        ''' The four explicit offsets 0, 4, 8 and 12 lay the Integers out back to back, the layout
        ''' DwmExtendFrameIntoClientArea reads through its ByRef argument.
        ''' </summary>
        <FieldOffset(0)> Dim cxLeftWidth As Integer
        <FieldOffset(4)> Dim cxRightWidth As Integer
        <FieldOffset(8)> Dim cyTopHeight As Integer
        <FieldOffset(12)> Dim cyBottomHeight As Integer
    End Structure
    'Hooks and events
    Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' Held in a field for the life of the form: unmanaged code keeps only a function pointer to
    ''' this delegate, so a delegate created inline at the call could be collected while the hook
    ''' still calls it.
    ''' </summary>
    Dim hookProc As New LowLevelKeyboardProc(AddressOf KeyboardHookProc)
    ''' <summary>
    ''' Handle returned by SetWindowsHookEx in me_Load; every CallNextHookEx passes it on, and
    ''' FormClosed releases it.
    ''' </summary>
    Private _hookID As IntPtr = IntPtr.Zero

    '-------------------------------------HOT KEYS-----------------------------------
    Public Declare Auto Function SetWindowsHookEx Lib "user32.dll" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As UInteger) As IntPtr

    Public Declare Auto Function UnhookWindowsHookEx Lib "user32.dll" (ByVal hhk As IntPtr) As IntPtr

    Public Declare Auto Function CallNextHookEx Lib "user32.dll" (ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' me_Load wraps the call in its own Try, so a failure to load or call this function leaves the
    ''' rest of loading running.
    ''' </summary>
    <DllImport("dwmapi.dll")>
    Public Shared Function DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef pMarInset As MARGINS) As Integer
    End Function

    ''' <summary>
    ''' Called for key events while the hook is set, and toggles the window with F9: a minimized
    ''' window comes back maximized or normal according to My.Settings.StartMax, and any other state
    ''' is minimized.
    ''' </summary>
    Public Function KeyboardHookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        ' For this hook, lParam points at a record whose first 32-bit field is the virtual-key
        ' code, which is read here as a Keys value.
        Dim key As Keys = CType(Marshal.ReadInt32(lParam), Keys)
        ' The window toggles only when nCode is not negative, the key is F9 and wParam equals
        ' &H100; every other call falls straight through to the chain.
        If (nCode >= 0 And key = Keys.F9 And wParam = CType(&H100, IntPtr)) Then
            If (Me.WindowState = FormWindowState.Minimized) Then
                If My.Settings.StartMax Then
                    Me.WindowState = FormWindowState.Maximized
                Else
                    Me.WindowState = FormWindowState.Normal
                End If
                ' Focusing Question means typing can start as soon as the window is back.
                Question.Focus()
            Else
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
        ' Every call, toggled or not, is passed down the hook chain so other hooks and programs
        ' still see the key.
        Return CallNextHookEx(_hookID, nCode, wParam, lParam)
    End Function
    '===================================================

    Private Sub SimpleCalc_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' After this KeyboardHookProc is no longer called.
        UnhookWindowsHookEx(_hookID)
    End Sub

    Const WM_NCHITTEST As Integer = 132
    Const HTCLIENT As Integer = 1
    Const HTCAPTION As Integer = 2
    ''' <summary>
    ''' Number of saved answers in ListView1, which is also the index the next added item gets:
    ''' items are S0 to S(Count - 1). SendSave raises it, me_Load sets it from the saved list, and
    ''' PictureBox7_Click puts it back to 0.
    ''' </summary>
    Dim Count As Integer = 0
    ''' <summary>
    ''' Only WM_NCHITTEST is changed. The base class works out the hit first; when that hit is the
    ''' client area it is reported as the caption, so pressing and dragging anywhere in the client
    ''' area moves the window.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        Select Case m.Msg
            Case SimpleCalc.WM_NCHITTEST
                MyBase.WndProc(m)
                If (m.Result = CType(HTCLIENT, System.IntPtr)) Then
                    m.Result = CType(HTCAPTION, System.IntPtr)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
    ''' <summary>
    ''' One instance used from the form's thread by Question_SelectionChanged and from other threads
    ''' by FindRoots_here and FindMoreRoots.
    ''' </summary>
    Dim m As New maths
    ''' <summary>
    ''' Text of the last "y=" line, put into lines in brackets; kept across sessions in
    ''' My.Settings.y.
    ''' </summary>
    Dim y As String
    ''' <summary>
    ''' True while RefreshPath rewrites the RTF; the SelectionChanged events that the rewrite raises
    ''' then return at once instead of evaluating half-built text.
    ''' </summary>
    Public DoingBrackets As Boolean = False
    ''' <summary>
    ''' The last line sent to the root search; Timer1_Tick skips a line equal to it, so each
    ''' equation is solved once until it changes.
    ''' </summary>
    Dim LastStr As String = ""
    ''' <summary>
    ''' Set on backspace by Question_KeyPress and on unlisted keys by Question_KeyDown; while it is
    ''' True, Question_TextChanged adds no brackets after a function name. Question_KeyPress clears
    ''' it for any other character, as do the LeftIs helpers and the Typed handlers.
    ''' </summary>
    Dim Backspace As Boolean = False
    ''' <summary>
    ''' Text of the last result: what m.Eva returned, "r1 or r2" from quad, or "x = a , b" from a
    ''' root search. SendSave splits this text into list items.
    ''' </summary>
    Dim CacheStr As String = ""
    ''' <summary>
    ''' Roots from the last quad line: two real roots in r1 and r2, or, for a negative discriminant,
    ''' the real part in r1 and the imaginary size in r3. SendSave saves r1 and r2 for an "or"
    ''' result.
    ''' </summary>
    Dim r1 As Double
    Dim r2 As Double
    Dim r3 As Double
    ''' <summary>
    ''' The caret's line after substitutions. Timer1_Tick hands a copy of it to the worker.
    ''' </summary>
    Dim CacheCompute As String
    ''' <summary>
    ''' Runs only while the form or Question has focus, and only for comparison lines, which are
    ''' solved on the worker instead of live.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick

        If Me.Focused Or Question.Focused Then
            Dim line As String = ReadThisLine()
            ' A derivative's "d(...,x=...)" and a "y=..." line hold an "=" but are answered live, in Question_SelectionChanged.
            If (line.Contains("=") Or line.Contains(">") Or line.Contains("<")) And Not line.Contains("d(") And Not line.Trim.StartsWith("y=") Then
                ' An unchanged line has already been sent, so nothing new is started.
                If (LastStr = ReadThisLine()) Then Return
                LastStr = ReadThisLine()
                m.PauseNow = True
                Try
                    ' RunWorkerAsync throws while the worker is still busy. Clearing LastStr lets
                    ' the next tick retry. The worker gets its own copy of CacheCompute, the line
                    ' with saved answers and y put in by Question_SelectionChanged.
                    BackgroundWorker1.RunWorkerAsync(CacheCompute)
                Catch ex As Exception
                    LastStr = ""
                End Try
            End If
        End If
    End Sub

    Private Sub SimpleCalc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub
    Function InsideScreen(ByVal pt As Point) As Boolean
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.Contains(pt) Then Return True
        Next
        Return False
    End Function
    Dim fr As Thread
    ''' <summary>
    ''' The order is frame, hook, saved answers, window placement and options, the document, the new
    ''' colour table, then the selection. Any exception in these steps jumps to NewFile, and the
    ''' steps after it are not run.
    ''' </summary>
    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try


            ' Only the left margin is set, to -1, and the rest stay 0; a negative margin asks DWM
            ' to extend the frame over the whole client area.
            Dim frameMargins As New MARGINS With {.cxLeftWidth = -1}

            Try
                DwmExtendFrameIntoClientArea(Me.Handle, frameMargins)
            Catch ex As Exception

            End Try

            ' The returned handle goes to _hookID; when the call fails it is IntPtr.Zero.
            _hookID = SetWindowsHookEx(13, hookProc, IntPtr.Zero, 0)

            ' On a first run the collection is Nothing, and an empty one lets the loop below run
            ' zero times.
            If IsNothing(My.Settings.Calcset) Then
                My.Settings.Calcset = New System.Collections.Specialized.StringCollection
            End If
            Dim sc As System.Collections.Specialized.StringEnumerator
            Dim str As String
            ' Each saved string becomes item "S<i> : <value>" with the value in Tag and, as
            ' tooltip, the line it came from, read from FormulaCollection at the same index.
            ' FormClosing writes both collections in step, so index i matches in each; when
            ' FormulaCollection is shorter, the read throws and loading falls to NewFile.
            sc = My.Settings.Calcset.GetEnumerator
            While sc.MoveNext
                str = sc.Current
                ListView1.Items.Add(Count)
                ListView1.Items(Count).Text = "S" & Count.ToString & " : " & str
                ListView1.Items(Count).Tag = str
                ListView1.Items(Count).ToolTipText = My.Settings.FormulaCollection(Count)
                Count = Count + 1
            End While
            ' Mono sizes the list's items when one is added, from its first text, Count; EndUpdate
            ' sizes them again for the texts set since.
            ListView1.EndUpdate()

            ' A saved location that lies on no current screen's working area is ignored, and the
            ' form keeps its default position.
            If InsideScreen(My.Settings.StartLoc) Then
                Me.Location = My.Settings.StartLoc

            End If
            If My.Settings.StartMax Then
                Me.WindowState = FormWindowState.Maximized
            End If
            If (My.Settings.Topmost = True) Then
                CheckBox1.Checked = True
                Me.TopMost = True
            Else
                CheckBox1.Checked = False
                Me.TopMost = False
            End If
            If (My.Settings.Radian = True) Then
                CheckBox2.Checked = True
                m.radian = True
            Else
                CheckBox2.Checked = False
                m.radian = False
            End If
            ' An empty saved document gives a new blank one; otherwise the RTF of the last session
            ' is shown again.
            If My.Settings.LastTime = "" Then
                NewFile()
            Else
                Question.Rtf = My.Settings.LastTime
            End If
            If My.Settings.Fraction = True Then
                CheckBox3.Checked = True
            Else
                CheckBox3.Checked = False
            End If
            y = My.Settings.y
            Dim i As Integer

            ' Entry 0 is left empty and entry 1 is white, 255,255,255, so \cf1 is the plain text
            ' colour that RefreshPath goes back to after an outermost ")" and at each new line.
            ' The random colours follow as entries 2 to 22.
            Dim colorTable As String = "{\colortbl;\red255\green255\blue255;"

            Dim d As Color
            For i = 0 To MAXCOLOR
                d = GenerateColor()

                colorTable += "\red" & d.R & "\green" & d.G & "\blue" & d.B & ";"
            Next
            colorTable += "}"
            ' colorstring is used again by NewFile, ReadRtf and RefreshPath, so every rewrite in
            ' this session uses the same colours.
            colorstring = colorTable
            ' The document's old table, from "{\colortb" through the first ";}", is swapped for
            ' this session's, so bracket colours change from one run to the next.
            Question.Rtf = ReadRtf().Replace(ThingsInside("{\colortb", ";}", ReadRtf(), True), colorstring)


            ' Restores the caret and selection saved in FormClosing.
            Question.Select(My.Settings.Selectionstart, My.Settings.Selectionlength)

        Catch ex As Exception
            NewFile()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text from the first start to the first ends after it, with or without the two
    ''' markers. With start "d(", ends ",x=" and source "2*d(x^2,x=3)", start is at 2 and ends at 7:
    ''' without boundaries Substring(4, 3) gives "x^2", with them Substring(2, 8) gives "d(x^2,x=".
    ''' It throws when start is absent or no ends follows it; source is only read.
    ''' </summary>
    Public Function ThingsInside(ByVal start As String, ByVal ends As String, ByRef source As String, ByVal IncludeBoundary As Boolean) As String
        If IncludeBoundary Then
            Return source.Substring(source.IndexOf(start), source.IndexOf(ends, source.IndexOf(start)) - source.IndexOf(start) + ends.Length)
        Else
            Return source.Substring(source.IndexOf(start) + start.Length, source.IndexOf(ends, source.IndexOf(start)) - (source.IndexOf(start) + start.Length))
        End If
    End Function
    ''' <summary>
    ''' Both collections are rebuilt from the list in item order, so Calcset(i) and
    ''' FormulaCollection(i) describe the same item when me_Load reads them back.
    ''' </summary>
    Private Sub SimpleCalc_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.Calcset = New System.Collections.Specialized.StringCollection
        My.Settings.FormulaCollection = New System.Collections.Specialized.StringCollection

        For i As Integer = 0 To ListView1.Items.Count - 1
            My.Settings.Calcset.Add(ListView1.Items(i).Tag)
            My.Settings.FormulaCollection.Add(ListView1.Items(i).ToolTipText)

        Next

        My.Settings.StartLoc = Me.Location

        If Me.WindowState = FormWindowState.Maximized Then
            My.Settings.StartMax = True
        Else
            My.Settings.StartMax = False
        End If

        If CheckBox1.Checked Then
            My.Settings.Topmost = True
        Else
            My.Settings.Topmost = False
        End If
        If CheckBox2.Checked Then
            My.Settings.Radian = True
        Else
            My.Settings.Radian = False
        End If
        If CheckBox3.Checked Then
            My.Settings.Fraction = True
        Else
            My.Settings.Fraction = False
        End If
        ' Stored through ReadRtf so that π, √ and the colour table survive the reload.
        My.Settings.LastTime = ReadRtf()
        My.Settings.Selectionlength = Question.SelectionLength
        My.Settings.Selectionstart = Question.SelectionStart
        My.Settings.y = y
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' First chain, by priority: Ctrl shortcuts, shifted brackets, Enter, then unmodified keys. A
    ''' second set of checks after it turns F, J, G, H and the operator keys into + - * /.
    ''' SuppressKeyPress keeps the pressed key's own character out of the text wherever something
    ''' else is inserted instead.
    ''' </summary>
    Private Sub Question_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Question.KeyDown
        If e.Control And e.KeyCode = Keys.N Then
            NewFile()
        ElseIf e.Control And (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.S) Then
            ' Ctrl+Enter and Ctrl+S both save the current result to the list.
            SendSave()

            e.SuppressKeyPress = True
            e.Handled = True

        ElseIf e.Control And e.KeyCode = Keys.R Then
            ' Toggling the box raises CheckBox2_CheckedChanged, which switches radian mode and
            ' evaluates the line again.
            If Me.CheckBox2.Checked Then
                Me.CheckBox2.Checked = False
            Else
                Me.CheckBox2.Checked = True
            End If
            e.SuppressKeyPress = True
            e.Handled = True

        ElseIf (e.Control And e.KeyCode = Keys.F) Then
            If Me.CheckBox3.Checked Then
                Me.CheckBox3.Checked = False
            Else
                Me.CheckBox3.Checked = True
            End If
            e.SuppressKeyPress = True
            e.Handled = True
            ' Returning here keeps the later check for Keys.F, which types "+", from also acting
            ' on Ctrl+F.
            Return

        ElseIf e.Control And e.KeyCode = Keys.F1 Then
            e.SuppressKeyPress = True
            e.Handled = True
            InsertPath()

        ElseIf e.Control And e.KeyCode = Keys.W Then
            Me.Close()


        ElseIf e.Shift And e.KeyCode = Keys.D9 Then
            InsertLeft(False)
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.Shift And e.KeyCode = Keys.D0 Then
            insertright()
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter Then

            ' Enter is suppressed so the box doesn't split the line; NewLine moves to a fresh line
            ' below instead.
            e.SuppressKeyPress = True
            e.Handled = True
            NewLine()

        ElseIf Not e.Control And Not e.Shift Then
            ' For letters and digits LetterTyped and DigitTyped examine the character left of the
            ' caret; the key's own character is still typed afterwards by the box.
            Select Case e.KeyCode
                Case Keys.S
                    LetterTyped(0)
                Case Keys.A
                    LetterTyped(1)
                Case Keys.C
                    LetterTyped(2)
                Case Keys.E
                    LetterTyped(3)
                Case Keys.M
                    LetterTyped(4)
                Case Keys.R
                    LetterTyped(5)
                Case Keys.Q
                    LetterTyped(6)
                Case Keys.T
                    LetterTyped(7)
                Case Keys.L
                    LetterTyped(8)
                Case Keys.P
                    LetterTyped(9)
                Case Keys.D0
                    DigitTyped(0)
                Case Keys.D1, Keys.NumPad1
                    DigitTyped(1)
                Case Keys.D2, Keys.NumPad2
                    DigitTyped(2)
                Case Keys.D3, Keys.NumPad3
                    DigitTyped(3)
                Case Keys.D4, Keys.NumPad4
                    DigitTyped(4)
                Case Keys.D5, Keys.NumPad5
                    DigitTyped(5)
                Case Keys.D6, Keys.NumPad6
                    DigitTyped(6)
                Case Keys.D7, Keys.NumPad7
                    DigitTyped(7)
                Case Keys.D8, Keys.NumPad8
                    DigitTyped(8)
                Case Keys.D9, Keys.NumPad9
                    DigitTyped(9)
                Case Keys.NumPad0
                    DigitTyped(0)
                Case Keys.Subtract

                Case Keys.X
                    LetterTyped(1)
                Case Keys.F2
                    e.Handled = True
                    e.SuppressKeyPress = True
                    InsertDiff()
                Case Keys.Decimal, Keys.OemPeriod

                    e.Handled = True
                    e.SuppressKeyPress = True
                    InsertPoint()

                Case Keys.I, Keys.F4
                    InsertPowerOrI()
                    e.Handled = True
                    e.SuppressKeyPress = True

                Case Keys.F5
                    InsertLeft(True, "√")
                    e.Handled = True
                    e.SuppressKeyPress = True


                Case Keys.OemSemicolon
                    InsertLeft(False)
                    e.Handled = True
                    e.SuppressKeyPress = True

                Case Keys.F1
                    InsertLeft(False)
                    e.Handled = True
                    e.SuppressKeyPress = True

                Case Keys.OemQuotes
                    insertright()
                    e.Handled = True
                    e.SuppressKeyPress = True

                Case Keys.F12
                    insertright()
                    e.Handled = True

                    e.SuppressKeyPress = True

                Case Keys.Space
                    InsertNewestAnswer()
                    e.Handled = True
                    e.SuppressKeyPress = True
                ' Any unlisted key sets Backspace; for keys that still produce a character,
                ' Question_KeyPress clears it again before TextChanged runs.
                Case Else

                    Backspace = True

            End Select
        End If
        ' Enter and the 5 key recolour the brackets straight away.
        If (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.D5) Then
            RefreshPath()
        End If
        If e.KeyCode = Keys.F Or (e.Shift And e.KeyCode = Keys.Oemplus) Then
            e.SuppressKeyPress = True
            e.Handled = True
            Question.SelectedText = "+"

        ElseIf e.KeyCode = Keys.J Or e.KeyCode = Keys.OemMinus Then
            e.SuppressKeyPress = True
            e.Handled = True
            Question.SelectedText = "-"

        ElseIf e.KeyCode = Keys.G Or (e.Shift And e.KeyCode = Keys.D8) Then

            e.SuppressKeyPress = True
            e.Handled = True
            Question.SelectedText = "*"
        ElseIf e.KeyCode = Keys.H Or e.KeyCode = Keys.OemQuestion Then

            e.SuppressKeyPress = True
            e.Handled = True
            ' After an operator, or at the very start, "1/" is typed so the division has a left
            ' side: "2+" becomes "2+1/", while "3" becomes "3/".
            If Not LeftIsNotOperator() Then
                Question.SelectedText = "1/"
            Else
                Question.SelectedText = "/"
            End If
        End If
        ' Delete and Backspace are left out here; Delete is recoloured in Question_KeyUp, once the
        ' deletion has been applied.
        If Not e.Shift And Not e.Control And Not (e.KeyCode = Keys.Delete) And Not (e.KeyCode = Keys.Back) Then
            RefreshPath()
        End If
    End Sub
    ''' <summary>
    ''' Types a reference to the newest saved answer: with Count 3 it types "s2". With no answers
    ''' saved, nothing is typed.
    ''' </summary>
    Public Sub InsertNewestAnswer()
        If Count > 0 Then
            Question.SelectedText = "s" & (Count - 1)
        End If
    End Sub
    ''' <summary>
    ''' False at the very start of the text, so callers treat "nothing to the left" like an
    ''' operator. Each LeftIs helper also clears Backspace.
    ''' </summary>
    Public Function LeftIsNotOperator() As Boolean
        If Question.SelectionStart = 0 Then Return False
        Dim chr As Char
        Dim s As String = Question.Text.Substring(Question.SelectionStart - 1, 1)
        chr = s.Chars(0)
        Backspace = False
        Return Not (chr = "+" Or chr = "-" Or chr = "*" Or chr = "/")
    End Function
    Public Function LeftIsRight() As Boolean
        If Question.SelectionStart = 0 Then Return False
        Dim chr As Char
        Dim s As String = Question.Text.Substring(Question.SelectionStart - 1, 1)
        chr = s.Chars(0)
        Backspace = False
        Return (chr = ")")
    End Function
    ''' <summary>
    ''' Digits, π and e count as values here; x and y do not, unlike the overload below.
    ''' </summary>
    Public Function LeftIsNumber() As Boolean
        If Question.SelectionStart = 0 Then Return False
        Dim chr As Char
        Dim s As String = Question.Text.Substring(Question.SelectionStart - 1, 1)
        chr = s.Chars(0)
        Backspace = False
        Return Char.IsDigit(chr) Or chr = "π" Or chr = "e"
    End Function
    ''' <summary>
    ''' posn must be at least 1, since it inspects str(posn - 1). OrBracket also counts ")" as a
    ''' value.
    ''' </summary>
    Public Function LeftIsNumber(ByVal str As String, ByVal posn As Integer, ByVal OrBracket As Boolean) As Boolean

        Dim chr As Char
        Dim s As String = str.Substring(posn - 1, 1)
        chr = s.Chars(0)


        If Not OrBracket Then
            ' Used by InsertTimesBeforeSavedAnswers and InsertTimesBeforeY, so "2y" becomes "2*y"
            ' and ")s0" becomes ")*s0".
            Return Char.IsDigit(chr) Or chr = "π" Or chr = "e" Or chr = "x" Or chr = "y"
        Else
            Return Char.IsDigit(chr) Or chr = "π" Or chr = "e" Or chr = ")" Or chr = "x" Or chr = "y"
        End If
    End Function
    ''' <summary>
    ''' The value passed in is overwritten by the character left of the caret. The only change to
    ''' state is clearing Backspace; at the start of the text Substring throws and Backspace stays
    ''' as it was.
    ''' </summary>
    Public Sub LetterTyped(ByVal str As String)


        Try
            Dim chr As Char
            str = Question.Text.Substring(Question.SelectionStart - 1, 1)

            chr = str.Chars(0)
            If Char.IsDigit(chr) Or chr = ")" Then

            End If
            Backspace = False
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' After ")" a "*" is put in at the caret before the digit is typed, so ")5" becomes ")*5".
    ''' </summary>
    Public Sub DigitTyped(ByVal str As String)
        Try

            Dim chr As Char
            str = Question.Text.Substring(Question.SelectionStart - 1, 1)


            chr = str.Chars(0)
            If chr = ")" Then
                Question.SelectedText += "*"
            End If
            Backspace = False
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' After a value (digit, e, π, ")", x or y) this starts a power: "2" becomes "2^()" with the
    ''' caret inside the brackets. Anywhere else it types the imaginary unit i.
    ''' </summary>
    Public Sub InsertPowerOrI()
        Try
            Dim chr As Char
            Dim s As String = Question.Text.Substring(Question.SelectionStart - 1, 1)


            chr = s.Chars(0)
            If Char.IsDigit(chr) Or chr = "e" Or chr = "π" Or chr = ")" Or chr = "x" Or chr = "y" Then
                InsertLeft(True, "^")
            Else
                Question.SelectedText += "i"
            End If
            Backspace = False
        Catch ex As Exception
            ' At the start of the text there is no value before the caret.
            Question.SelectedText += "i"
        End Try

    End Sub
    ''' <summary>
    ''' After a number a plain "." is typed; after ")" it is "*0.", so "(1+2)" becomes "(1+2)*0.";
    ''' anywhere else it is "0.".
    ''' </summary>
    Public Sub InsertPoint()

        Try
            If Not LeftIsNumber() Then
                If LeftIsRight() Then
                    Question.SelectedText = "*0."
                Else
                    Question.SelectedText = "0."
                End If
            Else
                Question.SelectedText = "."
            End If
        Catch ex As Exception
            Try
                Question.SelectedText += "."
            Catch exx As Exception

            End Try
        End Try


    End Sub
    ''' <summary>
    ''' Enter never splits a line: a blank line is left as it is, and otherwise the caret goes to a
    ''' new empty line under the current one.
    ''' </summary>
    Public Sub NewLine()
        Try

            If Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim = "" Then Return
            Dim indextostay As Integer


            Dim mainstr As String = Question.Text

            Dim index As Integer = Question.SelectionStart

            mainstr = vbLf & mainstr & vbLf
            Dim a, b As String
            a = mainstr.Substring(0, index + 1)

            b = mainstr.Substring(index + 1, mainstr.Length - index - 1)

            ' Works out to the caret index plus one plus the distance to the line's end, which is
            ' the index just past the line's vbLf. For "12\n34" with the caret after "1" that is 1
            ' + 1 + 1 = 3, the start of "34", so a vbLf goes in there and the caret ends on a new
            ' empty line between the two.
            indextostay = a.LastIndexOf(vbLf) + b.IndexOf(vbLf) + a.Length - a.LastIndexOf(vbLf)
            Question.Select(indextostay, 1)
            If Question.SelectedText = vbLf Then
                Question.Select(indextostay + 1, 0)

            Else
                Question.Select(indextostay, 0)

                Question.SelectedText = vbLf

            End If
            ' The caret is always left at indextostay, whichever branch ran.
            Question.Select(indextostay, 0)

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Saves the current result as list items: with Index -1 it appends one, otherwise it
    ''' overwrites item Index in place. Complex results containing "i" are not saved at all. The
    ''' "or" and "x =" forms always append, whatever Index is, and each item's tooltip holds the
    ''' line that gave it.
    ''' </summary>
    Public Sub SendSave(Optional ByVal Index As Integer = -1)

        Try

            If Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim = "" Then Return
        Catch ex As Exception
        End Try

        If CacheStr.Contains("i") Then Return

        ' An "or" result comes from quad and saves r1 and r2 as two items, unless the line is an
        ' inequality.
        If CacheStr.Contains("or") Then

            If CacheStr.Contains(">") Or CacheStr.Contains("<") Then
                Return
            End If


            ListView1.Items.Add(Count)
            ListView1.Items.Add(Count + 1)
            ListView1.Items(Count).Text = "S" & Count.ToString & " : " & r1
            ListView1.Items(Count + 1).Text = "S" & (Count + 1).ToString & " : " & r2
            ListView1.Items(Count).Tag = r1
            ListView1.Items(Count + 1).Tag = r2
            ListView1.Items(Count + 1).EnsureVisible()

            ListView1.Items(Count).ToolTipText = Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim

            ListView1.Items(Count + 1).ToolTipText = Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim
            Count += 2
        ElseIf CacheStr.Contains("x =") Then

            ' Splits a root list such as "x = 1 , -2" on its commas: s becomes "1 , -2,", giving
            ' items "1" and "-2".
            Dim s As String = CacheStr.Replace("x =", "").Trim & ","

            While s.Contains(",")
                ListView1.Items.Add(Count)
                ListView1.Items(Count).Text = "S" & Count.ToString & " : " & s.Substring(0, s.IndexOf(",")).Trim
                ListView1.Items(Count).Tag = s.Substring(0, s.IndexOf(",")).Trim
                ListView1.Items(Count).ToolTipText = Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim
                ListView1.Items(Count).EnsureVisible()
                Count += 1
                s = s.Substring(s.IndexOf(",") + 1, s.Length - (s.IndexOf(",") + 1))
            End While
        Else
            If Index = -1 Then

                ListView1.Items.Add(Count)
                ListView1.Items(Count).Text = "S" & Count.ToString & " : " & CacheStr
                ListView1.Items(Count).Tag = CacheStr

                ListView1.Items(Count).ToolTipText = Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim
                ListView1.Items(Count).EnsureVisible()
                Count += 1
            Else
                ListView1.Items(Index).Text = "S" & Index.ToString & " : " & CacheStr
                ListView1.Items(Index).Tag = CacheStr

                ListView1.Items(Index).ToolTipText = Me.ReadThisLine(Question.Text, Question.SelectionStart).Trim
                ListView1.Items(Index).EnsureVisible()
            End If
        End If
        ' As in me_Load, EndUpdate sizes the items for their texts under Mono.
        ListView1.EndUpdate()
        Try
            Dim indextostay As Integer


            Dim mainstr As String = Question.Text

            Index = Question.SelectionStart

            mainstr = vbLf & mainstr & vbLf
            Dim a, b As String
            a = mainstr.Substring(0, Index + 1)

            b = mainstr.Substring(Index + 1, mainstr.Length - Index - 1)

            ' Same formula as in NewLine, minus one, which gives the index of the end of the
            ' caret's line. Only when that is the end of the whole text is a vbLf added, so the
            ' caret moves onto a new last line.
            indextostay = a.LastIndexOf(vbLf) + b.IndexOf(vbLf) + a.Length - a.LastIndexOf(vbLf)


            indextostay = indextostay - 1

            If indextostay = Question.Text.Length Then
                Question.Select(indextostay, 0)
                Question.SelectedText = vbLf
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Backspace removes a whole function name at once. The "arc" names are tested before "cos" and
    ''' the others because "arccos" also ends in "cos". Setting Backspace stops Question_TextChanged
    ''' from adding the brackets back, and Handled keeps the key from deleting one more character.
    ''' </summary>
    Private Sub Question_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Question.KeyPress
        Try

            If e.KeyChar = Chr(8) Then
                Backspace = True
                Dim s As String = Question.Text.Substring(0, Question.SelectionStart).ToLower.Trim
                If s.EndsWith("arccos") Or s.EndsWith("arcsin") Or s.EndsWith("arctan") Then
                    Question.Select(Question.SelectionStart - 6, 6)
                    Question.SelectedText = ""
                    e.Handled = True
                ElseIf s.EndsWith("cos") Or s.EndsWith("sin") Or s.EndsWith("csc") Or s.EndsWith("cot") Or s.EndsWith("sec") Or s.EndsWith("log") Or s.EndsWith("max") Or s.EndsWith("min") Or s.EndsWith("rms") Or s.EndsWith("var") Or s.EndsWith("tan") Then
                    Question.Select(Question.SelectionStart - 3, 3)
                    Question.SelectedText = ""
                    e.Handled = True

                ElseIf s.EndsWith("ln") Or s.EndsWith("sd") Then
                    Question.Select(Question.SelectionStart - 2, 2)
                    Question.SelectedText = ""
                    e.Handled = True
                ElseIf s.EndsWith("quad") Or s.EndsWith("mean") Or s.EndsWith("sqrt") Then
                    Question.Select(Question.SelectionStart - 4, 4)
                    Question.SelectedText = ""
                    e.Handled = True
                ElseIf s.EndsWith("/") Then
                    Question.Select(Question.SelectionStart - 1, 1)
                    Question.SelectedText = ""
                    e.Handled = True
                End If
            Else
                ' Any other character clears the flag; this runs before TextChanged, so brackets
                ' come back with the next character typed.
                Backspace = False
            End If


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the line of str that contains index, starting with a vbLf and without the one that
    ''' ends it, so callers Trim it. For "12\n34" and index 4, the padded text is "\n12\n34\n", the
    ''' line starts at 3 and runs 3 characters, giving "\n34". An index out of range returns "".
    ''' </summary>
    Public Function ReadThisLine(ByVal str As String, ByVal index As Integer) As String
        Try

            str = vbLf & str & vbLf

            Dim a, b As String
            a = str.Substring(0, index + 1)
            b = str.Substring(index + 1, str.Length - index - 1)

            Return str.Substring(a.LastIndexOf(vbLf), b.IndexOf(vbLf) + a.Length - a.LastIndexOf(vbLf))

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The same as the overload above, for Question's text at its caret.
    ''' </summary>
    Public Function ReadThisLine() As String

        Try


            Dim mainstr As String = Question.Text

            Dim index As Integer = Question.SelectionStart


            mainstr = vbLf & mainstr & vbLf
            Dim a, b As String
            a = mainstr.Substring(0, index + 1)

            b = mainstr.Substring(index + 1, mainstr.Length - index - 1)

            Return mainstr.Substring(a.LastIndexOf(vbLf), b.IndexOf(vbLf) + a.Length - a.LastIndexOf(vbLf))

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the part of the line before index, trimmed: for "12\n34" and index 4 the result is
    ''' "3". Unlike ReadThisLine, a bad index throws to the caller.
    ''' </summary>
    Public Function ReadThisLineUpToThisPoint(ByVal str As String, ByVal index As Integer)

        str = vbLf & str & vbLf

        Dim a, b As String
        a = str.Substring(0, index + 1)
        b = str.Substring(index + 1, str.Length - index - 1)
        Return str.Substring(a.LastIndexOf(vbLf), index - a.LastIndexOf(vbLf) + 1).Trim

    End Function
    ''' <summary>
    ''' Counts the characters of str equal to CountStr; callers pass single characters.
    ''' </summary>
    Function CountOf(ByVal str As String, ByVal CountStr As String) As Integer
        Dim s As Integer = 0

        For i As Integer = 0 To str.Length - 1
            If str.Chars(i) = CountStr Then
                s = s + 1
            End If
        Next

        Return s
    End Function

    ''' <summary>
    ''' Delete is recoloured here, after the character is gone.
    ''' </summary>
    Private Sub Question_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Question.KeyUp
        If e.KeyCode = Keys.Delete Then
            RefreshPath()
        End If

    End Sub

    ''' <summary>
    ''' Records the window's maximized state as the user clicks.
    ''' </summary>
    Private Sub Question_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Question.MouseClick
        My.Settings.StartMax = Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub Question_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Question.ParentChanged

    End Sub

    ''' <summary>
    ''' Types an empty derivative template and moves the caret back four places, to just after "d(",
    ''' ready for the expression. After a value, a "*" goes first: "3" becomes "3*d(|,x=)".
    ''' </summary>
    Sub InsertDiff()


        If Not LeftIsNumber() Then
            Try
                Question.SelectedText = "d(,x=)"


                Question.SelectionStart = Question.SelectionStart - 4
            Catch ex As Exception
            End Try
        Else

            Try


                Question.SelectedText = "*d(,x=)"

                Question.SelectionStart = Question.SelectionStart - 4

            Catch ex As Exception
            End Try

        End If

        RefreshPath()
    End Sub
    ''' <summary>
    ''' Returns the text between the first findstr and the first ")" anywhere in mainstring. InStr
    ''' counts from 1: for "quad(1,-3,2)", index1 is 1 and index2 is 12, so Substring(5, 6) gives
    ''' "1,-3,2".
    ''' </summary>
    Function ArgumentsOf(ByRef findstr As String, ByRef mainstring As String, ByRef start As Integer) As String
        Dim index1 As Integer = InStr(mainstring, findstr)
        Dim index2 As Integer = InStr(mainstring, ")")
        Return mainstring.Substring(index1 + findstr.Length - 1, index2 - (index1 + findstr.Length))
    End Function
    ''' <summary>
    ''' Puts "*" before each "s" that follows a value, in place in str: "2s0" becomes "2*s0".
    ''' Positions come from the text before any insertion, and c adds one for each "*" already
    ''' inserted.
    ''' </summary>
    Function InsertTimesBeforeSavedAnswers(ByRef str As String) As Boolean

        Dim que As Queue = findall("s", str)
        Dim c As Integer = 0
        Do While que.Count <> 0
            Dim posn As Integer = que.Peek + c
            que.Dequeue()

            If posn > 0 Then
                If LeftIsNumber(str, posn, True) Then
                    str = str.Insert(posn, "*")
                    c += 1
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' The same as for "s", for y: "2y" becomes "2*y".
    ''' </summary>
    Function InsertTimesBeforeY(ByRef str As String) As Boolean


        Dim que As Queue = findall("y", str)
        Dim c As Integer = 0
        Do While que.Count <> 0
            Dim posn As Integer = que.Peek + c
            que.Dequeue()

            If posn > 0 Then
                If LeftIsNumber(str, posn, True) Then
                    str = str.Insert(posn, "*")
                    c += 1
                End If
            End If
        Loop
    End Function
    ''' <summary>
    ''' Evaluates the caret's line each time the caret moves, unless RefreshPath is running. The
    ''' steps, in order: "y=" lines, products before s and y, saved answers and y put in, the
    ''' Lovecode lookup, then quad, derivatives or a plain expression. What comes back goes to
    ''' CacheStr and answer.
    ''' </summary>
    Private Sub Question_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Question.SelectionChanged
        Try

            If DoingBrackets Then Return
            CacheCompute = ReadThisLine(Question.Text, Question.SelectionStart).Trim
            ' A "y=" line only stores y's text and is never evaluated.
            If CacheCompute.StartsWith("y=") Then
                y = CacheCompute.Substring(2, CacheCompute.Length - 2).Trim
                answer.Text = "Set y= " & y
                Return
            End If

            Dim s As String = Question.Text.Substring(0, Question.SelectionStart)
            InsertTimesBeforeSavedAnswers(CacheCompute)
            InsertTimesBeforeY(CacheCompute)

            ' Goes from the highest index down, so with Count 13 "s12" is replaced before "s1"
            ' could take its first two characters and leave a stray "2".
            For i As Integer = 0 To Count - 1
                CacheCompute = CacheCompute.Replace("s" & Count - 1 - i, ListView1.Items(Count - 1 - i).Tag)
            Next
            ' y's text goes in brackets, so with y = 1+2 the line "2*y" becomes "2*(1+2)".
            CacheCompute = CacheCompute.Replace("y", "(" & y & ")")


            ' When a line of the Lovecode resource begins with the caret's text followed by a
            ' space, the rest of that resource line is shown in place of a result.
            If My.Resources.Lovecode.Contains(vbLf & Me.ReadThisLine().Trim() & " ") Then

                answer.Text = Me.ReadThisLine(My.Resources.Lovecode, 1 + My.Resources.Lovecode.IndexOf(vbLf & Me.ReadThisLine.ToLower.Trim & " ")).ToString.Replace(CacheCompute.Trim, "").Trim


                Return
            End If

            Dim r As String

            ' With quad(1,-3,2) the discriminant is 9 - 8 = 1 and the roots are (3 + 1) / 2 = 2
            ' and (3 - 1) / 2 = 1. With quad(1,2,5) it is 4 - 20 = -16, so r1 = -1 and r3 = 2,
            ' giving "-1+2i , -1-2i", which SendSave will not save because it holds "i".
            If CacheCompute.Contains("quad") Then
                Dim a As Double
                Dim b As Double
                Dim c As Double
                Dim discriminant As Double

                s = ArgumentsOf("quad(", CacheCompute, 0)
                Dim strarr = s.Split(",")
                a = m.Eva(strarr(0), True)
                b = m.Eva(strarr(1), True)
                c = m.Eva(strarr(2), True)
                discriminant = b ^ 2 - 4 * a * c
                If (discriminant >= 0) Then
                    r1 = (-b + discriminant ^ (0.5)) / (2 * a)
                    r2 = (-b - discriminant ^ (0.5)) / (2 * a)
                    CacheStr = r1 & " or " & r2
                    r = "Roots: " & r1 & " or " & r2
                Else
                    r1 = (-b) / (2 * a)

                    r3 = ((-discriminant) ^ (0.5)) / (2 * a)

                    s = "Unreal roots: " & r1 & "+" & r3 & "i , " & r1 & "-" & r3 & "i"
                    CacheStr = r1 & "+" & r3 & "i or " & r1 & "-" & r3 & "i"
                    r = s
                End If
                answer.Text = r
            Else
                ' Each d(expr,x=point) is replaced by its numeric derivative, rounded to 6 places,
                ' until none is left. For "2*d(x^2,x=3)", str0 is "x^2" and str is "3". The point
                ' ends at the first ")" after "x=", so it must hold no brackets.
                If CacheCompute.Contains("d(") Then


                    While (CacheCompute.Contains("d("))

                        Dim str0 As String = ThingsInside("d(", ",x=", CacheCompute, False)
                        Dim str As String = ThingsInside("x=", ")", CacheCompute, False)


                        Dim str2 As String = Math.Round(Me.derivative(str0, "x", str), 6).ToString

                        CacheCompute = CacheCompute.Replace("d(" & str0 & ",x=" & str & ")", str2)
                    End While


                    CacheStr = m.Eva(CacheCompute, True)

                    answer.Text = CacheStr
                Else


                    ' Other comparison lines are left to Timer1_Tick, and the answer box keeps its
                    ' text.
                    If CacheCompute.Contains("=") Then
                        Return
                    End If


                    CacheStr = m.Eva(CacheCompute, True)

                    answer.Text = CacheStr
                End If
            End If

        Catch ex As Exception
            ' Any "or" in the whole document, such as a pasted quad result, gets the hint; any
            ' other failure shows the last good result.
            If Question.Text.Contains("or") Then
                answer.Text = "Delete the ""OR"" first"
            Else
                answer.Text = "Last result: " & CacheStr
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Runs on BackgroundWorker1's thread, so the answer box is reached only through Invoke. The
    ''' relation is tested in the order "=", "&gt;", "&lt;".
    ''' </summary>
    Sub FindRoots_here(ByVal CacheCompute As String)
        Try

            m.FindRoots(CacheCompute, 100, -100, 100, 100)

            If CacheCompute.Contains("=") Then
                CacheStr = m.ReturnAllRootsFound("=")
            ElseIf CacheCompute.Contains(">") Then
                CacheStr = m.ReturnAllRootsFound(">")
            ElseIf CacheCompute.Contains("<") Then
                CacheStr = m.ReturnAllRootsFound("<")
            End If

            Me.Invoke(Sub() answer.Text = CacheStr)
        Catch ex As Exception
            Me.Invoke(Sub() answer.Text = "No roots found")
        End Try
    End Sub
    ''' <summary>
    ''' An eight-point central difference with step delta, weights 1/280, -4/105, 1/5 and -4/5
    ''' mirrored with opposite signs. The p values are taken left of atpoint and the m values right
    ''' of it. For the line g(x) = x the weighted sum is -2(4/280 - 12/105 + 2/5 - 4/5) = 1, so a
    ''' straight line's slope comes back exactly.
    ''' </summary>
    Function derivative(ByVal str As String, ByVal var As String, ByVal atpoint As Double)
        Dim c1, c2, c3, c4, p1, p2, p3, p4 As Double

        c1 = 4 / 1120
        c2 = -32 / 840
        c3 = 1 / 5
        c4 = -4 / 5
        p1 = f(str, var, atpoint - 4 * delta)
        p2 = f(str, var, atpoint - 3 * delta)
        p3 = f(str, var, atpoint - 2 * delta)
        p4 = f(str, var, atpoint - 1 * delta)
        Dim m1, m2, m3, m4 As Double
        m1 = f(str, var, atpoint + 1 * delta)
        m2 = f(str, var, atpoint + 2 * delta)
        m3 = f(str, var, atpoint + 3 * delta)
        m4 = f(str, var, atpoint + 4 * delta)


        Return ((c1 * p1 + c2 * p2 + c3 * p3 + c4 * p4 - c4 * m1 - c3 * m2 - c2 * m3 - c1 * m4) / delta)

    End Function
    Function f(ByVal str As String, ByVal var As String, ByVal number As Double) As Double
        ' From the end, so an inserted "*" never moves a variable that is still to be checked.
        For i As Integer = str.Length - 1 To 0 Step -1
            If i > 0 Then
                If str.Chars(i) = var AndAlso (Char.IsDigit(str.Chars(i - 1)) Or str.Chars(i - 1) = "π") Then
                    str = str.Insert(i, "*")
                End If
            End If
        Next

        ' Every occurrence of var becomes the number in brackets: f("2x+x", "x", 3) first gives
        ' "2*x+x", then "2*(3)+(3)".
        str = str.Replace(var, "(" & number.ToString & ")")


        Return CDbl(m.Eva(str, False))
    End Function
    ''' <summary>
    ''' Replaces the document with an empty RTF page that carries this session's colour table, text
    ''' colour \cf1 (the white entry) and size \fs36, which is 18 points in RTF's half-points.
    ''' </summary>
    Sub NewFile()


        Question.Clear()
        answer.Clear()
        Dim rtffile As String = "{\rtf1\ansi\ansicpg936\deff0\deflang1033\deflangfe2052{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}{\f1\fnil\fcharset0 Microsoft Sans Serif;}}"

        rtffile += colorstring
        rtffile += "\viewkind4\uc1\pard\cf1\lang2052\f0\fs36\cf1 \par"
        rtffile += "}"

        Question.Rtf = rtffile
        Question.Focus()
    End Sub

    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        NewFile()

    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub


    ''' <summary>
    ''' Right-click overwrites the selected item with the current result.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            SendSave(ListView1.SelectedItems(0).Index)
        End If

    End Sub

    ''' <summary>
    ''' Double-click types the item's tooltip, the line that produced it, at the caret.
    ''' </summary>
    Private Sub ListView1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDoubleClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then

                Question.SelectedText = ListView1.SelectedItems(0).ToolTipText
                Question.Focus()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    Private Sub nextpage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles nextpage.Click
        SendSave()
    End Sub

    ''' <summary>
    ''' Empties the list and starts numbering again at S0.
    ''' </summary>
    Private Sub PictureBox7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox7.Click

        Me.ListView1.Clear()
        Count = 0
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Question_TextChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Question.SelectionChanged

    End Sub

    ''' <summary>
    ''' Flips TopMost on each change of the box. While Checked and TopMost agree before the change,
    ''' the Checked assignments here set the value the box already has, so no second event follows.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If Me.TopMost Then
            CheckBox1.Checked = False
            Me.TopMost = False
        Else
            Me.TopMost = True
            CheckBox1.Checked = True
        End If
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' The setting is written at once, and the line is evaluated again in the new mode.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked Then
            My.Settings.Radian = True
            m.radian = True
        Else
            My.Settings.Radian = False
            m.radian = False
        End If
        Question_SelectionChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The new bracket's depth is the count of "(" minus ")" before the caret on this line, plus
    ''' one: after "sin((" it is 3. Past depth 15 nothing is typed and answer shows a message
    ''' instead.
    ''' </summary>
    Public Sub InsertLeft(ByVal ShowRight As Boolean, Optional ByVal ThingsBefore As String = "")
        Dim c As Integer
        Dim ct As Integer
        Dim strToReadThroughCurrentCharacter As String = ReadThisLineUpToThisPoint(Question.Text, Question.SelectionStart)
        c = CountOf(strToReadThroughCurrentCharacter, "(")

        ct = CountOf(strToReadThroughCurrentCharacter, ")")
        Dim IndextoChoose As Integer = c - ct + 1

        If IndextoChoose > 15 Then
            answer.Text = "You can use up to " & MAXCOLOR & " parentheses only."
            Return
        End If

        If ShowRight Then
            Question.SelectedText = ThingsBefore & "()"
        Else
            Question.SelectedText = ThingsBefore & "("
        End If
        RefreshPath()
        ' Moving the caret back between "()" must come after RefreshPath, which puts the caret
        ' back where it was before the recolouring, just after the brackets.
        If ShowRight Then Question.Select(Question.SelectionStart - 1, 0)
    End Sub
    ''' <summary>
    ''' Types ")" at the caret and recolours; unlike InsertLeft it has no depth limit.
    ''' </summary>
    Public Sub insertright()


        Dim c As Integer
        Dim ct As Integer
        Dim strToReadThroughCurrentCharacter = ReadThisLine(Question.Text, Question.SelectionStart)
        c = CountOf(strToReadThroughCurrentCharacter, "(")
        ct = CountOf(strToReadThroughCurrentCharacter, ")")
        Dim IndextoChoose As Integer = c - ct
        IndextoChoose = IndextoChoose + 1
        Question.SelectedText = ")"
        RefreshPath()

    End Sub

    ''' <summary>
    ''' Draws again while all three channels are below 30 (near black) or all are above 200 (near
    ''' white). The starting 0,0,0 fails the first test, so at least one draw is made; (10,20,250)
    ''' is kept because blue is not below 30.
    ''' </summary>
    Public Function GenerateColor() As Color
        Dim red As Integer
        red = 0
        Dim green, blue As Integer
        green = 0
        blue = 0
        Do While (red < 30 And green < 30 And blue < 30) Or (red > 200 And green > 200 And blue > 200)
            red = GetRandom(0, 255)
            green = GetRandom(0, 255)
            blue = GetRandom(0, 255)

        Loop

        Return Color.FromArgb(red, green, blue)
    End Function
    Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' by making Generator static, we preserve the same instance '
        ' (i.e., do not create new instances with the same seed over and over) '
        ' between calls '
        Static Generator As System.Random = New System.Random()
        ' Next excludes Max, so GetRandom(0, 255) returns 0 to 254.
        Return Generator.Next(Min, Max)
    End Function
    ''' <summary>
    ''' Rebuilds the RTF so each bracket pair has one colour by depth, and text after a ")" returns
    ''' to the enclosing colour. For "(1+(2))" the outer "(" gets \cf2 and the inner one \cf3; the
    ''' inner ")" stays \cf3 and is followed by \cf2, and the outer ")" is followed by \cf1, white.
    ''' </summary>
    Sub RefreshPath()

        Try


            DoingBrackets = True
            ' Caret position and zoom are saved now, because replacing the Rtf resets both.
            answer.Focus()


            Dim IndexToRestore As Integer = Question.SelectionStart
            Dim zoom As Double = Question.ZoomFactor
            Dim t As String
            t = ReadRtf()
            Dim i As Integer
            Dim s2 As String = ""
            Dim s1 As String

            Dim segmentStart, segmentEnd As Integer
            segmentStart = 0
            segmentEnd = 0
            ' The trailing space in each pattern keeps "\cf1 " from matching inside "\cf12 ", so
            ' old tags are removed without touching others.
            For i = 0 To MAXCOLOR
                t = t.Replace("\cf" & MAXCOLOR - i & " ", "")
            Next
            Dim inserted As Integer
            inserted = 0
            ' Each segment runs from one "\par" up to the next one; text after the last "\par" is
            ' not carried into s2.
            While t.IndexOf(nl, segmentStart + 1) <> -1
                segmentEnd = t.IndexOf(nl, segmentStart + 1)
                s1 = t.Substring(segmentStart, segmentEnd - segmentStart)
                inserted = 0
                Dim que As Queue = findall("(", s1)
                Do While que.Count <> 0
                    ' Positions come from s1 before any insertion. inserted adds the length of the
                    ' tags already inserted, so each position still lands on its bracket.
                    Dim posn As Integer = que.Peek + inserted
                    que.Dequeue()

                    If posn > s1.Length Then
                        Exit Do
                    End If

                    Dim c As Integer
                    Dim ct As Integer
                    c = CountOf(s1.Substring(0, posn), "(")

                    ct = CountOf(s1.Substring(0, posn), ")")
                    ' The outermost "(" gets index 2, the first random colour; tags go in only for
                    ' indexes 1 to 18.
                    Dim IndextoChoose As Integer = c - ct + 1
                    IndextoChoose += 1


                    If (IndextoChoose < 19 And IndextoChoose >= 1) Then
                        s1 = s1.Insert(posn, "\cf" & IndextoChoose & " ")
                        inserted += ("\cf" & IndextoChoose & " ").Length
                    End If

                Loop
                inserted = 0

                Dim que2 As Queue = findall(")", s1)
                Do While que2.Count <> 0
                    Dim posn As Integer = que2.Peek + inserted

                    Dim c As Integer
                    Dim ct As Integer
                    c = CountOf(s1.Substring(0, posn), "(")

                    ct = CountOf(s1.Substring(0, posn), ")")
                    Dim IndextoChoose As Integer = c - ct
                    IndextoChoose += 1


                    ' A ")" that closes depth 1 or less is followed by "\cf1 ", so the text after
                    ' it is white again.
                    If CountOf(s1.Substring(0, posn), "(") - CountOf(s1.Substring(0, posn), ")") <= 1 Then

                        s1 = s1.Insert(posn + 1, "\cf1 ")
                        inserted += "\cf1 ".Length

                    ElseIf (IndextoChoose < MAXCOLOR And IndextoChoose >= 1) Then

                        ' A deeper ")" is tagged with its own pair's colour, then followed by the
                        ' enclosing colour one less, unless it ends the segment.
                        s1 = s1.Insert(posn, "\cf" & IndextoChoose & " ")
                        If posn + ("\cf" & IndextoChoose & " ").Length + 1 < s1.Length Then


                            s1 = s1.Insert(posn + ("\cf" & IndextoChoose & " ").Length + 1, "\cf" & (IndextoChoose - 1) & " ")
                            inserted += ("\cf" & (IndextoChoose - 1) & " ").Length

                        End If


                        inserted += ("\cf" & IndextoChoose & " ").Length

                    End If

                    que2.Dequeue()
                Loop

                ' Segments that start a new paragraph get "\cf1 " after each "\par", so every line
                ' begins in white.
                If s1.Contains(nl) And Not s1.Contains("\pard") Then
                    s1 = s1.Replace(nl, "\par\cf1 ")
                    s1 = s1.Replace("\cf0", "\cf1")
                End If

                s2 += s1
                segmentStart = segmentEnd
            End While
            ' The table taken from t is this session's colorstring again in s2, since stripping
            ' the \cf tags left it untouched.
            s2 = s2.Replace(Me.ThingsInside("{\colortb", ";}", t, True), colorstring)
            Question.Rtf = s2

            Question.SelectionStart = IndexToRestore
            ' Going through 1 first makes the second assignment differ from the stored value, so
            ' the saved zoom is set again on the new content.
            Question.ZoomFactor = 1
            Question.ZoomFactor = zoom
            s2 = Nothing
            s1 = Nothing
        Catch ex As Exception

        End Try

        ' Outside the Try, so evaluation is switched back on even when the rewrite fails.
        DoingBrackets = False
        Question.Focus()
    End Sub
    ''' <summary>
    ''' Question.Rtf in a form that Question reads back as it was. Under Mono:
    ''' - π and √ are written as \'3C0 and \'221A (\' with all the hex digits), which read back as
    '''   "&lt;0" and a quote and "1A"; they become \u escapes.
    ''' - the colour table, which ThingsInside needs, is left out when all the text has the fore
    '''   colour; this session's table goes in.
    ''' - after Ctrl+F1 at the end, the \par that ends the last line can be left out, and RefreshPath
    '''   would drop that line with the rest after its last \par; the \par goes back.
    ''' </summary>
    Function ReadRtf() As String
        Dim rtf As String = Question.Rtf.Replace("\'3C0", "\u960?").Replace("\'221A", "\u8730?")
        If Not rtf.Contains("{\colortb") Then rtf = rtf.Replace("{\*\generator", colorstring & "{\*\generator")
        If Not rtf.Contains(nl & Environment.NewLine & "}") Then rtf = rtf.Insert(rtf.LastIndexOf("}"), nl & Environment.NewLine)
        Return rtf
    End Function
    ''' <summary>
    ''' Solves left = right as g = left - (right) = 0 from rootcount + 1 evenly spaced starts, in
    ''' three passes: Newton steps, then x = left/right * x, then x = right/left * x. Each result is
    ''' rounded to 6 places and stored. Only values where g rounds to 0 at 2 places are listed, each
    ''' once, into CacheStr as "x = a , b".
    ''' </summary>
    Sub FindRoots(ByVal cachecompute As String, ByVal rootcount As Integer, ByVal LB As Double, ByVal UB As Double, ByVal IterationCount As Integer)
        m.ReturnFraction = False

        Dim yy As Double
        Dim tagit As String = cachecompute.Substring(0, cachecompute.IndexOf("="))

        Dim ch2 As String = cachecompute.Substring(cachecompute.IndexOf("=") + 1, cachecompute.Length - cachecompute.IndexOf("=") - 1)
        Dim c1, c2 As Integer
        c1 = CountOf(tagit, "(")

        c2 = CountOf(tagit, ")")
        ' Unmatched "(" on the left side are closed at its end: "(x+1" becomes "(x+1)".
        While c1 > c2
            tagit += ")"
            c2 += 1
        End While
        While c2 < c1
            tagit = "(" + tagit
            c1 += 1
        End While

        ' "x^2=4" gives tagit "x^2", ch2 "4" and calcm "x^2-(4)".
        Dim calcm As String = (tagit & "-(" & ch2 & ")").Trim
        ' Pass 1 fills slots 0 to rootcount, pass 2 the next rootcount + 1, and pass 3 the rest up
        ' to 3 * rootcount + 2: for rootcount 100, slots 0 to 302.
        Dim store(0 To rootcount * 3 + 10) As Double
        Dim x1 As Double = 1

        ' Any trigonometric name narrows the search to about 0 to 2π, whatever LB and UB were
        ' given.
        If calcm.Contains("sin") Or calcm.Contains("cos") Or calcm.Contains("tan") _
        Or calcm.Contains("cot") Or calcm.Contains("csc") Or calcm.Contains("sec") Then
            LB = 0
            UB = 6.2831853
        End If


        For i As Integer = 0 To rootcount

            ' Pass 1 starts delta to the right of each grid point; the other passes start on the
            ' points. With LB -100, UB 100 and rootcount 100 the grid step is 2.
            x1 = LB + CDbl(i) / CDbl(rootcount) * (UB - LB) + delta

            For d As Integer = 0 To IterationCount


                Try
                    yy = f(calcm, "x", x1)

                    ' Once g rounds to 0 at 6 places x1 stops changing for the remaining
                    ' iterations; an exception ends this start's iterations but keeps the x1
                    ' reached so far.
                    If Not Math.Round(yy, 6) = 0 Then

                        x1 -= f(calcm, "x", x1) / Me.derivative(calcm, "x", x1)
                    End If
                Catch ex As Exception
                    Exit For
                End Try
            Next
            If Not x1.ToString.ToLower = "infinity" Or Not x1.ToString = "nan" Then
                store(i) = Math.Round(x1, 6)

            Else
                store(i) = 0
            End If


        Next

        For i As Integer = 0 To rootcount

            x1 = LB + CDbl(i) / CDbl(rootcount) * (UB - LB)


            For d As Integer = 0 To IterationCount

                Try
                    yy = f(calcm, "x", x1)
                    If Not Math.Round(yy, 6) = 0 Then

                        x1 = f(tagit, "x", x1) / f(ch2, "x", x1) * x1
                    End If
                Catch ex As Exception
                    Exit For
                End Try
            Next
            If Not x1.ToString.ToLower = "infinity" Or Not x1.ToString = "nan" Then
                store(i + rootcount + 1) = Math.Round(x1, 6)

            Else
                store(i + rootcount + 1) = 0
            End If

        Next


        For i As Integer = 0 To rootcount

            x1 = LB + CDbl(i) / CDbl(rootcount) * (UB - LB)
            For d As Integer = 0 To IterationCount

                Try
                    yy = f(calcm, "x", x1)
                    If Not Math.Round(yy, 6) = 0 Then
                        x1 = f(ch2, "x", x1) / f(tagit, "x", x1) * x1
                    End If
                Catch ex As Exception
                    Exit For
                End Try
            Next
            If Not x1.ToString.ToLower = "infinity" Or Not x1.ToString = "nan" Then
                store(i + 2 * rootcount + 2) = Math.Round(x1, 6)
            Else
                store(i + 2 * rootcount + 2) = 0
            End If

        Next


        CacheStr = "x = "

        Dim xx As Integer
        Dim ss As Boolean
        For d As Integer = 0 To 3 * rootcount + 2

            Try

                yy = Math.Round(f(calcm, "x", store(d)), 2)
                ss = False
                If yy = 0 Then
                    If d = 0 Then
                        CacheStr += store(d) & " , "
                    Else
                        ss = False
                        ' A root is skipped when an earlier slot holds the same value at 2 places.
                        For xx = 0 To d - 1
                            If Math.Round(store(d), 2) = Math.Round(store(xx), 2) Then ss = True
                        Next
                        If ss = False Then
                            CacheStr += store(d).ToString & " , "
                        End If
                    End If
                End If


            Catch ex As Exception

            End Try
        Next


        ' Drops the last two characters of the list, part of the final " , " separator.
        CacheStr = CacheStr.Remove(CacheStr.Length - 2, 2)
        answer.Text = CacheStr
        ' Fraction output is off during the search and afterwards follows the check box again.
        m.ReturnFraction = CheckBox3.Checked
    End Sub
    ''' <summary>
    ''' Returns, in ascending order, every index where the one-character findwhat occurs:
    ''' findall("(", "a(b(") gives 1 and 3.
    ''' </summary>
    Function findall(ByVal findwhat As String, ByVal str As String) As Queue
        Dim q As New Queue

        For i As Integer = 0 To str.Length - 1
            If (str.Substring(i, 1)) = findwhat Then
                q.Enqueue(i)
            End If
        Next

        Return q
    End Function
    Private Sub Question_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Question.TextChanged
        Try
            Dim s As String

            s = Question.Text.Substring(0, Question.SelectionStart)
            If (s.EndsWith("cos") Or s.EndsWith("sin") Or s.EndsWith("csc") Or s.EndsWith("cot") _
            Or s.EndsWith("sec") Or s.EndsWith("tan") Or s.EndsWith("ln") _
            Or s.EndsWith("log") Or s.EndsWith("arccos") Or s.EndsWith("arcsin") Or s.EndsWith("quad") _
            Or s.EndsWith("^") Or s.EndsWith("/") Or s.EndsWith("sqrt") Or s.EndsWith("arctan")) And Not Backspace Then
                InsertLeft(True)
            ElseIf (s.EndsWith("rms") Or s.EndsWith("max") Or s.EndsWith("min") Or s.EndsWith("sd") Or s.EndsWith("var") Or s.EndsWith("mean")) And Not Backspace Then
                Question.SelectedText += "["
            ElseIf s.EndsWith("d") Then
                ' In radian mode a "d" at the caret becomes the degree sign.
                If My.Settings.Radian Then
                    Question.Select(Question.SelectionStart - 1, 1)
                    Question.SelectedText = "°"
                End If
            ElseIf s.EndsWith("pi") Then
                Question.Select(Question.SelectionStart - 2, 2)
                Question.SelectedText = "π"
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button4.Click
        ' The search runs on its own thread so the form keeps responding.
        Dim workerthread As New System.Threading.Thread(AddressOf FindMoreRoots)
        workerthread.Start()
    End Sub
    Dim threadCount As Integer = 0
    ''' <summary>
    ''' The colour table built in me_Load for this session.
    ''' </summary>
    Dim colorstring As String
    ''' <summary>
    ''' Runs on its own thread, and reaches the controls through Invoke, on the form's thread.
    ''' </summary>
    Sub FindMoreRoots()
        Dim indextostay As Integer
        Dim line As String = ""
        ' The caret and line are read on the form's thread before any work starts, and Question is
        ' hidden until the search ends.
        Me.Invoke(Sub()
                      Question.Visible = False
                      indextostay = Question.SelectionStart
                      line = Me.ReadThisLine(Question.Text, Question.SelectionStart)
                      answer.Text = "Finding more roots now..."
                  End Sub)

        Try

            ' Two searches: 100 starts across -1000 to 1000, then 10 starts between
            ' m.ReturnSpecialRoots(False) and m.ReturnSpecialRoots(True).
            m.FindRoots(line, 100, -1000, 1000, 30)
            m.FindRoots(line, 10, m.ReturnSpecialRoots(False), _
 m.ReturnSpecialRoots(True), 30)
            ' Unlike FindRoots_here, ">" and "<" are tested before "=" here.
            If line.Contains(">") Then
                CacheStr = m.ReturnAllRootsFound(">")
            ElseIf line.Contains("<") Then
                CacheStr = m.ReturnAllRootsFound("<")
            Else
                CacheStr = m.ReturnAllRootsFound("=")
            End If
            Me.Invoke(Sub() answer.Text = CacheStr)

        Catch ex As Exception
            Me.Invoke(Sub() answer.Text = "No roots found")
        End Try
        ' Runs after success and failure alike, so Question is always shown again with its caret
        ' back.
        Me.Invoke(Sub()
                      Question.Visible = True
                      Question.Select(indextostay, 0)
                      Question.Focus()
                  End Sub)
    End Sub

    Private Sub Label2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Dim frm As New Form2
        frm.Show()
    End Sub
    Public Sub InsertPath()
        ' Ctrl+F1 wraps the selection in brackets; with nothing selected it types "()".
        Question.SelectedText = "(" & Question.SelectedText & ")"
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.BackgroundImage = My.Resources.Help2h
        answer.Text = "Click for keyboard shortcuts"
    End Sub

    Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave
        PictureBox1.BackgroundImage = My.Resources.Help2
    End Sub

    Private Sub PictureBox7_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox7.MouseEnter
        PictureBox7.BackgroundImage = My.Resources.clearpress
        answer.Text = "Click to clear all saved answers"
    End Sub

    Private Sub PictureBox7_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox7.MouseLeave
        PictureBox7.BackgroundImage = My.Resources.clear
    End Sub

    ''' <summary>
    ''' Opens a fixed web page in the default browser.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' Mono's Process.Start gives up on a URL even where it finds xdg-open, so on Linux
        ' xdg-open is started by name.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", "http://www.facebook.com/pages/Sample-Page/100000000000")
            Return
        End If
        Process.Start("http://www.facebook.com/pages/Sample-Page/100000000000")
    End Sub

    Private Sub PictureBox2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseEnter
        answer.Text = "If it ever helped you, drop a like:)"
    End Sub

    Private Sub Button4_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.MouseEnter
        answer.Text = "Click to find more roots"
    End Sub

    Private Sub CheckBox2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.MouseEnter
        answer.Text = "Switch between radian/degree"
    End Sub

    ''' <summary>
    ''' Fraction mode changes the form of the result, so the line is evaluated again.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked Then
            m.ReturnFraction = True
        Else
            m.ReturnFraction = False
        End If
        Question_SelectionChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        ' Each picture box toggles its check box, whose CheckedChanged handler does the work.
        CheckBox2.Checked = Not CheckBox2.Checked
    End Sub

    Private Sub PictureBox3_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.MouseEnter
        answer.Text = "Click to set to radian mode"
    End Sub

    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        CheckBox3.Checked = Not CheckBox3.Checked
    End Sub

    Private Sub PictureBox4_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox4.MouseEnter
        answer.Text = "Click to set to fraction mode"
    End Sub

    Private Sub PictureBox5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox5.Click
        CheckBox1.Checked = Not CheckBox1.Checked
    End Sub

    Private Sub PictureBox5_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox5.MouseEnter
        answer.Text = "Click to set always on top of windows"
    End Sub

    ''' <summary>
    ''' Runs on the worker thread with e.Argument, the copy of CacheCompute that Timer1_Tick passed
    ''' in.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Me.Invoke(Sub() answer.Text = "Solving...")
        FindRoots_here(e.Argument)
    End Sub


End Class
