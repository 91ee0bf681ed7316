<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.btnEval = New System.Windows.Forms.Button()
        Me.cmbExpression = New System.Windows.Forms.ComboBox()
        Me.cmbDefine = New System.Windows.Forms.ComboBox()
        Me.btnDefine = New System.Windows.Forms.Button()
        Me.txtPlot = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnPlot = New System.Windows.Forms.Button()
        Me.txtSumResult = New System.Windows.Forms.TextBox()
        Me.txtSumExpression = New System.Windows.Forms.TextBox()
        Me.txtSumMax = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSummation = New System.Windows.Forms.Button()
        Me.lblElapsed = New System.Windows.Forms.Label()
        Me.chkFPU = New System.Windows.Forms.CheckedListBox()
        Me.lblFPU = New System.Windows.Forms.Label()
        Me.cmbNumericFormat = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(12, 39)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(199, 20)
        Me.txtResult.TabIndex = 1
        '
        'btnEval
        '
        Me.btnEval.Location = New System.Drawing.Point(136, 65)
        Me.btnEval.Name = "btnEval"
        Me.btnEval.Size = New System.Drawing.Size(75, 23)
        Me.btnEval.TabIndex = 2
        Me.btnEval.Text = "Evaluate"
        Me.btnEval.UseVisualStyleBackColor = True
        '
        'cmbExpression
        '
        Me.cmbExpression.FormattingEnabled = True
        Me.cmbExpression.Items.AddRange(New Object() {".5 + 10", "5*(((10+3)!-1) MOD 7)^2", "((2.5+1)*(9-5.5/2)^1.5+COS(ATAN(1)*(3+1/3)))^2", "MyArea(3,4)", "MyArea(-3,4)", "IIF(1 > 2, 1/0, 3)", "IIF(1 > 2, ""True"", ""False"")", "IIF(1 > 2, MyMsgBox(""Yes""), MyMsgBox(""No""))", "MyIIF(1 > 2, 1/0, 3)", "MyIIF(1 > 2, ""True"", ""False"")", "MyIIF(1 > 2, MyMsgBox(""Yes""), MyMsgBox(""No""))", "Solve(x^2 + 1 = 26)", "Solve(x^2 + 1 = 26, -1000, 0)", "Sum(2*x + 5, 1, 10)", """Hello "" + ""world""", """This"" > ""That""", "'This' < 'That'", "Asc(""D"")", "#hAE.B1 + #b1110.1001", "NonNativeFunc(2.5, 10.3, 6)", "MsgBox(""Please send feedback at www.mathparser.example"")", "MsgBox(""Something"", 2)", "MsgBox(""Great"",, ""New Title"")", "MyAverage(1,2,3,4,5,6)", "MyLeft(""Hello There"", 7)", "MsgBox(""First box"") ; MsgBox(""Second Box"",, ""Title"") ; 123", """Hello "" * 3"})
        Me.cmbExpression.Location = New System.Drawing.Point(12, 12)
        Me.cmbExpression.Name = "cmbExpression"
        Me.cmbExpression.Size = New System.Drawing.Size(199, 21)
        Me.cmbExpression.TabIndex = 3
        Me.cmbExpression.Text = "3+4/5-8"
        '
        'cmbDefine
        '
        Me.cmbDefine.FormattingEnabled = True
        Me.cmbDefine.Items.AddRange(New Object() {"Var: x = 123", "Var: MyString As String = ""Hello""", "Var: StringB = ""StringB is automatically defined as string because of quotes""", "Var: MyInt As Long = 123", "Const: Pi = Atan(1) * 4", "Func: f(x) = x^2", "Func: g(x, y) = x * y", "Func: Twice(x As Double) As Double = x * 2", "Func: Twice(x As String) As String = x + x", "Func: Area(x) = x ^ 2", "Func: Area(x, y) = x * y", "Func: Volume(r, h=0) = IIf(h==0, pi*r^3*4/3, pi*r^2*h/3)", "Func: Factorial(x) = IIf(x>1, x*Factorial(x-1), 1)", "Func: Fib(n) = IIf(n < 2, n, Fib(n-1) + Fib(n - 2))", "Func: Test(x As String) As String = MyMsgBox(x) ; x + x", "Func: TriangleWave(x) = (8/pi^2)*Sum((-1)^((n-1)/2)/(n^2)*Sin(n*x), 1, 100, 2, n)", "Op: Precedence(""*"") {x} ShiftLeft {y} := x * 2^y", "Op: !{x}  :=  x == 0", "Op: {x}%  :=  x / 100", "Syntax: This sentence ::= ""Something Else""", "Syntax: {'&b'}{Number:'[0-1]+'} ::= BaseConvert('{Number}', 2)", "Syntax: Reverse({first}) ::= '{first}'", "Syntax: Reverse({first}, {rest}) ::= Reverse({rest}) + ', {first}'", "Syntax: MySum({x}) ::= {x}", "Syntax: MySum({x}, {y}) ::= ({x} + MySum({y}))", "Syntax: CountArgs({x})      ::= 1", "Syntax: CountArgs({x}, {y}) ::= ~Eval(1 + CountArgs({y}))", "Syntax: Average({args}) ::= MySum({args}) / CountArgs({args})", "Syntax: {a} & {b} ::= ""{a}s and {b}s are different""", "Syntax: {a} & {a} ::= ""Two {a}s are better than one {a}""", "Macro: Plus(x) = x + x"})
        Me.cmbDefine.Location = New System.Drawing.Point(254, 12)
        Me.cmbDefine.Name = "cmbDefine"
        Me.cmbDefine.Size = New System.Drawing.Size(343, 21)
        Me.cmbDefine.TabIndex = 4
        Me.cmbDefine.Text = "Var: MyVariable = 1234.5"
        '
        'btnDefine
        '
        Me.btnDefine.Location = New System.Drawing.Point(254, 39)
        Me.btnDefine.Name = "btnDefine"
        Me.btnDefine.Size = New System.Drawing.Size(75, 23)
        Me.btnDefine.TabIndex = 5
        Me.btnDefine.Text = "Define"
        Me.btnDefine.UseVisualStyleBackColor = True
        '
        'txtPlot
        '
        Me.txtPlot.Location = New System.Drawing.Point(12, 120)
        Me.txtPlot.Name = "txtPlot"
        Me.txtPlot.Size = New System.Drawing.Size(199, 20)
        Me.txtPlot.TabIndex = 6
        Me.txtPlot.Text = "-sin(x)/2"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(12, 145)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(199, 102)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'btnPlot
        '
        Me.btnPlot.Location = New System.Drawing.Point(12, 253)
        Me.btnPlot.Name = "btnPlot"
        Me.btnPlot.Size = New System.Drawing.Size(75, 23)
        Me.btnPlot.TabIndex = 8
        Me.btnPlot.Text = "Plot"
        Me.btnPlot.UseVisualStyleBackColor = True
        '
        'txtSumResult
        '
        Me.txtSumResult.Location = New System.Drawing.Point(410, 169)
        Me.txtSumResult.Name = "txtSumResult"
        Me.txtSumResult.Size = New System.Drawing.Size(187, 20)
        Me.txtSumResult.TabIndex = 9
        '
        'txtSumExpression
        '
        Me.txtSumExpression.Location = New System.Drawing.Point(410, 143)
        Me.txtSumExpression.Name = "txtSumExpression"
        Me.txtSumExpression.Size = New System.Drawing.Size(187, 20)
        Me.txtSumExpression.TabIndex = 10
        Me.txtSumExpression.Text = "x^2+5*x-10"
        '
        'txtSumMax
        '
        Me.txtSumMax.Location = New System.Drawing.Point(516, 117)
        Me.txtSumMax.Name = "txtSumMax"
        Me.txtSumMax.Size = New System.Drawing.Size(81, 20)
        Me.txtSumMax.TabIndex = 11
        Me.txtSumMax.Text = "100000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(407, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Summation from 1 to"
        '
        'btnSummation
        '
        Me.btnSummation.Location = New System.Drawing.Point(410, 196)
        Me.btnSummation.Name = "btnSummation"
        Me.btnSummation.Size = New System.Drawing.Size(75, 23)
        Me.btnSummation.TabIndex = 13
        Me.btnSummation.Text = "Summation"
        Me.btnSummation.UseVisualStyleBackColor = True
        '
        'lblElapsed
        '
        Me.lblElapsed.AutoSize = True
        Me.lblElapsed.Location = New System.Drawing.Point(407, 234)
        Me.lblElapsed.Name = "lblElapsed"
        Me.lblElapsed.Size = New System.Drawing.Size(70, 13)
        Me.lblElapsed.TabIndex = 14
        Me.lblElapsed.Text = "Elapsed time:"
        '
        'chkFPU
        '
        Me.chkFPU.CheckOnClick = True
        Me.chkFPU.FormattingEnabled = True
        Me.chkFPU.Items.AddRange(New Object() {"Invalid op", "Division by 0", "Overflow", "Underflow", "Precision loss"})
        Me.chkFPU.Location = New System.Drawing.Point(254, 125)
        Me.chkFPU.Name = "chkFPU"
        Me.chkFPU.Size = New System.Drawing.Size(114, 79)
        Me.chkFPU.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.chkFPU, "After toggling the FPU, try things like 1/0, Sqrt(-5), etc")
        '
        'lblFPU
        '
        Me.lblFPU.AutoSize = True
        Me.lblFPU.Location = New System.Drawing.Point(251, 109)
        Me.lblFPU.Name = "lblFPU"
        Me.lblFPU.Size = New System.Drawing.Size(110, 13)
        Me.lblFPU.TabIndex = 16
        Me.lblFPU.Text = "FPU exception masks"
        '
        'cmbNumericFormat
        '
        Me.cmbNumericFormat.FormattingEnabled = True
        Me.cmbNumericFormat.Items.AddRange(New Object() {"General Number", "Currency", "Fixed", "Standard", "Percent", "Scientific", "##.##"})
        Me.cmbNumericFormat.Location = New System.Drawing.Point(12, 67)
        Me.cmbNumericFormat.Name = "cmbNumericFormat"
        Me.cmbNumericFormat.Size = New System.Drawing.Size(118, 21)
        Me.cmbNumericFormat.TabIndex = 18
        Me.cmbNumericFormat.Text = "General Number"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(610, 295)
        Me.Controls.Add(Me.cmbNumericFormat)
        Me.Controls.Add(Me.lblFPU)
        Me.Controls.Add(Me.chkFPU)
        Me.Controls.Add(Me.lblElapsed)
        Me.Controls.Add(Me.btnSummation)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSumMax)
        Me.Controls.Add(Me.txtSumExpression)
        Me.Controls.Add(Me.txtSumResult)
        Me.Controls.Add(Me.btnPlot)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtPlot)
        Me.Controls.Add(Me.btnDefine)
        Me.Controls.Add(Me.cmbDefine)
        Me.Controls.Add(Me.cmbExpression)
        Me.Controls.Add(Me.btnEval)
        Me.Controls.Add(Me.txtResult)
        Me.Name = "Form1"
        Me.Text = "uCalc Fast Math Parser VB.NET Demo"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents btnEval As System.Windows.Forms.Button
    Friend WithEvents cmbExpression As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDefine As System.Windows.Forms.ComboBox
    Friend WithEvents btnDefine As System.Windows.Forms.Button
    Friend WithEvents txtPlot As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnPlot As System.Windows.Forms.Button
    Friend WithEvents txtSumResult As System.Windows.Forms.TextBox
    Friend WithEvents txtSumExpression As System.Windows.Forms.TextBox
    Friend WithEvents txtSumMax As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSummation As System.Windows.Forms.Button
    Friend WithEvents lblElapsed As System.Windows.Forms.Label
    Friend WithEvents chkFPU As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblFPU As System.Windows.Forms.Label
    Friend WithEvents cmbNumericFormat As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
