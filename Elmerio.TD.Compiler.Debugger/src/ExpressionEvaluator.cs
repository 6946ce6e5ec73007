/*
 * Evaluates debugger watch expressions and "Set" assignments, written in the source language,
 * against the paused debuggee. EvaluateExpression puts the text into a CodeLine under the current
 * code block and runs the compiler's analysis on it to get a typed Statement. It then walks the
 * expression tree: LoadExpression sends each node to CallFunction, EvaluateOperation, LoadLiteral
 * or LoadReference. Each of these returns a string that is either literal text or a name or path
 * the debugger can resolve. Runtime helpers are invoked through EvaluateFunctionCall using
 * "assembly!Namespace.Type.Method" names. GetStringValue and GetResultValue turn the result into
 * display text, or SetVariable writes it back; failures in lookup, analysis or evaluation come
 * back as the returned string.
 */
namespace Elmerio.TD.Compiler.Debugger
{
	using System;
	using System.Globalization;
	using System.Collections.Generic;
	using System.Text;
	using Elmerio.TD.Compiler.DOM;
	using Elmerio.TD.Compiler.Typhoon;

	using Microsoft.Samples.Debugging.MdbgEngine;

	/// <summary>
	/// Holds no state of its own apart from the debugger, so one instance can serve any number of
	/// evaluations as long as the debugger's current frame is the one meant.
	/// </summary>
	class ExpressionEvaluator
	{
		/// <summary>
		/// Every debuggee read, write and call goes through this debugger, always against frame 0.
		/// </summary>
		TDDebugger debugger;
		internal ExpressionEvaluator(TDDebugger tdDebugger)
		{
			this.debugger = tdDebugger;
		}

		/// <summary>
		/// With bFormat set, the result gets a type label such as "Number: 15"; without it, string
		/// types are only wrapped in quotes. A successful assignment returns "SET!" instead of a
		/// value.
		/// </summary>
		internal string EvaluateExpression(string expression, bool bFormat)
		{
			CodeBlock hostCodeBlock;
			try
			{
				hostCodeBlock = debugger.GetCurrentCodeBlock();
			}
			catch(Exception ex)
			{
				return ex.Message;
			}

			if(hostCodeBlock == null )
				return "could not find host dom object";

			CodeLine expressionLine = new CodeLine(hostCodeBlock);
			hostCodeBlock.Children.Add(expressionLine);
			// The prefix check is case-sensitive and needs the trailing space: "Set nCount = 5" is
			// analysed as an assignment with the text "nCount = 5".
			if(expression.StartsWith("Set "))
			{
				expressionLine.StatementType = StatementType.StateSet;
				expression = expression.Substring("Set ".Length);
			}

			expressionLine.Text = expression;
			// CodeLine.Analyze records an analysis error and goes on, so the errors it adds are
			// returned here as the ones it would have thrown.
			int errorCount = CompilationContext.ErrorEngine.Count;
			try
			{
				expressionLine.Analyze(AnalyzeScope.Code);
				// The error at index errorCount is the first one added by this analysis, so only
				// the new error is reported.
				if(CompilationContext.ErrorEngine.Count > errorCount)
					return CompilationContext.ErrorEngine.ErrorDescription(CompilationContext.ErrorEngine[errorCount]);
			}
			catch(AnalyzeException ex)
			{
				return CompilationContext.ErrorEngine.ErrorDescription(ex);
			}
			catch(Exception ex)
			{
				return ex.Message;
			}

			// For an assignment, StateExpression is the right-hand side and StateLExpression is
			// the target; for a plain watch, only StateExpression is used.
			Statement evalStatement = expressionLine.Statement;
			Expression evalExpression = evalStatement.StateExpression;


			EvaluationContext evalContext = new EvaluationContext();
			evalContext.EvalStatement = evalStatement;
			// HostFunction is null when the block's parent is not a Function; parameter,
			// local-variable and message-parameter lookups depend on it.
			evalContext.HostFunction = hostCodeBlock.Parent as Function;

			string resultValue = null;
			try
			{
				// The value is computed first. The target is then loaded through LoadReference,
				// which skips the element fetch for the Set target, so an indexed target comes
				// back as "name,index1,index2" for SetVariable to split.
				string eval = LoadExpression(evalExpression, evalContext);
			
				if(expressionLine.StatementType == StatementType.StateSet)
				{
					string varName = LoadReference(evalStatement.StateLExpression, evalContext);					
					SetVariable(varName, evalStatement.StateLExpression, eval, evalStatement.StateExpression);
					resultValue = "SET!";
				}
				else
					resultValue = GetResultValue(eval, evalExpression, bFormat);
			}
			catch(Exception ex)
			{
				return ex.Message;
			}
			
			return resultValue;

		}


