''' <summary>
''' The rules of the evaluator and the root finder in maths.vb that the jobs rest on.
''' </summary>
Public Class MathsRuleTests

    ''' <summary>
    ''' Each call uses a new maths, in degrees unless radian is set.
    ''' </summary>
    Private Shared Function Eva(ByVal expression As String, Optional ByVal radian As Boolean = False) As String
        Dim m As New maths With {.radian = radian}
        Return m.Eva(expression, True)
    End Function

    <Fact>
    Public Sub OperatorsBindByPrecedenceAndGroupLeftToRight()
        ' 2+3*4^2 = 2+48 = 50; 2^3^2 groups as (2^3)^2 = 64; 10-4-3 = 3 and 8/4/2 = 1 also group
        ' from the left.
        Assert.Equal("50", Eva("2+3*4^2"))
        Assert.Equal("64", Eva("2^3^2"))
        Assert.Equal("3", Eva("10-4-3"))
        Assert.Equal("1", Eva("8/4/2"))
    End Sub

    <Fact>
    Public Sub MissingClosingBracketsAreAdded()
        ' Unclosed brackets are closed at the end: (2+3 gives 5 and 2*(3+(1 gives 2*4 = 8.
        Assert.Equal("5", Eva("(2+3"))
        Assert.Equal("8", Eva("2*(3+(1"))
    End Sub

    <Fact>
    Public Sub NegativeSignsKeepTheirValue()
        ' A minus after an operator belongs to the number: 2*-3 = -6, 2--3 = 5 and 2^-3 = 1/8 =
        ' 0.125.
        Assert.Equal("-6", Eva("2*-3"))
        Assert.Equal("-2", Eva("6/-3"))
        Assert.Equal("-3", Eva("-5+2"))
        Assert.Equal("5", Eva("2--3"))
        Assert.Equal("4", Eva("(-2)^2"))
        Assert.Equal("0.125", Eva("2^-3"))
    End Sub

    <Fact>
    Public Sub ImplicitMultiplication()
        ' A number or bracket next to a bracket, function or π multiplies: (1)(2) = 2, 2sin(30) =
        ' 2*0.5 = 1, and four 2(1) terms sum to 8.
        Assert.Equal("6", Eva("2(3)"))
        Assert.Equal("6", Eva("(2)3"))
        Assert.Equal("2", Eva("(1)(2)"))
        Assert.Equal("1", Eva("2sin(30)"))
        Assert.Equal("6.2831853", Eva("2π"))
        Assert.Equal("8", Eva("2(1)+2(1)+2(1)+2(1)"))
    End Sub

    <Fact>
    Public Sub ENotationPercentAndSuffixes()
        ' E gives a power of ten, % divides by 100, k and m scale by a thousand and a million, and
        ' 90° is π/2 in radians.
        Assert.Equal("2000", Eva("2E3"))
        Assert.Equal("0.002", Eva("2E-3"))
        Assert.Equal("0.5", Eva("50%"))
        Assert.Equal("2000", Eva("2k"))
        Assert.Equal("3000000", Eva("3m"))
        Assert.Equal("1.570796327", Eva("90°"))
    End Sub

    <Fact>
    Public Sub FunctionsInDegreesAndRadians()
        ' Without radian, angles go in and out in degrees, so arcsin(0.5) is 30; with radian:=True
        ' the same functions take and give radians.
        Assert.Equal("0.5", Eva("sin(30)"))
        Assert.Equal("0.5", Eva("cos(60)"))
        Assert.Equal("1", Eva("tan(45)"))
        Assert.Equal("2", Eva("sec(60)"))
        Assert.Equal("2", Eva("csc(30)"))
        Assert.Equal("1", Eva("cot(45)"))
        Assert.Equal("30", Eva("arcsin(0.5)"))
        Assert.Equal("60", Eva("arccos(0.5)"))
        Assert.Equal("45", Eva("arctan(1)"))
        Assert.Equal("1", Eva("sin(π/2)", radian:=True))
        Assert.Equal("-1", Eva("cos(π)", radian:=True))
        Assert.Equal("-1", Eva("sec(π)", radian:=True))
        Assert.Equal("1", Eva("csc(π/2)", radian:=True))
        Assert.Equal("1.570796327", Eva("arcsin(1)", radian:=True))
        Assert.Equal("1.570796327", Eva("arccos(0)", radian:=True))
        Assert.Equal("0.785398163", Eva("arctan(1)", radian:=True))
        Assert.Equal("1.000000001", Eva("ln(e)"))
        Assert.Equal("2", Eva("log(100)"))
        Assert.Equal("4", Eva("sqrt(16)"))
        Assert.Equal("4", Eva("√(16)"))
        Assert.Equal("3", Eva("abs(-3)"))
    End Sub

    <Fact>
    Public Sub StatisticsOverAList()
        ' rms[3,4] = sqrt((9+16)/2) = 3.535533906; var divides by the count: squares 1, 0, 1 over
        ' 3 = 0.666666667; sd of the eight values has mean 5, squared deviations summing to 32,
        ' and sqrt(32/8) = 2.
        Assert.Equal("2", Eva("mean[1,2,3]"))
        Assert.Equal("3.535533906", Eva("rms[3,4]"))
        Assert.Equal("0.666666667", Eva("var[1,2,3]"))
        Assert.Equal("2", Eva("sd[2,4,4,4,5,5,7,9]"))
        Assert.Equal("5", Eva("max[1,5,3]"))
        Assert.Equal("-2", Eva("min[4,-2,3]"))
        ' A list result combines with the operators around it, as in max[-1,-5]+10 = 9.
        Assert.Equal("9", Eva("max[-1,-5]+10"))
        Assert.Equal("4", Eva("mean[1,3]*2"))
        Assert.Equal("-1", Eva("1+mean[-1,-3]"))
    End Sub

    <Fact>
    Public Sub FractionsForIntegersFractionsAndNoMatch()
        ' With ReturnFraction set, whole numbers stay whole, 0.75 and 2.5 become 3/4 and 5/2, and
        ' π, with no matching fraction, stays decimal.
        Dim m As New maths With {.ReturnFraction = True}
        Assert.Equal("3", m.Eva("3"))
        Assert.Equal("3/4", m.Eva("0.75"))
        Assert.Equal("5/2", m.Eva("2.5"))
        Assert.Equal("3.14159265", m.Eva("π"))
        Assert.Equal("3/4", m.Eva("mean[0.5,1]"))
        Assert.Equal("1/2", m.Eva("max[0.5,0.25]"))
    End Sub

    Private Shared Function Solve(ByVal line As String, ByVal relation As String) As String
        Dim m As New maths
        ' Each call runs FindRoots on a new maths and reads the roots back formatted for the given
        ' relation.
        m.FindRoots(line, 100, -100, 100, 100)
        Return m.ReturnAllRootsFound(relation)
    End Function

    <Fact>
    Public Sub EquationsLinearAndWithoutRoots()
        ' 2x+1=7 gives 3, x=x+1 has no root, and the five 2(x) terms make 10x=10, so x = 1.
        Assert.Equal("x = 3", Solve("2x+1=7", "="))
        Assert.Equal("No roots found", Solve("x=x+1", "="))
        Assert.Equal("x = 1", Solve("2(x)+2(x)+2(x)+2(x)+2(x)=10", "="))
        ' Newton's steps towards 0 pass values such as 1E-07.
        Assert.Equal("x = 0", Solve("sin(x)=0", "="))
    End Sub

    <Fact>
    Public Sub InequalityIntervals()
        Assert.Equal("-1 < x < 1", Solve("x^2<1", "<"))
        Assert.Equal("x > 2", Solve("x>2", ">"))
        ' x^3-x = x(x-1)(x+1) is positive between -1 and 0 and above 1; x^2>-1 holds for every x,
        ' while 1>2 holds for none.
        Assert.Equal("-1 < x < 0 or x > 1", Solve("x^3-x>0", ">"))
        Assert.Equal("All real numbers", Solve("x^2>-1", ">"))
        Assert.Equal("Not solvable", Solve("1>2", ">"))
        ' A region on the left, then one that spans the boundary at 0.
        Assert.Equal("x < -2 or x > -1", Solve("x^2+3x+2>0", ">"))
        Assert.Equal("x < -2 or x > -1", Solve("-x^2-3x-2<0", "<"))
        ' True everywhere, with no root to be found.
        Assert.Equal("All real numbers", Solve("2>1", ">"))
        Assert.Equal("All real numbers", Solve("1<2", "<"))
    End Sub
End Class
