''' <summary>
''' Evaluates calculator expressions written as text, and searches for roots of equations and
''' inequalities in x. Evaluate or Formalize rewrite the text: they fix up signs and brackets, add
''' implicit '*', replace statistics calls by their values, and turn function names into one-letter
''' codes behind a ',' placeholder. CreateInfix then splits the text into Infix tokens, a
''' shunting-yard pass moves them through Stack1 into the Postfix queue, and Evaluate_Postfix drains
''' that queue to a Double. Stack1, Postfix, Infix and the counter i are instance state shared by
''' every evaluation, so each Evaluate or EvaluateSimple has to be followed by one Evaluate_Postfix
''' before the next evaluation clears them. FindRoots stores an equation as cs = ls-(rs) and
''' collects candidates in RootSet from Newton and fixed-point iterations, whose derivatives are
''' finite differences computed through f. ReturnAllRootsFound checks those candidates against cs
''' and formats the roots, or the intervals where cs is positive, as text.
''' </summary>
Public Class maths
    Dim k As Integer = 0
    ''' <summary>
    ''' Operator stack while infix is turned into postfix, and operand stack while Evaluate_Postfix
    ''' runs; Evaluate and EvaluateSimple clear it before they start.
    ''' </summary>
    Dim Stack1 As New Stack(Of String)
    ''' <summary>
    ''' Tokens in postfix order. Evaluate_Postfix dequeues all of them, so the queue holds one
    ''' expression at a time.
    ''' </summary>
    Dim Postfix As New Queue(Of String)
    Private Ch As String
    Private Prece As Integer
    Private NextChar As String
    Private StrInfix As String
    ''' <summary>
    ''' Tokens from CreateInfix. Empty strings and unfilled slots are skipped by the conversion
    ''' loops.
    ''' </summary>
    Private Infix() As String
    ''' <summary>
    ''' Loop counter shared by CreateInfix, both conversion loops and Evaluate_Postfix. Evaluate's
    ''' statistics calls recurse into Evaluate, but they finish before Evaluate's own loop starts,
    ''' so the counter is not overwritten in the middle of that loop.
    ''' </summary>
    Dim i As Integer = 0
    ''' <summary>
    ''' Next free slot in Infix while CreateInfix runs.
    ''' </summary>
    Dim j As Integer
    ''' <summary>
    ''' When False, the trig codes read their argument in degrees and the inverse trig codes return
    ''' degrees.
    ''' </summary>
    Public radian As Boolean
    ''' <summary>
    ''' Names before which InsertTimesBeforeFunctions inserts an implicit "*".
    ''' </summary>
    Dim flist() As String = {"sin", "mean", "rms", "var", "sd", "min", "max", "cos", "tan" _
                             , "arcsin", "arccos", "arctan", "csc", "sec", "cot", "ln" _
                             , "log", "sqrt", "√", "π", "e", "x"}

    ''' <summary>
    ''' Set by TextBetween to the index just past the closing text it matched.
    ''' </summary>
    Public LastIndex As Integer
    ''' <summary>
    ''' '(' ranks 0, so operator pops stop at an open bracket. Function codes and the exponent codes
    ''' '?' and '&amp;' rank 4, so they bind before '^'. Pops use '&lt;=', so operators of equal
    ''' rank, '^' included, group from the left: 2^3^2 gives 64.
    ''' </summary>
    Private Function Precedence(ByVal C As String) As Integer
        If C = "(" Then Return 0
        If C = "+" Or C = "-" Then Return 1
        If C = "*" Or C = "/" Or C = "%" Then Return 2
        If C = "^" Then Return 3
        Return 4
    End Function

    ''' <summary>
    ''' Returns every start index of findwhat in str, overlapping matches included, in ascending
    ''' order. The indexes are stored as strings, and callers read them back with CDbl. A str
    ''' without a match gives an empty queue.
    ''' </summary>
    Public Function findall(ByVal findwhat As String, ByVal str As String) As Queue(Of String)
        Dim q As New Queue(Of String)
        Dim loc As Integer = 0
        While str.IndexOf(findwhat, loc) <> -1
            q.Enqueue(str.IndexOf(findwhat, loc))
            loc = str.IndexOf(findwhat, loc) + 1
        End While
        Return q
    End Function

    ''' <summary>
    ''' Inserts '*' before each name in flist when a digit, π, e, x, y or ')' stands right before
    ''' it. Example: '2x+3x' has 'x' at 1 and 4; the first insert gives '2*x+3x', loc becomes 1, the
    ''' second match moves to 5, and the result is '2*x+3*x'.
    ''' </summary>
    Public Function InsertTimesBeforeFunctions(ByRef str As String) As Boolean
        Dim loc As Integer
        Dim positions As Queue(Of String)
        For i As Integer = 0 To flist.Length - 1
            positions = findall(flist(i), str)
            loc = 0
            While positions.Count <> 0
                ' loc counts the '*' already inserted for this name. Each insert lies before all
                ' later matches, so adding loc maps an old index onto the current string.
                Dim n As Integer = CDbl(positions.Peek) + loc
                positions.Dequeue()
                ' n > 0 keeps LeftIsNumber from reading before the start. OrBracket True also
                ' turns ')sin' into ')*sin'.
                If n > 0 AndAlso LeftIsNumber(str, n, True) Then
                    str = str.Insert(n, "*")
                    loc += 1
                End If
            End While
        Next
        Return True
    End Function

    ''' <summary>
    ''' Inserts '*' after each ')' and each 'x' that a digit, π or e follows, so '(2)3' becomes
    ''' '(2)*3' and 'x2' becomes 'x*2'. Positions are collected first and shifted by loc as in
    ''' InsertTimesBeforeFunctions. The 'x' pass runs on the string the bracket pass has already
    ''' changed. A ')' or 'x' at index 0 is not considered.
    ''' </summary>
    Public Function InsertTimesAfterBracketsAndX(ByRef str As String) As Boolean
        Dim loc As Integer
        Dim positions As Queue(Of String)
        positions = findall(")", str)
        loc = 0
        While positions.Count <> 0
            Dim n As Integer = CDbl(positions.Peek) + loc
            positions.Dequeue()
            If n > 0 AndAlso n < str.Length AndAlso RightIsNumber(str, n, False) Then
                str = str.Insert(n + 1, "*")
                loc += 1
            End If
        End While
        positions = findall("x", str)
        loc = 0
        While positions.Count <> 0
            Dim n As Integer = CDbl(positions.Peek) + loc
            positions.Dequeue()
            If n > 0 AndAlso n < str.Length AndAlso RightIsNumber(str, n, False) Then
                str = str.Insert(n + 1, "*")
                loc += 1
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Splits str at each operator or code character into alternating operand and operator slots,
    ''' so '3+4*2' gives '3','+','4','*','2'. Adjacent operators leave an empty operand slot, and
    ''' ',' stays part of the operand text: ',c(30)' gives ',', 'c', '', '(', '30', ')', ''.
    ''' </summary>
    Private Sub CreateInfix(ByVal str As String)
        Me.j = 0
        Dim c() As Char = {"+", "-", "*", "/", "%", "(", ")", "^", "c", "s", "t", "v", "b", "n", "q", "w" _
                           , "r", "l", "y", "a", "|", "?", "&", ChrW(0)}
        Dim lastChar As Integer = 0
        ' The local j is the match position, while Me.j is the slot being written in Infix.
        Dim j As Integer = 0
        ' Each pass consumes at least one character and writes two slots, and the tail adds one
        ' more, so 2*length + 3 slots always suffice.
        ReDim Infix(str.Length * 2 + 2)
        For i = 0 To str.Length - 1
            j = str.IndexOfAny(c, lastChar)
            ' IndexOfAny returns -1 once no operator remains; the rest of the text then becomes
            ' the last operand.
            If j > str.Length Or j < 0 Then Exit For
            Infix(Me.j) = WithLeadingZero(str.Substring(lastChar, j - lastChar))
            Me.j += 1
            lastChar = j + 1
            Infix(Me.j) = str.Substring(j, 1)
            Me.j += 1
        Next
        Infix(Me.j) = WithLeadingZero(str.Substring(lastChar, (str.Length - lastChar)).Trim)
    End Sub

    ''' <summary>
    ''' The conversion loops and Evaluate_Postfix recognise an operand by its first character being
    ''' a digit, so '.5' has to become '0.5' to be taken as a number.
    ''' </summary>
    Public Function WithLeadingZero(ByVal str As String)
        If str.StartsWith(".") Then
            Return "0" & str
        Else
            Return str
        End If
    End Function
    ''' <summary>
    ''' Drains Postfix with a value stack. Operands are pushed; each operator pops the right operand
    ''' first, then the left, and pushes its result as a string. Function codes use only TakeOne;
    ''' their TakeTwo is the ',' placeholder that the renaming puts before every code. Example: ',',
    ''' '30', 'c' with radian False gives the cosine of 30 degrees. The last value left on Stack1 is
    ''' returned, and the queue is empty afterwards.
    ''' </summary>
    Public Function Evaluate_Postfix() As Double
        Dim Ch As String
        Dim TakeOne, TakeTwo As String
        Dim Answer As String = ""
        ' Postfix.Count is read once when the loop starts, so every token is dequeued exactly
        ' once.
        For i = 1 To Postfix.Count
            Ch = Postfix.Dequeue
            ' A token is an operand when it starts with a digit or is the bare ',' placeholder; a
            ' mantissa such as '1.5,' from scientific notation also starts with a digit.
            If Char.IsDigit(CChar(Ch)) Or Ch = "," Then
                Stack1.Push(Ch)
            Else
                ' For '5 2 -', TakeOne is 2 and TakeTwo is 5, which gives 3.
                TakeOne = Stack1.Pop()
                TakeTwo = Stack1.Pop()
                If (Ch = "+") Then
                    Answer = CDbl(TakeTwo) + CDbl(TakeOne)
                ElseIf (Ch = "-") Then
                    Answer = CDbl(TakeTwo) - CDbl(TakeOne)
                ElseIf (Ch = "*") Then
                    Answer = CDbl(TakeTwo) * CDbl(TakeOne)
                ElseIf (Ch = "/") Then
                    Answer = CDbl(TakeTwo) / CDbl(TakeOne)
                ElseIf (Ch = "^") Then
                    Answer = CDbl(TakeTwo) ^ CDbl(TakeOne)
                ElseIf (Ch = "c") Then
                    If radian Then
                        Answer = Math.Cos(CDbl(TakeOne))
                    Else
                        ' DegreesPerRadian is 180/π. It converts degrees to radians here and
                        ' radians back to degrees after the inverse functions.
                        Answer = Math.Cos(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "s") Then
                    If radian Then
                        Answer = Math.Sin(CDbl(TakeOne))
                    Else
                        Answer = Math.Sin(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "t") Then
                    If radian Then
                        Answer = Math.Tan(CDbl(TakeOne))
                    Else
                        Answer = Math.Tan(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "v") Then
                    If radian Then
                        Answer = 1 / Math.Cos(CDbl(TakeOne))
                    Else
                        Answer = 1 / Math.Cos(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "b") Then
                    If radian Then
                        Answer = 1 / Math.Sin(CDbl(TakeOne))
                    Else
                        Answer = 1 / Math.Sin(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "n") Then
                    If radian Then
                        Answer = 1 / Math.Tan(CDbl(TakeOne))
                    Else
                        Answer = 1 / Math.Tan(CDbl(TakeOne) / DegreesPerRadian)
                    End If
                ElseIf (Ch = "q") Then
                    If radian Then
                        Answer = Math.Asin(CDbl(TakeOne))
                    Else
                        Answer = Math.Asin(CDbl(TakeOne)) * DegreesPerRadian
                    End If
                ElseIf (Ch = "w") Then
                    If radian Then
                        Answer = Math.Acos(CDbl(TakeOne))
                    Else
                        Answer = Math.Acos(CDbl(TakeOne)) * DegreesPerRadian
                    End If
                ElseIf (Ch = "r") Then
                    If radian Then
                        Answer = Math.Atan(CDbl(TakeOne))
                    Else
                        Answer = Math.Atan(CDbl(TakeOne)) * DegreesPerRadian
                    End If
                ElseIf (Ch = "l") Then
                    ' 'l' comes from 'log' and 'y' from 'ln' in Evaluate's renaming.
                    Answer = Math.Log(CDbl(TakeOne)) / 2.302585092994046
                ElseIf (Ch = "y") Then
                    Answer = Math.Log(CDbl(TakeOne))
                ElseIf (Ch = "a") Then
                    ' 'a' comes from 'abs' and '|' from 'sqrt' or '√'; the square root is taken as
                    ' the power 0.5.
                    Answer = Abs1(CDbl(TakeOne))
                ElseIf (Ch = "|") Then
                    Answer = CDbl(TakeOne) ^ 0.5
                ElseIf (Ch = "?") Then
                    ' '?' and '&' come from 'E' and 'E-'. The mantissa keeps a trailing ','
                    ' ('1.5E3' becomes '1.5,?3'), which is removed before CDbl, so 1.5,?3 gives
                    ' 1500 and 1.5,&3 gives 0.0015.
                    Answer = CDbl(TakeTwo.Replace(",", "")) * Math.Pow(10, CDbl(TakeOne.Replace(",", "")))
                ElseIf (Ch = "&") Then
                    Answer = CDbl(TakeTwo.Replace(",", "")) * Math.Pow(10, (-1) * CDbl(TakeOne.Replace(",", "")))
                End If
                Stack1.Push(Answer)
            End If
        Next
        Return CDbl(Stack1.Pop)
    End Function

    Public Function Abs1(ByVal s As Double) As Double
        If s > 0 Then
            Return s
        Else
            Return -s
        End If
    End Function
    ''' <summary>
    ''' Counts matches by how much shorter str gets when they are removed. For a one-character
    ''' searchstr that is the count, as Count('(()', '(') = 2; a longer searchstr gives the count
    ''' times its length.
    ''' </summary>
    Public Function Count(ByVal str As String, ByVal searchstr As String) As Integer
        Dim s() As Char = str.ToCharArray
        Dim m() As Char = str.Replace(searchstr, "").ToCharArray
        Return s.Length - m.Length
    End Function

    ''' <summary>
    ''' Returns the text between findstr and the next findstrend. Example: TextBetween('max[', ']',
    ''' '2+max[1,5]', 1) finds 'max[' at 2 and ']' at 9, returns '1,5' and sets LastIndex to 10.
    ''' </summary>
    Public Function TextBetween(ByRef findstr As String, ByRef findstrend As String, ByRef mainstring As String, ByRef start As Integer) As String
        Dim start2 As Integer = mainstring.IndexOf(findstr, start)
        ' When no match lies at or after start, the search starts again from index 0.
        If start2 < 0 Then start2 = mainstring.IndexOf(findstr)
        Dim end2 As Integer = mainstring.IndexOf(findstrend, start2 + findstr.Length)
        LastIndex = end2 + findstrend.Length
        Return mainstring.Substring(start2 + findstr.Length, end2 - (start2 + findstr.Length))
    End Function

    ''' <summary>
    ''' Builds Postfix from text as it is given, with none of Evaluate's rewriting. The text
    ''' therefore has to be in code form already, with '0-' for negatives and explicit '*'; f and
    ''' GreaterThanZero pass it text that Formalize and EliminateNegativeSign produced.
    ''' </summary>
    Public Sub EvaluateSimple(ByVal text As String)
        Stack1.Clear()
        Postfix.Clear()
        StrInfix = ""
        StrInfix = text
        CreateInfix(StrInfix)
        For i = 1 To Infix.Length
            Ch = Infix(i - 1)
            ' In VB, '' = Nothing is True for strings, so empty operand slots and unfilled Infix
            ' slots are skipped.
            If Not Ch = Nothing Then
                If Char.IsDigit(CChar(Ch)) Or Ch = "," Then
                    Postfix.Enqueue(Ch)
                ElseIf Ch = "(" Then
                    Stack1.Push(Ch)
                ElseIf Ch = ")" Then
