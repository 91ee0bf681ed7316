/*
 * Wraps a native expression-evaluator DLL for .NET through P/Invoke. There are five wrapper
 * classes: uCalc and the nested ParsedExpr, Item, Callback and DataType. Each holds one raw IntPtr
 * handle, and nearly every public method passes that handle and its arguments to one cdecl export,
 * then converts the result: string pointers become managed strings through
 * Marshal.PtrToStringAnsi, and returned handles are wrapped in a new wrapper object. A uCalc
 * instance is the entry point: Parse yields ParsedExpr objects, the Define and ItemOf methods
 * yield Item objects, and Item and DataType hand out each other's wrappers. Managed uCalcDelegate
 * instances are handed to native code as function pointers, and PinAddr keeps them referenced. No
 * wrapper frees its handle by itself, and copies made with the copy constructors share the same
 * handle.
 */
using System;
using solsaTix;
using System.Runtime.InteropServices;

/// <summary>
/// Passed to ErrorResponse, where the value crosses to native code as a plain 32-bit integer, so
/// the explicit numbers must stay matched to what the DLL reads.
/// </summary>
public enum ErrorHandlerResponseEnum
{
	Resume = 0,
	RaiseError = 1,
	ReturnZero = 2,
	ExitImmediately = 3,
	ErrorCatch = 4,
	ErrorCatchExit = 5
}

/// <summary>
/// Used by DefineOperator, which defaults to GroupLeftToRight (1); the numbers cross the boundary
/// unchanged, so reordering or renumbering members changes what native code receives.
/// </summary>
public enum GroupingEnum
{
	GroupNone = 0,
	GroupLeftToRight = 1,
	GroupRightToLeft = 2,
	OptimumGrouping = 3
}

/// <summary>
/// Read back by FPEnvGetRounding and sent by FPEnvSetRounding as its integer value, so the
/// numbering must stay as declared.
/// </summary>
public enum FPEnvRoundingEnum
{
	Nearest = 0,
	Up = 1,
	Down = 2,
	Zero = 3
}

/// <summary>
/// Each member is one bit, so masks combine with |. FPEnvRaiseException and
/// FPEnvToggleExceptionMask take a single enum value, while FPEnvClearException,
/// FPEnvSetExceptionMask and FPEnvSetExceptionUnMask take an int. For example (int)(Overflow |
/// ZeroDivide) = 4 + 16 = 20.
/// </summary>
public enum FPEnvExceptionEnum
{
	Inexact = 1,
	Invalid = 2,
	Overflow = 4,
	Underflow = 8,
	ZeroDivide = 16,
	Denormal = 32
}

/// <summary>
/// Returned by DataType.Index and passed to DataTypeOfIndex. Each array member is its scalar member
/// plus 8: dtByte 0 pairs with dtByteArray 8, and dtDbl 5 with dtDblArray 13. dtError (-1) sits
/// outside the 0 to 15 range.
/// </summary>
public enum BuiltInTypesEnum
{
	dtError = -1,
	dtByte = 0,
	dtInt16 = 1,
	dtInt32 = 2,
	dtInt64 = 3,
	dtSng = 4,
	dtDbl = 5,
	dtStr = 6,
	dtPtr = 7,
	dtByteArray = 8,
	dtInt16Array = 9,
	dtInt32Array = 10,
	dtInt64Array = 11,
	dtSngArray = 12,
	dtDblArray = 13,
	dtStrArray = 14,
	dtPtrArray = 15
}

/// <summary>
/// Backed by long because the flags run past 32 bits. Every member except AnyItem is a single bit,
/// so members combine with | into the long Properties argument of HandleOf and ItemOf; for example
/// VariableItem | ConstantItem = 32 + 1 = 33. AnyItem is 0, which is the default for the unused
/// parameters of Properties.
/// </summary>
public enum ItemIsEnum : long
{
	AnyItem = 0,
	ConstantItem = 1,
	OperatorItem = 2,
	SyntaxItem = 4,
	ReplacementItem = 8,
	FunctionItem = 16,
	VariableItem = 32,
	DataTypeItem = 64,
	NamespaceItem = 128,
	ImportedNamespaceItem = 256,
	HiddenNamespaceItem = 512,
	OfflineItem = 1024,
	ZeroArgItem = 2048,
	OneArgItem = 4096,
	TwoArgItem = 8192,
	ThreeArgItem = 16384,
	FourArgItem = 32768,
	FiveArgItem = 65536,
	Accessor2dItem = 131072,
	FlushItem = 262144,
	BuiltInTypeItem = 524288,
	BinaryOpItem = 1048576,
	BreakpointItem = 2097152,
	CallbackItem = 4194304,
	ConstructorItem = 8388608,
	DestructorItem = 16777216,
	DotOpItem = 33554432,
	FixedItem = 67108864,
	OverloadedItem = 134217728,
	ReRouterItem = 268435456,
	SuppressDeclarationItem = 536870912,
	SuppressEvaluationItem = 1073741824,
	/// <summary>
	/// This value is 2^31, one more than int.MaxValue, so this member and those after it only fit
	/// because the base type is long.
	/// </summary>
	TransformItem = 2147483648,
	UnaryOpItem = 4294967296,
	VarDeclarationItem = 8589934592,
	VariadicItem = 17179869184,
	/// <summary>
	/// This value is 2^37; no member here uses 2^35 or 2^36.
	/// </summary>
	ExecItem = 137438953472
}

/// <summary>
/// There are no explicit values, so members count up from 0 in declaration order: Err_None is 0,
/// Err_BadArgument 9, Err_TooManyArgs 28 and Err_InvalidOverloadOption 42. ErrorNumber, ErrorRaise
/// and ErrorMessage exchange these as plain integers, so inserting, removing or reordering a member
/// shifts every later number relative to the native side.
/// </summary>
public enum ErrorNumberEnum
{
	Err_None,
	Err_CantFindMatch,
	Err_ExpectingLeftParen,
	Err_ExpectingRightParen,
	Err_TooManyRightParens,
	Err_ExpectingOperator,
	Err_BadlyFormedExpression,
	Err_EmptyExpression,
	Err_SomeItemsNotVariables,
	Err_BadArgument,
	Err_TooFewArguments,
	Err_NotEnoughRightParens,
	Err_ExpectingEndIf,
	Err_ExpectingEqualSign,
	Err_ItemUndefined,
	Err_OutOfRange,
	Err_CantConvertTo,
	Err_SyntaxError,
	Err_ExpectingEndFor,
	Err_ExpectingStepValue,
	Err_ExpectingParallel,
	Err_UnlicenedFeature,
	Err_ExpectingArrayDimensions,
	Err_CantOverload,
	Err_ExpectingInputVariable,
	Err_ExpectingUntil,
	Err_TooManyLoops,
	Err_ExpectingCondition,
	Err_TooManyArgs,
	Err_ExpectingProcExpression,
	Err_Temporary1,
	Err_Temporary2,
	Err_Temporary3,
	Err_Temporary4,
	Err_Temporary5,
	Err_Temporary6,
	Err_Temporary7,
	Err_Temporary8,
	Err_Temporary9,
	Err_Temporary10,
	Err_CaseInvalid,
	Err_InvalidProperty,
	Err_InvalidOverloadOption
}