		/// <summary>
		/// Returns null for expression types not handled here. For other types the string is either
		/// literal text (quoted for strings) or something the debugger resolves, such as a variable
		/// name or the variable holding a call's result.
		/// </summary>
		string LoadExpression(Expression expression, EvaluationContext evalCtx)
		{
			string value = null;
			switch(expression.ExpressionType)
			{
				case Expression.ExpType.ExpTypeFunctionCall:
					value = CallFunction(expression.Singleton as FunctionCall, evalCtx);
					break;
				case Expression.ExpType.ExpTypeOp:
					value = EvaluateOperation(expression, evalCtx);
					break;
				case Expression.ExpType.ExpTypeLiteral:
					value = LoadLiteral(expression.Singleton as Literal);
					break;
				case Expression.ExpType.ExpTypeReference:
					value = LoadReference(expression.Singleton as Reference, evalCtx);
					break;
			}

			return value;
		}

		/// <summary>
		/// Both operands are first reduced to display text with GetStringValue, so operators work
		/// on that text and not on debuggee objects. Concatenation is wrapped in quotes so later
		/// steps treat it as a string literal. Other operators parse both sides as decimal: "2" and
		/// "3" with OpAdd give "5". If either side does not parse, the two texts are simply joined,
		/// so "a" with "b" gives "ab" whatever the operator. A zero divisor throws, and
		/// EvaluateExpression returns that message.
		/// </summary>
		string EvaluateOperation(Expression expression, EvaluationContext evalCtx)
		{
			string operandValue1 = LoadExpression(expression.Operand1, evalCtx);
			string operandValue2 = LoadExpression(expression.Operand2, evalCtx);
			string op1 = GetStringValue(operandValue1, expression.Operand1.ConvertedType);
			string op2 = GetStringValue(operandValue2, expression.Operand2.ConvertedType);

			string result = "";

			if(expression.OpType == OperatorType.OpConcat)
				result = "\"" + op1 + op2 + "\"";
			else if(expression.OpType == OperatorType.OpEquals)
			{
				// Equality compares the display texts exactly, so "5" and "5.0" count as
				// different.
				bool eval = (op1 == op2) ? true : false;
				result = eval.ToString().ToUpper(CultureInfo.InvariantCulture); //Sal expression return true in uppercase
			}
			else if(expression.OpType == OperatorType.OpNotEquals)
			{
				bool eval = (op1 != op2) ? true : false;
				result = eval.ToString().ToUpper(CultureInfo.InvariantCulture); 
			}
			else
			{
				decimal left = 0;
				decimal right = 0;
				
				// Only reached for operators other than concatenation, equals and not-equals; an
				// operator missing from the switch below throws even when both sides are numeric.
				if(decimal.TryParse(op1, out left) && decimal.TryParse(op2, out right))
				{
					switch(expression.OpType)
					{
						case OperatorType.OpAdd:
							result = (left + right).ToString();
							break;
						case OperatorType.OpSub:
							result = (left - right).ToString();
							break;
						case OperatorType.OpMultiply:
							result = (left * right).ToString();
							break;
						case OperatorType.OpDivide:
							result = (left / right).ToString();
							break;
						case OperatorType.OpLessThan:
							result = (left < right).ToString();
							break;
						case OperatorType.OpLTEquals:
							result = (left <= right).ToString();
							break;
						case OperatorType.OpGreaterThan:
							result = (left > right).ToString();
							break;
						case OperatorType.OpGTEquals:
							result = (left >= right).ToString();
							break;
						default:
							throw new Exception("Unsupported operatorion type: " + expression.OpType);
					}
				}
				else
					result = op1 + op2;

			}

			return result;
		}

		/// <summary>
		/// Drops everything up to and including the first '[' and turns every ']' into '!', so an
		/// IL type name "[Core]Ns.Type" becomes "Core!Ns.Type", the form EvaluateFunctionCall
		/// takes. Text without '[' is returned unchanged.
		/// </summary>
		string ConvertILString(string ilStr)
		{
			//[Debug!DebugTemplate.Startup]Startup.pvtBT.WebForm!Startup:pvtBT.WebForm, (System.Object)
			string resultStr = ilStr;

			int scopeEndIndex = resultStr.IndexOf('[');
			if(scopeEndIndex != -1)
			{
				resultStr = resultStr.Substring(scopeEndIndex + 1);
				resultStr = resultStr.Replace(']', '!');
			}

			return resultStr;
		}

