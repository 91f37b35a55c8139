Imports Xunit

' One class, so that no two tests run at once: they share Common's variables and the boxes.
Public Class CalculatorTests
    Implements IDisposable

    ' Common.vb's default instance Main is made for each thread, so each test takes it here, and
    ' disposes of it so that the next test starts with a new window.
    Private ReadOnly window As Main = Global.Calculator.My.MyProject.Forms.Main

    ''' <summary>
    ''' xUnit builds a new CalculatorTests for each test and calls Dispose when that test ends, so
    ''' the window is released between tests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        window.Dispose()
    End Sub

    <Fact>
    Public Sub TheWindowShowsTheResultOfItsExpression()
        ' Loading the form runs Main_Load, which resets every variable status to 1, so setting 2
        ' first shows that the reset happened.
        constantStatus(0) = 2
        window.Show()
        Assert.True(window.TopMost)
        Assert.Equal(1, constantStatus(0))
        window.ExpressionTextBox.Text = "2(3+4)/4"
        ' With no answers queued, an empty list means pressing Equal opened no box; 2(3+4)/4 is
        ' 3.5, which the label shows as 7/2.
        Assert.Empty(Answer(AddressOf window.EqualButton.PerformClick))
        Assert.Equal("7/2", window.ResultLabel.Text)
    End Sub

    <Fact>
    Public Sub ArithmeticKeepsPrecedenceImpliedProductsAndExponents()
        Assert.Equal(14.0, Evaluate("2(3+4)"))
        Assert.Equal(6.0, Evaluate("(1+1)(2+1)"))
        Assert.Equal(3.0, Evaluate("7-2*3+8/4"))
        Assert.Equal(16.0, Evaluate("2^3*2"))
        Assert.Equal(15.0, Evaluate("((2+3)*(4-1))"))
        ' The third argument compares only to 15 decimal places, which allows for small binary
        ' rounding in the small results.
        Assert.Equal(0.00002, Evaluate("1E-05*2"), 15)
        Assert.Equal(0.0000000001, Evaluate("(1/100000)^2"), 15)
        Assert.Equal(2.0E+15, Evaluate("10^15*2"))
        Assert.Equal(999999999999999.0, Evaluate("10^15-1"))
        ' 64 rather than 512 means 2^3^2 is read as (2^3)^2.
        Assert.Equal(64.0, Evaluate("2^3^2"))
    End Sub

    <Fact>
    Public Sub ANegativeLeftOperandKeepsItsSign()
        ' 1-3-2 must give -4 and not 0, so subtraction groups from the left.
        Assert.Equal(-4.0, Evaluate("1-3-2"))
        Assert.Equal(-3.0, Evaluate("2*(1-3)+1"))
        Assert.Equal(-2.0, Evaluate("-5+3"))
        Assert.Equal(6.0, Evaluate("(1-3)*(1-4)"))
        Assert.Equal(6.0, Evaluate("-2*-3"))
        Assert.Equal(4.0, Evaluate("(0-2)^2"))
    End Sub

    <Fact>
    Public Sub PiAndEAreConstants()
        Assert.Equal(2 * Math.PI, Evaluate("2pi"), 12)
        Assert.Equal(1.0, Evaluate("ln(e)"), 12)
    End Sub

    <Fact>
    Public Sub FunctionsAreCalledByName()
        ' With Deg unchecked, angles are in radians and the results match Math's own functions.
        window.DegToolStripMenuItem.Checked = False
        Assert.Equal(1.0, Evaluate("cos(0)"), 12)
        Assert.Equal(Math.Tan(0.5), Evaluate("tan(0.5)"), 12)
        Assert.Equal(Math.PI / 2, Evaluate("arccos(0)"), 12)
        Assert.Equal(Math.PI / 4, Evaluate("arctan(1)"), 12)
        Assert.Equal(Math.Log(8), Evaluate("ln(8)"), 12)
        Assert.Equal(4.0, Evaluate("sqrt(abs(-16))"), 12)
        Assert.Equal(120.0, Evaluate("fac(5)"))
        Assert.Equal(1.0, Evaluate("fac(0)"))
        Assert.Equal(2.0, Evaluate("root(3,8)"), 12)
        Assert.Equal(3.0, Evaluate("log(2,8)"), 12)
        Assert.Equal(2.0, Evaluate("log(100)"), 12)
        Dim result As Double = 1
        ' An unknown function name opens one box captioned Error and makes calculate return 0.
        Assert.Equal({"Error"}, Answer(Sub() result = calculate("foo(1)")))
        Assert.Equal(0.0, result)
    End Sub

    <Fact>
    Public Sub DegTurnsAnglesIntoDegrees()
        ' With Deg checked, sin(30) gives 0.5 and arcsin(0.5) gives 30, so angles go in and come
        ' out in degrees.
        window.DegToolStripMenuItem.Checked = True
        Assert.Equal(0.5, Evaluate("sin(30)"), 12)
        Assert.Equal(30.0, Evaluate("arcsin(0.5)"), 9)
        window.DegToolStripMenuItem.Checked = False
        Assert.Equal(Math.Sin(30), Evaluate("sin(30)"), 12)
        Assert.Equal(Math.Asin(0.5), Evaluate("arcsin(0.5)"), 12)
    End Sub

    <Fact>
    Public Sub AVariableIsAskedForOnceThenOfferedItsLastValue()
        constantStatus(0) = 1
        Dim result As Double
        ' Status 1 asks with an empty box; the answer 3/4 makes A 0.75, so 2A+1 is 2.5.
        Assert.Equal({"Varible value input: "}, Answer(Sub() result = calculate("2A+1"), "3/4"))
        Assert.Equal(2.5, result)
        ' The second ask offers the last value, 0.75, and the answer 2 replaces it.
        Assert.Equal({"Varible value input: 0.75"}, Answer(Sub() result = calculate("A"), "2"))
        Assert.Equal(2.0, result)
        ' Status 0 uses the stored value without asking; AB(1+1) is 7*2*2, which is 28.
        constantStatus(0) = 0
        constant(0) = 7
        Assert.Equal(8.0, Evaluate("A+1"))
        constantStatus(0) = 0
        constantStatus(1) = 0
        constant(1) = 2
        Assert.Equal(28.0, Evaluate("AB(1+1)"))
    End Sub

    <Fact>
    Public Sub ResultsShowAsExactFormsUnlessDecimalFormIsChecked()
        ' 0.1*3*10 is not exactly 3 in floating point, yet the exact form still shows 3.
        window.小数形式ToolStripMenuItem.Checked = False
        Assert.Equal("5/2", manipulateNumber(10 / 4))
        Assert.Equal("3", manipulateNumber(0.1 * 3 * 10))
        Assert.Equal("1*sqrt(2)/2", manipulateNumber(Math.Sqrt(2) / 2))
        Assert.Equal("1+sqrt(2)", manipulateNumber(1 + Math.Sqrt(2)))
        window.小数形式ToolStripMenuItem.Checked = True
        Assert.Equal("2.5", manipulateNumber(10 / 4))
    End Sub

    <Fact>
    Public Sub AMalformedExpressionShowsItsErrorAndGivesZero()
        Dim result As Double = 1
        ' Each malformed expression opens exactly one box and gives 0.
        Assert.Single(Answer(Sub() result = calculate("2+")))
        Assert.Equal(0.0, result)
        result = 1
        Assert.Single(Answer(Sub() result = calculate("")))
        Assert.Equal(0.0, result)
        result = 1
        Assert.Single(Answer(Sub() result = calculate("sqrt(4")))
        Assert.Equal(0.0, result)
    End Sub
End Class
