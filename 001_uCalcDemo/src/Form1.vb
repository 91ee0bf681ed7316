Imports uCalcDemo.uCalcNET
''' <summary>
''' Demo window that registers custom uCalc functions, operators and syntax at load, then evaluates,
''' defines, plots, times a summation and toggles FPU exception masks.
''' </summary>
Public Class Form1

    ' The graph tag is initialized to nothing, but is set to a
    ' Graphics object with the picturebox's CreateGraphics function.
    Public g As Graphics

    ' myPen is used for drawing graphs.
    Public myPen As New Pen(Color.Black)
    ' Two private variables are needed for graphing.
    ' a and b are used to store the prior x and y coordinates
    ' during a plot.
    Private a As Integer
    Private b As Integer

    ' The CartesianLineTo function is passed real world x,y
    ' coordinates and then draws a line from where ever the
    ' point was last to at this x,y point.
    Private Sub CartesianLineTo(ByVal x As Double, ByVal y As Double)
        ' Every plot starts at exactly x = -10, and -10 plus steps of 0.125 is exact in binary, so
        ' this equality reliably resets the stored prior point at the start of each plot.
        If x = -10 Then
            a = 0
            b = 0
        End If
        ' Maps x from -10..10 onto 0..Width. With Width 199, x = 0 gives CInt(99.5) = 100, because
        ' CInt rounds halves to even.
        Dim i As Integer = CInt(PictureBox1.Size.Width * (x + 10) / 20)
        ' Maps y from 2 (top) down to -2 (bottom). With Height 102, y = 0 gives 51, and values
        ' outside that range fall outside the box.
        Dim j As Integer = CInt(PictureBox1.Size.Height * (2 - y) / 4)
        g.DrawLine(myPen, a, b, i, j)
        a = i
        b = j
    End Sub

    Private Sub btnEval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEval.Click
        txtResult.Text = uc.EvalStr(cmbExpression.Text)
    End Sub

    Private Sub btnDefine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefine.Click
        uc.Define(cmbDefine.Text)
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Get a Graphics type to plot to the picturebox.
        g = PictureBox1.CreateGraphics

        ' Reflect the uCalc library default FPU exception mask in the chkFPU checkbox list.
        chkFPU.SetItemCheckState(3, CheckState.Checked)
        chkFPU.SetItemCheckState(4, CheckState.Checked)

        ' Add a custom error handler.
        uc.AddErrorHandler(uc.PinAddr(AddressOf MyErrorHandler), 0)

        ' Set the output of a normal call to eval or any evaluation functions to be formatted by MyNumericFormat
        ' for the Double type.
        uc.SetOutput(uc.PinAddr(AddressOf MyNumericFormat), "Double")

        ' Add a custom function. The DefineFunction call takes the function name
        ' (including the prototype, here with two parameters having names Length and Width), and the address of the
        ' function to call for implementation.
        uc.DefineFunction("MyArea(Length, Width)", uc.PinAddr(AddressOf MyArea))

        ' This is a useful string function, which takes on two named parameters Text of type string and Count of unspecified
        ' type. Notice that the function's return type is expected to be a string.
        uc.DefineFunction("MyLeft(Text As String, Count) As String", uc.PinAddr(AddressOf MyLeft))

        ' This function lets us define a custom equivalent to MsgBox, allowing different default values if we wanted.
        ' Notice that here we're using named parameters and default values for Buttons and Title.
        uc.DefineFunction("MyMsgBox(Prompt As String, Buttons = 0, Title As String = 'uCalc')", uc.PinAddr(AddressOf MyMsgBox))

        ' Declare a syntax that links MsgBox to MyMsgBox, so that MsgBox is now equivalent to MyMsgBox.
        uc.DefineSyntax("MsgBox ::= MyMsgBox")


        ' The MyAverage function doesn't have any named parameters, but has the ellipsis ... after a name, which
        ' lets it take any number of arguments.
        uc.DefineFunction("MyAverage(x ...)", uc.PinAddr(AddressOf MyAverage))


        ' MyIIf is an alternative form of IIf, where TruePart and FalsePart are passed ByExpr, so that only the
        ' chosen part is evaluated.
        uc.DefineFunction("MyIIf(cond, ByExpr TruePart, ByExpr FalsePart)", uc.PinAddr(AddressOf MyIIF_Numeric))

        ' A second definition of MyIIf, handled by MyIIF_String, takes TruePart and FalsePart as Strings instead.
        uc.DefineFunction("MyIIf(cond, ByExpr TruePart As String, ByExpr FalsePart As String) As String", uc.PinAddr(AddressOf MyIIF_String))

        ' Here we are defining a new operator to allow us to repeat a string, just using * any number of times, surrounded
        ' by the desired string. Here we define the string and number, and then reference an existing * operator with handle
        ' uc.HandleOf("*") to use the existing precedence of the * operator in our definition. 
        uc.DefineOperator("{MyString As String} * {Number} As String", New uCalc.Item(uc.HandleOf("*",, False)).Precedence(), GroupingEnum.GroupLeftToRight, uc.PinAddr(AddressOf StringRepeat))

        ' Here we define our Sum_ function, with an underscore so that we can define a syntax declaration for it.
        uc.DefineFunction("Sum_(ByExpr Expr, Start, Finish, Step, ByHandle Var)", uc.PinAddr(AddressOf ucSum))
        ' Step and Var are optional, so Sum(2*x + 5, 1, 10) expands to Local(x, Sum_(2*x + 5, 1,
        ' 10, 1, x)).
        uc.DefineSyntax("Sum({Expr}, {Start}, {Finish} [, {Step=1} [, {Var=x}]])::= Local({Var}, Sum_({Expr}, {Start}, {Finish}, {Step}, {Var}))")

        ' This Solve function takes on an expression to solve for x between -100000000 and 100000000
        ' by default, and also takes on a hidden variable having default value x. Hidden variables allow you to specify
        ' a variable in which to solve for.
        uc.DefineFunction("Solve_(ByExpr Expr, a, b, ByHandle Var)", uc.PinAddr(AddressOf ucSolve))
        ' Solve(x^2 + 1 = 26) first becomes Solve(x^2 + 1-(26)) through the equality rule, then
        ' Solve_ with the bounds -100000000 and 100000000 and Var x.
        uc.DefineSyntax("Solve({Expr} [, {a=-100000000} [, {b=100000000} [, {Var=x}]]]) ::= Local({Var}, Solve_({Expr}, {a}, {b}, {Var}))")

        ' With the above defined, we can declare the recursive equality pattern for Solve, allowing us to type expressions
        ' like solve(x^2=1) as a shortcut for solve(x^2 - (1)).
        uc.DefineSyntax("Solve({Left} = {Right} [, {etc}]) ::= Solve({Left}-({Right}) {etc: , {etc}})")


    End Sub

    Private Sub btnPlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlot.Click

        ' Declare, initialize a variable for plotting.
        Dim v As uCalc.Item = uc.DefineVariable("x")

        ' Parse a string expression for plotting type having one variable.
        Dim p As uCalc.ParsedExpr = uc.Parse(txtPlot.Text, "")

        ' Clear the graph to do a fresh plot of the function on the screen.
        g.Clear(System.Drawing.SystemColors.Control)

        ' Plot the variable from -10 to 10, incrementing it by .125

        Dim i As Double
        i = -10
        ' The body runs at least once. Steps of 0.125 from -10 through 10 give 161 points.
        Do
            v.SetVariableValue(i)
            Call CartesianLineTo(i, p.Evaluate)
            i = i + 0.125
        Loop While i <= 10

        ' The expression and variable are created on every click, so they are released here.
        p.Release()
        v.Release()

    End Sub

    Private Sub btnSummation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSummation.Click

        Dim i As Double
        Dim value As Double

        Dim t1 As Double = DateAndTime.Timer
        Dim t2 As Double

        Dim v As uCalc.Item = uc.DefineVariable("x")
        Dim p As uCalc.ParsedExpr = uc.Parse(txtSumExpression.Text, "")

        ' CInt rounds non-integer text, for example 2.5 becomes 2. If the result is below 1, the
        ' loop does not run and the sum stays 0.
        Dim max As Double = CInt(txtSumMax.Text)

        For i = 1 To max Step 1
            v.SetVariableValue(i)
            value += p.Evaluate
        Next

        ' t2 holds the elapsed seconds.
        t2 = DateAndTime.Timer - t1

        txtSumResult.Text = value.ToString
        lblElapsed.Text = "Elapsed Time: " + Format(t2, "0.00") + " seconds"

        p.Release()
        v.Release()

    End Sub


    Private Sub chkFPU_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkFPU.ItemCheck
        ' Toggle the FPU exception mask that matches the item being checked or unchecked, unless the mask
        ' already matches its new check, as it does for Form1_Load's checks. Item i holds flag 16 >> i.
        If CBool(uc.FPEnvGetExceptionMask And (16 >> e.Index)) = (e.NewValue = CheckState.Checked) Then Return
        Select Case e.Index
            ' These indices follow the item order set on chkFPU in the designer.
            Case 0
                uc.FPEnvToggleExceptionMask(FPEnvExceptionEnum.Invalid)
            Case 1
                uc.FPEnvToggleExceptionMask(FPEnvExceptionEnum.DivisionByZero)
            Case 2
                uc.FPEnvToggleExceptionMask(FPEnvExceptionEnum.Overflow)
            Case 3
                uc.FPEnvToggleExceptionMask(FPEnvExceptionEnum.Underflow)
            Case 4
                uc.FPEnvToggleExceptionMask(FPEnvExceptionEnum.Inexact)
        End Select
    End Sub

    ' Shows the error that stopped an evaluation; the evaluation then ends and EvalStr returns the message.
    Private Sub MyErrorHandler(ByVal Expr As IntPtr)
        MsgBox("Error: " + uc.ErrorMessage(uc.ErrorNumber) + vbCrLf + "Symbol: " + uc.ErrorSymbol + vbCrLf + "Expression: " + uc.ErrorExpression, MsgBoxStyle.Exclamation, "Error")
    End Sub

    ' Formats each Double result with the format chosen in cmbNumericFormat.
    Private Sub MyNumericFormat(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        cb.ReturnStr(Format(cb.Arg(1), cmbNumericFormat.Text))
    End Sub

    Private Sub MyArea(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        If cb.Arg(1) < 0 Or cb.Arg(2) < 0 Then
            cb.ErrorRaiseMessage("MyArea: Length and Width can't be negative")
        Else
            cb.ReturnDbl(cb.Arg(1) * cb.Arg(2))
        End If
    End Sub

    Private Sub MyLeft(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        cb.ReturnStr(Strings.Left(cb.ArgStr(1), CInt(cb.Arg(2))))
    End Sub

    ' Returns the number of the button pressed.
    Private Sub MyMsgBox(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        cb.ReturnDbl(MsgBox(cb.ArgStr(1), CType(cb.Arg(2), MsgBoxStyle), cb.ArgStr(3)))
    End Sub

    Private Sub MyAverage(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        Dim Total As Double = 0
        For i As Integer = 1 To cb.ArgCount
            Total += cb.Arg(i)
        Next
        cb.ReturnDbl(Total / cb.ArgCount)
    End Sub

    ' Only the part that the condition chooses is evaluated.
    Private Sub MyIIF_Numeric(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        If cb.Arg(1) <> 0 Then cb.ReturnDbl(cb.ArgExpr(2).Evaluate) Else cb.ReturnDbl(cb.ArgExpr(3).Evaluate)
    End Sub

    Private Sub MyIIF_String(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        If cb.Arg(1) <> 0 Then cb.ReturnStr(cb.ArgExpr(2).EvaluateStr) Else cb.ReturnStr(cb.ArgExpr(3).EvaluateStr)
    End Sub

    Private Sub StringRepeat(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        Dim Result As String = ""
        For i As Integer = 1 To CInt(cb.Arg(2))
            Result += cb.ArgStr(1)
        Next
        cb.ReturnStr(Result)
    End Sub

    ' Sum_(ByExpr Expr, Start, Finish, Step, ByHandle Var): sets Var to each value from Start to
    ' Finish by Step and adds up Expr.
    Private Sub ucSum(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        Dim SumExpr As uCalc.ParsedExpr = cb.ArgExpr(1)
        Dim Var As uCalc.Item = cb.ArgObj(5)
        Dim Total As Double = 0
        For x As Double = cb.Arg(2) To cb.Arg(3) Step cb.Arg(4)
            Var.SetVariableValue(x)
            Total += SumExpr.Evaluate
        Next
        cb.ReturnDbl(Total)
    End Sub

    ' Solve_(ByExpr Expr, a, b, ByHandle Var): looks for a sign change of Expr between neighbouring
    ' points of a, 0, b and the powers of ten between a and b, in ascending order, then narrows it
    ' down by bisection.
    Private Sub ucSolve(ByVal Expr As IntPtr)
        Dim cb As New uCalc.Callback(Expr)
        Dim SolveExpr As uCalc.ParsedExpr = cb.ArgExpr(1)
        Dim Var As uCalc.Item = cb.ArgObj(4)
        Dim a As Double = cb.Arg(2), b As Double = cb.Arg(3)
        Dim Fx As Func(Of Double, Double) = Function(x As Double)
                                                Var.SetVariableValue(x)
                                                Return SolveExpr.Evaluate
                                            End Function
        Dim Points As New List(Of Double) From {a, 0, b}
        For k As Integer = -6 To 300
            Points.Add(10 ^ k)
            Points.Add(-(10 ^ k))
        Next
        Points = Points.Where(Function(p) p >= a AndAlso p <= b).Distinct().OrderBy(Function(p) p).ToList()
        Dim Lo As Double, FLo As Double
        For i As Integer = 0 To Points.Count - 1
            Dim Hi As Double = Points(i), FHi As Double = Fx(Hi)
            If i > 0 AndAlso (FLo = 0 OrElse FHi = 0 OrElse (FLo < 0) <> (FHi < 0)) Then
                ' Halves the bracket, keeping the root or the sign change inside it.
                For n As Integer = 1 To 200
                    If FLo = 0 Then Hi = Lo : Exit For
                    If FHi = 0 Then Lo = Hi : Exit For
                    Dim Middle As Double = (Lo + Hi) / 2
                    Dim FMiddle As Double = Fx(Middle)
                    If FMiddle = 0 OrElse (FLo < 0) <> (FMiddle < 0) Then Hi = Middle : FHi = FMiddle Else Lo = Middle : FLo = FMiddle
                Next
                cb.ReturnDbl((Lo + Hi) / 2)
                Exit Sub
            End If
            Lo = Hi : FLo = FHi
        Next
        cb.ErrorRaiseMessage("Solve: no solution found between " & a & " and " & b)
    End Sub
End Class