		/// <summary>
		/// Writes a value into the debuggee according to the target's converted type. Number-like
		/// types are parsed with Decimal.Parse and stored through the type's set_Value. Strings are
		/// created in the debuggee and, for a plain String, assigned directly. Columns get
		/// set_Text. Indexed targets go through the runtime array's SetValue. Any other type
		/// throws.
		/// </summary>
		void SetVariable(string variableName, Reference varRef, string value, Expression valueExpr)
		{
			Datatype varRefDataType = varRef.ConvertedType;
			Datatype valueExprDataType = valueExpr.ConvertedType;

			value = GetStringValue(value, valueExprDataType);

			// The value is quoted so that Decimal.Parse, DateTime.Parse and NewString all receive
			// a string literal: 5 becomes "5".
			if(!value.StartsWith("\""))
				value = '"' + value + '"';

			string varTypeName = ConvertILString(varRefDataType.ToILString(""));
			string setFunctionName = null;
			string[] arrayArgs = null;

			// variableName arrives as "arr,1,2". It is split into the name "arr" and the index
			// texts "1" and "2". Two indices select SetValue2; one index keeps plain SetValue.
			if(varRef.IsIndexed)
			{
				setFunctionName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.SetValue";

				int indexOf = variableName.IndexOf(',');
				arrayArgs = variableName.Substring(indexOf+ 1).Split(',');
				variableName = variableName.Substring(0, indexOf);

				int indexCount = arrayArgs.Length;
				if(indexCount > 1)
					setFunctionName += indexCount.ToString();
			}
			else if(varRefDataType == Datatype.Decimal || varRefDataType == Datatype.Long || 
					varRefDataType == Datatype.TextBoxDecimal)
			{
				// The parsed decimal replaces value, so set_Value receives the debuggee variable
				// holding the Decimal and not the text.
				setFunctionName = varTypeName + ".set_Value";
				string val = null;
				debugger.EvaluateFunctionCall("mscorlib!System.Decimal.Parse", 0, new string[] {value}, out val);
				value = val;
			}
			else if(varRefDataType == Datatype.TextBoxString || varRefDataType == Datatype.String)
			{
				// For a plain String no setter is chosen, so the new string is assigned by
				// debugger.SetVariable below.
				value = debugger.NewString(value);
				if(varRefDataType == Datatype.TextBoxString)
					setFunctionName = varTypeName + ".set_Value";
			}
			else if(varRefDataType == Datatype.Date || varRefDataType == Datatype.TextBoxDateTime)
			{
				// A Date variable keeps the text, which SetVariable converts to its SalDate.
				if(varRefDataType == Datatype.TextBoxDateTime)
				{
					string val = null;
					debugger.EvaluateFunctionCall("mscorlib!System.DateTime.Parse", 0, new string[] {value}, out val);
					value = val;
					setFunctionName = varTypeName + ".set_Value";
				}
			}			
			else if(varRefDataType.IsDescendantOf(Datatype.Column))
			{
				value = debugger.NewString(value);
				setFunctionName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalColumn.set_Text";

			}			
			else
				throw new Exception("Unable to set variable of type " + varRefDataType);

			// A null value means the debuggee conversion above produced no result to assign.
			if(value == null)
				throw new Exception("set failed");

			if(setFunctionName != null)
			{
				//invoke set on controls
				List<string> args = new List<string>();
				args.Add(variableName);
				args.Add(value);

				// Index arguments follow the target and the value, matching the order SetValue
				// expects here: array, value, indices.
				if(arrayArgs != null)
					args.AddRange(arrayArgs);
				
				string setVal = null;
				StopReason rsn = debugger.EvaluateFunctionCall(setFunctionName, 0, args.ToArray(), out setVal);
				if( rsn != StopReason.EvalComplete)
					throw new Exception("set failed: " + rsn.ToString());
			}
			else if(!debugger.SetVariable(variableName, 0, value))
				throw new Exception("set failed");

		}

		//spec{eval value}
		string GetResultValue(string varName, Expression expression, bool bFormat)
		{
			Datatype dType = expression.ConvertedType;
			string value = null;
			//literals, c# operators can be evaluated as they are
			if(expression.ExpressionType == Expression.ExpType.ExpTypeOp)
			{
				if(expression.OpType == OperatorType.OpConcat && 
					varName != null && varName.Length >= 2 &&
					varName[0] == '"' && varName[varName.Length - 1] == '"')//C# returns string \"str\"
				{
					value = varName.Length == 2 ? string.Empty : varName.Substring(1, varName.Length - 2);
				}
				else
					value = varName;
			}
			else if(expression.ExpressionType == Expression.ExpType.ExpTypeLiteral)
				value = varName;
			else
				value = GetStringValue(varName, expression.ConvertedType);


			if(!bFormat)
			{
				if(dType == Datatype.String || dType == Datatype.TextBoxString || dType == Datatype.ColumnString)
				{
					// The debuggee shows a null string as "<null>", and it is displayed as the
					// quoted word Null.
					if(value == "<null>")
						return "\"Null\"";
					else
						return '\"' + value + '\"';
				}
				else
					return value;
			}
			else
			{
				//eg. Number: 15, String: foo, Date/Time: 2007-07-27 07:08:44, UDV: Not Null, Handle: Null
				if( dType == Datatype.Decimal || dType == Datatype.Long || dType == Datatype.TextBoxDecimal ||
					dType == Datatype.MessageParam || dType == Datatype.ColumnDecimal)
				{
					return "Number: " + value;
				}
				else if(	dType == Datatype.Date || dType == Datatype.DateNative || 
							dType == Datatype.TextBoxDateTime || dType == Datatype.ColumnDateTime)
				{
					return "Date/Time: " + value;
				}
				else if(	dType == Datatype.String || dType == Datatype.TextBoxString || 
							dType == Datatype.ColumnString)
				{
					if(value == "<null>")
						return "String: Null";
					else
						return "String: \"" + value + "\"";
				}
				else if(dType == Datatype.Object)
				{
					// An empty varName means nothing was evaluated at all. A non-empty value means
					// an object was found, and the object's text itself is not shown.
					if(string.IsNullOrEmpty(varName))
						return "Could not evaluate";
					else if(!string.IsNullOrEmpty(value))
						return "UDV: Not Null";
					else
						return "UDV: ";
				}
				else if(	dType == Datatype.AnyWindow || dType == Datatype.ChildGrid ||
							dType == Datatype.ParentGrid || dType == Datatype.ParentWindow ||
							dType == Datatype.MDI || dType == Datatype.Form)
				{
					// Window handles display as Null when they are empty or null, and otherwise as
					// the debugger's own text.
					return "Handle: " + (string.IsNullOrEmpty(value) || value == "<null>" ? "Null" : value);
				}
				else
					return value;
			}
		}
		
