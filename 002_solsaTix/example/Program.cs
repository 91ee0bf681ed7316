// Uses the wrapper class as a caller would: a variable, a parsed expression evaluated in a loop,
// a function that calls back into this program, and an error.
using System;

class Program
{
	static uCalc uc = new uCalc();

	// Hypotenuse(a, b): reads its arguments with Arg and hands back the result with Return.
	static void Hypotenuse(IntPtr Expr)
	{
		uCalc.Callback cb = new uCalc.Callback(Expr);
		cb.Return(Math.Sqrt(cb.Arg(1) * cb.Arg(1) + cb.Arg(2) * cb.Arg(2)));
	}

	static void Main()
	{
		uc.DefineVariable("x = 5");
		Console.WriteLine("x^2 + 1 = " + uc.EvalStr("x^2 + 1"));

		uCalc.Item t = uc.DefineVariable("t");
		uCalc.ParsedExpr p = uc.Parse("t^2 - 2*t");
		for (int i = 0; i <= 4; i++)
		{
			t.SetVariableValue(i);
			Console.WriteLine("t = " + i + ": t^2 - 2*t = " + p.Evaluate());
		}
		p.Release();
		t.Release();

		uc.DefineFunction("Hypotenuse(a, b)", uc.PinAddr(Hypotenuse));
		Console.WriteLine("Hypotenuse(3, 4) * 2 = " + uc.EvalStr("Hypotenuse(3, 4) * 2"));

		Console.WriteLine("Undefined(1) = " + uc.EvalStr("Undefined(1)") + " (ErrorMessage: " + uc.ErrorMessage() + ")");
		uc.Release();
	}
}
