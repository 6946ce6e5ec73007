/*
 * Models one declared variable, parameter or external-function struct member in the compiler's
 * object tree, and turns it into IL text. Analyze, in the Structure scope, checks array bounds,
 * external-function parameter types, initial values and class visibility. It also sets the flags
 * and struct names that later steps read, so it must run before EmitInitialization or
 * EmitArgStructures. EmitInitialization, EmitArrayInitialization and GetIL choose between a local
 * slot, an argument, a static field or an instance field from the parent's kind and the static
 * flag. The ISymbol members let name lookup resolve through the variable's class and record how to
 * load the variable.
 */
namespace Elmerio.TD.Compiler.DOM
{
	using System;
	using System.Collections;
	using System.Reflection.Emit;
	using System.Drawing;
	using System.IO;
	using System.Text;
    using System.Xml;
    using System.Collections.Generic;
	using Elmerio.TD.Compiler.Typhoon;

	/// <summary>
	/// Children may only be other Variable objects, which are the members of a struct parameter.
	/// The ISymbol part delegates lookups to the first entry of mClasses.
	/// </summary>
	public class Variable:SALDOMBase, ISALDOM, ISymbol
	{
		/// <summary>
		/// Marks a bound that could not be parsed as an integer; Analyze reports it as a
		/// non-constant dimension.
		/// </summary>
		private const int INVALID_DIMENSION = -2;
		/// <summary>
		/// Marks a bound written as "*". It is allowed only as the end of the first dimension.
		/// </summary>
		private const int DYNAMIC_DIMENSION = -1;
		/// <summary>
		/// Set by the parser for parameters. It decides between argument and local handling in
		/// GetIL, FindItem, SymbolType and SaveSymbols.
		/// </summary>
		private bool mIsParameter = false;
		private bool mIsByRef = false;
		private bool mIsStatic = false;
		/// <summary>
		/// One entry per dimension. A non-empty list is what makes IsArray true. End holds the last
		/// index, not the count.
		/// </summary>
		private List<ArrayDimRange> mArrayDimSize = new List<ArrayDimRange>();
		/// <summary>
		/// Only "" or "OBJ_Null" pass Analyze; any other text raises VarInitNotSupported.
		/// </summary>
		private string mInitialValue = "";
		/// <summary>
		/// Cached link to another symbol, cleared by MarkDirty.
		/// </summary>
		private ISymbol mSideLink = null;
		/// <summary>
		/// Computed only in Analyze; EmitInitialization emits nothing while it is false.
		/// </summary>
		private bool mRequiresInitialization;
		/// <summary>
		/// Argument or local slot number, used in Starg/Stloc operands and FindItem indexes.
		/// </summary>
		private int mPosition = 0;
		/// <summary>
		/// Native type name given for external-function parameters. "HARRAY" and "NUMBER" are
		/// rejected by AnalyzeExternalFcnParameter.
		/// </summary>
		private string mMappedTypeName;
		/// <summary>
		/// Filled by AnalyzeExternalFcnParameter from GetNativeType and read by a parent struct's
		/// EmitArgStructures.
		/// </summary>
		private Datatype mMappedType;
		private string mMarshalAttribute = "";
		private bool mUsesStructures = false;
		private string mStructName = "";
		/// <summary>
		/// Starts true and is turned false when a member needs a marshal clause, which switches the
		/// emitted struct from ansi to unicode.
		/// </summary>
		private bool mStructIsAnsi = true;

		public string InitialValue
		{
			get {return mInitialValue;}
			set {mInitialValue = value;}
		}

		public Datatype MappedType
		{
			get {return mMappedType;}
			set {mMappedType = value;}
		}

        public string MappedTypeName
        {
            get { return mMappedTypeName; }
            set { mMappedTypeName = value; }
        }

        internal string MarshalAttribute
        {
            get { return mMarshalAttribute; }
        }

        internal bool StructIsAnsi
        {
            get { return mStructIsAnsi; }
            set { mStructIsAnsi = value; }
        }

        internal string StructName
        {
            get { return mStructName; }
        }

		/// <summary>
		/// Reads and writes the first entry of the inherited mBaseClasses list. The getter returns
		/// "" when it is empty; the setter appends when it is empty and otherwise replaces that
		/// entry.
		/// </summary>
		public string BaseClass
		{
			get
			{
				if (mBaseClasses.Count > 0)
				{
					return mBaseClasses[0];
				}
				else
				{
					return "";
				}
			}
			
			set
			{	
				if (mBaseClasses.Count == 0)
				{
					mBaseClasses.Add(value);
				} else {
					mBaseClasses[0] = value;
				}
			}
		}
		
		public bool IsArray
		{
			get
			{return (mArrayDimSize.Count > 0);}
		}
		
		public bool IsByRef
		{
			get {return mIsByRef;}
			set {mIsByRef = value;}
		}
		
		public bool IsParameter
		{
			get {return mIsParameter;}
			set {mIsParameter = value;}
		}
	