		//return string representation of variable

		//spec{get var}
		string GetStringValue(string varName)
		{
			try
			{
				MDbgValue resultValue = debugger.GetVariable(varName, 0);
				if(resultValue == null)
					return string.Empty;
				else if(varName == "this")
					return resultValue.TypeName;
				else
					return resultValue.GetStringValue(0, false).Trim('"');//false for no implicit deref (which results in ampersand value)
			}
			catch
			{
				return string.Empty;
			}
		}

		//spec{get val}
		string GetStringValue(string varName, Datatype dType)
		{
			if(string.IsNullOrEmpty(varName))
				return string.Empty;

			else if(IsLiteralValue(varName))
			{
				return varName.Trim('"');
			}
			else
			{
				string resultVal = null;
				string resultInfo = "System.Object.ToString";

				// Grids are left out of the control branch; being grids, they are read directly
				// further down unless they are arrays.
				if(dType.IsControl && dType != Datatype.ChildGrid && dType != Datatype.ParentGrid)
				{
					if(dType == Datatype.ColumnDateTime)
					{
						resultInfo = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalColumnDate.get_StringValue";
					}
					else if(dType == Datatype.ColumnDecimal)
					{
						resultInfo = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalColumnDecimal.get_StringValue";
					}
					else if(dType.IsDescendantOf(Datatype.Column))
					{
						resultInfo = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalColumn.get_Text";
					}
					else
					{
						const string winAssembly = "Elmerio.TD.Runtime.Wpf.Emulation.IControl";
						resultInfo = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + 
							"!" + winAssembly + ".get_Text";
					}
				}
				else if(dType == Datatype.DataObject)
				{
					resultInfo = AssemblyUtils.GetAssemblyName(RuntimeAssembly.Database) + "!Elmerio.TD.Runtime.Database.SqlHandle.get_IsConnected";
				}
				else if(dType == Datatype.FileHandle)
				{
					return "File Handle: " + GetStringValue(varName);
				}
				else if(!dType.IsArray)
				{
					if(	dType == Datatype.Boolean || dType == Datatype.String || 
						dType == Datatype.DateNative || dType == Datatype.DecimalNative || 
						dType.IsWindow || dType.IsGrid)
					{
						return GetStringValue(varName);
					}
				}

				
				// Only UserError is reported here; any other stop reason goes on to read whatever
				// result variable was returned.
				StopReason rsn = debugger.EvaluateFunctionCall(resultInfo, 0, new string[] {varName}, out resultVal);
				if(rsn == StopReason.UserError)
					return "Error evaluating " + varName;

				resultVal = GetStringValue(resultVal);
				// A getter that threw on a null value leaves exception text as the result. For
				// string types this is shown as empty, and for all other types as "Null".
				if(resultVal.StartsWith("System.ArgumentNullException"))
				{
					if(dType == Datatype.String || dType == Datatype.StringOrBinary || dType == Datatype.StringNative)
						return string.Empty;
					else
						return "Null";
				}
				else if(dType == Datatype.DataObject)
				{
					if(resultVal == "True")
						return "SQL Handle: Connected";
					else
						return "SQL Handle: Not Connected";
				}
				else 
					return resultVal;

			}
		}

		/// <summary>
		/// Builds an array description by calling the runtime array's get_Rank and then, for each
		/// dimension from 0, get_LowerBound and get_UpperBound. Each call's result variable is read
		/// back as text. A rank that does not parse as an integer counts as 0, leaving only the
		/// type label.
		/// </summary>
		string GetArrayExpandInfo(Expression expression, string varName)
		{
			//eg. Number: [1:5] <--Expandable Value
			string methodName = null;
			string result = null;
			string info = "";
			
			//rank
			methodName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.get_Rank";
			debugger.EvaluateFunctionCall(methodName, 0, new string[] {varName}, out result);
			string rankStr;
			debugger.GetVariableAsString(result, 0, out rankStr);

			//basearray type
			if(expression.ConvertedType.IsNumeric)
				info = "Array Number ";
			else if(expression.ConvertedType.IsObject)
				info = "Array UDV";
			else
				info = "Array " + expression.ConvertedType.ToString();

			int rank;
			if(!int.TryParse(rankStr, out rank))
				rank = 0;

			//dimension range
			string[] args = null;
			for(int i = 0; i < rank; i++)
			{
				//get lower bound
				methodName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.get_LowerBound";
				args = new string[] {varName, i.ToString()};
				debugger.EvaluateFunctionCall(methodName, 0, args, out result);

				string value;
				debugger.GetVariableAsString(result, 0, out value);
				info += "[" + value + ":";
			
				//get upper bound
				methodName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.get_UpperBound";
				debugger.EvaluateFunctionCall(methodName, 0, args, out result);

				debugger.GetVariableAsString(result, 0, out value);
				info += value + "]";
			}

			return info;
		}

