''' <summary>
''' Drives the one Form1 of DemoWindow through its controls, job by job.
''' </summary>
Public Class Form1Tests
    Implements IClassFixture(Of DemoWindow)

    ''' <summary>
    ''' xUnit builds one DemoWindow for the whole class and hands that same instance to each test,
    ''' so checks, formats, definitions and Answer set by one test are still there in the next
    ''' unless that test puts them back.
    ''' </summary>
    Private ReadOnly Window As DemoWindow

    Public Sub New(ByVal Window As DemoWindow)
        ' xUnit makes a new instance of this class for each test, so clearing here leaves Boxes
        ' holding only the boxes shown during the current test.
        Me.Window = Window
        Window.Boxes.Clear()
    End Sub

    ' The items of cmbExpression that show no message box.
    <Theory>
    <InlineData("3+4/5-8", "-4.2")>
    <InlineData(".5 + 10", "10.5")>
    <InlineData("5*(((10+3)!-1) MOD 7)^2", "180")>
    <InlineData("((2.5+1)*(9-5.5/2)^1.5+COS(ATAN(1)*(3+1/3)))^2", "2896.75112771108")>
    <InlineData("MyArea(3,4)", "12")>
    <InlineData("IIF(1 > 2, 1/0, 3)", "3")>
    <InlineData("IIF(1 > 2, ""True"", ""False"")", "False")>
    <InlineData("MyIIF(1 > 2, 1/0, 3)", "3")>
    <InlineData("MyIIF(1 > 2, ""True"", ""False"")", "False")>
    <InlineData("Solve(x^2 + 1 = 26, -1000, 0)", "-5")>
    <InlineData("Sum(2*x + 5, 1, 10)", "160")>
    <InlineData("""Hello "" + ""world""", "Hello world")>
    <InlineData("""This"" > ""That""", "1")>
    <InlineData("'This' < 'That'", "0")>
    <InlineData("Asc(""D"")", "68")>
    <InlineData("#hAE.B1 + #b1110.1001", "189.25390625")>
    <InlineData("MyAverage(1,2,3,4,5,6)", "3.5")>
    <InlineData("MyLeft(""Hello There"", 7)", "Hello T")>
    <InlineData("""Hello "" * 3", "Hello Hello Hello ")>
    Public Sub Evaluate_GivesTheResultOfEachListItem(ByVal Expression As String, ByVal Result As String)
        ' Evaluate types the item into cmbExpression, presses btnEval and returns txtResult's
        ' text, which is compared as a string. For example, 3+4/5-8 gives 3+0.8-8 = -4.2.
        Assert.Equal(Result, Window.Evaluate(Expression))
        ' Any box would have been answered and recorded by the window's timer, so an empty list
        ' proves that the item showed none.
        Assert.Empty(Window.Boxes)
    End Sub

    ' Without bounds either root will do; a root on a bound is found too.
    <Fact>
    Public Sub Solve_FindsARoot()
        ' x^2 + 1 = 26 means x^2 = 25, so with no bounds both 5 and -5 are accepted.
        Assert.Contains(Window.Evaluate("Solve(x^2 + 1 = 26)"), {"5", "-5"})
        ' The only root of x + 1000 = 0 is -1000, which is exactly the lower bound of the range
        ' -1000 to 0.
        Assert.Equal("-1000", Window.Evaluate("Solve(x + 1000 = 0, -1000, 0)"))
    End Sub

    ' The items that show boxes, each answered with OK (1), in the order shown.
    <Theory>
    <InlineData("IIF(1 > 2, MyMsgBox(""Yes""), MyMsgBox(""No""))", "1", "uCalc: No")>
    <InlineData("MyIIF(1 > 2, MyMsgBox(""Yes""), MyMsgBox(""No""))", "1", "uCalc: No")>
    <InlineData("MsgBox(""Please send feedback at www.mathparser.example"")", "1", "uCalc: Please send feedback at www.mathparser.example")>
    <InlineData("MsgBox(""Great"",, ""New Title"")", "1", "New Title: Great")>
    <InlineData("MsgBox(""First box"") ; MsgBox(""Second Box"",, ""Title"") ; 123", "123", "uCalc: First box|Title: Second Box")>
    Public Sub Evaluate_ShowsTheBoxesOfAnItem(ByVal Expression As String, ByVal Result As String, ByVal Boxes As String)
        Assert.Equal(Result, Window.Evaluate(Expression))
        ' Each entry is the box's title, ": ", then its text, in the order the timer met the
        ' boxes. The expected string is split on | so that the two-box item is compared in that
        ' order.
        Assert.Equal(Boxes.Split("|"c), Window.Boxes)
    End Sub

    ''' <summary>
    ''' Answer decides which button the timer clicks, matched after removing any &amp; from the
    ''' button's text. The expression's result must be the number that MsgBoxResult gives Retry.
    ''' </summary>
    <Fact>
    Public Sub MsgBox_GivesTheNumberOfTheButtonPressed()
        Window.Answer = "Retry"
        Try
            ' CInt(MsgBoxResult.Retry).ToString gives the expected text, the same number the form
            ' is expected to show.
            Assert.Equal(CInt(MsgBoxResult.Retry).ToString, Window.Evaluate("MsgBox(""Something"", 2)"))
        Finally
            ' This is restored in Finally because the window is shared, so a later test would
            ' otherwise get Retry pressed on its boxes.
            Window.Answer = "OK"
        End Try
    End Sub

    ' Mistakes and errors raised by a callback: MyErrorHandler's box, then the message as the result.
    <Theory>
    <InlineData("2+", "Syntax error", "")>
    <InlineData("(1", "Syntax error", "")>
    <InlineData("", "Empty expression", "")>
    <InlineData("""abc", "Unbalanced quote", """abc")>
    <InlineData("NonNativeFunc(2.5, 10.3, 6)", "Undefined identifier", "NonNativeFunc")>
    <InlineData("MyArea(3)", "Invalid number of arguments", "MyArea")>
    <InlineData("""a"" + 1", "Data type mismatch", "+")>
    <InlineData("MyArea(-3,4)", "MyArea: Length and Width can't be negative", "MyArea")>
    Public Sub Mistake_ShowsTheErrorAndGivesItsMessage(ByVal Expression As String, ByVal Message As String, ByVal Symbol As String)
        Assert.Equal(Message, Window.Evaluate(Expression))
        ' The box's title is "Error" and its text begins "Error: ", hence the doubled prefix. For
        ' example, "2+" must give "Error: Error: Syntax error", CRLF, "Symbol: ", CRLF,
        ' "Expression: 2+".
        Assert.Equal({"Error: Error: " + Message + vbCrLf + "Symbol: " + Symbol + vbCrLf + "Expression: " + Expression}, Window.Boxes)
    End Sub

    ' Each kind of definition of cmbDefine (several separated by |), then an expression that uses it.
    <Theory>
    <InlineData("Var: MyVariable = 1234.5", "MyVariable", "1234.5")>
    <InlineData("Var: MyString As String = ""Hello""", "MyString + "" there""", "Hello there")>
    <InlineData("Var: StringB = ""StringB is automatically defined as string because of quotes""", "StringB", "StringB is automatically defined as string because of quotes")>
    <InlineData("Var: MyInt As Long = 123.4", "MyInt", "123")>
    <InlineData("Const: Pi = Atan(1) * 4", "Pi", "3.14159265358979")>
    <InlineData("Func: g(x, y) = x * y", "g(3, 4)", "12")>
    <InlineData("Func: Twice(x As Double) As Double = x * 2|Func: Twice(x As String) As String = x + x", "Twice(4)", "8")>
    <InlineData("Func: Twice(x As Double) As Double = x * 2|Func: Twice(x As String) As String = x + x", "Twice(""ab"")", "abab")>
    <InlineData("Func: Area(x) = x ^ 2|Func: Area(x, y) = x * y", "Area(3) + Area(3, 4)", "21")>
    <InlineData("Func: Volume(r, h=0) = IIf(h==0, pi*r^3*4/3, pi*r^2*h/3)", "Volume(1)", "4.18879020478639")>
    <InlineData("Func: Volume(r, h=0) = IIf(h==0, pi*r^3*4/3, pi*r^2*h/3)", "Volume(1, 3)", "3.14159265358979")>
    <InlineData("Func: Fib(n) = IIf(n < 2, n, Fib(n-1) + Fib(n - 2))", "Fib(10)", "55")>
    <InlineData("Func: TriangleWave(x) = (8/pi^2)*Sum((-1)^((n-1)/2)/(n^2)*Sin(n*x), 1, 100, 2, n)", "TriangleWave(1)", "0.63665568200258")>
    <InlineData("Op: Precedence(""*"") {x} ShiftLeft {y} := x * 2^y", "1 + 3 ShiftLeft 2", "13")>
    <InlineData("Op: !{x}  :=  x == 0", "!0 + !5 + 3!", "7")>
    <InlineData("Op: {x}%  :=  x / 100", "50%", "0.5")>
    <InlineData("Syntax: This sentence ::= ""Something Else""", "This sentence", "Something Else")>
    <InlineData("Syntax: {'&b'}{Number:'[0-1]+'} ::= BaseConvert('{Number}', 2)", "&b101", "5")>
    <InlineData("Syntax: Reverse({first}) ::= '{first}'|Syntax: Reverse({first}, {rest}) ::= Reverse({rest}) + ', {first}'", "Reverse(a, b, c)", "c, b, a")>
    <InlineData("Syntax: MySum({x}) ::= {x}|Syntax: MySum({x}, {y}) ::= ({x} + MySum({y}))|Syntax: CountArgs({x})      ::= 1|Syntax: CountArgs({x}, {y}) ::= ~Eval(1 + CountArgs({y}))|Syntax: Average({args}) ::= MySum({args}) / CountArgs({args})", "Average(1, 2, 3, 6)", "3")>
    <InlineData("Syntax: {a} & {b} ::= ""{a}s and {b}s are different""|Syntax: {a} & {a} ::= ""Two {a}s are better than one {a}""", "cat & dog", "cats and dogs are different")>
    <InlineData("Syntax: {a} & {b} ::= ""{a}s and {b}s are different""|Syntax: {a} & {a} ::= ""Two {a}s are better than one {a}""", "cat & cat", "Two cats are better than one cat")>
    <InlineData("Macro: Plus(x) = x + x", "Plus(3)", "6")>
    Public Sub Define_MakesWhatTheDefinitionSays(ByVal Definitions As String, ByVal Expression As String, ByVal Result As String)
        ' Each |-separated part is put into cmbDefine and Define is pressed for it, in order. A
        ' later part can therefore call an earlier one, as Reverse and Average do. For example,
        ' Area(3) + Area(3, 4) = 9 + 12 = 21.
        Window.Define(Definitions)
        Assert.Equal(Result, Window.Evaluate(Expression))
    End Sub

    <Fact>
    Public Sub Define_FunctionBodyCallsACallback()
        ' The body runs MyMsgBox(x) first, then x + x, and the value after the last ; is what the
        ' function gives.
        Window.Define("Func: Test(x As String) As String = MyMsgBox(x) ; x + x")
        Assert.Equal("HiHi", Window.Evaluate("Test(""Hi"")"))
        ' The callback's box must show up exactly once, even though the function's value comes
        ' from a later step.
        Assert.Equal({"uCalc: Hi"}, Window.Boxes)
    End Sub

    <Theory>
    <InlineData("Func: f(x) =", "Empty expression")>
    <InlineData("Nonsense: 1", "Invalid definition")>
    Public Sub Define_ReportsADefinitionThatCantBeRead(ByVal Definition As String, ByVal Message As String)
        ' Only the box is checked here, because a definition puts nothing in txtResult.
        Window.Define(Definition)
        Assert.Single(Window.Boxes)
        ' Only the start is compared because the Symbol and Expression lines that follow vary with
        ' the definition.
        Assert.StartsWith("Error: Error: " + Message, Window.Boxes(0))
    End Sub

    ' The darkest pixel of sample columns of the plot lies on -sin(x)/2, scaled as Form1 scales it;
    ' a mistake shows one box.
    <Fact>
    Public Sub Plot_DrawsTheExpression()
        Threading.Thread.Sleep(500) ' lets the new window finish painting, so that it does not paint over the plot
        ' The plot uses whatever txtPlot holds. The check below expects -sin(x)/2, which is also
        ' what this test writes back at its end.
        Window.Run(Sub() Window.Form.btnPlot.PerformClick())
        Dim Rows As Integer() = Window.Run(Function()
                                               Dim Box As PictureBox = Window.Form.PictureBox1
                                               ' The screen is captured rather than Box.Image, so
                                               ' what is measured is what was actually drawn in the
                                               ' client area.
                                               Using Shot As New Bitmap(Box.ClientSize.Width, Box.ClientSize.Height)
                                                   Using g As Graphics = Graphics.FromImage(Shot)
                                                       g.CopyFromScreen(Box.PointToScreen(Point.Empty), Point.Empty, Box.ClientSize)
                                                   End Using
                                                   ' For each column, the rows are ordered by
                                                   ' brightness and the first is taken, giving the
                                                   ' darkest row. OrderBy is stable, so among equally
                                                   ' dark pixels the topmost wins.
                                                   Return Enumerable.Range(0, Shot.Width).Select(Function(i) Enumerable.Range(0, Shot.Height).OrderBy(Function(j) Shot.GetPixel(i, j).GetBrightness).First).ToArray
                                               End Using
                                           End Function)
        Dim Size As Size = Window.Run(Function() Window.Form.PictureBox1.Size)
        ' Only every 20th column is sampled, and 20 columns are skipped at each edge.
        For i As Integer = 20 To Size.Width - 20 Step 20
            ' Column i maps to x = i*20/Width - 10, so columns 0..Width cover -10..10. For
            ' example, with Width 400, i = 200 gives x = 0 and y = 0.
            Dim y As Double = -Math.Sin(i * 20 / Size.Width - 10) / 2
            ' The expected row is Height*(2 - y)/4, so y = 0 is the middle row and y = 0.5 is 3/8
            ' of the way down, with 3 pixels of slack either way.
            Assert.InRange(Rows(i), Size.Height * (2 - y) / 4 - 3, Size.Height * (2 - y) / 4 + 3)
        Next
        Window.Run(Sub()
                       ' "sin(" is malformed, so pressing Plot must raise exactly one error box.
                       Window.Form.txtPlot.Text = "sin("
                       Window.Form.btnPlot.PerformClick()
                       ' The original expression is put back so that a later run of this test
                       ' finds it again.
                       Window.Form.txtPlot.Text = "-sin(x)/2"
                   End Sub)
        Assert.Single(Window.Boxes)
    End Sub

    ' The sum of the expression for x from 1 to the maximum, and the time it took.
    <Theory>
    <InlineData("100000", "333363332600000")>
    <InlineData("0", "0")>
    Public Sub Summation_AddsUpTheExpression(ByVal Max As String, ByVal Result As String)
        Dim Shown As String() = Window.Run(Function()
                                               ' txtSumMax is typed as text. With "0", the sum over
                                               ' an empty range must show 0.
                                               Window.Form.txtSumMax.Text = Max
                                               Window.Form.btnSummation.PerformClick()
                                               Return {Window.Form.txtSumResult.Text, Window.Form.lblElapsed.Text}
                                           End Function)
        Assert.Equal(Result, Shown(0))
        ' The elapsed label must show a whole number of seconds with exactly two decimals.
        Assert.Matches("^Elapsed Time: \d+\.\d\d seconds$", Shown(1))
    End Sub

    ' An unmasked exception is an error; checking its item in chkFPU masks it, unchecking it unmasks it.
    ' Selecting an item, as the arrow keys do, changes neither its check nor its mask.
    <Fact>
    Public Sub FpuMasks_ChooseBetweenErrorAndIeeeResult()
        ' Each case holds a chkFPU item index, an expression, the error shown while that item is
        ' unchecked, and the IEEE result shown once it is checked.
        Dim Cases = {({1, "1/0", "Floating point: division by zero", "Infinity"}), ({0, "Sqrt(-5)", "Floating point: invalid operation", "NaN"}), ({2, "10^400", "Floating point: overflow", "Infinity"})}
        ' Only the selection moves here. The assert after it shows that the checked items are
        ' still 3 and 4, so items 0 to 2 start unchecked.
        Window.Run(Sub() Window.Form.chkFPU.SelectedIndex = 1)
        Assert.Equal({3, 4}, Window.Run(Function() Window.Form.chkFPU.CheckedIndices.Cast(Of Integer).ToArray))
        ' There are three rounds. After each round, every case's item is set to Not Masked, so the
        ' second round runs masked and the third runs unmasked again, which leaves the items as
        ' they were found.
        For Each Masked As Boolean In {False, True, False}
            For Each c In Cases
                ' Index 2 is the error text and index 3 is the masked result.
                Assert.Equal(c(If(Masked, 3, 2)), Window.Evaluate(CStr(c(1))))
            Next
            For Each c In Cases
                Window.Run(Sub() Window.Form.chkFPU.SetItemChecked(CInt(c(0)), Not Masked))
            Next
        Next
    End Sub

    ' Every Double result goes through the chosen format; a String result does not.
    <Theory>
    <InlineData("Fixed", ".5 + 10", "10.50")>
    <InlineData("Percent", ".5 + 10", "1050.00%")>
    <InlineData("Scientific", ".5 + 10", "1.05E+01")>
    <InlineData("##.##", ".5 + 10", "10.5")>
    <InlineData("Fixed", """Hello "" + ""world""", "Hello world")>
    Public Sub NumericFormat_AppliesToDoubleResults(ByVal NumberFormat As String, ByVal Expression As String, ByVal Result As String)
        ' The format is typed as text, so a custom pattern like ##.## works as well as a named
        ' one. For example, 10.5 shows as 10.50 under Fixed but as 10.5 under ##.##.
        Window.Run(Sub() Window.Form.cmbNumericFormat.Text = NumberFormat)
        Try
            Assert.Equal(Result, Window.Evaluate(Expression))
        Finally
            ' Resetting in Finally keeps the shared window's later tests on "General Number",
            ' whose results the other tests expect.
            Window.Run(Sub() Window.Form.cmbNumericFormat.Text = "General Number")
        End Try
    End Sub
End Class