/// <summary>
/// Holds one native instance in uCalcHandle and declares every extern as protected static. The
/// nested classes reach those externs through the outer type, which C# allows because nested types
/// can see the protected members of the type that encloses them. Each region of externs sits just
/// before the nested class or method group that calls it.
/// </summary>
public class uCalc
{

	/// <summary>
	/// Every DllImport in the class names this constant, so changing it retargets all entry points
	/// together. The DLL is resolved on the first extern call; with the parameterless constructor
	/// that call is CreateuCalc, so a missing DLL surfaces as DllNotFoundException during
	/// construction.
	/// </summary>
	public const string uCalcDLL = "uCalc64.dll";
	/// <summary>
	/// Passed as the first argument by every instance method of uCalc. The constructors set it,
	/// Release zeroes it and Reset replaces it. Objects from uCalc(uCalc), uCalc(IntPtr),
	/// Item.uCalc and Callback.uCalc hold a copied value with no shared ownership.
	/// </summary>
	public IntPtr uCalcHandle;
	
	#region Private Declare Functions

	/// <summary>
	/// Every import here uses cdecl and ANSI marshaling. A string argument goes across as a
	/// temporary null-terminated ANSI copy that lasts only for the call, and characters outside the
	/// current ANSI code page may be replaced. Strings coming back are declared as IntPtr and
	/// converted by the wrappers, so the marshaler never tries to free native string memory.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="Evaluate", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern double Evaluate_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="EvaluateInt32", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int EvaluateInt32_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="EvaluateStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr EvaluateStr_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="EvaluateVoid", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr EvaluateVoid_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="Execute", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void Execute_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="ReleaseExpr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReleaseExpr_(IntPtr ExprHandle);