		/// <summary>
		/// Because OpEquals and OpNotEquals produce uppercase TRUE or FALSE, a comparison result
		/// fed into another expression is treated as a literal and not looked up as a variable.
		/// </summary>
		bool IsLiteralValue(string value)
		{
			//if the first character of sal value is digit, +,-, ' or ", it is a literal value
			//TRUE and FALSE are also classed as literal values.
			//note that C# returns "" for empty strings
			if(string.IsNullOrEmpty(value))
				return false;

			char firstChar = value[0];

			if(char.IsNumber(firstChar) || firstChar == '+' || firstChar == '-' || firstChar == '\'' || firstChar == '"')
				return true;

			if(value == "TRUE" || value == "FALSE")
				return true;

			return false;
		}

		//returns a C# expression that gets the .NET var(s) nearest to current scope
		string LoadReferenceScope(Reference reference, EvaluationContext evalCtx)
		{
			ScopeSwitchList scope = reference.ScopeLoads;

			StringBuilder stringBuilder = new StringBuilder();

			//separated function variables
			Reference.ConvertedRefType cRefType = reference.ConvertedReferenceType;
			if(cRefType == Reference.ConvertedRefType.LocalVariable || cRefType == Reference.ConvertedRefType.FunctionParameter || cRefType == Reference.ConvertedRefType.FunctionByRefParameter)
			{
				if(reference.HostFunctionSepVars)
				{
					stringBuilder.Append("SAL$FunctionBindCtx").Append('.');
				}
			}

			LinkedListNode<ScopeSwitchInfo> scopeNode = scope.Last;
			while(scopeNode != null)
			{
				//start building up the expression
				ScopeSwitchInfo switchInfo = scopeNode.Value;

				// Every segment after the first gets a leading dot; ToArrayElement removes that
				// dot again before adding its indices.
				if(stringBuilder.Length != 0)
					stringBuilder.Append('.');

				switch(switchInfo.SwitchType)
				{
					case ScopeSwitchType.Field:
						stringBuilder.Append(switchInfo.ScopeName);
						break;
					case ScopeSwitchType.FunctionLocalVariable:
					{
						//need to get function variable that will reference the sal function
						ISymbol functionSymbol = evalCtx.HostFunction.GetVariableAtPosition(int.Parse(switchInfo.ScopeName));
						stringBuilder.Append(functionSymbol.SymbolName);
						break;
					}
					case ScopeSwitchType.Class:
					{
						//we only need class name without namespace
						string nsScopeName = switchInfo.ScopeName;
						// Only the part after the last "::" is kept, so "A::B::C" gives C.
						int sepIndex = nsScopeName.LastIndexOf("::");
						if(sepIndex != -1)
							nsScopeName = nsScopeName.Substring(sepIndex + 2);

						stringBuilder.Append(nsScopeName);
						break;
					}
					case ScopeSwitchType.This:
						stringBuilder.Append("this");
						break;
					case ScopeSwitchType.Parent:
					{
						//this is often combined with MDI for NA
						if(scopeNode.Next != null && scopeNode.Next.Value.SwitchType == ScopeSwitchType.This && reference.BaseText == "hWndMDI")
						{
							//get hwnd of MDI form
							string mdiCall = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalManagedForm.GetMDI";
							string resultVal = null;
							debugger.EvaluateFunctionCall(mdiCall, 0, new string[0], out resultVal);
							stringBuilder.Length = 0;
							stringBuilder.Append(resultVal);
						}
						else
							stringBuilder.Append("this");
	

						break;
					}
					case ScopeSwitchType.MDIToForm:
					{
						//get hwnd of MDI form
						string mdiCall = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalManagedForm.GetMDI";
						string resultVal = null;
						debugger.EvaluateFunctionCall(mdiCall, 0, new string[0], out resultVal);
						stringBuilder.Length = 0;
						stringBuilder.Append(resultVal);
						break;
					}
					case ScopeSwitchType.ToContextForm:
					{
						string windowVal = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalWindows.GetParentContext";
						string resultVal = null;
						// TrimEnd removes the separator just appended, so GetParentContext
						// receives the path built so far as its argument.
						debugger.EvaluateFunctionCall(windowVal, 0, new string[] {stringBuilder.ToString().TrimEnd('.')}, out resultVal);
						stringBuilder.Length = 0;
						stringBuilder.Append(resultVal);
						break;
					}
					case ScopeSwitchType.ToArrayElement:
					{
						stringBuilder.Length -= 1;//removes preceding '.'
						
						ExpressionList indexList = switchInfo.SwitchExpressionList;
						foreach(Expression expr in indexList)
						{
							stringBuilder.Append(',').Append(LoadExpression(expr, evalCtx));
						}
						break;
					}
					case ScopeSwitchType.ToArrayElementObjectNative:
					{
						//get expression
						string[] args = stringBuilder.ToString().Replace("'", "").Split(',');
						int argCount = args.Length;
						string arrayGetValue = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.GetValue";
						if(argCount > 2)
							arrayGetValue += (argCount - 1).ToString();

						string resultVal = null;
						debugger.EvaluateFunctionCall(arrayGetValue, 0, args, out resultVal);
						stringBuilder.Length = 0;
						stringBuilder.Append(resultVal);
						break;
					}
					case ScopeSwitchType.Delegate:
					{
						//gets the local var in event method			
						string methodInfo = switchInfo.ScopeName;
						// Keeps the text after the last space, turns "::" into dots and drops
						// everything up to the first ']': "void [asm]Ns.Form::Handler" gives
						// Ns.Form.Handler.
						int indexFuncName = methodInfo.LastIndexOf(" ");
						if(indexFuncName != -1)
						{
							methodInfo = methodInfo.Substring(indexFuncName + 1);
							methodInfo = methodInfo.Replace("::", ".");//pop everything back eg. set_Text.<>htmpArray
							int textIndex = methodInfo.IndexOf(']');//last text value in method
							if(textIndex != -1)
								methodInfo = methodInfo.Substring(textIndex + 1);

						}
						stringBuilder.Append(methodInfo);
						break;
					}
					case ScopeSwitchType.ToLinkedGridForm:
					{
						//hwnd of parent, need to eval
						string parentResolveName = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalChildGrid.get_ParentForm";
						string resultVal = null;
						debugger.EvaluateFunctionCall(parentResolveName, 0, new string[] {stringBuilder.ToString().TrimEnd('.')}, out resultVal);
						stringBuilder.Length = 0;
						stringBuilder.Append(resultVal);
						break;
					}
					case ScopeSwitchType.ToGlobal:
					{
						stringBuilder.Append(reference.Symbol.SymbolName);
						break;
					}
					
					default:
					{
						throw new Exception(switchInfo.SwitchType + " reference load not supported");
					}
				}

				scopeNode = scopeNode.Previous;
			}


			// Single quotes are removed from the whole path, so quoted IL names resolve as plain
			// identifiers.
			return stringBuilder.ToString().Replace("'", "");
		}



