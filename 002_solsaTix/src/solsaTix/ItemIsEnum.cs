//ItemIsEnum.cs

using System;

namespace solsaTix {     //Enumerators used with the .NET solsaTix methods

    //ItemIs flags, used with fItemIs3 in uC_Item; this defines the type of item in 
    //the language; we can ask, for example, whether it is a Data Type
    //to process data type definitions.  But this is rarely called in a 
    //program, since usually the language designer is only concerned with 
    //handling his own language (which he can do much easier through the GUI).
    //Bits are stored in various operations, for example, a likely query would be
    //IsDataType, which checks to see if  itemIs.IsDataType(); 
    public enum ItemIsEnum {
        AnyItem = 0,                                //Used internally
        LeftToRight = 1,                            //Left To Right
        RightToLeft = 2,                            //Right To Left
        DataType = 3,                               //Data Type
        Array = 4,                                  //Array
        Class = 5,                                  //Class
        NameSpace = 6,                              //NameSpace
        Variable = 7,                               //Variable
        LocalVariable = 8,                          //Local Variable
        Function = 9,                               //Function
        Operator = 10,                              //Operator
        FunctionOrOperator = 11,                    //Either function or operator
        Prefix = 12,                                //Prefix
        Infix = 13,                                 //Infix
        Postfix = 14,                               //Postfix
        AddressOwner = 15,                          //Address-Of Owner
        ByVal = 16,                                 //By-value argument
        ByRef = 17,                                 //By-reference argument
        ByCopy = 18,                                //By-copy argument
        ByExpr = 19,                                //By-Expression argument
        ByHandle = 20,                              //By-Handle argument
        Pointer = 21,                               //Pointer
        Optional = 22,                              //Optional argument
        VariableNumberOfArgs = 23,                  //VariableNumberOfArgs (VARARGS)
        RegEx = 24,                                 //Regular Expression
        LiteralItem = 25,                           //Literal Item
        Locked = 26,                                //Item locked, cannot use set methods
        Transform = 27,                             //Item with EvalStr eval string defined on body
        InTable = 28,                               //The item is defined in the table.  If not set, then it has been implied by a variable definition.
        ItemDef = 29,                               //The item is a definition template, for example, DEF I1, so that VAR I1,X defines a variable.
        ErrorHandler = 30,                          //Item is an error handler
        StopNow = 31,                               //Token abruptly stops program
        ApiCall = 32,                               //API Call argument
        CaseSensitive = 33,                         //Case Sensitive
        QuotedText = 34,                            //Quoted text on ItemName
        ChangeMulti = 35,                           //change MULTI setting; symbol lookup for mutiple spaces
        ExpandArg = 36,                             //Expand argument string
        IgnoreStatementSep = 37,                    //Ignore built-in handling of statment sep
        IgnoreCodeBlock = 38,                       //Ignore built-in handling of code blocks
        SyntaxStop = 39,                            //Items on syntax after an error has repaired, stop immediately for right-associated items
        SkipEvalExpand = 40,                        //Skip Eval and Expand in UserStop handling
        ExprUnit = 41,                              //Item is an expression unit
        EagerArg = 42,                              //Item will eager eval as an argument
        SkipSyntax = 43,                            //Item has been completely skipped due to the syntax stop; #00008 -- replaces skip argument
        WhiteSpaceCounts = 44,                      //Whitespace Counts as part of the token during string parsing.  (single-quotes lit, for example)
        IgnoreQuote = 45,                           //Ignore quotes, for handling of quotes within quotes
        UpToEndOrSeparator = 46,                    //User Option: Up To End Or Separator - used only for array processing to tell when actual value ends
        UpToUserStop = 47,                          //EvalStr/EValStr1 UserStop type
        EvalStrOutput = 48,                         //EvalStr/EValStr1 UserStop output mode
        SkipOutput = 49,                            //UserStop skip output
        DefaultSettings = 50,                       //Insert Default Settings
        NotFound = 51,                              //Item Not Found
        MiscItem = 52                               //Misc item, not a function or operator, for example, "then" or "else" operator, sets the per-statement context at the StateInit phase
    }

    //tuTokenType (Private tuToken Variable .TokenType)
    //Only some token types are used for comparison; i.e., few variable definition handling
    //Only certain types are helpful to create new tokens from calling functions
    public enum TokenEnum {
        None = 0,
        Generic = 1,                                //Generic (default)
        Empty = 2,                                  //Empty
        AlphaNumeric = 3,                           //AlphaNumeric
        ArgSeparator = 4,                           //Argument Separator
        CodeBlock = 5,                              //Code Block
        CodeBlockMatch = 6,                         //Code Block Match
        MemberAccess = 7,                           //Member Access
        Literal = 8,                                //Literal Text
        StatementSep = 9,                           //Statement Separator
        WhiteSpace = 10,                            //WhiteSpace
        Reducible = 11,                             //Reducible
        Eof = 12,                                   //End of File
        CurrentThread = 13,                         //Current Thread
        LocalVar = 14,                              //Local Variable (1)
        StaticVar = 15,                             //Static Variable (2)
        DefineNow = 15,                             //Define Now (2) (same as static)
        TempDef = 16,                               //Temp Def (in Def space) #00009
        EvalInsert = 17,                            //EvalInsert (in eval space) #00009
        EvalDuringParse = 18,                       //EvalDuringParse (in eval space) #00009
        ExpandInsert = 19,                          //ExpandInsert (in eval space) #00009
        FileInclude = 20,                           //FileInclude (in def space)  #00009 
        CurrentSpace = 21,                          //In current space
        DefSpace = 22,                              //In definition space
        EvalSpace = 23                              //In evaluation space
    }
    public enum LicenseTypeEnum {
        License_Demo = 0,
        License_FMP_Free = 1,
        License_FMP_Standard_32 = 2,
        License_FMP_Standard_64 = 3,
        License_FMP_32_and_64 = 4,
        License_LanguageBuilder = 5,
        License_GeneralParser = 6,
        License_Interpreter = 7,
        License_ConsoleCalc = 8,
        License_WindowsCalc = 9,
        License_StringLib = 10,
        License_Transform = 11,
        License_TransformLib = 12,
        License_Search = 13,
        License_SearchLib = 14,
        License_Library1 = 15,
        License_Library2 = 16,
        License_Beta = 17,
        License_Debugger = 18,
        License_solsaTix_All = 19,
		License_Developer = 20,
        License_EndUser = 21
    }

    public enum TrueFalseEnum {
        False = 0,
        True = 1
    }

}
