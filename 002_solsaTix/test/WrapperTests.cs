/*
 * Tests the uCalc wrapper: one test defines a variable, evaluates a parsed expression in a loop
 * and registers a callback, and the other checks the error text, symbol and numeric result for an
 * undefined name.
 */
using System;
using Xunit;

// The wrapper used as the example uses it, then its error path.
public class WrapperTests
{
	uCalc uc = new uCalc();

	static void Double(IntPtr Expr)
	{
		uCalc.Callback cb = new uCalc.Callback(Expr);
		cb.Return(cb.Arg(1) * 2);
	}

	[Fact]
	public void VariablesParsedExpressionsAndCallbacksWork()
	{
		uc.DefineVariable("x = 5");
		Assert.Equal("26", uc.EvalStr("x^2 + 1"));
		uCalc.Item t = uc.DefineVariable("t");
		uCalc.ParsedExpr p = uc.Parse("t * 10");
		double total = 0;
		for (int i = 1; i <= 3; i++)
		{
			t.SetVariableValue(i);
			total += p.Evaluate();
		}
		// t takes 1, 2 and 3, so the total is 10 + 20 + 30 = 60.
		Assert.Equal(60, total);
		uc.DefineFunction("Double(a)", uc.PinAddr(Double));
		// With x = 5, Double returns 10, plus 3 gives 13.
		Assert.Equal("13", uc.EvalStr("Double(x) + 3"));
	}

	[Fact]
	public void AnUndefinedNameGivesItsErrorMessage()
	{
		Assert.Equal("Undefined identifier", uc.EvalStr("Missing + 1"));
		Assert.Equal("Undefined identifier", uc.ErrorMessage());
		Assert.Equal("Missing", uc.ErrorSymbol());
		Assert.Equal(0, uc.Eval("Missing + 1"));
	}
}