		/// <summary>
		/// Starts from the scope path of LoadReferenceScope. An indexed reference fetches the
		/// element in the debuggee unless it is the target of the current Set. Otherwise the
		/// converted reference type decides how the scope and the converted value combine into a
		/// resolvable name, or into the variable holding a property or getter result.
		/// </summary>
		string LoadReference(Reference reference, EvaluationContext evalCtx)
		{
			string reflectionString  = null;

			reflectionString = LoadReferenceScope(reference, evalCtx);

			if(reference.IsIndexed)
			{
				//ignore inidices from references in lexpressions
				if( !(evalCtx.EvalStatement.StateType == StatementType.StateSet && evalCtx.EvalStatement.StateLExpression == reference) )
				{
					string[] args = reflectionString.Split(',');
					int argCount = args.Length;
					string arrayGetValue = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalBaseArray.GetValue";
					// As in the scope walk, the number of comma parts minus one is the index
					// count: "arr,1,2" calls GetValue2.
					if(argCount > 2)
						arrayGetValue += (argCount - 1).ToString();

					debugger.EvaluateFunctionCall(arrayGetValue, 0, args, out reflectionString);
				}
			}
			else
			{
				string baseText = reference.ConvertedValue;

				switch(reference.ConvertedReferenceType)
				{
					case Reference.ConvertedRefType.FunctionParameter:
					case Reference.ConvertedRefType.FunctionByRefParameter:
					{
						int argCount = 0;
						// A numeric converted value is a parameter position and is replaced by
						// that argument's name in the host function; any other text is used as it
						// stands.
						if(int.TryParse(baseText, out argCount))
							reflectionString = evalCtx.HostFunction.GetArgAtPosition(argCount).SymbolName;
						else
							reflectionString = baseText;

						break;
					}
					case Reference.ConvertedRefType.LocalVariable:
					{
						// The base name is appended to the scope text exactly as built, or used
						// alone when there is no scope.
						if(!string.IsNullOrEmpty(reflectionString))
							reflectionString += reference.BaseText;
						else
							reflectionString = reference.BaseText;

						break;
					}
					case Reference.ConvertedRefType.PropertyCall:
					{
						// The property getter runs in the debuggee with the scope object as its
						// only argument, and its result variable becomes the reference.
						string propertyCall = ConvertILFunctionCall(baseText);
						string resultVal = null;
						debugger.EvaluateFunctionCall(propertyCall, 0, new string[] {reflectionString}, out resultVal);
						reflectionString = resultVal;
						break;
					}
					case Reference.ConvertedRefType.StaticPropertyCall:
					{
						string propertyCall = ConvertILFunctionCall(baseText);
						// Any "set_" is turned into "get_", so a converted value naming the setter
						// still reads the value; no instance argument is passed.
						propertyCall = propertyCall.Replace("set_", "get_");
						debugger.EvaluateFunctionCall(propertyCall, 0, new string[0], out reflectionString);
						break;
					}
					case Reference.ConvertedRefType.MessageParameter:
					{
						//only message functions have return values
						if(evalCtx.HostFunction == null || !evalCtx.HostFunction.IsMessage)
						{
							// Outside a message function there are no message arguments, so the
							// parameter reads as 0.
							reflectionString = "0";
						}
						else
						{
							string msgArgsGetter = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs.get_" + baseText;
							debugger.EvaluateFunctionCall(msgArgsGetter, 0, new string[] {"SAL$WindowsMsgArgs"},
								out reflectionString);
						}
						break;
					}
					case Reference.ConvertedRefType.ThisSelf:
					{
						reflectionString = "this";
						break;
					}
					case Reference.ConvertedRefType.STRLITERAL:
					{
						reflectionString = '"' + baseText + '"';
						break;
					}
					default:
					{
						// A converted value containing "::" supplies the member after "::",
						// appended to the scope path. For CLASS_REF_METHOD the scope is replaced
						// by the text between the last space and "::". Then a leading "[...]" is
						// removed: "void [asm]Ns.Cls::Run" becomes Ns.Cls.Run. Without "::", the
						// scope path is returned unchanged.
						if(!string.IsNullOrEmpty(baseText))
						{
							int staticClassIndex = baseText.IndexOf("::");
							if(staticClassIndex != -1)
							{
								//now get the method call without the static class dot.
								string staticClassName = baseText.Substring(staticClassIndex + 2);

								if(reference.ConvertedReferenceType == Reference.ConvertedRefType.CLASS_REF_METHOD)
								{
									//namespaces also have :: ref
									//we need to only use namespace inc namespace name
									int nsStart = baseText.LastIndexOf(' ') + 1;
									reflectionString = baseText.Substring(nsStart, staticClassIndex - nsStart);
								}

								if(string.IsNullOrEmpty(reflectionString))
									reflectionString = staticClassName;
								else 
									reflectionString = reflectionString + "." + staticClassName;

								if(reflectionString.StartsWith("["))
								{
									int templateEndIndex = reflectionString.IndexOf(']');
									if(templateEndIndex != -1)
										reflectionString = reflectionString.Substring(templateEndIndex + 1);
								}

								reflectionString = reflectionString.Replace("'", "");
							}
						}
					}
						break;
				}
			}
			
			
			return reflectionString;
		}