		public bool IsStatic
		{
			get {return mIsStatic;}
			set {mIsStatic = value;}
		}
		
		public int NumDims
		{
			get{return mArrayDimSize.Count;}
		}
		
		public int Position
		{
			get {return mPosition;}
			set {mPosition = value;}
		}

		/// <summary>
		/// Setting true propagates upward. Each enclosing struct Variable is marked in turn through
		/// this same setter, until an ExternalFunction parent receives HasStructArgs. Setting false
		/// changes only this variable.
		/// </summary>
		public bool UsesStructures
		{
			get {return mUsesStructures;}
			set
			{
				mUsesStructures = value;
				if (mUsesStructures)
				{
					if (mParent is Variable)
					{
						(mParent as Variable).UsesStructures = true;
					}
					else if (mParent is ExternalFunction)
					{
						(mParent as ExternalFunction).HasStructArgs = true;
					}
				}
			}
		}

		/// <summary>
		/// Represents a Variable DOM object.
		/// </summary>
		public Variable(ISALDOM parent):base(parent)
		{
			// Only variables owned by the application or a GUIBase are flagged as symbols.
			mIsSymbol = parent is Application || parent is GUIBase;
		}

		public Variable(ISALDOM parent, int position):base(parent)
		{
			mPosition = position;
			mIsSymbol = parent is Application || parent is GUIBase;
		}
		
		/// <summary>
		/// Validates a parameter or struct member of an external function, computes its native
		/// mapped type and marshal attribute, and names the nested struct type for struct-typed
		/// values.
		/// </summary>
		private void AnalyzeExternalFcnParameter()
		{
			bool useMarshal = false;

			// These SAL types have no native mapping. The error names the mapped type name when
			// one was given, otherwise the SAL type name.
			if (mMappedTypeName == "HARRAY" || mMappedTypeName == "NUMBER" || mType == Datatype.DataObject 
				|| mType == Datatype.FileHandle  || mType == Datatype.Date || mType == Datatype.Object)
			{
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.InvalidDatatypeExt,
					ErrorSeverity.Error, mhItem, 
					mMappedTypeName != "" ? mMappedTypeName : mType.ToSALString());
			}