	[DllImport(uCalcDLL, EntryPoint="Handle_Overload_ParsedExpr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Handle_Overload_ParsedExpr_(IntPtr ExprHandle);

	#endregion
	
	/// <summary>
	/// Wraps an expression handle from uCalc.Parse or Callback.ArgExpr. Evaluate, EvaluateInt32,
	/// EvaluateStr, EvaluateVoid and Execute all pass the same ExprHandle, and each calls a
	/// different export with its own return type.
	/// </summary>
	public class ParsedExpr
	{
		/// <summary>
		/// Public and writable. Until it is assigned, every method passes IntPtr.Zero to the native
		/// side.
		/// </summary>
		public IntPtr ExprHandle;

		public double Evaluate()
		{
			return uCalc.Evaluate_(this.ExprHandle);
		}

		public int EvaluateInt32()
		{
			return uCalc.EvaluateInt32_(this.ExprHandle);
		}

		public string EvaluateStr()
		{
			// Marshal.PtrToStringAnsi returns null when the export returns IntPtr.Zero. Otherwise
			// it copies bytes up to the first zero byte into a new managed string and leaves the
			// native buffer alone.
			return Marshal.PtrToStringAnsi(uCalc.EvaluateStr_(this.ExprHandle));
		}

		public IntPtr EvaluateVoid()
		{
			return uCalc.EvaluateVoid_(this.ExprHandle);
		}

		public void Execute()
		{
			uCalc.Execute_(this.ExprHandle);
		}

		public void ReleaseExpr()
		{
			uCalc.ReleaseExpr_(this.ExprHandle);
		}

		/// <summary>
		/// Returns whatever Handle_Overload_ParsedExpr gives back for this handle; reading
		/// ExprHandle directly gets the stored value without a native call.
		/// </summary>
		public IntPtr Handle()
		{
			return uCalc.Handle_Overload_ParsedExpr_(this.ExprHandle);
		}

		/// <summary>
		/// Releases through ReleaseExpr first and then zeroes the field, so later calls on this
		/// object pass IntPtr.Zero. Other ParsedExpr objects made from the same handle still hold
		/// the released value.
		/// </summary>
		public void Release()
		{
			this.ReleaseExpr();
			this.ExprHandle = IntPtr.Zero;
		}

		public ParsedExpr()
		{
			this.ExprHandle = IntPtr.Zero;
		}

		public ParsedExpr(IntPtr ExpressionHandle)
		{
			this.ExprHandle = ExpressionHandle;
		}

		/// <summary>
		/// Copies only the handle, so both objects refer to one native expression; releasing
		/// through either one does not clear the other's field.
		/// </summary>
		public ParsedExpr(ParsedExpr ParsedExprInstance)
		{
			this.ExprHandle = ParsedExprInstance.ExprHandle;
		}
	}
	#region Private Declare Functions

	[DllImport(uCalcDLL, EntryPoint="ElementCount", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ElementCount_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="DataType", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DataType_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="FunctionAddress", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr FunctionAddress_(IntPtr ItemHandle);

	/// <summary>
	/// The ItemIsEnum argument is marshaled as its 64-bit underlying type, so flags above bit 31,
	/// such as UnaryOpItem (2^32), reach native code intact.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="IsProperty", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int IsProperty_(IntPtr ItemHandle, ItemIsEnum ItemProperty);

	[DllImport(uCalcDLL, EntryPoint="Name_Overload_Item", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Name_Overload_Item_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="NextOverload", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr NextOverload_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="Precedence_Overload_Item", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int Precedence_Overload_Item_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ReleaseItem", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReleaseItem_(IntPtr ItemHandle);

	/// <summary>
	/// NewName crosses as a temporary ANSI copy, so native code can only rely on it during the
	/// call.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="Rename", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void Rename_(IntPtr ItemHandle, string NewName);

	[DllImport(uCalcDLL, EntryPoint="ReplacementText", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ReplacementText_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValue", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValue_(IntPtr ItemHandle, double Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueAny", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueAny_(IntPtr ItemHandle, string Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueByte", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueByte_(IntPtr ItemHandle, byte Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueInt16", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueInt16_(IntPtr ItemHandle, short Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueInt32", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueInt32_(IntPtr ItemHandle, int Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueInt64", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueInt64_(IntPtr ItemHandle, long Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueSng", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueSng_(IntPtr ItemHandle, float Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueDbl", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueDbl_(IntPtr ItemHandle, double Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueStr_(IntPtr ItemHandle, string Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValuePtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValuePtr_(IntPtr ItemHandle, IntPtr Value);

	[DllImport(uCalcDLL, EntryPoint="SetVariableValueByPtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetVariableValueByPtr_(IntPtr ItemHandle, IntPtr Value);

	[DllImport(uCalcDLL, EntryPoint="Text", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Text_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="uCalc_Overload_Item", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr uCalc_Overload_Item_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="Value", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern double Value_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueByte", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern byte ValueByte_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueInt16", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern short ValueInt16_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueInt32", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ValueInt32_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueInt64", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern long ValueInt64_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueSng", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern float ValueSng_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueDbl", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern double ValueDbl_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ValueStr_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValuePtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ValuePtr_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="ValueAddr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ValueAddr_(IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="Handle_Overload_Item", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Handle_Overload_Item_(IntPtr ItemHandle);

	#endregion
	
	/// <summary>
	/// Wraps a native item handle, such as those returned by the Define methods, ItemOf, the
	/// Namespace methods and SetOutput on uCalc, and by Callback.ArgObj and OpItem. Its methods
	/// name the externs through global::uCalc because Item declares a method called uCalc. Inside
	/// Item, an unqualified uCalc would bind to that method rather than to the outer type.
	/// </summary>
	public class Item
	{
		public IntPtr ItemHandle;

		public int ElementCount()
		{
			return global::uCalc.ElementCount_(this.ItemHandle);
		}

		public DataType DataType()
		{
			// Returns a new DataType wrapper on each call, so two results never compare equal by
			// reference; compare their DataTypeHandle fields instead.
			return new DataType(global::uCalc.DataType_(this.ItemHandle));
		}

		public IntPtr FunctionAddress()
		{
			return global::uCalc.FunctionAddress_(this.ItemHandle);
		}

		public bool IsProperty(ItemIsEnum ItemProperty)
		{
			// The export returns an int, and any nonzero value maps to true, so both 1 and -1 mean
			// the property is set.
			return global::uCalc.IsProperty_(this.ItemHandle, ItemProperty) != 0;
		}

		public string Name()
		{
			return Marshal.PtrToStringAnsi(global::uCalc.Name_Overload_Item_(this.ItemHandle));
		}

		/// <summary>
		/// Always returns a new Item object, even when the export returns IntPtr.Zero, so the
		/// result is never null. Any test for the end of an overload chain has to look at
		/// ItemHandle.
		/// </summary>
		public Item NextOverload()
		{
			return new Item(global::uCalc.NextOverload_(this.ItemHandle));
		}

		public int Precedence()
		{
			return global::uCalc.Precedence_Overload_Item_(this.ItemHandle);
		}

		public void ReleaseItem()
		{
			global::uCalc.ReleaseItem_(this.ItemHandle);
		}

		public void Rename(string NewName)
		{
			global::uCalc.Rename_(this.ItemHandle, NewName);
		}

		public string ReplacementText()
		{
			return Marshal.PtrToStringAnsi(global::uCalc.ReplacementText_(this.ItemHandle));
		}

		/// <summary>
		/// SetVariableValue and SetVariableValueDbl both take a double but call different exports,
		/// so picking the other one still compiles.
		/// </summary>
		public void SetVariableValue(double Value)
		{
			global::uCalc.SetVariableValue_(this.ItemHandle, Value);
		}

		public void SetVariableValueAny(string Value)
		{
			// Sends the value as ANSI text, whereas the typed setters below send the native binary
			// value.
			global::uCalc.SetVariableValueAny_(this.ItemHandle, Value);
		}

		public void SetVariableValueByte(byte Value)
		{
			global::uCalc.SetVariableValueByte_(this.ItemHandle, Value);
		}

		public void SetVariableValueInt16(short Value)
		{
			global::uCalc.SetVariableValueInt16_(this.ItemHandle, Value);
		}

		public void SetVariableValueInt32(int Value)
		{
			global::uCalc.SetVariableValueInt32_(this.ItemHandle, Value);
		}

		public void SetVariableValueInt64(long Value)
		{
			global::uCalc.SetVariableValueInt64_(this.ItemHandle, Value);
		}

		public void SetVariableValueSng(float Value)
		{
			global::uCalc.SetVariableValueSng_(this.ItemHandle, Value);
		}

		public void SetVariableValueDbl(double Value)
		{
			global::uCalc.SetVariableValueDbl_(this.ItemHandle, Value);
		}

		public void SetVariableValueStr(string Value)
		{
			global::uCalc.SetVariableValueStr_(this.ItemHandle, Value);
		}

		public void SetVariableValuePtr(IntPtr Value)
		{
			global::uCalc.SetVariableValuePtr_(this.ItemHandle, Value);
		}

		/// <summary>
		/// Has the same signature as SetVariableValuePtr but calls a different export, so swapping
		/// the two compiles silently.
		/// </summary>
		public void SetVariableValueByPtr(IntPtr Value)
		{
			global::uCalc.SetVariableValueByPtr_(this.ItemHandle, Value);
		}

		public string Text()
		{
			return Marshal.PtrToStringAnsi(global::uCalc.Text_(this.ItemHandle));
		}

		/// <summary>
		/// Builds the result with the uCalc(IntPtr) constructor, which does not call CreateuCalc.
		/// The new object adopts the returned handle and starts with its own empty delegate list,
		/// so delegates pinned on it are kept alive only by that object. Calling Release on it
		/// sends that handle to ReleaseuCalc.
		/// </summary>
		public uCalc uCalc()
		{
			return new uCalc(global::uCalc.uCalc_Overload_Item_(this.ItemHandle));
		}

		/// <summary>
		/// Value and ValueDbl both return double but call different exports, just as the setters
		/// above do.
		/// </summary>
		public double Value()
		{
			return global::uCalc.Value_(this.ItemHandle);
		}

		public byte ValueByte()
		{
			return global::uCalc.ValueByte_(this.ItemHandle);
		}

		public short ValueInt16()
		{
			return global::uCalc.ValueInt16_(this.ItemHandle);
		}

		public int ValueInt32()
		{
			return global::uCalc.ValueInt32_(this.ItemHandle);
		}

		public long ValueInt64()
		{
			return global::uCalc.ValueInt64_(this.ItemHandle);
		}

		public float ValueSng()
		{
			return global::uCalc.ValueSng_(this.ItemHandle);
		}

		public double ValueDbl()
		{
			return global::uCalc.ValueDbl_(this.ItemHandle);
		}

		public string ValueStr()
		{
			return Marshal.PtrToStringAnsi(global::uCalc.ValueStr_(this.ItemHandle));
		}

		public IntPtr ValuePtr()
		{
			return global::uCalc.ValuePtr_(this.ItemHandle);
		}

		public IntPtr ValueAddr()
		{
			return global::uCalc.ValueAddr_(this.ItemHandle);
		}

		/// <summary>
		/// Returns whatever Handle_Overload_Item yields; the ItemHandle field gives the stored
		/// value without a native call.
		/// </summary>
		public IntPtr Handle()
		{
			return global::uCalc.Handle_Overload_Item_(this.ItemHandle);
		}

		/// <summary>
		/// Releases natively and then zeroes only this object's field; Items built from the same
		/// handle with the copy constructor, or handed out again by other methods, keep the old
		/// value.
		/// </summary>
		public void Release()
		{
			this.ReleaseItem();
			this.ItemHandle = IntPtr.Zero;
		}

		public Item()
		{
			this.ItemHandle = IntPtr.Zero;
		}

		public Item(IntPtr PassedItemHandle)
		{
			this.ItemHandle = PassedItemHandle;
		}

		/// <summary>
		/// Copies only the handle, so both Items refer to one native item and releasing through one
		/// leaves the other's field unchanged.
		/// </summary>
		public Item(Item ItemHandleInstance)
		{
			this.ItemHandle = ItemHandleInstance.ItemHandle;
		}

	}

	#region Private Declare Functions

	[DllImport(uCalcDLL, EntryPoint="Arg", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern double Arg_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgCount", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ArgCount_(IntPtr ExprPartHandle);

	[DllImport(uCalcDLL, EntryPoint="ArgObj", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ArgObj_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgAddr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ArgAddr_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgExpr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ArgExpr_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgInt32", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ArgInt32_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgInt64", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern long ArgInt64_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgPtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ArgPtr_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="ArgStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ArgStr_(IntPtr ExprPartHandle, int Index);

	[DllImport(uCalcDLL, EntryPoint="Return", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void Return_(IntPtr ExprPartHandle, double Value);

	[DllImport(uCalcDLL, EntryPoint="ReturnInt32", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReturnInt32_(IntPtr ExprPartHandle, int Value);

	[DllImport(uCalcDLL, EntryPoint="ReturnInt64", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReturnInt64_(IntPtr ExprPartHandle, long Value);

	[DllImport(uCalcDLL, EntryPoint="ReturnPtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReturnPtr_(IntPtr ExprPartHandle, IntPtr Value);

	[DllImport(uCalcDLL, EntryPoint="ReturnStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReturnStr_(IntPtr ExprPartHandle, string Value);

	[DllImport(uCalcDLL, EntryPoint="ErrorRaise", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ErrorRaise_(IntPtr ExprPartHandle, ErrorNumberEnum ErrNumber);

	[DllImport(uCalcDLL, EntryPoint="ErrorRaiseMessage", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ErrorRaiseMessage_(IntPtr ExprPartHandle, string ErrMessage);

	[DllImport(uCalcDLL, EntryPoint="uCalc_Overload_Callback", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr uCalc_Overload_Callback_(IntPtr ExprPartHandle);

	[DllImport(uCalcDLL, EntryPoint="Handle_Overload_Callback", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Handle_Overload_Callback_(IntPtr ExprPartHandle);

	[DllImport(uCalcDLL, EntryPoint="OpItem", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr OpItem_(IntPtr ExprPartHandle);

	#endregion
	

	/// <summary>
	/// Wraps an expression-part handle. The Arg methods read arguments by Index, the Return methods
	/// set a result, and ErrorRaise and ErrorRaiseMessage report an error, all through the same
	/// ExprPartHandle. Like Item, it names the externs through global::uCalc because it declares
	/// its own uCalc method. It has no Release method.
	/// </summary>
	public class Callback
	{
		public IntPtr ExprPartHandle;

		/// <summary>
		/// Index goes straight to native code with no check against ArgCount; which indices are
		/// valid, and the base they count from, are decided there.
		/// </summary>
		public double Arg(int Index)
		{
			return global::uCalc.Arg_(this.ExprPartHandle, Index);
		}

		public int ArgCount()
		{
			return global::uCalc.ArgCount_(this.ExprPartHandle);
		}

		/// <summary>
		/// Returns a new Item built from the returned handle; ArgExpr below does the same with a
		/// ParsedExpr, so each call yields a fresh wrapper.
		/// </summary>
		public Item ArgObj(int Index)
		{
			return new Item(global::uCalc.ArgObj_(this.ExprPartHandle, Index));
		}

		public IntPtr ArgAddr(int Index)
		{
			return global::uCalc.ArgAddr_(this.ExprPartHandle, Index);
		}

		public ParsedExpr ArgExpr(int Index)
		{
			return new ParsedExpr(global::uCalc.ArgExpr_(this.ExprPartHandle, Index));
		}

		public int ArgInt32(int Index)
		{
			return global::uCalc.ArgInt32_(this.ExprPartHandle, Index);
		}

		public long ArgInt64(int Index)
		{
			return global::uCalc.ArgInt64_(this.ExprPartHandle, Index);
		}

		public IntPtr ArgPtr(int Index)
		{
			return global::uCalc.ArgPtr_(this.ExprPartHandle, Index);
		}

		public string ArgStr(int Index)
		{
			// Yields null if the export returns IntPtr.Zero, otherwise a managed copy of the ANSI
			// text.
			return Marshal.PtrToStringAnsi(global::uCalc.ArgStr_(this.ExprPartHandle, Index));
		}

		public void Return(double Value)
		{
			global::uCalc.Return_(this.ExprPartHandle, Value);
		}

		public void ReturnInt32(int Value)
		{
			global::uCalc.ReturnInt32_(this.ExprPartHandle, Value);
		}

		public void ReturnInt64(long Value)
		{
			global::uCalc.ReturnInt64_(this.ExprPartHandle, Value);
		}

		public void ReturnPtr(IntPtr Value)
		{
			global::uCalc.ReturnPtr_(this.ExprPartHandle, Value);
		}

		/// <summary>
		/// Value crosses as a temporary ANSI copy made for this call only.
		/// </summary>
		public void ReturnStr(string Value)
		{
			global::uCalc.ReturnStr_(this.ExprPartHandle, Value);
		}

		/// <summary>
		/// The enum crosses as its ordinal, so Err_BadArgument arrives as 9; the export's int
		/// result is returned unchanged.
		/// </summary>
		public int ErrorRaise(ErrorNumberEnum ErrNumber)
		{
			return global::uCalc.ErrorRaise_(this.ExprPartHandle, ErrNumber);
		}

		public int ErrorRaiseMessage(string ErrMessage)
		{
			return global::uCalc.ErrorRaiseMessage_(this.ExprPartHandle, ErrMessage);
		}

		/// <summary>
		/// Like Item.uCalc, this goes through the uCalc(IntPtr) constructor, so no native instance
		/// is created and the returned object has its own empty delegate list.
		/// </summary>
		public uCalc uCalc()
		{
			return new uCalc(global::uCalc.uCalc_Overload_Callback_(this.ExprPartHandle));
		}

		/// <summary>
		/// Returns the value from Handle_Overload_Callback; the ExprPartHandle field gives the
		/// stored value directly.
		/// </summary>
		public IntPtr Handle()
		{
			return global::uCalc.Handle_Overload_Callback_(this.ExprPartHandle);
		}

		public Item OpItem()
		{
			return new Item(global::uCalc.OpItem_(this.ExprPartHandle));
		}

		public Callback()
		{
			this.ExprPartHandle = IntPtr.Zero;
		}

		public Callback(IntPtr ExpressionHandle)
		{
			this.ExprPartHandle = ExpressionHandle;
		}

		public Callback(Callback ExprInstance)
		{
			this.ExprPartHandle = ExprInstance.ExprPartHandle;
		}
	}

	#region Private Declare Functions

	[DllImport(uCalcDLL, EntryPoint="AllocArray", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr AllocArray_(IntPtr DataTypeHandle, int ArraySize);

	[DllImport(uCalcDLL, EntryPoint="AllocByPtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr AllocByPtr_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="AllocScalar", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr AllocScalar_(IntPtr DataTypeHandle, string Value);

	[DllImport(uCalcDLL, EntryPoint="ByteSize", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ByteSize_(IntPtr DataTypeHandle);

	[DllImport(uCalcDLL, EntryPoint="Index", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern BuiltInTypesEnum Index_(IntPtr DataTypeHandle);

	[DllImport(uCalcDLL, EntryPoint="Item_Overload_DataType", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Item_Overload_DataType_(IntPtr DataTypeHandle);

	[DllImport(uCalcDLL, EntryPoint="Name_Overload_DataType", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Name_Overload_DataType_(IntPtr DataTypeHandle);

	[DllImport(uCalcDLL, EntryPoint="ReleaseArray", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReleaseArray_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="ReleaseScalar", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReleaseScalar_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="ResetArray", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ResetArray_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="ResetScalar", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ResetScalar_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="SetArray", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetArray_(IntPtr DataTypeHandle, IntPtr Destination, IntPtr Source, int Index);

	[DllImport(uCalcDLL, EntryPoint="SetScalar", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void SetScalar_(IntPtr DataTypeHandle, IntPtr Destination, IntPtr Source);

	[DllImport(uCalcDLL, EntryPoint="Swap", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void Swap_(IntPtr DataTypeHandle, IntPtr ValuePtrA, IntPtr ValuePtrB);

	[DllImport(uCalcDLL, EntryPoint="ToString_Overload_DataType_ByPtr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ToString_Overload_DataType_ByPtr_(IntPtr DataTypeHandle, IntPtr ValuePtr);

	[DllImport(uCalcDLL, EntryPoint="ToString_Overload_DataType_ByStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ToString_Overload_DataType_ByStr_(IntPtr DataTypeHandle, string Value);

	[DllImport(uCalcDLL, EntryPoint="Handle_Overload_DataType", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Handle_Overload_DataType_(IntPtr DataTypeHandle);

	#endregion
	

	/// <summary>
	/// Wraps a type handle from Item.DataType or uCalc.DataTypeOfIndex. It allocates, sets, swaps,
	/// resets, releases and formats values through raw value pointers that the caller keeps. Unlike
	/// Item and Callback it has no method named uCalc, so plain uCalc.X calls reach the outer class
	/// here. By name, AllocArray pairs with ResetArray and ReleaseArray, and AllocScalar with
	/// ResetScalar and ReleaseScalar; nothing tracks which allocator produced a given pointer.
	/// </summary>
	public class DataType
	{
		public IntPtr DataTypeHandle;

		public IntPtr AllocArray(int ArraySize)
		{
			// Returns a raw pointer, not a wrapper; the caller keeps it and passes it back to
			// SetArray, ResetArray or ReleaseArray.
			return uCalc.AllocArray_(this.DataTypeHandle, ArraySize);
		}

		public IntPtr AllocByPtr(IntPtr ValuePtr)
		{
			return uCalc.AllocByPtr_(this.DataTypeHandle, ValuePtr);
		}

		/// <summary>
		/// Leaving out Value passes an empty string, not null, to AllocScalar.
		/// </summary>
		public IntPtr AllocScalar(string Value="")
		{
			return uCalc.AllocScalar_(this.DataTypeHandle, Value);
		}

		public int ByteSize()
		{
			return uCalc.ByteSize_(this.DataTypeHandle);
		}

		public BuiltInTypesEnum Index()
		{
			return uCalc.Index_(this.DataTypeHandle);
		}

		public Item Item()
		{
			return new Item(uCalc.Item_Overload_DataType_(this.DataTypeHandle));
		}

		public string Name()
		{
			return Marshal.PtrToStringAnsi(uCalc.Name_Overload_DataType_(this.DataTypeHandle));
		}

		public void ReleaseArray(IntPtr ValuePtr)
		{
			uCalc.ReleaseArray_(this.DataTypeHandle, ValuePtr);
		}

		public void ReleaseScalar(IntPtr ValuePtr)
		{
			uCalc.ReleaseScalar_(this.DataTypeHandle, ValuePtr);
		}

		public void ResetArray(IntPtr ValuePtr)
		{
			uCalc.ResetArray_(this.DataTypeHandle, ValuePtr);
		}

		public void ResetScalar(IntPtr ValuePtr)
		{
			uCalc.ResetScalar_(this.DataTypeHandle, ValuePtr);
		}

		/// <summary>
		/// Destination, Source and Index go through unchecked; Destination and Source are raw value
		/// pointers such as those from the Alloc methods.
		/// </summary>
		public void SetArray(IntPtr Destination, IntPtr Source, int Index)
		{
			uCalc.SetArray_(this.DataTypeHandle, Destination, Source, Index);
		}

		public void SetScalar(IntPtr Destination, IntPtr Source)
		{
			uCalc.SetScalar_(this.DataTypeHandle, Destination, Source);
		}

		/// <summary>
		/// Both pointers go through as given; passing the same pointer twice is left to native
		/// code.
		/// </summary>
		public void Swap(IntPtr ValuePtrA, IntPtr ValuePtrB)
		{
			uCalc.Swap_(this.DataTypeHandle, ValuePtrA, ValuePtrB);
		}

		/// <summary>
		/// These are new overloads that take a parameter, so the parameterless ToString still comes
		/// from object and returns the managed type name rather than native text.
		/// </summary>
		public string ToString(IntPtr ValuePtr)
		{
			return Marshal.PtrToStringAnsi(uCalc.ToString_Overload_DataType_ByPtr_(this.DataTypeHandle, ValuePtr));
		}

		public string ToString(string Value)
		{
			return Marshal.PtrToStringAnsi(uCalc.ToString_Overload_DataType_ByStr_(this.DataTypeHandle, Value));
		}

		public IntPtr Handle()
		{
			return uCalc.Handle_Overload_DataType_(this.DataTypeHandle);
		}

		public DataType()
		{
			this.DataTypeHandle = IntPtr.Zero;
		}

		public DataType(IntPtr PassedDataTypeHandle)
		{
			this.DataTypeHandle = PassedDataTypeHandle;
		}

		public DataType(DataType DataTypeHandleInstance)
		{
			this.DataTypeHandle = DataTypeHandleInstance.DataTypeHandle;
		}

	}

	#region Private Declare Functions

	/// <summary>
	/// The delegate parameter is turned into a native function pointer when the call is made; the
	/// same happens for DefineFunction_, DefineOperator_ and SetOutput_Overload_uCalc_Callback_.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="AddErrorHandler", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr AddErrorHandler_(IntPtr uCalcHandle, uCalcDelegate ErrorHandlerAddress, int Position);

	[DllImport(uCalcDLL, EntryPoint="CreateuCalc", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr CreateuCalc_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="DataTypeOfIndex", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DataTypeOfIndex_(IntPtr uCalcHandle, BuiltInTypesEnum Index);

	[DllImport(uCalcDLL, EntryPoint="Define", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Define_(IntPtr uCalcHandle, string Expression, IntPtr Address, IntPtr ExistingItem);

	[DllImport(uCalcDLL, EntryPoint="DefineConstant", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineConstant_(IntPtr uCalcHandle, string Definition, IntPtr VariableAddress);

	[DllImport(uCalcDLL, EntryPoint="DefineDataType", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineDataType_(IntPtr uCalcHandle, int TypeSize, IntPtr AllocArrayValue, IntPtr AllocScalar, IntPtr AllocScalarByPtr, IntPtr DeleteArray, IntPtr DeleteScalar, IntPtr ResetScalar, IntPtr ResetArray, IntPtr SetValueArray, IntPtr SetValueScalar, IntPtr SwapValues, IntPtr ToString);

	[DllImport(uCalcDLL, EntryPoint="DefineFunction", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineFunction_(IntPtr uCalcHandle, string Definition, uCalcDelegate FunctionAddress);

	[DllImport(uCalcDLL, EntryPoint="DefineOperator", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineOperator_(IntPtr uCalcHandle, string Definition, int iPrecedence, GroupingEnum Grouping, uCalcDelegate FunctionAddress);

	[DllImport(uCalcDLL, EntryPoint="DefineSyntax", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineSyntax_(IntPtr uCalcHandle, string Definition);

	[DllImport(uCalcDLL, EntryPoint="DefineTransform", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineTransform_(IntPtr uCalcHandle, string FromExpr, string ToExpr, IntPtr ItemHandle);

	[DllImport(uCalcDLL, EntryPoint="DefineVariable", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr DefineVariable_(IntPtr uCalcHandle, string Definition, IntPtr VariableAddress);

	[DllImport(uCalcDLL, EntryPoint="ErrorExpression", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ErrorExpression_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="ErrorLocation", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int ErrorLocation_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="ErrorMessage", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ErrorMessage_(IntPtr uCalcHandle, ErrorNumberEnum Index);

	[DllImport(uCalcDLL, EntryPoint="ErrorNumber", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern ErrorNumberEnum ErrorNumber_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="ErrorResponse", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ErrorResponse_(IntPtr uCalcHandle, ErrorHandlerResponseEnum Response);

	[DllImport(uCalcDLL, EntryPoint="ErrorSymbol", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ErrorSymbol_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="ErrorSetExpression", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ErrorSetExpression_(IntPtr uCalcHandle, string Expression);

	[DllImport(uCalcDLL, EntryPoint="Eval", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern double Eval_(IntPtr uCalcHandle, string Expression);

	[DllImport(uCalcDLL, EntryPoint="EvalStr", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr EvalStr_(IntPtr uCalcHandle, string Expression);

	[DllImport(uCalcDLL, EntryPoint="Expand", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Expand_(IntPtr uCalcHandle, string Expression);

	[DllImport(uCalcDLL, EntryPoint="ExpandSteps", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ExpandSteps_(IntPtr uCalcHandle, string Expression, string Separator);

	[DllImport(uCalcDLL, EntryPoint="FPEnvClearException", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int FPEnvClearException_(IntPtr uCalcHandle, int Exceptions);

	[DllImport(uCalcDLL, EntryPoint="FPEnvGetExceptionMask", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int FPEnvGetExceptionMask_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="FPEnvRaiseException", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int FPEnvRaiseException_(IntPtr uCalcHandle, FPEnvExceptionEnum Exception);

	[DllImport(uCalcDLL, EntryPoint="FPEnvGetRounding", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern FPEnvRoundingEnum FPEnvGetRounding_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="FPEnvSetExceptionMask", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void FPEnvSetExceptionMask_(IntPtr uCalcHandle, int Exceptions);

	[DllImport(uCalcDLL, EntryPoint="FPEnvSetExceptionUnMask", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void FPEnvSetExceptionUnMask_(IntPtr uCalcHandle, int Exceptions);

	[DllImport(uCalcDLL, EntryPoint="FPEnvSetRounding", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int FPEnvSetRounding_(IntPtr uCalcHandle, FPEnvRoundingEnum Direction);

	[DllImport(uCalcDLL, EntryPoint="FPEnvToggleExceptionMask", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void FPEnvToggleExceptionMask_(IntPtr uCalcHandle, FPEnvExceptionEnum Exception);

	/// <summary>
	/// Properties is a long, so ItemIsEnum flags or the result of Properties() fit directly. The
	/// bool is sent with default P/Invoke bool marshaling, as a 4-byte Win32 BOOL.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="HandleOf", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr HandleOf_(IntPtr uCalcHandle, string ItemName, long Properties, bool SkipExpansion);

	[DllImport(uCalcDLL, EntryPoint="ItemOf", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ItemOf_(IntPtr uCalcHandle, string ItemName, long Properties, bool SkipExpansion);

	[DllImport(uCalcDLL, EntryPoint="ItemOfProperty", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ItemOfProperty_(IntPtr uCalcHandle, ItemIsEnum Property_, int nth, string DataTypeName);

	[DllImport(uCalcDLL, EntryPoint="License", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int License_(IntPtr uCalcHandle, LicenseTypeEnum LicenseType, int L1, int L2, int L3, int L4, int L5);

	[DllImport(uCalcDLL, EntryPoint="NamespaceChild", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr NamespaceChild_(IntPtr uCalcHandle, int nth);

	[DllImport(uCalcDLL, EntryPoint="NamespaceChildCount", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int NamespaceChildCount_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="NamespaceParent", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr NamespaceParent_(IntPtr uCalcHandle, int Level);

	[DllImport(uCalcDLL, EntryPoint="NamespaceSymbol", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr NamespaceSymbol_(IntPtr uCalcHandle, int nth);

	[DllImport(uCalcDLL, EntryPoint="NamespaceSymbolCount", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int NamespaceSymbolCount_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="Parse", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Parse_(IntPtr uCalcHandle, string Expression, string DataType);

	[DllImport(uCalcDLL, EntryPoint="Precedence_Overload_uCalc", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern int Precedence_Overload_uCalc_(IntPtr uCalcHandle, string Operator1, string Operator2);

	/// <summary>
	/// All four flags are sent as 64-bit values and a long comes back, so the result can go
	/// straight into the Properties parameter of HandleOf or ItemOf.
	/// </summary>
	[DllImport(uCalcDLL, EntryPoint="Properties", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern long Properties_(IntPtr uCalcHandle, ItemIsEnum p1, ItemIsEnum p2, ItemIsEnum p3, ItemIsEnum p4);

	[DllImport(uCalcDLL, EntryPoint="ReleaseuCalc", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ReleaseuCalc_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="ResetOutput", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern void ResetOutput_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="Default", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Default_(IntPtr uCalcHandle);

	[DllImport(uCalcDLL, EntryPoint="SetOutput_Overload_uCalc_Callback", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr SetOutput_Overload_uCalc_Callback_(IntPtr uCalcHandle, uCalcDelegate FunctionAddress, string Properties);

	[DllImport(uCalcDLL, EntryPoint="SetOutput_Overload_uCalc_NoCallback", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr SetOutput_Overload_uCalc_NoCallback_(IntPtr uCalcHandle, string Definition);

	[DllImport(uCalcDLL, EntryPoint="ValueAt", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr ValueAt_(IntPtr uCalcHandle, IntPtr ValuePtr, string DataType);

	[DllImport(uCalcDLL, EntryPoint="Handle_Overload_uCalc", CharSet=CharSet.Ansi, CallingConvention=CallingConvention.Cdecl)]
	protected static extern IntPtr Handle_Overload_uCalc_(IntPtr uCalcHandle);

	#endregion
	
	/// <summary>
	/// ErrorHandlerAddress is only referenced for the length of this call; afterwards it stays
	/// reachable only if the caller holds it, for instance in the list behind PinAddr. Position
	/// defaults to 0.
	/// </summary>
	public Item AddErrorHandler(uCalcDelegate ErrorHandlerAddress, int Position=0)
	{
		return new Item(AddErrorHandler_(this.uCalcHandle, ErrorHandlerAddress, Position));
	}

	/// <summary>
	/// Passes the current uCalcHandle and returns the new handle without storing it. The two
	/// creating constructors and Reset zero uCalcHandle first and then assign the result, so on
	/// those paths the export receives IntPtr.Zero. A direct call leaves uCalcHandle unchanged.
	/// </summary>
	public IntPtr CreateuCalc()
	{
		return uCalc.CreateuCalc_(this.uCalcHandle);
	}

	public DataType DataTypeOfIndex(BuiltInTypesEnum Index)
	{
		return new DataType(DataTypeOfIndex_(this.uCalcHandle, Index));
	}

	/// <summary>
	/// Address and ExistingItem default to IntPtr.Zero. An existing Item's ItemHandle field
	/// supplies its raw value, whereas Item.Handle() makes another native call.
	/// </summary>
	public Item Define(string Expression, IntPtr Address=default(IntPtr), IntPtr ExistingItem=default(IntPtr))
	{
		return new Item(Define_(this.uCalcHandle, Expression, Address, ExistingItem));
	}

	public Item DefineConstant(string Definition, IntPtr VariableAddress=default(IntPtr))
	{
		return new Item(DefineConstant_(this.uCalcHandle, Definition, VariableAddress));
	}

	/// <summary>
	/// TypeSize plus eleven raw function pointers go through in declared order. All of them are
	/// IntPtr, so swapping two compiles silently. The order is not symmetric: DeleteArray comes
	/// before DeleteScalar, but ResetScalar comes before ResetArray. Because these are raw IntPtrs
	/// rather than delegates, the marshaler keeps nothing alive behind them.
	/// </summary>
	public Item DefineDataType(int TypeSize, IntPtr AllocArrayValue, IntPtr AllocScalar, IntPtr AllocScalarByPtr, IntPtr DeleteArray, IntPtr DeleteScalar, IntPtr ResetScalar, IntPtr ResetArray, IntPtr SetValueArray, IntPtr SetValueScalar, IntPtr SwapValues, IntPtr ToString)
	{
		return new Item(DefineDataType_(this.uCalcHandle, TypeSize, AllocArrayValue, AllocScalar, AllocScalarByPtr, DeleteArray, DeleteScalar, ResetScalar, ResetArray, SetValueArray, SetValueScalar, SwapValues, ToString));
	}

	/// <summary>
	/// Omitting FunctionAddress sends a null function pointer. A non-null delegate is converted at
	/// call time and has to stay reachable for as long as native code may call it.
	/// </summary>
	public Item DefineFunction(string Definition, uCalcDelegate FunctionAddress=null)
	{
		return new Item(DefineFunction_(this.uCalcHandle, Definition, FunctionAddress));
	}

	/// <summary>
	/// iPrecedence is required. Grouping defaults to GroupLeftToRight (1), and FunctionAddress
	/// defaults to null, which crosses as a null function pointer.
	/// </summary>
	public Item DefineOperator(string Definition, int iPrecedence, GroupingEnum Grouping=GroupingEnum.GroupLeftToRight, uCalcDelegate FunctionAddress=null)
	{
		return new Item(DefineOperator_(this.uCalcHandle, Definition, iPrecedence, Grouping, FunctionAddress));
	}

	public Item DefineSyntax(string Definition)
	{
		return new Item(DefineSyntax_(this.uCalcHandle, Definition));
	}

	public Item DefineTransform(string FromExpr, string ToExpr, IntPtr ItemHandle=default(IntPtr))
	{
		return new Item(DefineTransform_(this.uCalcHandle, FromExpr, ToExpr, ItemHandle));
	}

	public Item DefineVariable(string Definition, IntPtr VariableAddress=default(IntPtr))
	{
		return new Item(DefineVariable_(this.uCalcHandle, Definition, VariableAddress));
	}

	public string ErrorExpression()
	{
		return Marshal.PtrToStringAnsi(ErrorExpression_(this.uCalcHandle));
	}

	public int ErrorLocation()
	{
		return ErrorLocation_(this.uCalcHandle);
	}

	/// <summary>
	/// Index defaults to Err_None, which crosses as 0. Any ErrorNumberEnum, such as the one from
	/// ErrorNumber(), can be passed.
	/// </summary>
	public string ErrorMessage(ErrorNumberEnum Index=ErrorNumberEnum.Err_None)
	{
		return Marshal.PtrToStringAnsi(ErrorMessage_(this.uCalcHandle, Index));
	}

	public ErrorNumberEnum ErrorNumber()
	{
		return ErrorNumber_(this.uCalcHandle);
	}

	public void ErrorResponse(ErrorHandlerResponseEnum Response)
	{
		ErrorResponse_(this.uCalcHandle, Response);
	}

	public string ErrorSymbol()
	{
		return Marshal.PtrToStringAnsi(ErrorSymbol_(this.uCalcHandle));
	}

	public void ErrorSetExpression(string Expression)
	{
		ErrorSetExpression_(this.uCalcHandle, Expression);
	}

	/// <summary>
	/// Evaluates the expression text in one call. Parse followed by ParsedExpr.Evaluate splits this
	/// into a handle that can be evaluated any number of times.
	/// </summary>
	public double Eval(string Expression)
	{
		return Eval_(this.uCalcHandle, Expression);
	}

	public string EvalStr(string Expression)
	{
		return Marshal.PtrToStringAnsi(EvalStr_(this.uCalcHandle, Expression));
	}

	public string Expand(string Expression)
	{
		return Marshal.PtrToStringAnsi(Expand_(this.uCalcHandle, Expression));
	}

	public string ExpandSteps(string Expression, string Separator="")
	{
		return Marshal.PtrToStringAnsi(ExpandSteps_(this.uCalcHandle, Expression, Separator));
	}

	/// <summary>
	/// Exceptions is an int mask built from FPEnvExceptionEnum bits and defaults to 0; the export's
	/// int result is returned as-is.
	/// </summary>
	public int FPEnvClearException(int Exceptions=0)
	{
		return FPEnvClearException_(this.uCalcHandle, Exceptions);
	}

	public int FPEnvGetExceptionMask()
	{
		return FPEnvGetExceptionMask_(this.uCalcHandle);
	}

	/// <summary>
	/// Defaults to Invalid (2); the enum crosses as its integer value.
	/// </summary>
	public int FPEnvRaiseException(FPEnvExceptionEnum Exception=FPEnvExceptionEnum.Invalid)
	{
		return FPEnvRaiseException_(this.uCalcHandle, Exception);
	}

	public FPEnvRoundingEnum FPEnvGetRounding()
	{
		return FPEnvGetRounding_(this.uCalcHandle);
	}

	/// <summary>
	/// Takes an int mask, so flags need a cast; for example (int)FPEnvExceptionEnum.Underflow |
	/// (int)FPEnvExceptionEnum.Denormal = 8 + 32 = 40. FPEnvSetExceptionUnMask below takes the same
	/// form.
	/// </summary>
	public void FPEnvSetExceptionMask(int Exceptions)
	{
		FPEnvSetExceptionMask_(this.uCalcHandle, Exceptions);
	}

	public void FPEnvSetExceptionUnMask(int Exceptions)
	{
		FPEnvSetExceptionUnMask_(this.uCalcHandle, Exceptions);
	}

	public int FPEnvSetRounding(FPEnvRoundingEnum Direction)
	{
		return FPEnvSetRounding_(this.uCalcHandle, Direction);
	}

	/// <summary>
	/// Takes a single enum value, unlike the mask setters above, which take an int.
	/// </summary>
	public void FPEnvToggleExceptionMask(FPEnvExceptionEnum Exception)
	{
		FPEnvToggleExceptionMask_(this.uCalcHandle, Exception);
	}

	/// <summary>
	/// Takes the same arguments as ItemOf but returns the raw IntPtr instead of wrapping it in an
	/// Item. A single flag needs a cast, such as (long)ItemIsEnum.FunctionItem = 16.
	/// </summary>
	public IntPtr HandleOf(string ItemName, long Properties=0, bool SkipExpansion=false)
	{
		return HandleOf_(this.uCalcHandle, ItemName, Properties, SkipExpansion);
	}

	public Item ItemOf(string ItemName, long Properties=0, bool SkipExpansion=false)
	{
		return new Item(ItemOf_(this.uCalcHandle, ItemName, Properties, SkipExpansion));
	}

	/// <summary>
	/// Property_ is one ItemIsEnum, sent as 64 bits. nth goes through unchecked, and DataTypeName
	/// defaults to an empty string.
	/// </summary>
	public Item ItemOfProperty(ItemIsEnum Property_, int nth, string DataTypeName="")
	{
		return new Item(ItemOfProperty_(this.uCalcHandle, Property_, nth, DataTypeName));
	}

	/// <summary>
	/// Sends the current uCalcHandle; when the licensing constructor calls it, that value is still
	/// IntPtr.Zero.
	/// </summary>
	public int License(LicenseTypeEnum LicenseType, int L1=0, int L2=0, int L3=0, int L4=0, int L5=0)
	{
		return License_(this.uCalcHandle, LicenseType, L1, L2, L3, L4, L5);
	}

	public Item NamespaceChild(int nth=0)
	{
		return new Item(NamespaceChild_(this.uCalcHandle, nth));
	}

	public int NamespaceChildCount()
	{
		return NamespaceChildCount_(this.uCalcHandle);
	}

	public Item NamespaceParent(int Level=0)
	{
		return new Item(NamespaceParent_(this.uCalcHandle, Level));
	}

	public Item NamespaceSymbol(int nth)
	{
		return new Item(NamespaceSymbol_(this.uCalcHandle, nth));
	}

	public int NamespaceSymbolCount()
	{
		return NamespaceSymbolCount_(this.uCalcHandle);
	}

	/// <summary>
	/// Returns a new ParsedExpr around the returned handle. That wrapper frees nothing by itself,
	/// and its Release zeroes its own field after the native release.
	/// </summary>
	public ParsedExpr Parse(string Expression, string DataType="")
	{
		return new ParsedExpr(Parse_(this.uCalcHandle, Expression, DataType));
	}

	public int Precedence(string Operator1, string Operator2="")
	{
		return Precedence_Overload_uCalc_(this.uCalcHandle, Operator1, Operator2);
	}

	/// <summary>
	/// p2 to p4 default to AnyItem (0), so a call with one flag sends that flag followed by three
	/// zeros.
	/// </summary>
	public long Properties(ItemIsEnum p1, ItemIsEnum p2=ItemIsEnum.AnyItem, ItemIsEnum p3=ItemIsEnum.AnyItem, ItemIsEnum p4=ItemIsEnum.AnyItem)
	{
		return Properties_(this.uCalcHandle, p1, p2, p3, p4);
	}

	/// <summary>
	/// Sends the handle to the native release but leaves uCalcHandle holding it; Release below also
	/// zeroes the field.
	/// </summary>
	public void ReleaseuCalc()
	{
		uCalc.ReleaseuCalc_(this.uCalcHandle);
	}

	public void ResetOutput()
	{
		ResetOutput_(this.uCalcHandle);
	}

	public Item Default()
	{
		return new Item(Default_(this.uCalcHandle));
	}

	/// <summary>
	/// Sends the delegate as a function pointer along with the Properties text; the other SetOutput
	/// overload takes only a definition string. Both results are wrapped as Items.
	/// </summary>
	public Item SetOutput(uCalcDelegate FunctionAddress, string Properties)
	{
		return new Item(SetOutput_Overload_uCalc_Callback_(this.uCalcHandle, FunctionAddress, Properties));
	}

	public Item SetOutput(string Definition)
	{
		return new Item(SetOutput_Overload_uCalc_NoCallback_(this.uCalcHandle, Definition));
	}

	/// <summary>
	/// DataType here is a type name string, not a DataType wrapper; the text result becomes null if
	/// the export returns IntPtr.Zero.
	/// </summary>
	public string ValueAt(IntPtr ValuePtr, string DataType)
	{
		return Marshal.PtrToStringAnsi(ValueAt_(this.uCalcHandle, ValuePtr, DataType));
	}

	public IntPtr Handle()
	{
		return Handle_Overload_uCalc_(this.uCalcHandle);
	}

	/// <summary>
	/// Releases the native instance first and then zeroes the field. The Addresses list is left
	/// intact, so delegates pinned earlier stay referenced for as long as this object lives.
	/// </summary>
	public void Release()
	{
		this.ReleaseuCalc();
		this.uCalcHandle = IntPtr.Zero;
	}

	/// <summary>
	/// Releases the current native instance, zeroes the field and creates a new one, so CreateuCalc
	/// receives IntPtr.Zero just as in the parameterless constructor. Item, DataType and ParsedExpr
	/// wrappers obtained earlier keep handles from the released instance, and Addresses is not
	/// cleared.
	/// </summary>
	public void Reset()
	{
		this.ReleaseuCalc();
		this.uCalcHandle = IntPtr.Zero;
		this.uCalcHandle = this.CreateuCalc();
	}
	/// <summary>
	/// Creates a new native instance during construction, so the DLL is loaded and CreateuCalc runs
	/// with IntPtr.Zero before the object is usable.
	/// </summary>
	public uCalc()
	{
		this.uCalcHandle = IntPtr.Zero;
		this.uCalcHandle = this.CreateuCalc();
	}

	/// <summary>
	/// Shares the other object's handle without creating a native instance. This object gets its
	/// own empty Addresses list, so delegates pinned through either object are kept only by that
	/// object.
	/// </summary>
	public uCalc(uCalc uCalcInstance)
	{
		this.uCalcHandle = uCalcInstance.uCalcHandle;
	}

	/// <summary>
	/// Adopts InstHandle as given without calling CreateuCalc; Item.uCalc and Callback.uCalc build
	/// their results this way.
	/// </summary>
	public uCalc(IntPtr InstHandle)
	{
		this.uCalcHandle = InstHandle;
	}

	/// <summary>
	/// Calls License first, while uCalcHandle is still IntPtr.Zero, and creates the native instance
	/// only afterwards. The int that License returns is not kept.
	/// </summary>
	public uCalc(LicenseTypeEnum LicenseType, int L1=0, int L2=0, int L3=0, int L4=0, int L5=0)
	{
		this.uCalcHandle = IntPtr.Zero;
		this.License(LicenseType, L1, L2, L3, L4, L5);
		this.uCalcHandle = this.CreateuCalc();
	}

	// A callback delegate must be assigned to an instance variable or its
	// memory will be garbage collected by .NET.  If you use many callback
	// methods, pass each callback delegate instance through PinAddr.  The PinAddr
	// method keeps a list of delegates so that they are not garbage collected.

	// Some notion of pinning here:  http://stackoverflow.com/questions/1775708/pin-net-delegate-so-it-cannot-be-garbage-collected?rq=1
	private System.Collections.Generic.List<uCalcDelegate> Addresses = new System.Collections.Generic.List<uCalcDelegate>();

	/// <summary>
	/// Appends without checking for duplicates, so pinning one delegate twice stores two
	/// references. It returns its argument so it can wrap a call inline, as in
	/// DefineFunction(definition, PinAddr(handler)). Entries are never removed, so they live as
	/// long as this uCalc object.
	/// </summary>
	public uCalcDelegate PinAddr(uCalcDelegate Address)
	{
		Addresses.Add(Address);
		return Address;
	}

	/// <summary>
	/// Every native callback in this wrapper has this shape: one IntPtr in and nothing returned, so
	/// any result has to go back through a native call rather than a return value.
	/// </summary>
	public delegate void uCalcDelegate(IntPtr Expr);
}