		/// <summary>
		/// Turns an IL method reference into the "assembly!Namespace.Class.method" form. "string
		/// [asm]Ns.Cls::get_Value()" keeps the part after the last space before "::", takes asm
		/// from the brackets, splits Ns and Cls at the last dot and cuts the parameter list, giving
		/// asm!Ns.Cls.get_Value. Without brackets the text before the class's last dot stands in
		/// for the assembly: "Ns.Cls::M" gives Ns!Ns.Cls.M.
		/// </summary>
		string ConvertILFunctionCall(string ilFunCall)
		{
			//[mscorlib!System.Reflection]System.Reflection.MethodBase.GetCurrentMethod 
			//[Elmerio.TD.System.DatabaseStubs]Elmerio.TD.Runtime.Database.SqlDatabase.set_Database!execsql
			string resultName = "";
			
			string globalName = "";
			string funcName = "";
			
			// The return type before the owner may hold spaces itself ("valuetype [asm]Type").
			ilFunCall = ilFunCall.Substring(ilFunCall.LastIndexOf(' ', ilFunCall.LastIndexOf("::")) + 1);
			//funcName
			int seperatorIndex = ilFunCall.LastIndexOf("::");
			string globalFunc = ilFunCall.Substring(0, seperatorIndex);
			string method = ilFunCall.Substring(seperatorIndex + 2);

			int startIndex = globalFunc.LastIndexOf('[');//to get assembly name
			if(startIndex != -1)
			{
				resultName = globalFunc.Substring(startIndex + 1);
				int endIndex = resultName.IndexOf("]");
				resultName = resultName.Substring(0, endIndex);
				funcName = globalFunc.Substring(globalFunc.LastIndexOf(']') + 1);
			}
			else
			{
				funcName = globalFunc;
				//remove class members back not needed
				resultName = funcName.Substring(0, funcName.LastIndexOf('.'));
			}
			
			//remove class name
			int classNameIndex = funcName.LastIndexOf('.');
			globalName = funcName.Substring(classNameIndex + 1);
			funcName = funcName.Substring(0, classNameIndex);

			int indxof = method.IndexOf('(');//can have spaces at the end
			if(indxof != -1)
				method = method.Substring(0, indxof);

			string resultString = resultName + "!" + funcName + "." + globalName + "." + method;
			return resultString.Replace("'", "");;
		}

		/// <summary>
		/// String literals get quotes so that IsLiteralValue and GetStringValue treat them as text;
		/// numbers and other literals pass through as written.
		/// </summary>
		string LoadLiteral(Literal literal)
		{
			string resultText = literal.Text;
			if(literal.ConvertedType == Datatype.String)
				resultText = '"' + resultText + '"';
			
			return resultText;
		}