			if (mType == Datatype.AnyWindow)
			{
				// With the setting on, the whole enclosing external function is emitted as a no-op
				// and only a warning is logged. Without it the parameter is a hard analysis error.
				if (CompilationContext.CompileSettings.EmitExtWndsAsNoOp)
				{
					// A struct member's external function is further up.
					((ExternalFunction) Utils.GetParentOfType(this, SymbolType.eExternalFunction)).EmitAsNoOp = true;
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ExtDllAnyWindow,
						ErrorSeverity.Warning, mhItem, 
						mMappedTypeName != "" ? mMappedTypeName : mType.ToSALString());
				}
				else
				{
					CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.InvalidDatatypeExt,
						ErrorSeverity.Error, mhItem, 
						mMappedTypeName != "" ? mMappedTypeName : mType.ToSALString());
				}
			}
			else if (mType == Datatype.StructPtr || mType == Datatype.Struct)
			{					
				this.UsesStructures = true;
				// The struct type name gets a prefix from every ancestor name up to the
				// ExternalLibrary. For example, parameter "rect" of function "GetR" becomes
				// "GetR_rect_struct", and a struct member "pt" inside it becomes
				// "GetR_rect_pt_struct".
				mStructName = mName + "_struct";
				ISALDOM p = mParent;
				while (! (p is ExternalLibrary))
				{
					mStructName = p.Name + "_" + mStructName;
					p = p.Parent;
				}
			}

			// GetNativeType also reports whether a marshal clause is needed through useMarshal;
			// the clause text goes into mMarshalAttribute for EmitArgStructures.
			mMappedType = mType.GetNativeType(mMappedTypeName, mIsByRef, out mMarshalAttribute, out useMarshal);

            // A member that needs marshaling forces its parent struct to be declared unicode
            // rather than ansi.
            if (useMarshal && mParent is Variable)
            {
                Variable parentVar = mParent as Variable;
                if (parentVar.DataType == Datatype.Struct || parentVar.DataType == Datatype.StructPtr)
                {
                    parentVar.StructIsAnsi = false;
                }
            }
		}

		/// <summary>
		/// Emits IL that gives the variable its default value. The target object is pushed first,
		/// then the value, then the store. The store opcode depends on whether the variable is a
		/// parameter, a function local, a static function local, a global, or an instance field.
		/// Static function locals live as static fields named "Function$Var" on the function's
		/// owning type.
		/// </summary>
		public void EmitInitialization()
		{
			// With SeparateVars, a function's non-static locals are fields of a context object
			// held in local 0 rather than IL locals.
			bool isMethodLocalVar = mParent is Function && (mParent as Function).SeparateVars && ! mIsStatic;

			if (mRequiresInitialization)
			{
				// Instance fields need the owning object on the stack before the value for the
				// later Stfld or Ldflda; ldarg.0 supplies it.
				if (!mIsStatic && (mParent is Form || mParent is Class ||
					mParent is GUIClass || mParent is MDI || mParent is TopLevelGrid))
				{
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
				}
				else if (isMethodLocalVar)
				{
					// Push the reference to the variable context object.
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0);
				}
				
				// Value types stored as a plain int32 are zeroed with a direct store.
				if (mType == Datatype.Boolean || mType == Datatype.FileHandle)
				{
					// Push default value, of zero (FALSE).
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, mhItem);
					
					// Function-owned targets are a parameter by argument index, a static field
					// with the "Function$Var" name, a context-object field, or an IL local by slot
					// number.
					if (mParent is Function)
					{
						if (mIsParameter)
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Starg, mPosition.ToString(), mhItem);
						}
						else
						{
							if (mIsStatic)
							{
								CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, 
									mTrueInheritedClass + " " +	mParent.Parent.FullName + "::'" + mParent.Name + "$" 
									+ mName + "'", mhItem);
							}
							else if (isMethodLocalVar)
							{
								CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
									mTrueInheritedClass + " " + mFullName, mhItem);
							}
							else
							{
								CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, 
									mPosition.ToString(), mhItem);
							}
						}
					}
					else if (mIsStatic || mParent is Application)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}

				}
				else if (mType == Datatype.Decimal || mType == Datatype.Date)
				{
					// The context object was pushed by ldloc.0 above, so ldflda takes the field
					// address inside it.
					if (isMethodLocalVar && ! mIsStatic)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldflda, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
					else if (mParent is Function)
					{
						if (! mIsStatic)
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloca_S, 
								"'" + mName + "'", mhItem);
						}
						else
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsflda, 
								mTrueInheritedClass + " " + 
								mParent.Parent.FullName + "::'" + 
								mParent.Name + "$" + mName + "'", mhItem);
						}
					}
					else if (mIsStatic || mParent is Application)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsflda, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldflda, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}

					// The initobj type is whatever follows the first space of mTrueInheritedClass.
					// For "valuetype X" that is "X"; with no space, IndexOf gives -1 and the whole
					// string is used.
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Initobj, 
						mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1), mhItem);
				}
				else if (mType.IsArray)
				{
					// Array variables are built and stored by EmitArrayInitialization, which
					// repeats the store-target choice itself.
					EmitArrayInitialization(isMethodLocalVar);
				}
				else if (mType == Datatype.DataObject || mType == Datatype.Connection || mType == Datatype.String
					|| mType == Datatype.Object  || mType == Datatype.ObjectNative || mType == Datatype.ComProxy || mType == Datatype.Variant)
				{
					// Strings start as String.Empty. Other reference types get a new instance from
					// a parameterless constructor, except objects declared with OBJ_Null, which
					// start as null.
					if (mType == Datatype.String)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, 
							"string [mscorlib]System.String::Empty", mhItem);
					}
					else
					{
						// No auto-create for arrays of OBJECT
						if (mType.IsArray)
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj,
                                "instance void " + mTrueInheritedClass + "::.ctor()", mhItem);
						}
						else
						{
							if (mInitialValue == "OBJ_Null")
							{
								CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, mhItem);
							}
							else
							{
								// The constructor owner is taken after the first space of
								// mTrueInheritedClass, as in the initobj case above.
								CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
									"instance void " + 
									mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) 
									+ "::.ctor()", mhItem);
							}
						}
					}

					// The store mirrors the choice of target pushed at the start of this method.
					if (isMethodLocalVar && ! mIsStatic)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
					else if (mParent is Function)
					{
						if (! mIsStatic)
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, 
								"'" + mName + "'", mhItem);
						}
						else
						{
							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld,
								mTrueInheritedClass + " " + 
								mParent.Parent.FullName + "::'" + mParent.Name + "$" + mName + "'", mhItem);
						}
					}
					else if (mIsStatic || mParent is Application)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
							mTrueInheritedClass + " " + mFullName, mhItem);
					}
				}
			}
		}
		
		/// <summary>
		/// Builds the array object for the variable and stores it; arrayVarInCtxClass means the
		/// target is a field of the context object already pushed by the caller. Ordinary arrays
		/// get one runtime Bounds value per dimension passed to the array class constructor. Native
		/// object arrays become a plain CLR array built with newarr.
		/// </summary>
		private void EmitArrayInitialization(bool arrayVarInCtxClass)
		{
			// Collects the constructor's parameter signature, one Bounds type per dimension. For
			// two dimensions it becomes "valuetype …Bounds,valuetype …Bounds".
			string boundsParms = "";

			for (int i = 0; i < mArrayDimSize.Count; i++)
			{
				// For arrays of OBJECT no more than a single dim of 0 allowed
				if (mType.ElementType != Datatype.ObjectNative)
				{
					// Worked example: AddDimension("10") stores Start 0 and End 9. This emits
					// ldc.i4 0, then ldc.i8 9, then newobj Bounds(int32,int64).
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, mArrayDimSize[i].Start.ToString(), mhItem);
				}
				
				// End = -1 means dynamic array, so push SAL MinLong value
				if (mArrayDimSize[i].End == DYNAMIC_DIMENSION) 
				{
					// For arrays of OBJECT no more than a single dim of 0 allowed
					if (mType.ElementType != Datatype.ObjectNative)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, "0x80000000", mhItem);
					}
					else
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, "0", mhItem);
					}
				}
				else
				{
					// For arrays of OBJECT no more than a single dim of 0 allowed
					if (mType.ElementType != Datatype.ObjectNative)
					{
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, mArrayDimSize[i].End.ToString(), mhItem);
					}
					else
					{
						// For native object arrays this is the only value left on the stack and
						// becomes the newarr length (last index plus one), so it must stay int32.
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, (mArrayDimSize[i].End + 1).ToString(), mhItem);
					}
				}
				
				// For arrays of OBJECT don't push bounds, no more than a single dim of 0 allowed
				if (mType.ElementType != Datatype.ObjectNative)
				{
					// Each dimension's start and end are consumed here, leaving one Bounds value
					// per dimension on the stack for the array constructor.
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " 
						+ "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.Bounds::.ctor(int32,int64)", mhItem);
					if (i == 0)
					{
						boundsParms = "valuetype [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.Bounds";
					}
					else
					{
						boundsParms += ",valuetype [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.Bounds";
					}
				}
			}

			// For arrays of OBJECT don't push bounds, no more than a single dim of 0 allowed
			if (mType.ElementType != Datatype.ObjectNative)
			{
				// The array class constructor takes all Bounds values pushed in the loop, in
				// dimension order.
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
					"instance void " + mTrueInheritedClass + "::.ctor(" + boundsParms + ")", mhItem);
			}
			else
			{
				// newarr uses the single int32 length left by the loop, for example 10 for a
				// declared size of 10, or 0 for a dynamic "*" size. The element type is the class
				// symbol's full name.
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newarr, 
					this.ClassSymbol.FullName, mhItem);
			}

			if (arrayVarInCtxClass)
			{
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
					mTrueInheritedClass + " " + mFullName, mhItem);
			}
			else if (mParent is Function)
			{
				if (! mIsStatic)
				{
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, 
						"'" + mName + "'", mhItem);
				}
				else
				{
					CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, 
						mTrueInheritedClass + " " + 
						mParent.Parent.FullName + "::'" + mParent.Name + "$" + mName + "'", mhItem);
				}
			}
			else if (mIsStatic || mParent is Application)
			{
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, 
					mTrueInheritedClass + " " + mFullName, mhItem);
			}
			else
			{
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, 
					mTrueInheritedClass + " " + mFullName, mhItem);
			}
		}

		/// <summary>
		/// Returns the declaration text for this variable. Its form depends on the parent: a static
		/// field, an instance field, a parameter entry, or a numbered entry for a method's locals
		/// list. Other parent kinds produce "".
		/// </summary>
		public string GetIL()
		{
			string ilType = mTrueInheritedClass;
			string name = Utils.GetILSafeValue(mName);

			if ((mIsStatic) && (mParent is Function))
			{
				// Static function locals become public static fields with the "Function$Var" name,
				// matching the names used by the emit and lookup code.
				return "  .field public static " + mTrueInheritedClass + " '" + mParent.Name + "$" + mName + "'";
			}
			else if (mParent is Application)
			{
				// Globals are static fields; anything not public is emitted with assembly
				// visibility.
				return "  .field " + (mAccessLevel == AccessLevel.PublicAccess ? "public" : "assembly") + " static " + mTrueInheritedClass + " " + name;
			}
			else if (	(mParent is Form) || 
						(mParent is Class) ||
						(mParent is GUIClass) ||
						(mParent is MDI) ||
						(mParent is TopLevelGrid)
					)
			{
				StringBuilder sb = new StringBuilder("  .field " + (mAccessLevel == AccessLevel.PublicAccess ? "public" : "assembly") + " ", 64);
				if (mIsStatic)
				{
					sb.Append("static ");
				}
				return sb.Append(ilType).Append(" ").Append(name).ToString();
			}
			else if ((mParent is Function) || (mParent is ExternalFunction))
			{
				// Parameters take a managed pointer suffix "&" when passed by reference.
				if (mIsParameter)
				{
					if (mIsByRef)
					{
						ilType += "&";
					}
					return ilType + " " + name;
				}
				else
				{
					// Locals carry their slot number, as in "[3] type name", so Stloc and FindItem
					// indexes match the declaration.
					return "[" + mPosition.ToString() + "] " + ilType + " " + name;
				}
			}
			return "";
		}

		/// <summary>
		/// Copies the variable's current value from the context object back into its by-reference
		/// argument, for functions that keep variables in a separate context object.
		/// </summary>
		public void EmitGetByRefSeparateVars(bool isStaticFunction)
		{
			int pos = Position;
			
			// Separate vars is only less instance functions
			if (! isStaticFunction)
			{
				// Instance functions use argument 0 for the instance, so the IL argument index is
				// one higher. Position 2 becomes ldarg 3.
				pos++;
			}
			
			// Push the argument
			CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, pos.ToString(), 0);
			
			// Push the context object
			CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, 0);
			
			// Get the referenced variable field
			CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, mTrueInheritedClass + " " + FullName, 0);
			
			// Reference types are written through the pointer with stind.ref; value types and
			// structs are copied with stobj of their IL type.
			if (DataType.IsReferenceType)
			{
				// Assign the class var to the ByRef param
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref, 0);
			}
			else
			{
				// Assign the value or struct to the ByRef param
				CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, mType.ToILString(""), 0);
			}
		}

		/// <summary>
		/// Writes a nested sequential value-type declaration for a struct parameter, with one
		/// public field per member. It then recursively writes the struct types of any members that
		/// use structures. Relies on mStructName, mStructIsAnsi, MarshalAttribute and MappedType
		/// set during Analyze.
		/// </summary>
		internal void EmitArgStructures()
		{
			string arg2 = "";

			if (mType == Datatype.StructPtr || mType == Datatype.Struct)
			{
				CompilationContext.EmitEngine.Add(  "  .class nested private sequential " 
					+ (mStructIsAnsi ? "ansi" : "unicode") + " sealed beforefieldinit '" + mStructName + "'");
				CompilationContext.EmitEngine.Add(  "         extends [mscorlib]System.ValueType");
				CompilationContext.EmitEngine.Add(  "  {");

                // The cast to Variable holds because IsValidChild admits only Variable children.
                foreach (Variable v in mChildren)
				{
					if (v.Type != Datatype.Struct)
					{
						// arg2 is cleared for each member, so a marshal clause applies only to
						// the member that sets it.
						arg2 = "";
						if (v.MarshalAttribute != "")
						{
							arg2 = "marshal( " + v.MarshalAttribute + ") ";
						}
						CompilationContext.EmitEngine.Add(  "    .field public " + arg2 
							+ v.MappedType.ToILString("", true) + " " + v.Name);
					}
					else
					{
                        // A member that is itself a struct is typed as the nested struct inside
                        // the application's global class, named by that member's StructName.
                        CompilationContext.EmitEngine.Add("    .field public valuetype '" 
                            + CompilationContext.AppNamespace + "'." + CompilationContext.SalGlobalClass + "/'" 
                            + v.StructName + "' " + v.Name);
					}
				}

				CompilationContext.EmitEngine.Add(  "  }");

                // Nested struct types are emitted after the closing brace, as sibling declarations
                // rather than inside this type.
                foreach (Variable v in mChildren)
				{
					if (v.UsesStructures)
					{
						v.EmitArgStructures();
					}
				}
			}
        }

        /// <summary>
        /// True only when the first class is an ExternalClass that allows auto-creation. It decides
        /// whether a native object variable is constructed at startup.
        /// </summary>
        private bool BaseTypeCanAutoCreate
        {
            get
            {
                if (mClasses.Count != 0 && mClasses[0] is ExternalClass)
                {
                    return (mClasses[0] as ExternalClass).CanAutoCreate;
                }
                return false;
            }
        }

		/// <summary>
		/// Single-bound form: the start is "0" and the given text is treated as the element count.
		/// </summary>
		public void AddDimension(string end)
		{
			AddDimension("0", end);
		}
		
		/// <summary>
		/// Stores the bounds exactly as given. Unlike the string overload, End is not decreased
		/// here.
		/// </summary>
		public void AddDimension(int start, int end)
		{
			mArrayDimSize.Add(new ArrayDimRange(start, end));
		}

		/// <summary>
		/// Parses textual bounds. "*" becomes DYNAMIC_DIMENSION, unparsable text becomes
		/// INVALID_DIMENSION, and a numeric end is decreased by one so End holds the last index.
		/// For example, ("1","5") stores Start 1 and End 4.
		/// </summary>
		public void AddDimension(string start, string end)
		{
			int s,e;
			
			if (start == "*")
			{
				s = DYNAMIC_DIMENSION;
			}
			else
			{
				try
				{
					s = int.Parse(start);
				}
				catch
				{
					s = INVALID_DIMENSION;
				}
			}
			
			if (end == "*")
			{
				e = DYNAMIC_DIMENSION;
			}
			else
			{
				try
				{
					e = int.Parse(end);
					e--;
				}
				catch
				{
					e = INVALID_DIMENSION;
				}
			}
			mArrayDimSize.Add(new ArrayDimRange(s,e));
		}

		/// <summary>
		/// Returns 0 for a dimension index outside the stored list.
		/// </summary>
		public int GetArrayDimBegin(int dimension)
		{
			if (dimension >= 0 && dimension < mArrayDimSize.Count)
			{
				return mArrayDimSize[dimension].Start;
			}
			return 0;
		}

		/// <summary>
		/// Returns the stored last index, or a marker value; an out-of-range dimension gives 0.
		/// </summary>
		public int GetArrayDimEnd(int dimension)
		{
			if (dimension >= 0 && dimension < mArrayDimSize.Count)
			{
				return mArrayDimSize[dimension].End;
			}
			return 0;
		}

		protected override bool IsValidChild(ISALDOM newChild)
		{
			if (newChild is Variable)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Globals are qualified with the application namespace and global class. Members of
		/// class-like parents are qualified with the parent's full name. Function-owned variables
		/// are left unchanged by this method.
		/// </summary>
		protected override void SetFullName()
		{
			string name = Utils.GetILSafeValue(mName);

			if (mParent is Application)
			{
				this.mFullName = "'" + Application.Namespace + "'." + 
					CompilationContext.SalGlobalClass + "::" + name;
			}
			else if (mParent is MDI)
			{
				mFullName = mParent.FullName + "::" + name;
			}
			else if ((mParent is Class) ||
				(mParent is GUIClass) ||
				(mParent is Form) ||
				(mParent is MDI) ||
				(mParent is TopLevelGrid))
			{
				mFullName = mParent.FullName + "::" + name;
			}
		}

		/// <summary>
		/// Writes a Variable element with the name and recurses into member variables before
		/// closing it.
		/// </summary>
		internal override void Save(StreamWriter saveFile)
		{
			saveFile.WriteLine("<Variable name=\"" + mName + "\">");

			foreach (SALDOMBase obj in mChildren)
			{
				obj.Save(saveFile);
			}
	
			saveFile.WriteLine("</Variable>");
		}

		public override string ToString()
		{
			return "Variable DOM object: " + mName;
		}

		/// <summary>
		/// In the Structure scope, reports every rule violation to the error engine and keeps going
		/// rather than stopping at the first. Only a HardError AnalyzeException escapes this
		/// method. Any other AnalyzeException is swallowed, which also skips base.Analyze for that
		/// call.
		/// </summary>
		public override void Analyze(AnalyzeScope scope)
		{	
            try
            {
                if (scope == AnalyzeScope.Structure)
                {
                    if (mArrayDimSize.Count > 0)
                    {
                        if (mArrayDimSize.Count > 3)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.DimCountExceeded,
                                ErrorSeverity.Error, mhItem, "");
                        }

                        // Native object arrays map to a single zero-based CLR array, so only one
                        // dimension starting at 0 is allowed.
                        if (mType.ElementType == Datatype.ObjectNative)
                        {
                            if (mArrayDimSize.Count > 1)
                            {
                                // Only ranks of one allowed (single dimension)
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.OnlyOneDimInObjectArray,
                                    ErrorSeverity.Error, mhItem, "");
                            }

                            if (mArrayDimSize[0].Start != 0)
                            {
                                // Only ranks of zero allowed (offset into array must be zero)
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.OnlyZeroLBInObjectArray,
                                    ErrorSeverity.Error, mhItem, "");
                            }
                        }

                        for (int i = 0; i < mArrayDimSize.Count; i++)
                        {
                            if (mArrayDimSize[i].Start == INVALID_DIMENSION || mArrayDimSize[i].End == INVALID_DIMENSION)
                            {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ArrayDimNotConstExpr,
                                    ErrorSeverity.Error, mhItem, "");
                            }

                            if (mArrayDimSize[i].Start == DYNAMIC_DIMENSION)
                            {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.ArrayDimNotConstExpr,
                                    ErrorSeverity.Error, mhItem, "");
                            }

                            // Only the first dimension may have a "*" end.
                            if (i > 0)
                            {
                                if (mArrayDimSize[i].End == DYNAMIC_DIMENSION)
                                {
                                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.AllDimsExcDoNotAllowStar,
                                        ErrorSeverity.Error, mhItem, "");
                                }
                            }
                        }
                    }

                    // Window-typed variables cannot be compiled into a library target.
                    if (CompilationContext.CompileTarget == CompileTarget.Library
                        || CompilationContext.CompileTarget == CompileTarget.Lib)
                    {
                        if (mType.IsWindow)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.RefsInLibCausesConvErr,
                                ErrorSeverity.Error, mhItem, this.mName);
                        }
                    }

                    if (mIsParameter)
                    {
                        // External-function parameters and members of their struct parameters get
                        // native type analysis.
                        if (mParent is ExternalFunction || mParent is Variable)
                        {
                            AnalyzeExternalFcnParameter();
                        }
                    }

                    // Only "OBJ_Null" is accepted as an initial value, and only for Object-typed
                    // variables.
                    if (mInitialValue != "")
                    {
                        if (mInitialValue != "OBJ_Null")
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.VarInitNotSupported,
                                ErrorSeverity.Error, mhItem, "");
                        }
                        else if (mType != Datatype.Object)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CanNotInitializeAsNull,
                                ErrorSeverity.Error, mhItem, "");
                        }
                    }

                    if (mClasses.Count > 0 && mClasses[0] != null)
                    {
                        if (mClasses[0] is ExternalClass && ! ((ExternalClass) mClasses[0]).Implemented)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.NoImplementationExists,
                                ErrorSeverity.Error, mhItem, mClasses[0].SymbolName);
                        }

                        // A class field whose type is the enclosing class itself must carry an
                        // initial value.
                        if (mParent is Class && mClasses[0] == mParent)
                        {
                            // Only allow class of same name to be un-initialized
                            if (mInitialValue == "")
                            {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.MustInitializeClassVar,
                                    ErrorSeverity.Error, mhItem, new string[] {mParent.Name, mName});
                            }
                        }

                        // After reporting, the class is promoted to public, so later variables of
                        // that class pass this check and the next one.
                        if (mAccessLevel == AccessLevel.PublicAccess && mClasses[0] is Class
                            && (mClasses[0] as Class).ExportAccessLevel == AccessLevel.InternalAccess)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.PubVarOfInternalClass,
                                ErrorSeverity.Error, mhItem, new string[] {this.mName, this.mClasses[0].SymbolName});
                            (mClasses[0] as Class).ExportAccessLevel = AccessLevel.PublicAccess;
                        }

                        if (mParent is Function && mParent.ExportAccessLevel == AccessLevel.PublicAccess
                            && mClasses[0] is Class && (mClasses[0] as Class).ExportAccessLevel == AccessLevel.InternalAccess)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.PubMethodUsesInternalClass,
                                ErrorSeverity.Error, mhItem, this.mClasses[0].SymbolName);
                            (mClasses[0] as Class).ExportAccessLevel = AccessLevel.PublicAccess;
                        }
                    }

                    // Arrays always need initialization, as do non-window, non-Binary types.
                    // Native object variables are initialized only when their external class can
                    // auto-create.
                    if (mType.IsArray || (((!mType.IsWindow) && mType != Datatype.Binary)))
                    {
                        if (mType == Datatype.ObjectNative)
                        {
                            mRequiresInitialization = BaseTypeCanAutoCreate;
                        }
                        else
                        {
                            mRequiresInitialization = true;
                        }
                    }
                }

                base.Analyze(scope);
            }
            catch (AnalyzeException ae)
            {
                if (ae.FailureSeverity == ErrorSeverity.HardError)
                {
                    throw ae;
                }
            }
        }

		/// <summary>
		/// Emits only the declaration line; initializing code comes from EmitInitialization.
		/// </summary>
		public override void Emit()
		{
			CompilationContext.EmitEngine.Add(GetIL());
		}

		public override void MarkDirty()
		{
			// Dropping the side link forces it to be re-established after the item changes.
			base.MarkDirty();
			mSideLink = null;
		}

		/// <summary>
		/// Writes this variable to the symbol file. Parameters of form-based parents become
		/// "parameter" nodes carrying only an In or InOut direction. Everything else becomes a
		/// "field" node with name, symbol and global flag. Both get a "type" child holding the
		/// datatype enum, an array flag, and, for Object types, the first class's symbol name.
		/// </summary>
		public override void SaveSymbols(XmlNode parentNode)
		{
			XmlElement varNode;
			bool isParm = mIsParameter && (mParent is FormBase);

			if (isParm)
			{
				varNode = parentNode.OwnerDocument.CreateElement("parameter");
			}
			else
			{
				varNode = parentNode.OwnerDocument.CreateElement("field");
			}

			if (!isParm)
			{
				// A person expecting this to be the symbol table will find what they
				// seek for USES statement lookups and what not.
				varNode.SetAttribute("name",mName);
				varNode.SetAttribute("symbol",mName);
				if (mParent is Application)
				{
					varNode.SetAttribute("loadasglobal","true");
				}
				else
				{
					varNode.SetAttribute("loadasglobal","false");
				}	
			}
			else
			{
				varNode.SetAttribute("direction", mIsByRef?"InOut":"In");
			}

			parentNode.AppendChild(varNode);
				
			// First, store the datatype via the enumeration
			XmlElement typeNode = parentNode.OwnerDocument.CreateElement("type");
			typeNode.SetAttribute("enum",mType.ToString());
			if (mType.IsArray)
			{
				typeNode.SetAttribute("array","true");
			}

			// If If this is the result of an IS OBJECT type(name as)
			// store the class fullname.
			if (mType == Datatype.Object)
			{
				XmlText classNode = 
					parentNode.OwnerDocument.CreateTextNode(this.mClasses[0].SymbolName);
				typeNode.AppendChild(classNode);
			}
			
			varNode.AppendChild(typeNode);
		}

		public override int Size(bool includeCode)
		{
			return 1;
		}

		#region ISymbol Members
		/// <summary>
		/// Returns null when no class was marked as carrying true inheritance (index -1).
		/// </summary>
		public ISymbol ClassSymbol
		{
			get
			{
				if (mClassWithTrueInheritance == -1)
				{
					return null;
				}
				else
				{
					return mClasses[mClassWithTrueInheritance];
				}
			}
		}


		public Datatype DataType
		{
			get
			{
				return mType;
			}
		}

		public bool DerivesFrom(ISymbol obj)
		{
			return false;
		}

		public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
		{
			return false;
		}

		public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
		{
		}

		/// <summary>
		/// Resolves a member name through the variable's first class. On success for a non-array
		/// variable, records a scope switch telling the code generator how to load this variable
		/// before the member access.
		/// </summary>
		public bool FindItem(string itemName, ref string newReference, 
			ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
		{
			// Captured before the class lookup runs, so the new entry goes just ahead of the
			// entries present on entry. Entries the class lookup placed in front of them stay in
			// front of it.
			LinkedListNode<ScopeSwitchInfo> startNode = scopeList.First;

			if (mClasses.Count > 0)
			{
				if (mClasses[0].FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
				{
					if (! IsArray)
					{
						ScopeSwitchInfo info = null;

						if (IsParameter)
						{
							if (ParentSymbol.SymbolType == SymbolType.Delegate)
							{
								info = new ScopeSwitchInfo(ScopeSwitchType.FunctionParameter, 
									mTrueInheritedClass + " " + mFullName);
							}
							else
							{
								// For functions not owned by the application, the index is shifted
								// by one for the instance argument. Position 1 becomes argument 2.
								int index = mPosition;
							
								if (! (mParent.Parent is Application))
								{
									// Add instance parameter index.
									++index;
								}

								if (mIsByRef)
								{
									info = new ScopeSwitchInfo(ScopeSwitchType.ByRefFunctionParameter, 
										index.ToString());
								}
								else
								{
									info = new ScopeSwitchInfo(ScopeSwitchType.ByValFunctionParameter, 
										index.ToString());
								}
							}
						}
						else if (mParent is Function)
						{
							// Static function locals are loaded through the "Function$Var" static
							// field; other locals by slot number.
							if (mIsStatic)
							{
								info = new ScopeSwitchInfo(ScopeSwitchType.LoadConstantAddress, 
									mTrueInheritedClass + " " + 
									mParent.Parent.FullName + "::'" + 
									mParent.Name + "$" + mName + "'");
							}
							else
							{
								info = new ScopeSwitchInfo(ScopeSwitchType.FunctionLocalVariable, 
									mPosition.ToString());
							}
						}
						else if (mParent is Application)
						{
							// Global static.
							info = new ScopeSwitchInfo(ScopeSwitchType.LoadConstantAddress, 
								mTrueInheritedClass + " " + mFullName);
						}
						else
						{
							info = new ScopeSwitchInfo(ScopeSwitchType.FunctionParameter, 
								mTrueInheritedClass + " " + mFullName);
						}

						if (startNode != null)
						{
							scopeList.AddBefore(startNode, info);
						}
						else
						{
							scopeList.AddLast(info);
						}
					}

					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Builds a context of the variable name plus the enclosing function, and the form or class
		/// that owns either the function or the variable directly.
		/// </summary>
		public SALContext GetContext() 
		{
			SALContext result = new SALContext(mName);

			if (mParent is Function)
			{
				result.Function = mParent.Name;

				if (mParent.Parent is FormBase)
				{
					result.Form = mParent.Parent.Name;
				}
				else if (mParent.Parent is Class || mParent.Parent is GUIClass)
				{
					result.Class = mParent.Parent.Name;
				}
			}
			else if (mParent is FormBase)
			{
				result.Form = mParent.Name;
			}
			else if (mParent is Class || mParent is GUIClass)
			{
				result.Class = mParent.Name;
			}
			
			return result;
		}

		public string GetResolvedValue()
		{
			return "";
		}

		public bool GetChild(string name, ref ISymbol foundChild)
		{
			return false;
		}

		public bool IsGlobalSymbol
		{
			get
			{
				return mParent is Application;
			}
		}

		public void LoadArgInfo(ArgInfoList argInfo)
		{
		}

		/// <summary>
		/// The used counter grows only the first time, but the variable's classes are marked on
		/// every call.
		/// </summary>
		public override void MarkUsed()
		{
			if (!mIsUsed)
			{
				mIsUsed = true;
				++mItemsMarkedUsed;
			}

			foreach (ISymbol sym in mClasses)
			{
				sym.MarkUsed();
			}
		}

		public ISymbol ParentSymbol
		{
			get
			{
				return mParent as ISymbol;
			}
		}

		public ISymbol SideLink 
		{
			get
			{
				return mSideLink;
			}
			set 
			{
				mSideLink = value;
			}
		}

		public string SymbolName
		{
			get
			{
				return mName;
			}
		}

		/// <summary>
		/// Only Function parameters report a parameter kind. Other variables, including
		/// external-function parameters, are Static or Instance by the static flag.
		/// </summary>
		public SymbolType SymbolType
		{
			get
			{
				if (mIsParameter && (mParent is Function))
				{
					if (mIsByRef)
					{
						return SymbolType.ByRefParameter;
					}
					else
					{
						return SymbolType.ByValParameter;
					}
				}
				else if (mIsStatic)
				{
					return SymbolType.Static;
				}
				else
				{
					return SymbolType.Instance;
				}
			}
		}
		#endregion
    }
}