reget:
                    ' A ')' with no open bracket left on the stack is dropped.
                    If Stack1.Count = 0 Then
                        GoTo skipToken
                    End If
                    NextChar = Stack1.Pop()
                    ' Operators down to the matching '(' go to the output; the '(' itself is
                    ' discarded.
                    If Not NextChar = "(" Then
                        Postfix.Enqueue(NextChar)
                        GoTo reget
                    End If
                    NextChar = ""
                ElseIf Ch = "+" Or Ch = "-" Or Ch = "*" Or Ch = "/" Or Ch = "%" Or Ch = "^" Or Ch = "c" Or Ch = "s" Or Ch = "t" Or Ch = "v" Or Ch = "b" Or Ch = "n" Or Ch = "q" Or Ch = "w" Or Ch = "r" Or Ch = "l" Or Ch = "y" Or Ch = "a" Or Ch = "|" Or Ch = "?" Or Ch = "&" Then
                    Prece = Precedence(Ch)
                    ' Pops while the stack top ranks at least as high as the new operator; '('
                    ' ranks 0 and so stops the pops.
                    While Stack1.Count > 0 AndAlso Prece <= Precedence(Stack1.Peek())
                        Postfix.Enqueue(Stack1.Pop())
                    End While
                    Stack1.Push(CStr(Ch))
                End If
            End If
skipToken:
        Next
        ' Stack1.Count is read once before the loop, so every remaining operator moves to the
        ' output.
        For i = 0 To Stack1.Count - 1
            Dim str As String = Stack1.Pop()
            Postfix.Enqueue(str)
        Next
    End Sub

    ''' <summary>
    ''' Normalises user text, replaces statistics calls by their values, renames functions and
    ''' constants to codes, then builds Postfix; Evaluate_Postfix has to be called next to get the
    ''' number. Example: '2sin(30)' becomes '2*,s(30)', then the postfix 2 , 30 s *, which evaluates
    ''' to 1 in degree mode.
    ''' </summary>
    Public Sub Evaluate(ByVal text As String)
        Stack1.Clear()
        Dim lefts As Integer = Count(text, "(")  'number of left brackets
        Dim rights As Integer = Count(text, ")")  'number of right brackets
        text = text.Trim

        ' A leading '-' inside brackets, inside lists or at the start has no left operand in
        ' postfix, so a 0 goes in front: '(-3)' becomes '(0-3)'.
        text = text.Replace("(-", "(0-")
        text = text.Replace("[-", "[0-")
        text = text.Replace(",-", ",0-")
        ' A negative factor after "*" or "/" becomes a multiplication by (0-1): "2*-3" turns into
        ' "2*(0-1)*3" = -6. A negative exponent becomes a power of (0-1): "2^-3" turns into
        ' "2^(0-1)^3" = (1/2)^3.
        text = text.Replace("*-", "*(0-1)*")
        text = text.Replace("/-", "*(0-1)/")
        text = text.Replace("^-", "^(0-1)^")
        ' Doubled signs collapse: '2+-3' and '2-+3' become '2-3', and '2--3' becomes '2+3'.
        text = text.Replace("+-", "-")
        text = text.Replace("-+", "-")
        text = text.Replace("--", "+")
        text = text.Replace("++", "+")
        ' Adjacent brackets multiply, so '(1)(2)' gives 2. Percent becomes a factor, as '50%'
        ' gives '50*0.01' = 0.5, so '%' never reaches the evaluation as an operator.
        text = text.Replace(")(", ")*(")
        text = text.Replace("%", "*0.01")

        ' '-5+2' becomes '0-5+2'.
        If text.StartsWith("-") Then text = text.Insert(0, "0")
        ' Missing ')' are appended, so '(2+3' becomes '(2+3)'.
        While lefts > rights
            text &= ")"
            rights += 1
        End While
        While rights < lefts
            text = "(" & text
            lefts += 1
        End While
        For k As Integer = text.Length - 1 To 0 Step -1
            ' Implicit multiplication before "(": "2(3)" becomes "2*(3)". The loop runs from the
            ' end, so an inserted "*" never moves a "(" that is still to be checked.
            If k > 0 AndAlso text(k) = "(" AndAlso LeftIsNumber(text, k, False) Then
                text = text.Insert(k, "*")
            End If
        Next

        lefts = Count(text, "[")  'number of left brackets
        rights = Count(text, "]")  'number of right brackets
        ' Square brackets are closed as well, because TextBetween() needs a "]" after each
        ' statistics call.
        While lefts > rights
            text &= "]"
            rights += 1
        End While

        InsertTimesBeforeFunctions(text)
        InsertTimesAfterBracketsAndX(text)
#Region "statistics"
        Console.WriteLine(text)
        'Functions of statistics
        Dim data(), maxstr, minstr, diffString, numberstr, _str() As String
        Dim num, diff As Double
        Dim number As Integer
        ' Each statistics call is replaced by its value before the postfix is built. Elements are
        ' evaluated through Evaluate, which reuses Stack1 and Postfix; this happens before Postfix
        ' is cleared and refilled below.
        While text.Contains("mean")
            ' With start 1 and the fallback to 0, TextBetween finds the first 'mean[' in the text,
            ' so each pass replaces one call, and the loop ends when no 'mean' is left.
            LastIndex = 1
            maxstr = TextBetween("mean[", "]", text, LastIndex)
            ' Each comma-separated element is a full expression, evaluated on its own through sum.
            data = maxstr.Split(",")
            num = data.Length
            ' The signs were normalized above, so the mean goes in behind a 0, as "(0-2)" for -2
            ' and "(02)" for 2, the way Max and Min return a negative value.
            text = text.Replace("mean[" & maxstr & "]", "(0" & CStr(sum(data) / num) & ")")
        End While

        While text.Contains("rms")
            LastIndex = 1
            minstr = TextBetween("rms[", "]", text, LastIndex)
            data = minstr.Split(",")
            number = data.Length
            ' rms is the square root of the mean of the squares: rms[3,4] = sqrt((9+16)/2) ≈
            ' 3.5355.
            text = text.Replace("rms[" & minstr & "]", CStr((sumsq(data, 0) / number) ^ 0.5))
        End While

        ' Population variance: the squared deviations from the mean are divided by the element
        ' count, so var[1,3] = (1+1)/2 = 1, and sd below gives sd[1,3] = 1.
        While text.Contains("var")
            LastIndex = 1
            diffString = TextBetween("var[", "]", text, LastIndex)
            data = diffString.Split(",")
            number = data.Length
            Dim number1, number2 As Double
            number1 = sum(data) / number
            number2 = sumsq(data, CStr(number1))
            diff = number2 / number
            text = text.Replace("var[" & diffString & "]", CStr(diff))
        End While

        While text.Contains("sd")
            LastIndex = 1
            numberstr = TextBetween("sd[", "]", text, LastIndex)
            _str = numberstr.Split(",")
            number = _str.Length
            Dim number1, number2 As Double
            number1 = sum(_str) / number
            number2 = sumsq(_str, CStr(number1))
            diff = number2 / number
            text = text.Replace("sd[" & numberstr & "]", CStr(diff ^ 0.5))
        End While

        ' Max and Min evaluate each element through Evaluate, and a negative result comes back as
        ' '(0-…)', so the text stays valid without a unary minus.
        While text.Contains("max")
            LastIndex = 1
            maxstr = TextBetween("max[", "]", text, LastIndex)
            data = maxstr.Split(",")
            text = text.Replace("max[" & maxstr & "]", Me.Max(data))
        End While

        While text.Contains("min")
            LastIndex = 1
            minstr = TextBetween("min[", "]", text, LastIndex)
            data = minstr.Split(",")
            text = text.Replace("min[" & minstr & "]", Me.Min(data))
        End While
#End Region

        'special characters
        text = text.Replace(vbLf, "")
        ' "e" is replaced before ToLower, so an upper-case "E" still marks scientific notation.
        ' "E-" must be handled before "E" so that the exponent sign is kept. "sec" goes first
        ' because it holds an "e".
        text = text.Replace("sec", ",v")
        text = text.Replace("e", "2.71828183")
        text = text.Replace("E-", ",&")
        text = text.Replace("E", ",?")
        text = text.ToLower()
        ' The inverse names are renamed before 'cos', 'sin' and 'tan', which they contain.
        text = text.Replace("asin", ",q")
        text = text.Replace("acos", ",w")
        text = text.Replace("atan", ",r")
        text = text.Replace("arcsin", ",q")
        text = text.Replace("arccos", ",w")
        text = text.Replace("arctan", ",r")
        text = text.Replace("cos", ",c")
        text = text.Replace("sin", ",s")
        text = text.Replace("tan", ",t")
        text = text.Replace("csc", ",b")
        text = text.Replace("cot", ",n")
        text = text.Replace("abs", ",a")
        text = text.Replace("log", ",l")
        text = text.Replace("ln", ",y")
        text = text.Replace("sqrt", ",|")
        text = text.Replace("√", ",|")
        ' '3²' becomes '3^(2)' = 9.
        text = text.Replace("²", "^(2)")
        text = text.Replace("π", "3.14159265")
        ' 'k' and 'm' act as suffixes, so '2k' becomes '2*1000'. '*m' is first reduced to 'm', so
        ' '3*m' becomes '3*1000000' rather than getting two '*' in a row.
        text = text.Replace("k", "*1000")
        text = text.Replace("*m", "m")
        text = text.Replace("m", "*1000000")
        ' '180°' becomes '180/180*3.1415926535'.
        text = text.Replace("°", "/180*3.1415926535")
        ' CreateInfix keeps spaces inside operands, so they are removed here.
        text = text.Replace(" ", "")
        Console.WriteLine(text)
        Postfix.Clear()
        StrInfix = ""
        StrInfix = text
        CreateInfix(StrInfix)
        For i = 1 To Infix.Length
            Ch = Infix(i - 1)
            If Not Ch = Nothing Then
                If Char.IsDigit(CChar(Ch)) Or Ch = "," Then
                    Postfix.Enqueue(Ch)
                ElseIf Ch = "(" Then
                    Stack1.Push(Ch)
                ElseIf Ch = ")" Then
reget:
                    If Stack1.Count = 0 Then
                        GoTo skipToken
                    End If
                    NextChar = Stack1.Pop()
                    If Not NextChar = "(" Then
                        Postfix.Enqueue(NextChar)
                        GoTo reget
                    End If
                    NextChar = ""
                ElseIf Ch = "+" Or Ch = "-" Or Ch = "*" Or Ch = "/" Or Ch = "%" Or Ch = "^" Or Ch = "c" Or Ch = "s" Or Ch = "t" Or Ch = "v" Or Ch = "b" Or Ch = "n" Or Ch = "q" Or Ch = "w" Or Ch = "r" Or Ch = "l" Or Ch = "y" Or Ch = "a" Or Ch = "|" Or Ch = "?" Or Ch = "&" Then
                    Prece = Precedence(Ch)
                    While Stack1.Count > 0 AndAlso Prece <= Precedence(Stack1.Peek())
                        Postfix.Enqueue(Stack1.Pop())
                    End While
                    Stack1.Push(CStr(Ch))
                End If
            End If
skipToken:
        Next
        For i = 0 To Stack1.Count - 1
            Dim str As String = Stack1.Pop()
            Postfix.Enqueue(str)
        Next
    End Sub


    ''' <summary>
    ''' Evaluates each element, rounds it to 9 places and keeps the largest; str must hold at least
    ''' one element. Example: max[1,0-3,2] gives 2, and an all-negative list such as [0-3,0-5] gives
    ''' '(0-3)'.
    ''' </summary>
    Public Function Max(ByVal str() As String) As String
        Evaluate(str(0))
        Dim max1 As Double = Math.Round(Evaluate_Postfix(), 9)
        For i As Integer = 1 To str.Length - 1
            Evaluate(str(i))
            Dim n As Double = Math.Round(Evaluate_Postfix(), 9)
            If n > max1 Then max1 = n
        Next
        If max1 < 0 Then
            Return "(0" & max1 & ")"
        Else
            Return max1
        End If
    End Function

    ''' <summary>
    ''' Same as Max for the smallest value: min[1,0-3] gives '(0-3)'.
    ''' </summary>
    Public Function Min(ByVal str() As String) As String
        Evaluate(str(0))
        Dim min1 As Double = Math.Round(Evaluate_Postfix(), 9)
        For i As Integer = 1 To str.Length - 1
            Evaluate(str(i))
            Dim n As Double = Math.Round(Evaluate_Postfix(), 9)
            If n < min1 Then min1 = n
        Next
        If min1 < 0 Then
            Return "(0" & min1 & ")"
        Else
            Return min1
        End If
    End Function
    ''' <summary>
    ''' Factorial(5) = 120 and Factorial(0) = 1, and negative values also return 1. Long overflows
    ''' above 20!, which throws OverflowException.
    ''' </summary>
    Public Function Factorial(ByRef value As Long) As Long
        If value = 0 Then Return 1
        Dim result As Long = 1
        For i As Long = 1 To value
            result = result * i
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns the text between Start, searched from StartLocation, and the next Final after it.
    ''' Example: between('a(b)c', '(', ')', 0) finds '(' at 1 and ')' at 3 and returns 'b'.
    ''' </summary>
    Public Function between(ByVal str As String, ByVal Start As String, ByVal Final As String, ByVal StartLocation As Integer) As String
        Dim loc As Integer = str.IndexOf(Start)
        Dim _start As Integer = str.IndexOf(Start, StartLocation)
        Dim _end As Integer = str.IndexOf(Final, _start + 1)
        Return str.Substring(_start + Start.Length, _end - _start - Start.Length)
    End Function

    ''' <summary>
    ''' Each element is a separate expression run through Evaluate and Evaluate_Postfix, so {'1+1',
    ''' '3'} sums to 5; each value is rounded to 9 places before it is added.
    ''' </summary>
    Public Function sum(ByVal value() As String) As Double
        Dim result As Double = 0
        For i As Integer = 0 To value.Length - 1
            Evaluate(value(i))
            Dim n As Double = Math.Round(Evaluate_Postfix(), 9)
            result += n
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds (value - diff)² for each evaluated element. diff arrives as text and is read with CDbl;
    ''' rms passes 0, while var and sd pass the mean.
    ''' </summary>
    Public Function sumsq(ByVal value() As String, ByVal diff As String) As Double
        Dim result As Double = 0
        For i As Integer = 0 To value.Length - 1
            Evaluate(value(i))
            Dim n As Double = Math.Round(Evaluate_Postfix(), 9)
            result += (n - CDbl(diff)) ^ 2
        Next
        Return result
    End Function

    Private Const DegreesPerRadian = 57.29577951308232
    ''' <summary>
    ''' Rewrites and converts str with Evaluate, then evaluates Postfix once in whichever branch
    ''' runs, because Evaluate_Postfix empties the queue. With ReturnFraction set, the value goes
    ''' through ReturnFractionfunction; otherwise Corr rounds it to 9 places.
    ''' </summary>
    Public Function Eva(ByVal str As String, Optional ByVal Corr As Boolean = True) As String
        Evaluate(str)
        If Me.ReturnFraction Then
            Return ReturnFractionfunction(Evaluate_Postfix, Corr)
        Else
            If Corr Then Return Math.Round(Evaluate_Postfix, 9)
            Return Evaluate_Postfix()
        End If

    End Function

    ''' <summary>
    ''' Evaluates text that is already in code form, as f and GreaterThanZero build it, without any
    ''' of Evaluate's rewriting.
    ''' </summary>
    Public Function EvaSimple(ByVal str As String, Optional ByVal Corr As Boolean = True) As Double
        EvaluateSimple(str)
        Return Evaluate_Postfix()
    End Function
    ''' <summary>
    ''' Tests the character before posn, so posn must be at least 1. OrBracket also accepts ")".
    ''' </summary>
    Public Function LeftIsNumber(ByVal str As String, ByVal posn As Integer, ByVal OrBracket As Boolean) As Boolean
        ' Besides digits, π, e, x and y count as values here, so 'x(2)' becomes 'x*(2)' in
        ' Evaluate.
        Dim Leftc As Char = str.Substring(posn - 1, 1)(0)
        If Not OrBracket Then
            Return Char.IsDigit(Leftc) Or Leftc = "π" Or Leftc = "e" Or Leftc = "x" Or Leftc = "y"
        Else
            Return Char.IsDigit(Leftc) Or Leftc = "π" Or Leftc = "e" Or Leftc = "x" Or Leftc = "y" Or Leftc = ")"
        End If
    End Function
    ''' <summary>
    ''' Tests the character after posn and returns False when posn is the last index or beyond. On
    ''' this side only digits, π and e count, plus ')' when OrBracket is True.
    ''' </summary>
    Public Function RightIsNumber(ByVal str As String, ByVal posn As Integer, ByVal OrBracket As Boolean) As Boolean
        If posn >= str.Length - 1 Then Return False
        Dim Rightc As Char = str.Substring(posn + 1, 1)(0)
        If Not OrBracket Then
            Return Char.IsDigit(Rightc) Or Rightc = "π" Or Rightc = "e"
        Else
            Return Char.IsDigit(Rightc) Or Rightc = "π" Or Rightc = "e" Or Rightc = ")"
        End If
    End Function

    ''' <summary>
    ''' When True, Eva returns a fraction string instead of a decimal.
    ''' </summary>
    Public ReturnFraction As Boolean
    Const delta As Double = 0.0001
    ''' <summary>
    ''' Searches denominators from 2 to MAXNUMBERTESTED for one that makes Den*d whole. The first
    ''' hit is the smallest such denominator: for 0.75, Den = 4 gives 3, and the result is '3/4'.
    ''' </summary>
    Public Function ReturnFractionfunction(ByVal d As Double, ByVal corr As Boolean) As String
        Dim de, nu, nu2 As Double
        Dim Den As Integer = 2
        Do
            nu = Den * d
            If IsInt(nu) Then
                nu = CInt(nu)
                Dim Num As Integer = 2
                ' Looks for a common factor Num of nu and Den. For a whole d the first hit is Num
                ' = 2 with nu2 = 1, so d = 3 (Den 2, nu 6) returns '3'. For a d that is not whole,
                ' Den is already the reduced denominator and no Num divides both, so the loop runs
                ' out.
                Do
                    de = nu / Num
                    nu2 = CDbl(Den) / CDbl(Num)
                    If IsInt(de) AndAlso IsInt(nu2) Then
                        If nu2 <> 1 Then
                            Return de & "/" & nu2
                        Else
                            Return de
                        End If
                    End If
                    Num += 1
                Loop While Num <= MAXNUMBERTESTED
                ' With no common factor up to MAXNUMBERTESTED, nu/Den is returned as it is.
                Return nu & "/" & Den
            End If
            Den += 1
        Loop While Den <= MAXNUMBERTESTED
        ' No denominator up to 1000 works, as for 1/1001, so a decimal is returned, rounded to 9
        ' places when corr is True.
        If corr Then
            Return Math.Round(d, 9).ToString
        Else
            Return CStr(d)
        End If


    End Function

    ''' <summary>
    ''' Step for Derivative and SecondDerivative, offset of the start points in FindRoots, and lower
    ''' bound on |A| in IterationOfFixedPointAddX.
    ''' </summary>
    Const _delta As Double = 0.0001
    ''' <summary>
    ''' d counts as whole when its Integer rounding prints the same as d: 3.0 gives '3' = '3', while
    ''' 2.5 gives '2' and '2.5'. Values outside the Integer range make CInt throw OverflowException.
    ''' </summary>
    Public Function IsInt(ByVal d As Double)
        Return CInt(d).ToString = d.ToString
    End Function

    ''' <summary>
    ''' Outer bounds -999999 and 999999 for the interval lists in ReturnAllRootsFound.
    ''' </summary>
    Const MAXINT As Integer = 999999
    ''' <summary>
    ''' Compares each character with CountStr, so only a one-character CountStr can match.
    ''' </summary>
    Public Function CountOf(ByVal str As String, ByVal CountStr As String) As Integer
        Dim n As Integer = 0
        For i As Integer = 0 To str.Length - 1
            If str(i) = CountStr Then n += 1
        Next
        Return n
    End Function

    ''' <summary>
    ''' Substitutes number for var and evaluates with EvaSimple, so str must already be in code form
    ''' from Formalize. Example: f('2x+1', 'x', -3) inserts '*' to give '2*x+1', then '2*(-3)+1',
    ''' then '2*(0-3)+1', which evaluates to -5.
    ''' </summary>
    Public Function f(ByVal str As String, ByVal var As String, ByVal number As Double) As Double
        For i As Integer = 0 To str.Length - 1
            If i > 0 AndAlso str(i) = var AndAlso (Char.IsDigit(str(i - 1)) Or str(i - 1) = "π" Or str(i - 1) = "e") Then
                str = str.Insert(i, "*")
            End If
        Next
        ' The value goes in without an exponent, which EvaSimple does not read: 1.2E-07 becomes
        ' 0.00000012.
        str = str.Replace(var, "(" & number.ToString("0.#########################") & ")")
        ' A negative value arrives as '(-3)'; this turns it into '(0-3)', because postfix has no
        ' unary minus.
        Me.EliminateNegativeSign(str)
        Return EvaSimple(str, False)
    End Function

    ''' <summary>
    ''' Checked once per start point in FindRoots and at the start of ReturnAllRootsFound, which
    ''' then returns ''.
    ''' </summary>
    Public PauseNow As Boolean

    ''' <summary>
    ''' Upper bound for both search loops in ReturnFractionfunction.
    ''' </summary>
    Private Const MAXNUMBERTESTED As Integer = 1000
    ''' <summary>
    ''' Reports True when any of the letters c, s, t, v, b, n, q, w or r occurs anywhere in cs. In
    ''' code-form text these are the trig codes from the renaming, with 'sec' → 'v', 'csc' → 'b',
    ''' 'cot' → 'n' and the inverse functions → 'q', 'w', 'r'.
    ''' </summary>
    Public Function IsTrigo(ByVal cs As String) As Boolean
        If cs.Contains("c") Or cs.Contains("s") Or cs.Contains("t") Or cs.Contains("v") Or cs.Contains("b") Or cs.Contains("n") Or _
            cs.Contains("q") Or cs.Contains("w") Or cs.Contains("r") Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Candidate roots, rounded to 6 places, pushed by the iteration methods. Duplicates are kept
    ''' here and filtered only in ReturnAllRootsFound.
    ''' </summary>
    Private RootSet As New Stack(Of Double)
    ''' <summary>
    ''' The current equation in code form as 'ls-(rs)'; its zeros are the roots. ReturnAllRootsFound
    ''' with '&lt;' replaces it by its negation.
    ''' </summary>
    Dim cs As String = ""
    ''' <summary>
    ''' The two sides after Formalize; _rs and _ls hold their reciprocals for the reversed
    ''' fixed-point methods.
    ''' </summary>
    Dim rs, ls, _rs, _ls As String
    ''' <summary>
    ''' Rejects text containing the codes for log, ln, abs, sqrt and the exponent forms, or '/', '^'
    ''' or a trig code. Anything else counts as linear when its second derivative at x = 57.3 rounds
    ''' to 0 at 4 places: '2*x+1' passes, while 'x*x' gives 2 and fails.
    ''' </summary>
    Public Function IsLinear(ByVal cs As String) As Boolean
        If cs.Contains("l") Or cs.Contains("y") Or cs.Contains("a") Or cs.Contains("|") Or cs.Contains("?") Or cs.Contains("&") Or cs.Contains("/") Or cs.Contains("^") Or _
        IsTrigo(cs) Then Return False
        If Math.Round(SecondDerivative(cs, "x", 57.3), 4) = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Works on text through ByRef and returns nothing. It applies the same sign rewriting as the
    ''' start of Evaluate, so '-2*-3' becomes '0-2*(0-1)*3' = 6.
    ''' </summary>
    Public Function EliminateNegativeSign(ByRef text As String)
        text = text.Replace("(-", "(0-")
        text = text.Replace("[-", "[0-")
        text = text.Replace(",-", ",0-")
        text = text.Replace("*-", "*(0-1)*")
        text = text.Replace("/-", "*(0-1)/")
        text = text.Replace("^-", "^(0-1)^")
        text = text.Replace("+-", "-")
        text = text.Replace("-+", "-")
        text = text.Replace("--", "+")
        text = text.Replace("++", "+")
        text = text.Replace(")(", ")*(")
        text = text.Replace("%", "*0.01")

        If text.StartsWith("-") Then text = text.Insert(0, "0")
    End Function
    ''' <summary>
    ''' Applies Evaluate's rewriting without the bracket balancing and the statistics calls, and
    ''' leaves x in place, so f and EvaSimple can evaluate the result for any x. Example:
    ''' '2x+sin(x)' becomes '2*x+,s(x)'.
    ''' </summary>
    Public Function Formalize(ByVal text As String) As String
        text = text.Trim

        Me.EliminateNegativeSign(text)

        For k As Integer = text.Length - 1 To 0 Step -1
            If k > 0 AndAlso text(k) = "(" AndAlso LeftIsNumber(text, k, False) Then
                text = text.Insert(k, "*")
            End If
        Next

        InsertTimesBeforeFunctions(text)
        InsertTimesAfterBracketsAndX(text)
#Region "special Char"
        'special characters
        text = text.Replace(vbLf, "")
        text = text.Replace("sec", ",v")
        text = text.Replace("e", "2.71828183")
        text = text.Replace("E-", ",&")
        text = text.Replace("E", ",?")
        text = text.ToLower()
        text = text.Replace("asin", ",q")
        text = text.Replace("acos", ",w")
        text = text.Replace("atan", ",r")
        text = text.Replace("arcsin", ",q")
        text = text.Replace("arccos", ",w")
        text = text.Replace("arctan", ",r")
        text = text.Replace("cos", ",c")
        text = text.Replace("sin", ",s")
        text = text.Replace("tan", ",t")
        text = text.Replace("csc", ",b")
        text = text.Replace("cot", ",n")
        text = text.Replace("abs", ",a")
        text = text.Replace("log", ",l")
        text = text.Replace("ln", ",y")
        text = text.Replace("sqrt", ",|")
        text = text.Replace("√", ",|")
        text = text.Replace("²", "^(2)")
        text = text.Replace("π", "3.14159265")
        text = text.Replace("k", "*1000")
        text = text.Replace("*m", "m")
        text = text.Replace("m", "*1000000")
        text = text.Replace("°", "/180*3.1415926535")
        text = text.Replace(" ", "")
#End Region
        Return text
    End Function

    ''' <summary>
    ''' Splits the text at '=', '&gt;' or '&lt;', brings both sides to code form and builds cs. It
    ''' then starts the iteration methods at evenly spaced points, or at a single point 0 for linear
    ''' text, and each method that succeeds pushes its candidate onto RootSet.
    ''' </summary>
    Public Sub FindRoots(ByVal cachecompute As String, ByVal rootcount As Integer, ByVal LB As Double, ByVal UB As Double, ByVal IterationCount As Integer)
        RootSet.Clear()
        ' rootcount is doubled, and the loop below runs from 0 to it inclusive: rootcount = 5 with
        ' LB = -10 and UB = 10 gives 11 start points at -10, -8, … 10, each shifted by 0.0001.
        rootcount = 2 * rootcount
        PauseNow = False
        ' Only one operator splits the text: '=' is looked for first, then '>', then '<'.
        If cachecompute.Contains("=") Then
            ls = cachecompute.Substring(0, cachecompute.IndexOf("="))
            rs = cachecompute.Substring(cachecompute.IndexOf("=") + 1, cachecompute.Length - cachecompute.IndexOf("=") - 1)
        ElseIf cachecompute.Contains(">") Then
            ls = cachecompute.Substring(0, cachecompute.IndexOf(">"))
            rs = cachecompute.Substring(cachecompute.IndexOf(">") + 1, cachecompute.Length - cachecompute.IndexOf(">") - 1)
        ElseIf cachecompute.Contains("<") Then
            ls = cachecompute.Substring(0, cachecompute.IndexOf("<"))
            rs = cachecompute.Substring(cachecompute.IndexOf("<") + 1, cachecompute.Length - cachecompute.IndexOf("<") - 1)
        End If
        ' Each side gets its missing ')' appended before Formalize.
        Dim s1 As Integer = CountOf(ls, "(")
        Dim s2 As Integer = CountOf(ls, ")")
        While s1 > s2
            ls &= ")"
            s2 += 1
        End While
        While s2 < s1
            ls = "(" & ls
            s1 += 1
        End While
        s1 = CountOf(rs, "(")
        s2 = CountOf(rs, ")")
        While s1 > s2
            rs &= ")"
            s2 += 1
        End While
        While s2 < s1
            rs = "(" & rs
            s1 += 1
        End While
        ls = Formalize(ls)
        rs = Formalize(rs)

        ' Roots of ls = rs are zeros of cs; for 'x^2=4', cs is 'x^2-(4)'.
        cs = ls & "-(" & rs & ")"
        Dim p As Double = 1
        ' When cs holds any trig code, the start points span 0 to 6.2831853 instead of LB to UB.
        If IsTrigo(cs) Then
            LB = 0
            UB = 6.2831853
        End If
        If IsLinear(cs) Then
            Console.WriteLine(cs)
            p = 0
            If Not IterationOfNewtonMethod(p) Then
                If Not IterationOfNewtonMethodReversed(p) Then
                    IterationOfFixedPointAddX(p)
                End If
            End If
        Else
            For i As Integer = 0 To rootcount
                If PauseNow Then Exit Sub
                p = LB + CDbl(i) / CDbl(rootcount) * (UB - LB) + _delta
                Console.WriteLine(p)
                ' The empty branches only end the chain: the first method that returns True has
                ' already pushed its root.
                If IterationOfNewtonMethod(p) Then
                ElseIf IterationOfNewtonMethodReversed(p) Then
                ElseIf IterationOfFixedPointAddX(p) Then
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Newton iteration on cs from r, at most 30 steps. Three guards on f'(r) come first: not zero
    ''' to 8 places, not infinite and not NaN. Any exception during the evaluation also ends in
    ''' False.
    ''' </summary>
    Public Function IterationOfNewtonMethod(ByVal r As Double) As Boolean
        Dim h, k As Double
        Dim t As Short
        Try
            If Not Math.Round(Derivative(cs, "x", r), 8) = 0 Then
                If Not Math.Abs(Derivative(cs, "x", r)).ToString.ToLower = "infinity" Then
                    If Not Derivative(cs, "x", r).ToString.ToLower = "nan" Then
                        For t = 0 To 29
                            If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 30 Then
                                ' A step is only taken while |f·f''/f'²| ≤ 1; otherwise the method
                                ' returns False. For x^2-(4) from 3: f = 5, f' = 6 and f'' = 2,
                                ' the ratio is 10/36 ≈ 0.28, and r moves to 3 - 5/6 ≈ 2.1667.
                                If Math.Abs(f(cs, "x", r) * SecondDerivative(cs, "x", r) / (Derivative(cs, "x", r)) ^ 2) > 1 Then
                                    Return False
                                End If
                                h = f(cs, "x", r)
                                k = Derivative(cs, "x", r)
                                r -= h / k
                            Else
                                Exit For
                            End If
                        Next
                        ' After 30 steps, or once f(r) rounds to 0, r is pushed rounded to 6
                        ' places; ReturnAllRootsFound later keeps it only if f rounds to 0 there.
                        Console.WriteLine("Times: " & t & "       Result:" & Math.Round(r, 6) & "By Netwon's method")
                        RootSet.Push(Math.Round(r, 6))
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs the same Newton steps on 1/(rs)-1/(ls), which is zero where ls = rs with both sides
    ''' finite and nonzero; 'x^2=4' gives '1/(4)-1/(x^2)'. The local cs holds this text, and the
    ''' field cs is not changed.
    ''' </summary>
    Public Function IterationOfNewtonMethodReversed(ByVal r As Double) As Boolean
        Dim cs As String
        Dim h, k As Double
        Dim t As Short
        Try
            cs = "1/(" & rs & ")-1/(" & ls & ")"
            If Not Math.Round(Derivative(cs, "x", r), 8) = 0 Then
                If Not Math.Abs(Derivative(cs, "x", r)).ToString.ToLower = "infinity" Then
                    If Not Derivative(cs, "x", r).ToString.ToLower = "nan" Then
                        For t = 0 To 29
                            If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 30 Then
                                If Math.Abs(f(cs, "x", r) * SecondDerivative(cs, "x", r) / (Derivative(cs, "x", r)) ^ 2) > 1 Then
                                    Return False
                                End If
                                h = f(cs, "x", r)
                                k = Derivative(cs, "x", r)
                                r -= h / k
                            Else
                                Exit For
                            End If
                        Next
                        Console.WriteLine("Times: " & t & "       Result:" & Math.Round(r, 6) & " By inverse newton")
                        RootSet.Push(Math.Round(r, 6))
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Fixed-point iteration on NF(x) = x + (difference of the sides)/A, whose fixed points are the
    ''' zeros of cs. A is rebuilt at each step, so the slope of NF stays small near r. Trig
    ''' equations are left to the Newton methods.
    ''' </summary>
    Public Function IterationOfFixedPointAddX(ByVal r As Double) As Boolean
        Dim A As Double
        Dim NF As String
        Dim t As Short
        Try
            If IsTrigo(cs) Then Return False
            NF = ""
            ' When ls' ≤ rs' at r, NF is built from ls - rs; otherwise it is built from rs - ls.
            If Not lsIsLarger(ls, rs, "x", r, True) Then
                ' A = (ls' - rs')/(-0.9) makes NF' = 1 + (ls' - rs')/A = 0.1 at r. An A below
                ' 0.0001 in size becomes ±0.0001, taking the sign of the previous A, which is -1
                ' on the first pass because A starts at 0.
                If Math.Abs((Derivative(ls, "x", r) - Derivative(rs, "x", r)) / (-0.9)) < _delta Then
                    A = SignsOf(A) * _delta
                Else
                    A = (Derivative(ls, "x", r) - Derivative(rs, "x", r)) / (-0.9)
                End If
                NF = "((" + ls + ")-(" + rs + ")+(" + A.ToString + ")*x)/(" + A.ToString + ")"
            Else
                If Math.Abs((Derivative(rs, "x", r) - Derivative(ls, "x", r)) / (-0.9)) < _delta Then
                    A = SignsOf(A) * _delta
                Else
                    A = (Derivative(rs, "x", r) - Derivative(ls, "x", r)) / (-0.9)
                End If
                NF = "((" + rs + ")-(" + ls + ")+(" + A.ToString + ")*x)/(" + A.ToString + ")"
            End If
            For t = 0 To 99
                If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 100 Then
                    ' The loop returns False as soon as |NF'| exceeds 1 at r.
                    If Math.Abs(Derivative(NF, "x", r)) > 1 Then
                        Return False
                    End If
                    ' Each step sets r = NF(r), then rebuilds A with divisor -1, which makes NF' =
                    ' 0 at the new r.
                    r = f(NF, "x", r)
                    If Not lsIsLarger(ls, rs, "x", r, True) Then
                        If Math.Abs((Derivative(ls, "x", r) - Derivative(rs, "x", r)) / (-1)) < _delta Then
                            A = SignsOf(A) * _delta
                        Else
                            A = (Derivative(ls, "x", r) - Derivative(rs, "x", r)) / (-1)
                        End If
                        NF = "((" + ls + ")-(" + rs + ")+(" + A.ToString + ")*x)/(" + A.ToString + ")"
                    Else
                        If Math.Abs((Derivative(rs, "x", r) - Derivative(ls, "x", r)) / (-1)) < _delta Then
                            A = SignsOf(A) * _delta
                        Else
                            A = (Derivative(rs, "x", r) - Derivative(ls, "x", r)) / (-1)
                        End If
                        NF = "((" + rs + ")-(" + ls + ")+(" + A.ToString + ")*x)/(" + A.ToString + ")"
                    End If
                Else
                    Exit For
                End If
            Next
            ' As with Newton, r is pushed after 100 steps or once f(r) rounds to 0.
            Console.WriteLine("Times: " & t & "       Result:" & Math.Round(r, 6) & "BY StrongX")
            RootSet.Push(Math.Round(r, 6))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Zero counts as negative: SignsOf(0) = -1.
    ''' </summary>
    Public Function SignsOf(ByVal var As Double) As Integer
        If var > 0 Then Return 1
        Return -1
    End Function
    ''' <summary>
    ''' Compares the two sides at atPoint: their derivatives when FindDerivate is True, their values
    ''' otherwise. A tie returns False.
    ''' </summary>
    Public Function lsIsLarger(ByVal ls As String, ByVal rs As String, ByVal var As String, ByVal atPoint As Double, ByVal FindDerivate As Boolean) As Boolean
        If FindDerivate Then
            If Derivative(ls, var, atPoint) > Derivative(rs, var, atPoint) Then
                Return True
            Else
                Return False
            End If
        Else
            If f(ls, var, atPoint) > f(rs, var, atPoint) Then
                Return True
            End If
            Return False
        End If
    End Function


    ''' <summary>
    ''' Iterates r = ls·r/rs, which leaves r unchanged where ls = rs with r and rs nonzero. It
    ''' returns False once the slope of that map exceeds 1 in size, and otherwise pushes r after 100
    ''' steps or once f(r) rounds to 0.
    ''' </summary>
    Public Function IterationOfFixedPointIterationReversed(ByVal r As Double) As Boolean
        Dim t As Short
        Try
            For t = 0 To 99
                If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 100 Then
                    If Math.Abs(Derivative("(" + ls + ")*x/(" & rs & ")", "x", r)) > 1 Then
                        Return False
                    End If
                    r = f("(" + ls + ")*x/(" & rs & ")", "x", r)
                Else
                    Exit For
                End If
            Next
            RootSet.Push(Math.Round(r, 6))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same loop with the reciprocals of both sides: r = (1/ls)·r/(1/rs), which is the map rs·r/ls.
    ''' </summary>
    Public Function IterationOfFixedPointIterationCounterReversed(ByVal r As Double) As Boolean
        Dim t As Short
        Try
            _rs = "(1/(" & rs.Trim & "))"
            _ls = "(1/(" & ls.Trim & "))"
            For t = 0 To 99
                If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 100 Then
                    If Math.Abs(Derivative("(" + _ls + ")*x/(" & _rs & ")", "x", r)) > 1 Then
                        Return False
                    End If
                    r = f("(" + _ls + ")*x/(" & _rs & ")", "x", r)
                Else
                    Exit For
                End If
            Next
            RootSet.Push(Math.Round(r, 6))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Swaps the reciprocals of the previous method: r = (1/rs)·r/(1/ls), the same map as ls·r/rs.
    ''' </summary>
    Public Function IterationOfFixedPointIterationCounterReversedOneMore(ByVal r As Double) As Boolean
        Dim t As Short
        Try
            _rs = "(1/(" & rs.Trim & "))"
            _ls = "(1/(" & ls.Trim & "))"
            For t = 0 To 99
                If Not (Math.Round(f(cs, "x", r), 8) = 0) And t < 100 Then
                    If Math.Abs(Derivative("(" + _rs + ")*x/(" & _ls & ")", "x", r)) > 1 Then
                        Return False
                    End If
                    r = f("(" + _rs + ")*x/(" & _ls & ")", "x", r)
                Else
                    Exit For
                End If
            Next
            RootSet.Push(Math.Round(r, 6))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Copies RootSet into an array and pushes the copies back, so the candidates stay in the
    ''' stack, then sorts the array and returns the largest or smallest value. RootSet must hold at
    ''' least one value. Pushing back in popped order reverses the stack, which leaves the set of
    ''' values unchanged.
    ''' </summary>
    Public Function ReturnSpecialRoots(ByVal largest As Boolean) As String

        Dim ptr() As Double
        ReDim ptr(RootSet.Count - 1)
        For i As Integer = 0 To RootSet.Count - 1
            ptr(i) = RootSet.Pop
        Next
        For i As Integer = 0 To ptr.Length - 1
            RootSet.Push(ptr(i))
        Next
        Array.Sort(ptr)
        If largest Then
            Return ptr(ptr.Length - 1)
        Else
            Return ptr(0)
        End If

    End Function

    ''' <summary>
    ''' Turns the candidates in RootSet into answer text for the operator '=', '&gt;' or '&lt;'. '='
    ''' gives the list of roots that check out. '&gt;' and '&lt;' split the number line at those
    ''' roots and report where cs is positive, for '&lt;' after negating cs.
    ''' </summary>
    Public Function ReturnAllRootsFound(ByVal _op As String) As String
        If PauseNow Then Return ""
        If _op = "=" Then
            If RootSet.Count = 0 Then Return "No roots found"
            Dim Answer As String = "x = "
            Dim firstoneadded As Boolean = True
            Dim stemp(), num As Double
            Dim f1 As Boolean
            ReDim stemp(RootSet.Count - 1)
            ' RootSet.Count is read once, so the loop pops every candidate and leaves RootSet
            ' empty.
            For i As Integer = 0 To RootSet.Count - 1
                stemp(i) = RootSet.Pop
            Next
            For i As Integer = 0 To stemp.Length - 1
                num = stemp(i)
                Console.WriteLine(num)
                Dim number As Double = Math.Round(f(cs, "x", num), 1)
                f1 = False
                ' A candidate is kept when f(cs) rounds to 0 at one decimal and no earlier
                ' candidate, checked or not, equals it at 4 decimals.
                If number = 0 Then
                    If i = 0 Then
                        Answer &= num.ToString
                        firstoneadded = False
                    Else
                        f1 = False
                        For j As Integer = 0 To i - 1
                            If Math.Round(num, 4) = Math.Round(stemp(j), 4) Then f1 = True
                        Next
                        If Not f1 Then
                            If firstoneadded Then
                                Answer &= num.ToString
                                firstoneadded = False
                            Else
                                Answer &= " , " & num.ToString
                            End If
                        End If
                    End If
                End If
            Next
            Return Answer
        ElseIf _op = ">" Then
            Dim Answer As String = ""
            Dim firstoneadded As Boolean = True
            Dim stemp(), num As Double
            Dim f1 As Boolean
            ' One extra slot holds the 0 pushed next, so 0 is always a boundary, even when f(0) is
            ' not zero.
            ReDim stemp(RootSet.Count)
            RootSet.Push(0)
            For i As Integer = 0 To RootSet.Count - 1
                stemp(i) = RootSet.Pop
            Next
            Array.Sort(stemp)
            For i As Integer = 0 To stemp.Length - 1
                num = stemp(i)
                Dim number As Double = Math.Round(f(cs, "x", num), 1)
                f1 = False
                If number = 0 Or num = 0 Then
                    If i = 0 Then
                        Answer &= num.ToString
                        firstoneadded = False
                    Else
                        f1 = False
                        For j As Integer = 0 To i - 1
                            If Math.Round(num, 4) = Math.Round(stemp(j), 4) Then f1 = True
                        Next
                        If Not f1 Then
                            If firstoneadded Then
                                Answer &= num.ToString
                                firstoneadded = False
                            Else
                                Answer &= "," & num.ToString
                            End If
                        End If
                    End If
                End If
            Next
            ' The boundaries become '-999999,r1,…,999999'. For x^2-(4) with roots ±2 that is
            ' -999999,-2,0,2,999999, which gives four intervals.
            Dim ptt() As String = {"-", MAXINT.ToString, ",", Answer, ",", MAXINT.ToString}
            Answer = String.Concat(ptt)
            Dim data() As String = Answer.Split(",")
            Answer = ""
            Dim SignsOfEachInterval(data.Length - 2) As Boolean
            For i As Integer = 0 To data.Length - 2
                If i = 0 Then

                    ' The sign of cs is sampled on each interval: just left of the first root, at
                    ' the midpoint of inner intervals, and just right of the last root. In the
                    ' example, x = -2.01 is positive, -1 and 1 are negative, and 2.01 is positive.
                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", CDbl(data(1 + i).Trim) - 0.01)
                ElseIf i < data.Length - 2 Then
                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", (CDbl(data(i).Trim) + CDbl(data(1 + i).Trim)) * 0.5)
                Else
                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", 0.01 + CDbl(data(i).Trim))
                End If
            Next
            ' Runs of positive intervals merge into one range. Setting i to lastfound + 1 skips an
            ' interval whose sign differs from the run, and Next moves past it. The example yields
            ' 'x < -2 or x > 2'.
            For i As Integer = 0 To SignsOfEachInterval.Length - 1
                If i = 0 Then
                    If SignsOfEachInterval(i) Then
                        Dim lastfound As Integer = FindTheFurthestIndexOfRootWhichHasTheSameSign(i, SignsOfEachInterval)
                        ' A run that reaches the last interval means cs is positive on every
                        ' sampled interval.
                        If lastfound = SignsOfEachInterval.Length - 1 Then
                            Answer = "All real numbers"
                        Else
                            Answer &= "x < " & data(lastfound + 1) & " or "
                        End If
                        i = lastfound + 1
                    End If
                ElseIf i < SignsOfEachInterval.Length - 1 Then
                    If SignsOfEachInterval(i) Then
                        Dim lastfound As Integer = FindTheFurthestIndexOfRootWhichHasTheSameSign(i, SignsOfEachInterval)

                        If lastfound = SignsOfEachInterval.Length - 1 Then
                            Answer &= "x > " & data(i)
                        Else
                            Answer &= data(i) & " < x < " & data(lastfound + 1) & " or "
                        End If
                        i = lastfound + 1
                    End If
                Else
                    If SignsOfEachInterval(i) Then
                        Answer &= "x > " & data(i)
                    End If
                End If
            Next
            ' Removes the trailing ' or ' that a run ending before the last interval leaves.
            If Answer.EndsWith(" or ") Then Answer = Answer.Remove(Answer.Length - " or ".Length, " or ".Length)
            If Answer = "" Then Return "Not solvable"
            Return Answer
        ElseIf _op = "<" Then
            Dim Answer As String = ""
            ' '<' reuses the '>' logic on 0-(cs), which is positive exactly where cs is negative;
            ' cs keeps the negated text afterwards.
            cs = "0-(" & cs & ")"
            Console.WriteLine(cs)
            Dim firstoneadded As Boolean = True
            Dim stemp(), num As Double
            Dim f1 As Boolean
            ReDim stemp(RootSet.Count)
            RootSet.Push(0)
            For i As Integer = 0 To RootSet.Count - 1
                stemp(i) = RootSet.Pop
            Next
            Array.Sort(stemp)
            For i As Integer = 0 To stemp.Length - 1
                num = stemp(i)
                Dim number As Double = Math.Round(f(cs, "x", num), 1)
                f1 = False
                If number = 0 Or num = 0 Then
                    If i = 0 Then
                        Answer &= num.ToString
                        firstoneadded = False
                    Else
                        f1 = False
                        For j As Integer = 0 To i - 1
                            If Math.Round(num, 4) = Math.Round(stemp(j), 4) Then f1 = True
                        Next
                        If Not f1 Then
                            If firstoneadded Then
                                Answer &= num.ToString
                                firstoneadded = False
                            Else
                                Answer &= "," & num.ToString
                            End If
                        End If
                    End If
                End If
            Next
            Dim ptt() As String = {"-", MAXINT.ToString, ",", Answer, ",", MAXINT.ToString}
            Answer = String.Concat(ptt)
            Dim data() As String = Answer.Split(",")
            Answer = ""
            Dim SignsOfEachInterval(data.Length - 2) As Boolean
            For i As Integer = 0 To data.Length - 2
                If i = 0 Then

                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", CDbl(data(1 + i).Trim) - 0.01)
                ElseIf i < data.Length - 2 Then
                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", (CDbl(data(i).Trim) + CDbl(data(1 + i).Trim)) * 0.5)
                Else
                    SignsOfEachInterval(i) = GreaterThanZero(cs, "x", 0.01 + CDbl(data(i).Trim))
                End If
            Next
            For i As Integer = 0 To SignsOfEachInterval.Length - 1
                If i = 0 Then
                    If SignsOfEachInterval(i) Then
                        Dim lastfound As Integer = FindTheFurthestIndexOfRootWhichHasTheSameSign(i, SignsOfEachInterval)
                        If lastfound = SignsOfEachInterval.Length - 1 Then
                            Answer = "All real numbers"
                        Else
                            Answer &= "x < " & data(lastfound + 1) & " or "
                        End If
                        i = lastfound + 1
                    End If
                ElseIf i < SignsOfEachInterval.Length - 1 Then
                    If SignsOfEachInterval(i) Then
                        Dim lastfound As Integer = FindTheFurthestIndexOfRootWhichHasTheSameSign(i, SignsOfEachInterval)

                        If lastfound = SignsOfEachInterval.Length - 1 Then
                            Answer &= "x > " & data(i)
                        Else
                            Answer &= data(i) & " < x < " & data(lastfound + 1) & " or "
                        End If
                        i = lastfound + 1
                    End If
                Else
                    If SignsOfEachInterval(i) Then
                        Answer &= "x > " & data(i)
                    End If
                End If
            Next
            If Answer.EndsWith(" or ") Then Answer = Answer.Remove(Answer.Length - " or ".Length, " or ".Length)
            If Answer = "" Then Return "Not solvable"
            Return Answer
        End If
    End Function

    ''' <summary>
    ''' Returns the last index of the run of equal values that starts at j. True, True, False from 0
    ''' gives 1, and a run reaching the end gives Length - 1.
    ''' </summary>
    Private Function FindTheFurthestIndexOfRootWhichHasTheSameSign(ByVal j As Integer, ByVal SignsCollection() As Boolean) As Integer
        For i As Integer = j To SignsCollection.Length - 2
            If Not SameSign(SignsCollection(i), SignsCollection(i + 1)) Then Return i
        Next
        Return SignsCollection.Length - 1
    End Function

    Private Function SameSign(ByVal _bo1 As Boolean, ByVal _bo2 As Boolean) As Boolean
        Return _bo1 = _bo2
    End Function
    ''' <summary>
    ''' Substitutes number for var as f does, but writes it with number.ToString instead of a
    ''' fixed-point format, then tests the value for &gt; 0.
    ''' </summary>
    Private Function GreaterThanZero(ByVal str As String, ByVal var As String, ByVal number As Double)
        For i As Integer = 0 To str.Length - 1
            If i > 0 AndAlso str(i) = var AndAlso (Char.IsDigit(str(i - 1)) Or str(i - 1) = "π" Or str(i - 1) = "e") Then
                str = str.Insert(i, "*")
            End If
        Next
        str = str.Replace(var, "(" & number.ToString & ")")
        Return Me.GreaterThanZero(str)
    End Function

    ''' <summary>
    ''' Evaluates text already in code form and reports whether it is above 0; exactly 0 gives
    ''' False.
    ''' </summary>
    Private Function GreaterThanZero(ByVal str As String)
        EliminateNegativeSign(str)
        Return EvaSimple(str, False) > 0
    End Function

    ''' <summary>
    ''' Estimates f'(atpoint) from eight values at atpoint ± 1…4 × 0.0001, with opposite weights on
    ''' the two sides, so a constant gives 0. For f = x the weighted offsets sum to -8·C1 + 6·C2 -
    ''' 4·C3 + 2·C4 = 1, so the slope comes out as 1. Each call evaluates the text eight times
    ''' through f.
    ''' </summary>
    Public Function Derivative(ByVal str As String, ByVal var As String, ByVal atpoint As Double) As Double
        Dim W1, W2, W3, W4, W5, W6, W7, W8 As Double
        Dim C1, C2, C3, C4 As Double
        C1 = 2.0 / 560.0
        C2 = 0.0380952380952381
        C3 = 112.0 / 560.0
        C4 = 448.0 / 560.0
        W1 = C1 * f(str, var, atpoint - _delta * 4)
        W2 = -C2 * f(str, var, atpoint - _delta * 3)
        W3 = C3 * f(str, var, atpoint - _delta * 2)
        W4 = -C4 * f(str, var, atpoint - _delta * 1)
        W5 = C4 * f(str, var, atpoint + _delta * 1)
        W6 = -C3 * f(str, var, atpoint + _delta * 2)
        W7 = C2 * f(str, var, atpoint + _delta * 3)
        W8 = -C1 * f(str, var, atpoint + _delta * 4)
        Return (W1 + W2 + W3 + W4 + W5 + W6 + W7 + W8) / _delta
    End Function

    ''' <summary>
    ''' Central second difference with step 0.0001, divided by 1e-8: 'x*x' gives 2 up to rounding,
    ''' and a linear text gives 0, which IsLinear relies on.
    ''' </summary>
    Public Function SecondDerivative(ByVal str As String, ByVal var As String, ByVal atpoint As Double) As Double
        Dim W1, W2, W3 As Double
        W1 = 1 * f(str, var, atpoint - _delta * 1)
        W2 = -2 * f(str, var, atpoint)
        W3 = 1 * f(str, var, atpoint + _delta * 1)
        Return (W1 + W2 + W3) / _delta ^ 2

    End Function

End Class