		/// <summary>
		/// Arguments are evaluated left to right. argList.Count is the current argument's position,
		/// so it picks the matching ArgInfo; at that point the instance argument has not yet been
		/// inserted. A non-global function gets its scope object inserted as the first argument,
		/// and a window-context argument is appended last when required. Any stop reason other than
		/// EvalComplete throws.
		/// </summary>
		string CallFunction(FunctionCall functionCall, EvaluationContext evalCtx)
		{
			List<string> argList = new List<string>();
			ArgInfoList argInfo = new ArgInfoList();
			functionCall.FunctionRef.Symbol.LoadArgInfo(argInfo);

			foreach(Expression constArg in functionCall.Args)
			{
				string paramVal = LoadExpression(constArg, evalCtx);
				// A number literal or computed value for a Number parameter is made a SalDecimal in
				// the debuggee, as the compiled call converts it.
				if(IsLiteralValue(paramVal) && argInfo[argList.Count].ArgType == Datatype.Decimal)
					paramVal = ConvertString(paramVal, Datatype.Decimal);
				argList.Add(paramVal);
			}

			string funcCall = ConvertILFunctionCall(functionCall.FunctionRef.ConvertedValue);
			
			if(functionCall.FunctionRef.ConvertedReferenceType != Reference.ConvertedRefType.GlobalFunction)
			{
				string refScope = LoadReferenceScope(functionCall.FunctionRef, evalCtx);
				argList.Insert(0, refScope);
			}

			
			//add cargs required for sal dot net (popup menus)
			if(functionCall.RequiresWinCtxArg)
			{
				string winCtxArg = LoadWinCtxArg(functionCall);
				argList.Add(winCtxArg);
			}

			string functionReturn = null;
			StopReason rsn = debugger.EvaluateFunctionCall(funcCall, 0, argList.ToArray(), out functionReturn);
			if(rsn != StopReason.EvalComplete)
				throw new Exception("Function evaluation failed: " + rsn.ToString());

			return functionReturn;
		}


		/// <summary>
		/// Converts a literal to a Number or Date in the debuggee as the compiled code converts a
		/// String (SalDecimal.Parse, SalDate.StringToDate); returns the debugger variable holding it.
		/// </summary>
		internal string ConvertString(string literal, Datatype type)
		{
			// The literal is trimmed and re-quoted, so 5 and "5" both reach Parse as "5". Date
			// uses StringToDate on the type's runtime class; every other type uses Parse.
			string result = null;
			debugger.EvaluateFunctionCall(ConvertILString(type.ToILString("")) + (type == Datatype.Date ? ".StringToDate" : ".Parse"), 0, new string[] {'"' + literal.Trim('"') + '"'}, out result);
			return result;
		}

		/// <summary>
		/// Chooses the window-context argument text for calls that need one. A static message gets
		/// NULL. A local-context call passes SAL$WinCtx, resolved through GetItemContext inside a
		/// static functional class. A host that does not return a message value passes
		/// GetWindowItem of this. A message function inside a non-grid control passes
		/// this.SAL$myRoot when a window encloses it, and the control field otherwise. Anything
		/// else passes this.
		/// </summary>
		string LoadWinCtxArg(FunctionCall functionCall)
		{
			string resultStr = "this";
			ISymbol hostFunction = functionCall.HostFunction;

			var windowItemGetter = AssemblyUtils.GetAssemblyName(RuntimeAssembly.WinSupport) + "!Elmerio.TD.Runtime.Windows.SalWindows.GetWindowItem";
			var functionalParentGetter = AssemblyUtils.GetAssemblyName(RuntimeAssembly.SalCore) + "!Elmerio.TD.Runtime.SalSystem.SalFunctionalClass.GetItemContext";

			if(functionCall.IsStaticMsg)
			{
				resultStr = "NULL";
			}
			else if(functionCall.PassLocalCtxArg)//static msg().  static functional class method.
			{
				if(hostFunction.ParentSymbol != null && hostFunction.ParentSymbol.SymbolType == SymbolType.FN_STATIC_CLASS)
				{
					string getCtxResult = null;
					debugger.EvaluateFunctionCall(functionalParentGetter, 0, new string[] {"this", "SAL$WinCtx", "this.SAL$myRoot"}, out getCtxResult);
					resultStr = getCtxResult;
				}
				else
					resultStr = "SAL$WinCtx";
			}
			else
			{
				if(hostFunction.DataType != Datatype.MessageReturn)
				{
					string eval = null;
					debugger.EvaluateFunctionCall(windowItemGetter, 0, new string[] {"this"}, out eval);
					resultStr = eval;
				}
				else if(hostFunction.ParentSymbol != null)
				{
					if(hostFunction.ParentSymbol.DataType.IsControl)
					{
						//1. parent == control
						//don't bother with item context for grids, this is for native
						//passing parents to functional classes.
						if(!hostFunction.ParentSymbol.DataType.IsGrid)
						{
							//2. grandparent == form
							ISymbol parentWin = Utils.GetParentOfType(hostFunction, SymbolType.WINDOW);
							if(parentWin != null)
								resultStr = "this" + ".SAL$myRoot";
							else
							{
								//3. may be regular control function class or local var
								resultStr = "this" + '.' + hostFunction.ParentSymbol.SymbolName;
							}
						}
					}
				}
			}

			return resultStr;
		}
	}
}
