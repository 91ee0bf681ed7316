' Wraps a native expression-evaluation library, loaded from uCalc32.dll, for .NET callers. Private
' P/Invoke declarations with a "__" suffix map each export. Public wrapper classes (uCalc,
' ParsedExpr, Item, Callback, DataType, uCalcTransform) each hold one IntPtr handle and pass it as
' the first argument of every call. Factory calls on uCalc return new wrappers around the handles
' the library returns, so a program usually starts from a uCalc instance such as the module's uc.
' Managed delegates given to the library must stay reachable while it may call them, which is what
' PinAddr is for. Native strings are copied out with Marshal.PtrToStringAnsi.
Imports System.Runtime.InteropServices
Public Module uCalcNET
''' <summary>
''' The runtime's normal library search finds this file when the first declared function is called,
''' not when the module loads. Every declaration below uses Cdecl and CharSet.Ansi, so each String
''' argument reaches the library as a null-terminated copy in the system ANSI code page. That copy
''' lasts only for the duration of the call.
''' </summary>
Private Const uCalcDLL As String = "uCalc32.dll"

''' <summary>
''' Each private "__" function is bound to the export named in EntryPoint. Names containing
''' _Overload_ tell apart exports that do the same kind of operation on different handle kinds
''' (ParsedExpr, Item, DataType, uCalc, Callback). Their public wrappers can therefore share one
''' name, such as Handle or Name.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="Evaluate", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Evaluate__(ByVal ExprHandle As IntPtr) As Double
End Function

<DllImport(uCalcDLL, EntryPoint:="EvaluateInt32", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function EvaluateInt32__(ByVal ExprHandle As IntPtr) As Int32
End Function

''' <summary>
''' Returns IntPtr instead of String because a String return would make the marshaler free the
''' native buffer with CoTaskMemFree. EvaluateStr copies the text with PtrToStringAnsi and leaves
''' the buffer alone. Every other string-returning export in this module follows the same pattern.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="EvaluateStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function EvaluateStr__(ByVal ExprHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="EvaluateVoid", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function EvaluateVoid__(ByVal ExprHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Execute", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Execute__(ByVal ExprHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReleaseExpr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReleaseExpr__(ByVal ExprHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Handle_Overload_ParsedExpr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Handle_Overload_ParsedExpr__(ByVal ExprHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ElementCount", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ElementCount__(ByVal ItemHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="GetDataType", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetDataType__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="FunctionAddress", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FunctionAddress__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' Returns a raw Int32 rather than a marshaled Boolean. Item.IsProperty turns any nonzero result
''' into True, so native results of 1 and -1 both read as True.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="IsProperty", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function IsProperty__(ByVal ItemHandle As IntPtr, ByVal ItemProperty As uCalcNET.ItemIsEnum) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="Name_Overload_Item", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Name_Overload_Item__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="NextOverload", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NextOverload__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Precedence_Overload_Item", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Precedence_Overload_Item__(ByVal ItemHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ReleaseItem", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReleaseItem__(ByVal ItemHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Rename", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Rename__(ByVal ItemHandle As IntPtr, ByVal NewName As String)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReplacementText", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ReplacementText__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' The SetVariableValue family has one export per managed type, so the value crosses with its exact
''' width: 1 byte for Byte, 2 for Int16, 4 for Int32 and Single, and 8 for Int64 and Double. No
''' numeric conversion happens on the managed side.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="SetVariableValue", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValue__(ByVal ItemHandle As IntPtr, ByVal Value As Double)
End Sub

''' <summary>
''' SetVariableValueAny and SetVariableValueStr both take a String and differ only in the export
''' they call. Both arguments are marshaled as ANSI copies.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="SetVariableValueAny", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueAny__(ByVal ItemHandle As IntPtr, ByVal Value As String)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueByte", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueByte__(ByVal ItemHandle As IntPtr, ByVal Value As System.Byte)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueInt16", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueInt16__(ByVal ItemHandle As IntPtr, ByVal Value As Int16)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueInt32", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueInt32__(ByVal ItemHandle As IntPtr, ByVal Value As Int32)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueInt64", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueInt64__(ByVal ItemHandle As IntPtr, ByVal Value As Int64)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueSng", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueSng__(ByVal ItemHandle As IntPtr, ByVal Value As Single)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueDbl", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueDbl__(ByVal ItemHandle As IntPtr, ByVal Value As Double)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValueStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueStr__(ByVal ItemHandle As IntPtr, ByVal Value As String)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetVariableValuePtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValuePtr__(ByVal ItemHandle As IntPtr, ByVal Value As IntPtr)
End Sub

''' <summary>
''' SetVariableValuePtr and SetVariableValueByPtr both take an IntPtr and differ only in the export
''' they call. The managed side passes the address through unchanged and does not check it.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="SetVariableValueByPtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetVariableValueByPtr__(ByVal ItemHandle As IntPtr, ByVal Value As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Text", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Text__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="GetuCalc_Overload_Item", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetuCalc_Overload_Item__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Value", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Value__(ByVal ItemHandle As IntPtr) As Double
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueByte", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueByte__(ByVal ItemHandle As IntPtr) As System.Byte
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueInt16", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueInt16__(ByVal ItemHandle As IntPtr) As Int16
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueInt32", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueInt32__(ByVal ItemHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueInt64", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueInt64__(ByVal ItemHandle As IntPtr) As Int64
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueSng", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueSng__(ByVal ItemHandle As IntPtr) As Single
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueDbl", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueDbl__(ByVal ItemHandle As IntPtr) As Double
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueStr__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ValuePtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValuePtr__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueAddr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueAddr__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Handle_Overload_Item", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Handle_Overload_Item__(ByVal ItemHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' The Arg family reads an argument of a callback invocation. It takes the ExprPartHandle a
''' uCalcDelegate receives plus an Int32 index that is passed through without range checks. The
''' index origin is whatever the library uses.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="Arg", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Arg__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As Double
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgCount", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgCount__(ByVal ExprPartHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgObj", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgObj__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgAddr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgAddr__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgExpr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgExpr__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgInt32", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgInt32__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgInt64", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgInt64__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As Int64
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgPtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgPtr__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ArgStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ArgStr__(ByVal ExprPartHandle As IntPtr, ByVal Index As Int32) As IntPtr
End Function

''' <summary>
''' The Return family sets the callback's result for each supported type. The double version's
''' export is named "Return", which is a VB keyword, so the private declaration is Return__ and the
''' public wrapper is ReturnDbl.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="Return", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Return__(ByVal ExprPartHandle As IntPtr, ByVal Value As Double)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReturnInt32", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReturnInt32__(ByVal ExprPartHandle As IntPtr, ByVal Value As Int32)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReturnInt64", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReturnInt64__(ByVal ExprPartHandle As IntPtr, ByVal Value As Int64)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReturnPtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReturnPtr__(ByVal ExprPartHandle As IntPtr, ByVal Value As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReturnStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReturnStr__(ByVal ExprPartHandle As IntPtr, ByVal Value As String)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ErrorRaise", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorRaise__(ByVal ExprPartHandle As IntPtr, ByVal ErrNumber As uCalcNET.ErrorNumberEnum) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorRaiseMessage", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorRaiseMessage__(ByVal ExprPartHandle As IntPtr, ByVal ErrMessage As String) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="GetuCalc_Overload_Callback", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetuCalc_Overload_Callback__(ByVal ExprPartHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Handle_Overload_Callback", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Handle_Overload_Callback__(ByVal ExprPartHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="OpItem", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function OpItem__(ByVal ExprPartHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' DataType exports allocate, reset, copy, swap and release raw values through a data-type handle.
''' Every value address crosses as an untyped IntPtr. No managed wrapper tracks these addresses or
''' frees them.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="AllocArray", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function AllocArray__(ByVal DataTypeHandle As IntPtr, ByVal ArraySize As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="AllocByPtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function AllocByPtr__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="AllocScalar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function AllocScalar__(ByVal DataTypeHandle As IntPtr, ByVal Value As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ByteSize", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ByteSize__(ByVal DataTypeHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="Index", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Index__(ByVal DataTypeHandle As IntPtr) As uCalcNET.BuiltInTypesEnum
End Function

<DllImport(uCalcDLL, EntryPoint:="GetItem", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetItem__(ByVal DataTypeHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Name_Overload_DataType", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Name_Overload_DataType__(ByVal DataTypeHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ReleaseArray", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReleaseArray__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ReleaseScalar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReleaseScalar__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ResetArray", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ResetArray__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ResetScalar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ResetScalar__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetArray", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetArray__(ByVal DataTypeHandle As IntPtr, ByVal Destination As IntPtr, ByVal Source As IntPtr, ByVal Index As Int32)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SetScalar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SetScalar__(ByVal DataTypeHandle As IntPtr, ByVal Destination As IntPtr, ByVal Source As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="SwapScalarValues", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub SwapScalarValues__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtrA As IntPtr, ByVal ValuePtrB As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ToString_Overload_DataType_ByPtr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ToString_Overload_DataType_ByPtr__(ByVal DataTypeHandle As IntPtr, ByVal ValuePtr As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ToString_Overload_DataType_ByStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ToString_Overload_DataType_ByStr__(ByVal DataTypeHandle As IntPtr, ByVal Value As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Handle_Overload_DataType", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Handle_Overload_DataType__(ByVal DataTypeHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' The delegate is marshaled as a native function pointer whose thunk stays valid only while the
''' delegate object is reachable from managed code. This declaration holds no reference after the
''' call returns, so callers keep one, for example through PinAddr.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="AddErrorHandler", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function AddErrorHandler__(ByVal uCalcHandle As IntPtr, _
    ByVal ErrorHandlerAddress As uCalcNET.uCalcDelegate, _
    ByVal Position As Int32) As IntPtr
End Function

''' <summary>
''' Takes a uCalc handle as input. Every wrapper call passes the field's current value, which is
''' IntPtr.Zero when it comes from New() or Reset().
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="CreateuCalc", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function CreateuCalc__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DataTypeOfIndex", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DataTypeOfIndex__(ByVal uCalcHandle As IntPtr, ByVal Index As uCalcNET.BuiltInTypesEnum) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Define", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Define__(ByVal uCalcHandle As IntPtr, _
    ByVal Expression As String, _
    ByVal Address As IntPtr, _
    ByVal ExistingItem As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DefineConstant", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineConstant__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String, _
    ByVal VariableAddress As IntPtr) As IntPtr
End Function

''' <summary>
''' The eleven routine addresses cross as raw IntPtr values, not delegates. No delegate marshaling
''' happens here, so whatever produced those addresses must keep its targets alive. TypeSize is
''' passed through unchanged.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="DefineDataType", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineDataType__(ByVal uCalcHandle As IntPtr, _
    ByVal TypeSize As Int32, _
    ByVal AllocArrayValue As IntPtr, _
    ByVal AllocScalar As IntPtr, _
    ByVal AllocScalarByPtr As IntPtr, _
    ByVal DeleteArray As IntPtr, _
    ByVal DeleteScalar As IntPtr, _
    ByVal ResetScalar As IntPtr, _
    ByVal ResetArray As IntPtr, _
    ByVal SetValueArray As IntPtr, _
    ByVal SetValueScalar As IntPtr, _
    ByVal SwapValues As IntPtr, _
    ByVal ToString As IntPtr) As IntPtr
End Function

''' <summary>
''' A Nothing delegate marshals as a null function pointer. That is what DefineFunction sends when
''' its optional FunctionAddress is omitted.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="DefineFunction", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineFunction__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String, _
    ByVal FunctionAddress As uCalcNET.uCalcDelegate) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DefineOperator", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineOperator__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String, _
    ByVal iPrecedence As Int32, _
    ByVal Grouping As uCalcNET.GroupingEnum, _
    ByVal FunctionAddress As uCalcNET.uCalcDelegate) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DefineSyntax", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineSyntax__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DefineTransform", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineTransform__(ByVal uCalcHandle As IntPtr, _
    ByVal FromExpr As String, _
    ByVal ToExpr As String, _
    ByVal ItemHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="DefineVariable", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function DefineVariable__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String, _
    ByVal VariableAddress As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorExpression", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorExpression__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorLocation", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorLocation__(ByVal uCalcHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorMessage", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorMessage__(ByVal uCalcHandle As IntPtr, _
    ByVal Index As uCalcNET.ErrorNumberEnum) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorNumber", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorNumber__(ByVal uCalcHandle As IntPtr) As uCalcNET.ErrorNumberEnum
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorResponse", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ErrorResponse__(ByVal uCalcHandle As IntPtr, _
    ByVal Response As uCalcNET.ErrorHandlerResponseEnum)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ErrorSymbol", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ErrorSymbol__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ErrorSetExpression", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ErrorSetExpression__(ByVal uCalcHandle As IntPtr, _
    ByVal Expression As String)
End Sub

''' <summary>
''' Eval returns a Double directly, while EvalStr returns a native string pointer that its wrapper
''' copies. The same expression text can go to either one.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="Eval", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Eval__(ByVal uCalcHandle As IntPtr, _
    ByVal Expression As String) As Double
End Function

<DllImport(uCalcDLL, EntryPoint:="EvalStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function EvalStr__(ByVal uCalcHandle As IntPtr, _
    ByVal Expression As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Expand", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Expand__(ByVal uCalcHandle As IntPtr, ByVal Expression As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ExpandSteps", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ExpandSteps__(ByVal uCalcHandle As IntPtr, ByVal Expression As String, ByVal Separator As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvClearException", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FPEnvClearException__(ByVal uCalcHandle As IntPtr, ByVal Exceptions As Int32) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvGetExceptionMask", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FPEnvGetExceptionMask__(ByVal uCalcHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvRaiseException", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FPEnvRaiseException__(ByVal uCalcHandle As IntPtr, ByVal Exception As uCalcNET.FPEnvExceptionEnum) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvGetRounding", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FPEnvGetRounding__(ByVal uCalcHandle As IntPtr) As uCalcNET.FPEnvRoundingEnum
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvSetExceptionMask", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub FPEnvSetExceptionMask__(ByVal uCalcHandle As IntPtr, ByVal Exceptions As Int32)
End Sub

<DllImport(uCalcDLL, EntryPoint:="FPEnvSetExceptionUnMask", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub FPEnvSetExceptionUnMask__(ByVal uCalcHandle As IntPtr, ByVal Exceptions As Int32)
End Sub

<DllImport(uCalcDLL, EntryPoint:="FPEnvSetRounding", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FPEnvSetRounding__(ByVal uCalcHandle As IntPtr, ByVal Direction As uCalcNET.FPEnvRoundingEnum) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="FPEnvToggleExceptionMask", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub FPEnvToggleExceptionMask__(ByVal uCalcHandle As IntPtr, ByVal Exception As uCalcNET.FPEnvExceptionEnum)
End Sub

''' <summary>
''' HandleOf and GetItemOf share the same parameter list. The public HandleOf returns the raw
''' IntPtr, while GetItemOf wraps the result in an Item. SkipExpansion crosses as Int32 because the
''' wrappers convert a Boolean with CInt.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="HandleOf", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function HandleOf__(ByVal uCalcHandle As IntPtr, _
    ByVal ItemName As String, _
    ByVal Properties As Int64, _
    ByVal SkipExpansion As System.Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="GetItemOf", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetItemOf__(ByVal uCalcHandle As IntPtr, _
    ByVal ItemName As String, _
    ByVal Properties As Int64, _
    ByVal SkipExpansion As System.Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="GetItemOfProperty", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function GetItemOfProperty__(ByVal uCalcHandle As IntPtr, _
    ByVal Property_ As uCalcNET.ItemIsEnum, _
    ByVal nth As Int32, _
    ByVal DataTypeName As String) As IntPtr
End Function

''' <summary>
''' License takes a licence kind plus five Int32 values. The wrappers default any missing value to
''' 0.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="License", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function License__(ByVal uCalcHandle As IntPtr, _
    ByVal LicenseType As uCalcNET.LicenseTypeEnum, ByVal L1 As Int32, ByVal L2 As Int32, ByVal L3 As Int32, ByVal L4 As Int32, ByVal L5 As Int32) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="NamespaceChild", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NamespaceChild__(ByVal uCalcHandle As IntPtr, _
    ByVal nth As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="NamespaceChildCount", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NamespaceChildCount__(ByVal uCalcHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="NamespaceParent", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NamespaceParent__(ByVal uCalcHandle As IntPtr, _
    ByVal Level As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="NamespaceSymbol", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NamespaceSymbol__(ByVal uCalcHandle As IntPtr, _
    ByVal nth As Int32) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="NamespaceSymbolCount", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function NamespaceSymbolCount__(ByVal uCalcHandle As IntPtr) As Int32
End Function

<DllImport(uCalcDLL, EntryPoint:="Parse", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Parse__(ByVal uCalcHandle As IntPtr, _
    ByVal Expression As String, _
    ByVal DataType As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Precedence_Overload_uCalc", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Precedence_Overload_uCalc__(ByVal uCalcHandle As IntPtr, _
    ByVal Operator1 As String, _
    ByVal Operator2 As String) As Int32
End Function

''' <summary>
''' Combines up to four ItemIsEnum ordinals into the Int64 that HandleOf and GetItemOf accept as
''' Properties. How they are combined happens natively.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="Properties", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Properties__(ByVal uCalcHandle As IntPtr, _
    ByVal p1 As uCalcNET.ItemIsEnum, _
    ByVal p2 As uCalcNET.ItemIsEnum, _
    ByVal p3 As uCalcNET.ItemIsEnum, _
    ByVal p4 As uCalcNET.ItemIsEnum) As Int64
End Function

<DllImport(uCalcDLL, EntryPoint:="ReleaseuCalc", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ReleaseuCalc__(ByVal uCalcHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ResetOutput", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ResetOutput__(ByVal uCalcHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Default", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Default__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' SetOutput has two exports. One takes a callback delegate plus a properties string, and the other
''' takes only a definition string. The public SetOutput overloads choose between them by argument
''' list.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="SetOutput_Overload_uCalc_Callback", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function SetOutput_Overload_uCalc_Callback__(ByVal uCalcHandle As IntPtr, _
    ByVal FunctionAddress As uCalcNET.uCalcDelegate, ByVal Properties As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="SetOutput_Overload_uCalc_NoCallback", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function SetOutput_Overload_uCalc_NoCallback__(ByVal uCalcHandle As IntPtr, _
    ByVal Definition As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="CreateTransform", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function CreateTransform__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="ValueAt", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function ValueAt__(ByVal uCalcHandle As IntPtr, ByVal ValuePtr As IntPtr, ByVal DataType As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Handle_Overload_uCalc", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function Handle_Overload_uCalc__(ByVal uCalcHandle As IntPtr) As IntPtr
End Function

''' <summary>
''' The transform exports take a TransformHandle. uCalc.CreateTransform and the uCalcTransform
''' constructors produce these handles, and FromTo and FromToTransform return new ones.
''' </summary>
<DllImport(uCalcDLL, EntryPoint:="FromTo", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FromTo__(ByVal TransformHandle As IntPtr, _
    ByVal FromStr As String, _
    ByVal ToStr As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="FromToTransform", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function FromToTransform__(ByVal TransformHandle As IntPtr, _
    ByVal FromStr As String, _
    ByVal ToStr As String, _
    ByVal InputStr As String) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="MathParser", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Function MathParser__(ByVal TransformHandle As IntPtr, ByVal FMP As IntPtr) As IntPtr
End Function

<DllImport(uCalcDLL, EntryPoint:="Reset", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Reset__(ByVal TransformHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="ResultStr", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub ResultStr__(ByVal TransformHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Transform", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Transform__(ByVal TransformHandle As IntPtr)
End Sub

<DllImport(uCalcDLL, EntryPoint:="Input", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
Private Sub Input__(ByVal TransformHandle As IntPtr, ByVal InputStr As String)
End Sub

''' <summary>
''' Module-level shared instance built with New(), so it calls CreateuCalc once, with a zero handle,
''' when the module's fields are initialized. Other code can use uc without creating its own uCalc.
''' </summary>
Public uc As New uCalcNET.uCalc
''' <summary>
''' Managed wrapper over one native uCalc handle. Each method passes uCalcHandle as the first
''' argument and, where the export returns a handle, wraps it in Item, DataType, ParsedExpr or
''' uCalc. No method checks whether the handle is zero or released.
''' </summary>
Public Class uCalc

 ''' <summary>
 ''' Public and writable, so callers and the constructors can copy it between wrappers. Two wrappers
 ''' holding the same value share one native instance, and releasing through either leaves the other
 ''' holding a stale value.
 ''' </summary>
 Public uCalcHandle As IntPtr

''' <summary>
''' Position defaults to 0 and is passed through. The delegate is not stored anywhere by this
''' method, so pass it through PinAddr or keep another reference while the handler may still be
''' called.
''' </summary>
Public Function AddErrorHandler(ByVal ErrorHandlerAddress As uCalcNET.uCalcDelegate, _
                                Optional ByVal Position As Int32 = 0) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.AddErrorHandler__( _
                                 uCalcHandle, _
                                 ErrorHandlerAddress, _
                                 Position _
                                ))
End Function

''' <summary>
''' Passes the current uCalcHandle to the native call and returns the resulting handle without
''' storing it. The constructors and Reset do the assignment themselves.
''' </summary>
Public Function CreateuCalc() As IntPtr
  Return uCalcNET.CreateuCalc__( _
        uCalcHandle)
End Function

Public Function DataTypeOfIndex(ByVal Index As uCalcNET.BuiltInTypesEnum) As uCalcNET.uCalc.DataType
  Return New uCalcNET.uCalc.DataType(uCalcNET.DataTypeOfIndex__( _
                                     uCalcHandle, _
                                     Index _
                                    ))
End Function

''' <summary>
''' An omitted IntPtr parameter declared "= Nothing" becomes IntPtr.Zero, so both Address and
''' ExistingItem reach the library as zero unless given.
''' </summary>
Public Function Define(ByVal Expression As String, _
                       Optional ByVal Address As IntPtr = Nothing, _
                       Optional ByVal ExistingItem As IntPtr = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.Define__( _
                                 uCalcHandle, _
                                 Expression, _
                                 Address, _
                                 ExistingItem _
                                ))
End Function

Public Function DefineConstant(ByVal Definition As String, _
                               Optional ByVal VariableAddress As IntPtr = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineConstant__( _
                                 uCalcHandle, _
                                 Definition, _
                                 VariableAddress _
                                ))
End Function

''' <summary>
''' Forwards the size and the eleven routine addresses in the same order as the native declaration.
''' Reordering arguments here would silently swap routines, because every one of them is an IntPtr.
''' </summary>
Public Function DefineDataType(ByVal TypeSize As Int32, _
    ByVal AllocArrayValue As IntPtr, _
    ByVal AllocScalar As IntPtr, _
    ByVal AllocScalarByPtr As IntPtr, _
    ByVal DeleteArray As IntPtr, _
    ByVal DeleteScalar As IntPtr, _
    ByVal ResetScalar As IntPtr, _
    ByVal ResetArray As IntPtr, _
    ByVal SetValueArray As IntPtr, _
    ByVal SetValueScalar As IntPtr, _
    ByVal SwapValues As IntPtr, _
    ByVal ToString As IntPtr) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineDataType__( _
                                 uCalcHandle, _
                                 TypeSize, _
                                 AllocArrayValue, _
                                 AllocScalar, _
                                 AllocScalarByPtr, _
                                 DeleteArray, _
                                 DeleteScalar, _
                                 ResetScalar, _
                                 ResetArray, _
                                 SetValueArray, _
                                 SetValueScalar, _
                                 SwapValues, _
                                 ToString _
                                ))
End Function

''' <summary>
''' When FunctionAddress is omitted, a null function pointer is sent. When one is given, the same
''' reachability rule as AddErrorHandler applies.
''' </summary>
Public Function DefineFunction(ByVal Definition As String, _
                               Optional ByVal FunctionAddress As uCalcNET.uCalcDelegate = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineFunction__( _
                                 uCalcHandle, _
                                 Definition, _
                                 FunctionAddress _
                                ))
End Function

''' <summary>
''' Grouping defaults to GroupLeftToRight (0). iPrecedence is required and passed unchanged.
''' FunctionAddress follows the same Nothing and reachability rules as DefineFunction.
''' </summary>
Public Function DefineOperator(ByVal Definition As String, _
                               ByVal iPrecedence As Int32, _
                               Optional ByVal Grouping As uCalcNET.GroupingEnum = uCalcNET.GroupingEnum.GroupLeftToRight, _
                               Optional ByVal FunctionAddress As uCalcNET.uCalcDelegate = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineOperator__( _
                                 uCalcHandle, _
                                 Definition, _
                                 iPrecedence, _
                                 Grouping, _
                                 FunctionAddress _
                                ))
End Function

Public Function DefineSyntax(ByVal Definition As String) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineSyntax__( _
                                 uCalcHandle, _
                                 Definition _
                                ))
End Function

Public Function DefineTransform(ByVal FromExpr As String, _
                                ByVal ToExpr As String, _
                                Optional ByVal ItemHandle As IntPtr = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineTransform__( _
                                 uCalcHandle, _
                                 FromExpr, _
                                 ToExpr, _
                                 ItemHandle _
                                ))
End Function

Public Function DefineVariable(ByVal Definition As String, _
                               Optional ByVal VariableAddress As IntPtr = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.DefineVariable__( _
                                 uCalcHandle, _
                                Definition, _
                                 VariableAddress _
                                ))
End Function

''' <summary>
''' Marshal.PtrToStringAnsi returns Nothing for an IntPtr.Zero result. If the library returns no
''' pointer, this and the other string getters give Nothing rather than an empty string.
''' </summary>
Public Function ErrorExpression() As String
  Return Marshal.PtrToStringAnsi(uCalcNET.ErrorExpression__( _
                                  uCalcHandle))
End Function

Public Function ErrorLocation() As Int32
  Return uCalcNET.ErrorLocation__( _
         uCalcHandle)
End Function

''' <summary>
''' Index defaults to 0, which is Err_None in ErrorNumberEnum. Pass a specific ErrorNumberEnum
''' member, for example Err_Syntax_Error (2), to ask for that number's message.
''' </summary>
Public Function ErrorMessage(Optional ByVal Index As uCalcNET.ErrorNumberEnum = 0) As String
  Return Marshal.PtrToStringAnsi(uCalcNET.ErrorMessage__( _
                                  uCalcHandle, _
                                  Index))
End Function

Public Function ErrorNumber() As uCalcNET.ErrorNumberEnum
  Return uCalcNET.ErrorNumber__( _
         uCalcHandle)
End Function

''' <summary>
''' Sends one of ErrorAbort (0), ErrorResume (1) or ErrorReRaise (2) for the current instance. It is
''' typically called from inside a handler registered with AddErrorHandler.
''' </summary>
Public Sub ErrorResponse(ByVal Response As uCalcNET.ErrorHandlerResponseEnum)
  uCalcNET.ErrorResponse__( _
  uCalcHandle, _
  Response)
End Sub

Public Function ErrorSymbol() As String
  Return Marshal.PtrToStringAnsi(uCalcNET.ErrorSymbol__( _
                                  uCalcHandle))
End Function

Public Sub ErrorSetExpression(ByVal Expression As String)
  uCalcNET.ErrorSetExpression__( _
  uCalcHandle, _
  Expression)
End Sub

Public Function [Eval](ByVal Expression As String) As Double
  Return uCalcNET.Eval__(uCalcHandle, Expression)
End Function

Public Function EvalStr(ByVal Expression As String) As String
  Return Marshal.PtrToStringAnsi( _
                               uCalcNET.EvalStr__( _
                                uCalcHandle, Expression))
End Function

Public Function Expand(ByVal Expression As String) As String
  Return Marshal.PtrToStringAnsi(uCalcNET.Expand__(uCalcHandle, Expression))
End Function

Public Function ExpandSteps(ByVal Expression As String, Optional ByVal Separator As String = "") As String
  Return Marshal.PtrToStringAnsi(uCalcNET.ExpandSteps__(uCalcHandle, Expression, Separator))
End Function

''' <summary>
''' Exceptions is a plain Int32, so FPEnvExceptionEnum flags can be combined. For example, Overflow
''' Or DivisionByZero is 4 + 8 = 12. The default of 0 sets none of the five flag bits.
''' </summary>
Public Function FPEnvClearException(Optional ByVal Exceptions As Int32 = 0) As Int32
  Return uCalcNET.FPEnvClearException__(uCalcHandle, Exceptions)
End Function

Public Function FPEnvGetExceptionMask() As Int32
  Return uCalcNET.FPEnvGetExceptionMask__(uCalcHandle)
End Function

''' <summary>
''' With no argument this sends Invalid, value 16. Only one enum value is accepted, unlike the
''' Int32-based mask methods below.
''' </summary>
Public Function FPEnvRaiseException(Optional ByVal [Exception] As uCalcNET.FPEnvExceptionEnum = uCalcNET.FPEnvExceptionEnum.Invalid) As Int32
  Return uCalcNET.FPEnvRaiseException__(uCalcHandle, [Exception])
End Function

Public Function FPEnvGetRounding() As uCalcNET.FPEnvRoundingEnum
  Return uCalcNET.FPEnvGetRounding__(uCalcHandle)
End Function

''' <summary>
''' FPEnvSetExceptionMask and FPEnvSetExceptionUnMask take combined Int32 masks. AllExceptions (31)
''' covers all five flags at once.
''' </summary>
Public Sub FPEnvSetExceptionMask(ByVal Exceptions As Int32)
  uCalcNET.FPEnvSetExceptionMask__(uCalcHandle, Exceptions)
End Sub

Public Sub FPEnvSetExceptionUnMask(ByVal Exceptions As Int32)
  uCalcNET.FPEnvSetExceptionUnMask__(uCalcHandle, Exceptions)
End Sub

''' <summary>
''' Returns the Int32 result of the native call unchanged. Direction must be one of the four
''' FPEnvRoundingEnum values, since any other integer would also be passed through.
''' </summary>
Public Function FPEnvSetRounding(ByVal Direction As uCalcNET.FPEnvRoundingEnum) As Int32
  Return uCalcNET.FPEnvSetRounding__(uCalcHandle, Direction)
End Function

Public Sub FPEnvToggleExceptionMask(ByVal [Exception] As uCalcNET.FPEnvExceptionEnum)
  uCalcNET.FPEnvToggleExceptionMask__(uCalcHandle, [Exception])
End Sub

''' <summary>
''' CInt(True) is -1 in VB, not 1, so SkipExpansion reaches the library as -1 or 0. Properties
''' defaults to 0 through "= Nothing"; a value built with Properties() can be passed here instead.
''' </summary>
Public Function HandleOf(ByVal ItemName As String, _
    Optional ByVal Properties As Int64 = Nothing, _
    Optional ByVal SkipExpansion As Boolean = False) As IntPtr
  Return uCalcNET.HandleOf__( _
         uCalcHandle, _
         ItemName, _
         Properties, _
         CInt(SkipExpansion))
End Function

Public Function GetItemOf(ByVal ItemName As String, _
    Optional ByVal Properties As Int64 = Nothing, _
    Optional ByVal SkipExpansion As Boolean = False) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.GetItemOf__( _
                                 uCalcHandle, _
                                 ItemName, _
                                 Properties, _
                                 CInt(SkipExpansion) _
                                ))
End Function

''' <summary>
''' Property_ is a single ItemIsEnum ordinal and nth is passed unchanged. An omitted DataTypeName is
''' sent as an empty string, not a null pointer.
''' </summary>
Public Function GetItemOfProperty(ByVal Property_ As uCalcNET.ItemIsEnum, _
  ByVal nth As Int32, _
  Optional ByVal DataTypeName As String = "") As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.GetItemOfProperty__( _
                                 uCalcHandle, _
                                 Property_, _
                                 nth, _
                                 DataTypeName _
                                ))
End Function

''' <summary>
''' Every omitted L value becomes 0 through "= Nothing". The Int32 result is returned as the library
''' gives it.
''' </summary>
Public Function License(ByVal LicenseType As uCalcNET.LicenseTypeEnum, _
                        Optional ByVal L1 As Int32 = Nothing, _
                        Optional ByVal L2 As Int32 = Nothing, _
                        Optional ByVal L3 As Int32 = Nothing, _
                        Optional ByVal L4 As Int32 = Nothing, _
                        Optional ByVal L5 As Int32 = Nothing) As Int32
  Return uCalcNET.License__( _
         uCalcHandle, _
         LicenseType, _
         L1, L2, L3, L4, L5)
End Function

''' <summary>
''' NamespaceChild and NamespaceSymbol take an index that is passed unchanged. Pair them with
''' NamespaceChildCount and NamespaceSymbolCount to bound a loop over the current instance's
''' namespace entries.
''' </summary>
Public Function NamespaceChild(Optional ByVal nth As Int32 = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.NamespaceChild__( _
         uCalcHandle, _
         nth))
End Function

Public Function NamespaceChildCount() As Int32
  Return uCalcNET.NamespaceChildCount__( _
         uCalcHandle)
End Function

Public Function NamespaceParent(Optional ByVal Level As Int32 = Nothing) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.NamespaceParent__( _
         uCalcHandle, _
         Level))
End Function

Public Function NamespaceSymbol(ByVal nth As Int32) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.NamespaceSymbol__( _
         uCalcHandle, _
         nth))
End Function

Public Function NamespaceSymbolCount() As Int32
  Return uCalcNET.NamespaceSymbolCount__( _
         uCalcHandle)
End Function

''' <summary>
''' Wraps the returned expression handle in a ParsedExpr that can then be evaluated repeatedly. That
''' wrapper must be released through its own Release or ReleaseExpr, because nothing here tracks it.
''' </summary>
Public Function Parse(ByVal Expression As String, _
                      Optional ByVal DataType As String = "") As uCalcNET.uCalc.ParsedExpr
  Return New uCalcNET.uCalc.ParsedExpr(uCalcNET.Parse__( _
                                       uCalcHandle, _
                                       Expression, _
                                       DataType _
                                      ))
End Function

Public Function Precedence(ByVal Operator1 As String, _
                           Optional ByVal Operator2 As String = "") As Int32
  Return uCalcNET.Precedence_Overload_uCalc__( _
                                          uCalcHandle, _
                                          Operator1, _
                                          Operator2)
End Function

''' <summary>
''' Omitted p2, p3 and p4 become 0 through "= Nothing", which is AnyItem. A call with one property
''' therefore sends (p1, AnyItem, AnyItem, AnyItem).
''' </summary>
Public Function Properties(ByVal p1 As uCalcNET.ItemIsEnum, Optional ByVal p2 As uCalcNET.ItemIsEnum = Nothing, Optional ByVal p3 As uCalcNET.ItemIsEnum = Nothing, Optional ByVal p4 As uCalcNET.ItemIsEnum = Nothing) As Int64
  Return uCalcNET.Properties__( _
                                     uCalcHandle, p1, p2, p3, p4)
End Function

''' <summary>
''' Releases the native instance but leaves uCalcHandle unchanged. Release pairs this call with
''' zeroing the field, so a second Release sends IntPtr.Zero instead of the old value.
''' </summary>
Public Sub ReleaseuCalc()
  uCalcNET.ReleaseuCalc__( _
  uCalcHandle)
End Sub

Public Sub ResetOutput()
  uCalcNET.ResetOutput__( _
  uCalcHandle)
End Sub

Public Function Default_() As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.Default__( _
                                 uCalcHandle))
End Function

''' <summary>
''' The callback delegate follows the same reachability rule as AddErrorHandler. Both overloads
''' return the resulting Item wrapper.
''' </summary>
Public Function SetOutput(ByVal FunctionAddress As uCalcNET.uCalcDelegate, _
                          ByVal Properties As String) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.SetOutput_Overload_uCalc_Callback__( _
                                 uCalcHandle, _
                                 FunctionAddress, _
                                 Properties))
End Function

Public Function SetOutput(ByVal Definition As String) As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.SetOutput_Overload_uCalc_NoCallback__( _
                                 uCalcHandle, _
                                 Definition))
End Function

''' <summary>
''' Returns an Item around the transform handle, not a uCalcTransform. Use
''' uCalcTransform.New(IntPtr) with its ItemHandle to reach the transform methods.
''' </summary>
Public Function CreateTransform() As uCalcNET.uCalc.Item
  Return New uCalcNET.uCalc.Item(uCalcNET.CreateTransform__(uCalcHandle))
End Function

''' <summary>
''' ValuePtr is read by the library according to DataType and the result is copied as ANSI text.
''' Nothing here validates the pointer.
''' </summary>
Public Function ValueAt(ByVal ValuePtr As IntPtr, ByVal DataType As String) As String
  Return Marshal.PtrToStringAnsi(uCalcNET.ValueAt__(uCalcHandle, ValuePtr, DataType))
End Function

Public Function Handle() As IntPtr
  Return uCalcNET.Handle_Overload_uCalc__( _
                                         uCalcHandle)
End Function


  ''' <summary>
  ''' After this call the wrapper holds IntPtr.Zero. Other wrappers that copied the same handle,
  ''' through New(uCalc) or the handle field, are not updated.
  ''' </summary>
  Public Sub Release()
    ReleaseuCalc()
    uCalcHandle = Nothing
  End Sub

  ''' <summary>
  ''' The wrapper object keeps its identity, so every reference to it, including the module's uc,
  ''' sees the new native instance after this returns.
  ''' </summary>
  Public Sub Reset()
    ReleaseuCalc()
    ' The released handle is cleared before CreateuCalc, which passes uCalcHandle to the native
    ' call, so that call receives a zero handle, as in New. Item, ParsedExpr and DataType wrappers
    ' obtained earlier keep the IntPtr values they were given. Nothing here updates them to the new
    ' instance.
    uCalcHandle = Nothing
    uCalcHandle = CreateuCalc()
  End Sub

  ''' <summary>
  ''' The explicit zeroing makes CreateuCalc send IntPtr.Zero, matching Reset.
  ''' </summary>
  Public Sub New()
    uCalcHandle = Nothing
    uCalcHandle = CreateuCalc()
  End Sub

  ''' <summary>
  ''' Shares the given instance's handle without creating a new native instance, so the two wrappers
  ''' must agree on which one calls Release.
  ''' </summary>
  Public Sub New(ByVal uCalcInstance As uCalcNET.uCalc)
    uCalcHandle = uCalcInstance.uCalcHandle
  End Sub

  ''' <summary>
  ''' Wraps an existing handle without a native call. Item.GetuCalc, Callback.GetuCalc and
  ''' uCalcTransform.MathParser use this constructor to build their results.
  ''' </summary>
  Public Sub New(ByVal InstHandle As IntPtr)
    uCalcHandle = InstHandle
  End Sub

  ''' <summary>
  ''' License runs first, while uCalcHandle still holds its default IntPtr.Zero, and only then is
  ''' the instance created. Swapping these two lines would pass the new handle to License instead.
  ''' </summary>
  Public Sub New(ByVal LicenseType As uCalcNET.LicenseTypeEnum, _
                 Optional ByVal L1 As Int32 = Nothing, _
                 Optional ByVal L2 As Int32 = Nothing, _
                 Optional ByVal L3 As Int32 = Nothing, _
                 Optional ByVal L4 As Int32 = Nothing, _
                 Optional ByVal L5 As Int32 = Nothing)
    License(LicenseType, L1, L2, L3, L4, L5)
    uCalcHandle = CreateuCalc()
  End Sub


  ''' <summary>
  ''' A Static local in an instance method is kept per uCalc instance. Each delegate added stays
  ''' reachable as long as that instance is, and entries are never removed, so repeated calls grow
  ''' the list. It returns the same delegate so the call can be written inline, e.g.
  ''' DefineFunction(def, PinAddr(AddressOf F)).
  ''' </summary>
  Public Function PinAddr(ByVal Address As uCalcDelegate) As uCalcDelegate
    Static PinList As New List(Of uCalcDelegate)
    PinList.Add(Address)
    Return Address
  End Function


  ''' <summary>
  ''' Holds one parsed-expression handle returned by uCalc.Parse or Callback.ArgExpr. Each Evaluate
  ''' variant asks the library for the result in a different type, and the same handle can be
  ''' evaluated many times.
  ''' </summary>
  Public Class ParsedExpr
    Public ExprHandle As IntPtr

    Public Function Evaluate() As Double
      Return uCalcNET.Evaluate__(ExprHandle)
    End Function

    Public Function EvaluateInt32() As Int32
      Return uCalcNET.EvaluateInt32__(ExprHandle)
    End Function

    Public Function EvaluateStr() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.EvaluateStr__(ExprHandle))
    End Function

    ''' <summary>
    ''' Returns the native IntPtr as-is. EvaluateVoid and Execute call separate exports, and only
    ''' this one returns a value.
    ''' </summary>
    Public Function EvaluateVoid() As IntPtr
      Return uCalcNET.EvaluateVoid__(ExprHandle)
    End Function

    Public Sub Execute()
      uCalcNET.Execute__(ExprHandle)
    End Sub

    ''' <summary>
    ''' Releases through the library but keeps ExprHandle. Release calls this and then zeroes the
    ''' field, so repeated Release calls send zero.
    ''' </summary>
    Public Sub ReleaseExpr()
      uCalcNET.ReleaseExpr__(ExprHandle)
    End Sub

    Public Function Handle() As IntPtr
      Return uCalcNET.Handle_Overload_ParsedExpr__(ExprHandle)
    End Function

    Public Sub Release()
      ReleaseExpr()
      ExprHandle = Nothing
    End Sub

    Public Sub New()
      ExprHandle = Nothing
    End Sub

    Public Sub New(ByVal ExpressionHandle As IntPtr)
      ExprHandle = ExpressionHandle
    End Sub

    ''' <summary>
    ''' Copies the handle, so both wrappers refer to one native expression and must not both release
    ''' it.
    ''' </summary>
    Public Sub New(ByVal ParsedExprInstance As uCalcNET.uCalc.ParsedExpr)
      ExprHandle = ParsedExprInstance.ExprHandle
    End Sub

  End Class

  ''' <summary>
  ''' Holds one item handle, such as a defined variable, function, operator or data type. Getters
  ''' read its name, text, properties and value in various widths, and setters write the variable's
  ''' value through typed exports.
  ''' </summary>
  Public Class Item
    Public ItemHandle As IntPtr

    Public Function ElementCount() As Int32
      Return uCalcNET.ElementCount__(ItemHandle)
    End Function

    Public Function GetDataType() As uCalcNET.uCalc.DataType
      Return New uCalcNET.uCalc.DataType(uCalcNET.GetDataType__(ItemHandle))
    End Function

    Public Function FunctionAddress() As IntPtr
      Return uCalcNET.FunctionAddress__(ItemHandle)
    End Function

    Public Function IsProperty(ByVal ItemProperty As uCalcNET.ItemIsEnum) As Boolean
      Return uCalcNET.IsProperty__(ItemHandle, ItemProperty) <> 0
    End Function

    Public Function Name() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.Name_Overload_Item__(ItemHandle))
    End Function

    ''' <summary>
    ''' Wraps whatever handle the library returns without checking it. Callers walking overloads
    ''' must test the returned ItemHandle themselves.
    ''' </summary>
    Public Function NextOverload() As uCalcNET.uCalc.Item
      Return New uCalcNET.uCalc.Item(uCalcNET.NextOverload__(ItemHandle))
    End Function

    Public Function Precedence() As Int32
      Return uCalcNET.Precedence_Overload_Item__(ItemHandle)
    End Function

    Public Sub ReleaseItem()
      uCalcNET.ReleaseItem__(ItemHandle)
    End Sub

    Public Sub Rename(ByVal NewName As String)
      uCalcNET.Rename__(ItemHandle, NewName)
    End Sub

    Public Function ReplacementText() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.ReplacementText__(ItemHandle))
    End Function

    ''' <summary>
    ''' SetVariableValue and SetVariableValueDbl both send a Double but call different exports,
    ''' "SetVariableValue" and "SetVariableValueDbl".
    ''' </summary>
    Public Sub SetVariableValue(ByVal Value As Double)
      uCalcNET.SetVariableValue__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueAny(ByVal Value As String)
      uCalcNET.SetVariableValueAny__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueByte(ByVal Value As System.Byte)
      uCalcNET.SetVariableValueByte__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueInt16(ByVal Value As Int16)
      uCalcNET.SetVariableValueInt16__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueInt32(ByVal Value As Int32)
      uCalcNET.SetVariableValueInt32__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueInt64(ByVal Value As Int64)
      uCalcNET.SetVariableValueInt64__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueSng(ByVal Value As Single)
      uCalcNET.SetVariableValueSng__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueDbl(ByVal Value As Double)
      uCalcNET.SetVariableValueDbl__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueStr(ByVal Value As String)
      uCalcNET.SetVariableValueStr__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValuePtr(ByVal Value As IntPtr)
      uCalcNET.SetVariableValuePtr__(ItemHandle, Value)
    End Sub

    Public Sub SetVariableValueByPtr(ByVal Value As IntPtr)
      uCalcNET.SetVariableValueByPtr__(ItemHandle, Value)
    End Sub

    Public Function Text() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.Text__(ItemHandle))
    End Function

    ''' <summary>
    ''' Builds a uCalc wrapper through New(IntPtr), which does not create a native instance. Calling
    ''' Release on the result would call ReleaseuCalc on the instance handle that GetuCalc returned.
    ''' </summary>
    Public Function GetuCalc() As uCalcNET.uCalc
      Return New uCalcNET.uCalc(uCalcNET.GetuCalc_Overload_Item__(ItemHandle))
    End Function

    ''' <summary>
    ''' Value and ValueDbl both return Double but read through separate exports, "Value" and
    ''' "ValueDbl". The same split exists as in the setters.
    ''' </summary>
    Public Function Value() As Double
      Return uCalcNET.Value__(ItemHandle)
    End Function

    Public Function ValueByte() As System.Byte
      Return uCalcNET.ValueByte__(ItemHandle)
    End Function

    Public Function ValueInt16() As Int16
      Return uCalcNET.ValueInt16__(ItemHandle)
    End Function

    Public Function ValueInt32() As Int32
      Return uCalcNET.ValueInt32__(ItemHandle)
    End Function

    Public Function ValueInt64() As Int64
      Return uCalcNET.ValueInt64__(ItemHandle)
    End Function

    Public Function ValueSng() As Single
      Return uCalcNET.ValueSng__(ItemHandle)
    End Function

    Public Function ValueDbl() As Double
      Return uCalcNET.ValueDbl__(ItemHandle)
    End Function

    Public Function ValueStr() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.ValueStr__(ItemHandle))
    End Function

    Public Function ValuePtr() As IntPtr
      Return uCalcNET.ValuePtr__(ItemHandle)
    End Function

    Public Function ValueAddr() As IntPtr
      Return uCalcNET.ValueAddr__(ItemHandle)
    End Function

    Public Function Handle() As IntPtr
      Return uCalcNET.Handle_Overload_Item__(ItemHandle)
    End Function

    ''' <summary>
    ''' Pairs ReleaseItem with zeroing ItemHandle. Wrappers copied from this one keep the old value.
    ''' </summary>
    Public Sub Release()
      ReleaseItem()
      ItemHandle = Nothing
    End Sub

    Public Sub New()
      ItemHandle = Nothing
    End Sub

    Public Sub New(ByVal PassedItemHandle As IntPtr)
      ItemHandle = PassedItemHandle
    End Sub

    Public Sub New(ByVal ItemHandleInstance As uCalcNET.uCalc.Item)
      ItemHandle = ItemHandleInstance.ItemHandle
    End Sub

  End Class

  ''' <summary>
  ''' Wraps the IntPtr a uCalcDelegate receives as its Expr parameter. Inside a callback, read
  ''' inputs with ArgCount and the Arg family, then set the result with one of the Return methods or
  ''' signal a failure with ErrorRaise or ErrorRaiseMessage. It has no Release method.
  ''' </summary>
  Public Class Callback
    Public ExprPartHandle As IntPtr

    Public Function Arg(ByVal Index As Int32) As Double
      Return uCalcNET.Arg__(ExprPartHandle, Index)
    End Function

    Public Function ArgCount() As Int32
      Return uCalcNET.ArgCount__(ExprPartHandle)
    End Function

    Public Function ArgObj(ByVal Index As Int32) As uCalcNET.uCalc.Item
      Return New uCalcNET.uCalc.Item(uCalcNET.ArgObj__(ExprPartHandle, Index))
    End Function

    Public Function ArgAddr(ByVal Index As Int32) As IntPtr
      Return uCalcNET.ArgAddr__(ExprPartHandle, Index)
    End Function

    ''' <summary>
    ''' Returns a ParsedExpr over the argument's expression handle, so the callback can evaluate it
    ''' itself, possibly more than once.
    ''' </summary>
    Public Function ArgExpr(ByVal Index As Int32) As uCalcNET.uCalc.ParsedExpr
      Return New uCalcNET.uCalc.ParsedExpr(uCalcNET.ArgExpr__(ExprPartHandle, Index))
    End Function

    Public Function ArgInt32(ByVal Index As Int32) As Int32
      Return uCalcNET.ArgInt32__(ExprPartHandle, Index)
    End Function

    Public Function ArgInt64(ByVal Index As Int32) As Int64
      Return uCalcNET.ArgInt64__(ExprPartHandle, Index)
    End Function

    Public Function ArgPtr(ByVal Index As Int32) As IntPtr
      Return uCalcNET.ArgPtr__(ExprPartHandle, Index)
    End Function

    Public Function ArgStr(ByVal Index As Int32) As String
      Return Marshal.PtrToStringAnsi(uCalcNET.ArgStr__(ExprPartHandle, Index))
    End Function

    ''' <summary>
    ''' Named ReturnDbl but bound to the "Return" export. The other Return methods keep the export's
    ''' type suffix.
    ''' </summary>
    Public Sub ReturnDbl(ByVal Value As Double)
      uCalcNET.Return__(ExprPartHandle, Value)
    End Sub

    Public Sub ReturnInt32(ByVal Value As Int32)
      uCalcNET.ReturnInt32__(ExprPartHandle, Value)
    End Sub

    Public Sub ReturnInt64(ByVal Value As Int64)
      uCalcNET.ReturnInt64__(ExprPartHandle, Value)
    End Sub

    Public Sub ReturnPtr(ByVal Value As IntPtr)
      uCalcNET.ReturnPtr__(ExprPartHandle, Value)
    End Sub

    Public Sub ReturnStr(ByVal Value As String)
      uCalcNET.ReturnStr__(ExprPartHandle, Value)
    End Sub

    ''' <summary>
    ''' Returns the native Int32 unchanged. ErrNumber can be any ErrorNumberEnum member, including
    ''' Err_Customized1 through Err_Customized20 (100 to 119).
    ''' </summary>
    Public Function ErrorRaise(ByVal ErrNumber As uCalcNET.ErrorNumberEnum) As Int32
      Return uCalcNET.ErrorRaise__(ExprPartHandle, ErrNumber)
    End Function

    Public Function ErrorRaiseMessage(ByVal ErrMessage As String) As Int32
      Return uCalcNET.ErrorRaiseMessage__(ExprPartHandle, ErrMessage)
    End Function

    Public Function GetuCalc() As uCalcNET.uCalc
      Return New uCalcNET.uCalc(uCalcNET.GetuCalc_Overload_Callback__(ExprPartHandle))
    End Function

    Public Function Handle() As IntPtr
      Return uCalcNET.Handle_Overload_Callback__(ExprPartHandle)
    End Function

    Public Function OpItem() As uCalcNET.uCalc.Item
      Return New uCalcNET.uCalc.Item(uCalcNET.OpItem__(ExprPartHandle))
    End Function

    Public Sub New()
      ExprPartHandle = Nothing
    End Sub

    Public Sub New(ByVal ExpressionHandle As IntPtr)
      ExprPartHandle = ExpressionHandle
    End Sub

    Public Sub New(ByVal ExprInstance As uCalcNET.uCalc.Callback)
      ExprPartHandle = ExprInstance.ExprPartHandle
    End Sub

  End Class

  ''' <summary>
  ''' Holds one data-type handle, obtained from uCalc.DataTypeOfIndex or Item.GetDataType. Its
  ''' methods allocate, copy, reset, swap, release and format raw values of that type, all addressed
  ''' by untyped IntPtr values.
  ''' </summary>
  Public Class DataType
    Public DataTypeHandle As IntPtr

    ''' <summary>
    ''' The returned address is a bare IntPtr that nothing frees automatically. The matching
    ''' ReleaseArray or ReleaseScalar must receive it through the same DataType handle.
    ''' </summary>
    Public Function AllocArray(ByVal ArraySize As Int32) As IntPtr
      Return uCalcNET.AllocArray__(DataTypeHandle, ArraySize)
    End Function

    Public Function AllocByPtr(ByVal ValuePtr As IntPtr) As IntPtr
      Return uCalcNET.AllocByPtr__(DataTypeHandle, ValuePtr)
    End Function

    Public Function AllocScalar(Optional ByVal Value As String = "") As IntPtr
      Return uCalcNET.AllocScalar__(DataTypeHandle, Value)
    End Function

    Public Function ByteSize() As Int32
      Return uCalcNET.ByteSize__(DataTypeHandle)
    End Function

    Public Function Index() As uCalcNET.BuiltInTypesEnum
      Return uCalcNET.Index__(DataTypeHandle)
    End Function

    Public Function GetItem() As uCalcNET.uCalc.Item
      Return New uCalcNET.uCalc.Item(uCalcNET.GetItem__(DataTypeHandle))
    End Function

    Public Function Name() As String
      Return Marshal.PtrToStringAnsi(uCalcNET.Name_Overload_DataType__(DataTypeHandle))
    End Function

    Public Sub ReleaseArray(ByVal ValuePtr As IntPtr)
      uCalcNET.ReleaseArray__(DataTypeHandle, ValuePtr)
    End Sub

    Public Sub ReleaseScalar(ByVal ValuePtr As IntPtr)
      uCalcNET.ReleaseScalar__(DataTypeHandle, ValuePtr)
    End Sub

    Public Sub ResetArray(ByVal ValuePtr As IntPtr)
      uCalcNET.ResetArray__(DataTypeHandle, ValuePtr)
    End Sub

    Public Sub ResetScalar(ByVal ValuePtr As IntPtr)
      uCalcNET.ResetScalar__(DataTypeHandle, ValuePtr)
    End Sub

    ''' <summary>
    ''' Destination, Source and Index are passed unchanged. The library reads and writes through
    ''' these addresses with no managed bounds check.
    ''' </summary>
    Public Sub SetArray(ByVal Destination As IntPtr, _
                        ByVal Source As IntPtr, _
                        ByVal Index As Int32)
      uCalcNET.SetArray__(DataTypeHandle, Destination, Source, Index)
    End Sub

    Public Sub SetScalar(ByVal Destination As IntPtr, _
                         ByVal Source As IntPtr)
      uCalcNET.SetScalar__(DataTypeHandle, Destination, Source)
    End Sub

    Public Sub SwapScalarValues(ByVal ValuePtrA As IntPtr, _
                                ByVal ValuePtrB As IntPtr)
      uCalcNET.SwapScalarValues__(DataTypeHandle, ValuePtrA, ValuePtrB)
    End Sub

    ''' <summary>
    ''' Overloads adds these alongside Object.ToString rather than hiding it. A call with no
    ''' arguments still returns the default type-name string, not a value's text.
    ''' </summary>
    Public Overloads Function ToString(ByVal ValuePtr As IntPtr) As String
      Return Marshal.PtrToStringAnsi( _
                               uCalcNET.ToString_Overload_DataType_ByPtr__(DataTypeHandle, ValuePtr))
    End Function

    Public Overloads Function ToString(ByVal Value As String) As String
      Return Marshal.PtrToStringAnsi( _
                               uCalcNET.ToString_Overload_DataType_ByStr__(DataTypeHandle, Value))
    End Function

    Public Function Handle() As IntPtr
      Return uCalcNET.Handle_Overload_DataType__(DataTypeHandle)
    End Function

    Public Sub New()
      DataTypeHandle = Nothing
    End Sub

    Public Sub New(ByVal PassedDataTypeHandle As IntPtr)
      DataTypeHandle = PassedDataTypeHandle
    End Sub

    Public Sub New(ByVal DataTypeHandleInstance As uCalcNET.uCalc.DataType)
      DataTypeHandle = DataTypeHandleInstance.DataTypeHandle
    End Sub

  End Class

End Class

''' <summary>
''' Holds one transform handle. FromTo and FromToTransform each return a new wrapper around the
''' handle the library returns, and MathParser pairs the transform with an existing uCalc instance.
''' </summary>
Public Class uCalcTransform
  Public TransformHandle As IntPtr

  ''' <summary>
  ''' Returns a new uCalcTransform rather than updating this one, so callers must keep the returned
  ''' wrapper to use its handle.
  ''' </summary>
  Public Function FromTo(ByVal FromStr As String, Optional ByVal ToStr As String = "") As uCalcNET.uCalcTransform
    Return New uCalcNET.uCalcTransform(uCalcNET.FromTo__( _
                                       TransformHandle, _
                                       FromStr, _
                                       ToStr))
  End Function

  Public Function FromToTransform(ByVal FromStr As String, _
                                  Optional ByVal ToStr As String = "", _
                                  Optional ByVal InputStr As String = "") As uCalcNET.uCalcTransform
    Return New uCalcNET.uCalcTransform(uCalcNET.FromToTransform__( _
                                       TransformHandle, _
                                       FromStr, _
                                       ToStr, _
                                       InputStr))
  End Function

  ''' <summary>
  ''' Passes the given instance's raw handle and wraps the returned handle through
  ''' uCalc.New(IntPtr), so no native instance is created or released here.
  ''' </summary>
  Public Function MathParser(ByVal FMP As uCalcNET.uCalc) As uCalcNET.uCalc
    Return New uCalcNET.uCalc(uCalcNET.MathParser__( _
                              TransformHandle, _
                              FMP.uCalcHandle))
  End Function

  Public Sub Reset()
    uCalcNET.Reset__(TransformHandle)
  End Sub

  Public Sub ResultStr()
    uCalcNET.ResultStr__(TransformHandle)
  End Sub

  Public Sub Transform()
    uCalcNET.Transform__(TransformHandle)
  End Sub

  Public Sub Input(ByVal InputStr As String)
    uCalcNET.Input__(TransformHandle, InputStr)
  End Sub

  ''' <summary>
  ''' Unlike the other wrappers' Release, this makes no native call. It only zeroes TransformHandle,
  ''' so later calls on this wrapper pass IntPtr.Zero.
  ''' </summary>
  Public Sub Release()
    TransformHandle = Nothing
  End Sub

  ''' <summary>
  ''' FromToTransform runs while TransformHandle still holds its default IntPtr.Zero, so the native
  ''' call receives a zero handle. The handle of the temporary wrapper it returns is then copied
  ''' into this one.
  ''' </summary>
  Public Sub New(ByVal FromStr As String, _
                 Optional ByVal ToStr As String = "", _
                 Optional ByVal InputStr As String = "")
    TransformHandle = FromToTransform(FromStr, ToStr, InputStr).TransformHandle
  End Sub

  Public Sub New(ByVal THandle As IntPtr)
    TransformHandle = THandle
  End Sub

  Public Sub New(ByVal TransformInstance As uCalcNET.uCalcTransform)
    TransformHandle = TransformInstance.TransformHandle
  End Sub

End Class

''' <summary>
''' Members take implicit values from 0 upward, so Type_Float_Double is 14 and Type_String is 21.
''' DataTypeOfIndex and Index exchange these integers with the library, so inserting a member would
''' shift every later value.
''' </summary>
Public Enum BuiltInTypesEnum As Integer
    Type_Unspecified
    Type_Auto
    Type_Boolean
    Type_Integer_8
    Type_Integer_8u
    Type_Integer_16
    Type_Integer_16u
    Type_Integer_32
    Type_Integer_32u

    Type_Integer_64
    Type_Integer_64u

    Type_Integer_128
    Type_Integer_128u

    Type_Float_Single
    Type_Float_Double
    Type_Float_Extended

    Type_Size_t

    Type_Complex
    Type_Decimal
    Type_BigNum

    Type_Date
    Type_String
    Type_String_LPCSTR
    Type_String_Fixed
    Type_String_Wide

    Type_List_Stack
    Type_List_Table
    Type_List_Sorted

    Type_Null
    Type_Void
    Type_Any
    Type_Pointer
    Type_Omni
    Type_UserDefined
    Type_DataType
    Type_Namespace

    Type_IntPtr

    Type_ADDR
    Type_uCalcPtr
    Type_Item
    Type_ParsedExpr
    Type_uCalcCallback


    Type_Object
    Type_Intrinsic
  End Enum
''' <summary>
''' The first eleven parameters of DefineDataType follow this order, from ByteSize (0) through
''' SwapScalarValues (10). The ToString parameter has no member here.
''' </summary>
Public Enum DataTypeConstruction As Integer
  TypeConstr_ByteSize
  '-------------------
  TypeConstr_AllocArray
  TypeConstr_AllocScalar
  TypeConstr_AllocByPtr
  '-------------------
  TypeConstr_ReleaseArray
  TypeConstr_ReleaseScalar
  TypeConstr_ResetScalar
  TypeConstr_ResetArray
  '-------------------
  TypeConstr_SetArrayValue
  TypeConstr_SetScalarValue
  TypeConstr_SwapScalarValues
End Enum
''' <summary>
''' Values 0, 1 and 2, in the order listed, are sent by ErrorResponse.
''' </summary>
Public Enum ErrorHandlerResponseEnum
  ErrorAbort
  ErrorResume
  ErrorReRaise
End Enum
''' <summary>
''' Err_None is 0 and the built-in errors count up to Err_Float_Underflow at 23. Nothing is named
''' between 24 and 99.
''' </summary>
Public Enum ErrorNumberEnum
  Err_None
  Err_Dynamically_Defined
  Err_Syntax_Error
  Err_Undefined_Identifier
  Err_FileNotFound
  Err_Unrecognized_Token
  Err_Unrecognized_Command
  Err_Datatype_Mismatch
  Err_Invalid_Argument_Count
  Err_Invalid_Definition
  Err_CodeBlock_Error
  Err_Undefined_Callback
  Err_ErrorMessageAlreadyDefined
  Err_ItemCannotBeModified
  Err_Unrecognized_Class_Member
  Err_Unrecognized_Namespace_Member
  Err_Unbalanced_Quote
  Err_ValueCannotBeAssigned
  Err_Array_Bounds_Exceeded
  Err_Float_Division_By_Zero
  Err_Float_Inexact_Result
  Err_Float_Invalid_Operation
  Err_Float_Overflow
  Err_Float_Underflow
  ''' <summary>
  ''' Fixed at 100, so Err_Customized1 through Err_Customized20 run 100 to 119. Inserting a built-in
  ''' error above this line will not move them.
  ''' </summary>
  Err_Customized1 = 100
  Err_Customized2
  Err_Customized3
  Err_Customized4
  Err_Customized5
  Err_Customized6
  Err_Customized7
  Err_Customized8
  Err_Customized9
  Err_Customized10
  Err_Customized11
  Err_Customized12
  Err_Customized13
  Err_Customized14
  Err_Customized15
  Err_Customized16
  Err_Customized17
  Err_Customized18
  Err_Customized19
  Err_Customized20
End Enum
''' <summary>
''' Each single exception is a distinct bit: Inexact 1, Underflow 2, Overflow 4, DivisionByZero 8
''' and Invalid 16. AllExceptions is their sum, 31, so masks can be built with Or.
''' </summary>
Public Enum FPEnvExceptionEnum
  DivisionByZero = 8
  Inexact = 1
  Invalid = 16
  Overflow = 4
  Underflow = 2
  AllExceptions = 31
End Enum
''' <summary>
''' The four values are passed through to FPEnvSetRounding unchanged and are the values
''' FPEnvGetRounding is typed to return.
''' </summary>
Public Enum FPEnvRoundingEnum
  Round_Down = &H200
  Round_ToNearest = &H0
  Round_TowardZero = &H300
  Round_Up = &H100
End Enum
''' <summary>
''' GroupLeftToRight is 0, which is DefineOperator's default, and GroupRightToLeft is 1.
''' </summary>
Public Enum GroupingEnum
  GroupLeftToRight
  GroupRightToLeft
End Enum
''' <summary>
''' Members are sequential ordinals from AnyItem (0) to MiscItem (52), not bit flags, so combining
''' them with Or gives a different member rather than a set. Combine them through Properties().
''' </summary>
Public Enum ItemIsEnum
  AnyItem
  '----------------------------------------------
  LeftToRight
  RightToLeft
  '----------------------------------------------
  DataType
  Array
  Class_
  Namespace_
  Variable
  LocalVariable
  Function_
  Operator_
  FunctionOrOperator
  Prefix
  Infix
  Postfix
  '----------------------------------------------
  AddressOwner
  '----------------------------------------------
  ByVal_
  ByRef_

  ByCopy
  ByExpr
  ByHandle
  '----------------------------------------------
  IntPtr
  '----------------------------------------------
  Optional_
  VariableNumberOfArgs
  RegEx
  '----------------------------------------------
  LiteralItem
  '----------------------------------------------
  Locked
  Transform
  InTable 'Text stored in callback item accessable as a list
  ItemDef 'Item name/definition stored in the callback item
  ErrorHandler
  StopNow
  '----------------------------------------------
  ApiCall
  CaseSensitive
  QuotedText
  '----------------------------------------------
  ChangeMulti 'Do MultiDefine Change
  ExpandArg
  IgnoreStatementSep
  IgnoreCodeBlock
  SyntaxStop
  SkipEvalExpand
  ExprUnit
  EagerArg
  SkipSyntax
  WhiteSpaceCounts
  IgnoreQuote
  '----------------------------------------------
  UpToEndOrSeparator
  UpToUserStop
  EvalStrOutput
  SkipOutput
  '----------------------------------------------
  DefaultSettings
  '----------------------------------------------
  NotFound
  MiscItem
End Enum
''' <summary>
''' License_Demo is 0 and later members count up by one. The value reaches the library through
''' License and the licensing constructor.
''' </summary>
Public Enum LicenseTypeEnum
  License_Demo
  License_FMP_Free
  License_FMP_Standard_32
  License_FMP_Standard_64
  License_FMP_32_and_64
  License_LanguageBuilder
  License_GeneralParser
  License_Interpreter
  License_ConsoleCalc
  License_WindowsCalc
  License_StringLib
  License_Transform
  License_TransformLib
  License_Search
  License_SearchLib
  License_Library1
  License_Library2
  License_Beta
  License_Debugger
  License_uCalc_All
  License_Developer
  License_EndUser

End Enum
Public Enum TokenEnum
  None
  Generic
  Empty
  AlphaNumeric
  ArgSeparator
  CodeBlock
  CodeBlockMatch
  MemberAccess
  Literal
  StatementSep
  WhiteSpace
  Reducible
  Eof
  CurrentThread
  LocalVar
  StaticVar
  ''' <summary>
  ''' DefineNow is pinned at 15, and the members after it continue from there, TempDef 16 through
  ''' EvalSpace 23.
  ''' </summary>
  DefineNow = 15 'performed at parse time
  TempDef
  EvalInsert
  EvalDuringParse
  ExpandInsert
  FileInclude
  CurrentSpace
  DefSpace
  EvalSpace
End Enum
''' <summary>
''' False_ is 0 and True_ is 1. This differs from CInt(True), which HandleOf and GetItemOf send as
''' -1.
''' </summary>
Public Enum TrueFalseEnum
  False_
  True_
End Enum

''' <summary>
''' Receives one IntPtr, which can be wrapped with Callback.New(IntPtr) to read arguments and set
''' results. Instances passed to the library should be kept reachable, for example with PinAddr.
''' </summary>
Public Delegate Sub uCalcDelegate(ByVal Expr As IntPtr)
End Module
