/*
 * Models an external native function declared under a library, and emits IL text for it. It
 * produces a pinvokeimpl declaration named with the SAL$Extern_ prefix, and a static wrapper under
 * the function's own name that program code calls. Analyze at structure scope must run before
 * Emit, because it fills the alias, the native return type and the return marshalling that both
 * emitted methods read. The wrapper converts each managed argument into a native-typed local
 * (struct arguments are copied field by field into struct locals), calls the declaration inside a
 * try block, copies by-reference values back to the caller and converts the native result to the
 * declared return type. The class also answers the compiler's symbol queries, many of which return
 * fixed empty results.
 */
namespace Elmerio.TD.Compiler.DOM
{
   using System;
   using System.Collections.Generic;
   using System.IO;
   using System.Text;
   using System.Reflection.Emit;

   using Elmerio.TD.Compiler.Typhoon;

   /// <summary>
   /// Children are accepted only as Variables. The parameters among them are the function's
   /// arguments in order, and a struct-typed parameter holds field Variables as its own children,
   /// which may nest further.
   /// </summary>
   public class ExternalFunction : SALDOMBase, IFunctionSymbol
   {
      /// <summary>
      /// Prefixed to the function name in Analyze to name the pinvokeimpl method, which leaves the
      /// plain name free for the wrapper; e.g. Foo gives SAL$Extern_Foo.
      /// </summary>
      private const string WRAPPER_METHOD_PREFIX = "SAL$Extern_";
      /// <summary>
      /// Prefixed to each parameter name to name the wrapper's per-parameter locals, e.g. parameter
      /// nCount gives local SAL$Tmp_nCount.
      /// </summary>
      private const string LOCAL_VARIABLE_PREFIX = "SAL$Tmp_";
      /// <summary>
      /// Name of the pinvokeimpl method and of the wrapper's call target; it stays empty until
      /// Analyze runs at structure scope.
      /// </summary>
      private String mMethodAlias = "";
      /// <summary>
      /// Marshal descriptor for the native return value, set through GetNativeType in Analyze; when
      /// it is empty the declaration gets no marshal clause.
      /// </summary>
      private String mMarshalReturnType = "";
      /// <summary>
      /// Return type of the native declaration, derived in Analyze from mType and
      /// mMappedReturnType; NoneVoid means no result local is declared, stored or converted.
      /// </summary>
      private Datatype mNativeReturnType;
      /// <summary>
      /// Native type name requested for the return value; Analyze rejects HARRAY and NUMBER, and
      /// when this is non-empty it is also the name reported in those messages.
      /// </summary>
      private String mMappedReturnType = "";
      /// <summary>
      /// Set in Analyze when a window-returning function is let through with a warning because
      /// EmitExtWndsAsNoOp is on.
      /// </summary>
      private bool mEmitAsNoOp = false;
      /// <summary>
      /// When set, Emit first emits the argument structure definitions through each struct-using
      /// parameter.
      /// </summary>
      private bool mHasStructArgs;
      public int ExportOrdinal { get; set; }

      public bool AutoCreated { get; set; }


      /// <summary>
      /// Kept as the first entry of mBaseClasses. The getter returns an empty string when the list
      /// is empty, and the setter adds or overwrites only that first entry.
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
            }
            else
            {
               mBaseClasses[0] = value;
            }
         }
      }
      public string Description { get; set; }
      internal bool HasStructArgs
      {
         get { return mHasStructArgs; }
         set { mHasStructArgs = value; }
      }

      public string MappedReturnType
      {
         get { return mMappedReturnType; }
         set { mMappedReturnType = value; }
      }
      /// <summary>
      /// Defaults the return type to NoneVoid and flags the item as a symbol.
      /// </summary>
      public ExternalFunction()
      {
         mType = Datatype.NoneVoid;
         mIsSymbol = true;
      }
      public ExternalFunction(ISALDOM parent)
         : base(parent)
      {
         mType = Datatype.NoneVoid;
         mIsSymbol = true;
      }


      /// <summary>
      ///   Creates and sets the value of the FullName protected variable
      /// </summary>
      /// <remarks>
      ///   This method simplifies the generation of the full name and allows it to be
      ///   overridden by derived classes that have different full name add-on text and
      ///   rules for how it is to be computed.
      /// </remarks>
      protected override void SetFullName()
      {
         // The wrapper is a method of the grandparent's (the program's) global class, skipping
         // the library.
         mFullName = mParent.Parent.FullName + "::" + mName;
      }
      /// <summary>
      /// Writes an empty-bodied pinvokeimpl method whose library is the parent's name and whose
      /// entry point is mName, while the IL method itself is named mMethodAlias. Parameters use
      /// native mapped types with names and marshal clauses, and preservesig keeps the native
      /// return unchanged. Example: library lib.dll and function Foo give a header starting
      /// pinvokeimpl( "lib.dll" as "Foo" winapi) followed by the native return type and
      /// SAL$Extern_Foo.
      /// </summary>
      private void EmitExternalFunctionDeclaration()
      {
         // The library name is escaped so that a path with backslashes or quotes still forms a
         // valid quoted IL string.
         StringBuilder sbStarter = new StringBuilder().Append("\"").Append(AddEscapeCharacters(mParent.Name)).Append("\"");

         String returnType = mNativeReturnType.ToILString("");
         String parameterString = GetExternalFunctionDeclarationParameterString();
         String beginning = "";

         beginning = "  .method public hidebysig static pinvokeimpl( " + sbStarter + " as \"" + mName + "\" winapi) ";
         beginning = beginning + returnType + " ";
         // Added only when Analyze produced a marshal descriptor for the return.
         if (mMarshalReturnType != "")
         {
            beginning = beginning + "marshal( " + mMarshalReturnType + " ) ";
         }

         beginning = beginning + mMethodAlias;

         beginning = beginning + " ( " + parameterString + " ) cil managed preservesig ";
         CompilationContext.EmitEngine.Add(beginning);
         CompilationContext.EmitEngine.Add("  {");
         CompilationContext.EmitEngine.Add("  }");
      }

      /// <summary>
      /// Emits the callable wrapper under the function's own name, with the declared managed return
      /// type and a parameter list in which struct arguments are expanded into their fields. The
      /// stack limit is written as a fixed 32, and the value EndMethod hands back through maxStack
      /// is not used here. BeginMethod has to precede the body and EndMethod follow it.
      /// </summary>
      private void EmitWrapperFunction()
      {
         int maxStack = 0;
         String returnType = mType.ToILString("");
         String parameterString = GetFunctionCallDeclarationParameterString();

         CompilationContext.EmitEngine.Add("  .method public hidebysig static " + returnType + " " + mName + " ( " + parameterString + ") cil managed");
         CompilationContext.EmitEngine.Add("  {");

         CompilationContext.EmitEngine.Add("    .maxstack  32");
         CompilationContext.EmitEngine.BeginMethod(mType);
         EmitWrapperFunctionBody();
         CompilationContext.EmitEngine.EndMethod(ref maxStack);
         CompilationContext.EmitEngine.Add("  } // end of method " + mFullName);
      }

      /// <summary>
      /// Declares one local per parameter in parameter order, so the local index equals the
      /// parameter ordinal; the chIdx counters in the assignment and write-back steps rely on this.
      /// A StructPtr parameter gets a local of the generated value type named by its StructName,
      /// and other parameters get their mapped native type. The native result local follows all
      /// parameter locals.
      /// </summary>
      private void EmitLocalVariables()
      {
         foreach (Variable arg in mChildren)
         {
            if (arg.IsParameter)
            {
               if (arg.Type != Datatype.StructPtr)
               {
                  CompilationContext.EmitEngine.AddLocalVar(arg.MappedType, LOCAL_VARIABLE_PREFIX + arg.Name);
               }
               else
               {
                  // The explicit IL type string makes the local the generated struct value type
                  // instead of a plain object.
                  CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, LOCAL_VARIABLE_PREFIX + arg.Name,
                     "valuetype '" + CompilationContext.AppNamespace + "'." + CompilationContext.SalGlobalClass + "/'" + arg.StructName + "'");
               }
            }
         }

         if (mNativeReturnType != Datatype.NoneVoid)
         {
            CompilationContext.EmitEngine.AddLocalVar(mNativeReturnType, "SAL$Tmp_NativeResult");
         }
      }

      /// <summary>
      /// Fills the locals before the call using two counters: chIdx is the local and parameter
      /// index, and wrapperIdx is the wrapper argument index, which runs ahead when a struct
      /// parameter is expanded into several wrapper arguments. Example: parameters (Number a,
      /// StructPtr s with fields x and y, String b), with s handled by the struct branch, give
      /// wrapper arguments a=0, x=1, y=2, b=3 and locals a=0, s=1, b=2.
      /// </summary>
      private void EmitLocalVariableAssignment()
      {
         int chIdx = 0;
         int wrapperIdx = 0;
         foreach (Variable arg in mChildren)
         {
            if (arg.IsParameter)
            {
               // The SAL type and the native type differ, so the value is loaded, converted to the
               // mapped native type and then stored.
               if (arg.Type != arg.MappedType)
               {
                  // A by-reference wrapper argument is an address, so it is dereferenced with an
                  // instruction that fits the storage: ldobj for Decimal and Date, a one-byte load
                  // for Boolean and LongNative, and a reference load otherwise.
                  if (arg.IsByRef)
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
                     if (arg.Type == Datatype.Decimal || arg.Type == Datatype.Date)
                     {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, arg.Type.ToILString("", false), mhItem);
                     }
                     else if (arg.Type == Datatype.Boolean || arg.Type == Datatype.LongNative)
                     {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_I1);
                     }
                     else if (arg.Type == Datatype.String)
                     {
                        // A by-reference String becomes a StringBuilder native buffer through the
                        // runtime helper and is stored directly. The continue skips the generic
                        // conversion and the shared chIdx increment, so both counters are advanced
                        // here.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class [mscorlib]System.Text.StringBuilder " + Utils.GetIL(RuntimeAssembly.Common) + "Elmerio.TD.Common.CompilerUtil::GetNativeBuffer(string)", mhItem);
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, chIdx.ToString(), mhItem);
                        chIdx++;
                        wrapperIdx++;
                        continue;
                     }
                     else
                     {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref);
                     }
                  }
                  else
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
                  }

                  arg.Type.EmitTypeConversion(arg.MappedType, mhItem);
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, chIdx.ToString(), mhItem);
                  wrapperIdx++;
               }
               else if (arg.Type == Datatype.StructPtr)
               {
                  // Struct fields are copied one by one into the struct local at chIdx; the helper
                  // advances wrapperIdx once per leaf field.
                  EmitStructFieldLoads(chIdx, ref wrapperIdx, arg, true);
               }
               else if (arg.Type == Datatype.Struct)
               {
                  EmitStructFieldLoads(chIdx, ref wrapperIdx, arg, false);
               }
               else
               {
                  // The types match, so no conversion is needed, only the by-reference
                  // dereference.
                  if (arg.IsByRef)
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
                     if (arg.Type == Datatype.Decimal || arg.Type == Datatype.Date)
                     {
                        // The ldobj type is TrueInheritedClass with everything up to its first
                        // space removed; with no space, IndexOf returns -1 and the whole string is
                        // kept.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, arg.TrueInheritedClass.Substring(arg.TrueInheritedClass.IndexOf(" ") + 1), mhItem);
                     }
                     else if (arg.Type == Datatype.Boolean || arg.Type == Datatype.LongNative)
                     {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_I1);
                     }
                     else
                     {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref);
                     }
                  }
                  else
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
                  }
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, chIdx.ToString(), mhItem);
                  wrapperIdx++;
               }
               chIdx++;
            }
         }
      }

      /// <summary>
      /// For each leaf field, pushes the address of the struct that holds it, then the matching
      /// wrapper argument, converts it to the field's mapped type and stores it with stfld. Nested
      /// struct fields recurse with the same local index, so leaves are consumed depth-first in
      /// field order. Example: struct s {x, inner {y, z}} consumes the wrapper arguments for x, y
      /// and z in that order.
      /// </summary>
      private void EmitStructFieldLoads(int extFcnIdx, /* wrapper function argument */ ref int wrapperIdx, Variable arg, bool pointerToStruct)
      {
         foreach (Variable field in arg.Children)
         {
            // If it's just a regular variable
            if (field.DataType != Datatype.Struct)
            {
               // Load the structure reference onto the stack
               EmitLoadStructReferenceOntoStack(extFcnIdx, pointerToStruct, field);

               // Load the wrapper function argument value onto the stack
               EmitWrapperParameterLoadOntoStack(wrapperIdx, field.IsByRef, field);

               // If we need to do a type conversion...
               field.Type.EmitTypeConversion(field.MappedType, mhItem);

               // Assign it to the structure field
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, field.MappedType.ToILString("", true) + " " + CompilationContext.AppNamespace + "." +
                     CompilationContext.SalGlobalClass + "/" + arg.StructName + "::" + field.Name, mhItem);
               wrapperIdx++;
            }
            // Otherwise, it's a struct we need to load it as a struct...
            else
            {
               EmitStructFieldLoads(extFcnIdx, ref wrapperIdx, field, false);
            }
         }
      }

      /// <summary>
      /// Leaves on the stack the address of the struct that directly contains structObj. It walks
      /// up the Variable parents until it reaches the parameter itself (a StructPtr, or a struct
      /// whose parent is not a Variable) and emits ldloca for that local. On the way back it emits
      /// ldflda for each nested Struct level. Example: for leaf z in s.inner.z it emits ldloca of
      /// s's local, then ldflda of inner.
      /// </summary>
      private void EmitLoadStructReferenceOntoStack(int extFcnIdx, bool pointerToStruct, Variable structObj)
      {
         if (structObj.DataType != Datatype.StructPtr && structObj.Parent is Variable)
         {
            EmitLoadStructReferenceOntoStack(extFcnIdx, false, structObj.Parent as Variable);

            // If it's a pointer, we're done
            if (structObj.DataType == Datatype.Struct)
            {
               // Otherwise, we need to get an address of it (native objects)
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldflda, "valuetype " + CompilationContext.AppNamespace + "." +
                  CompilationContext.SalGlobalClass + "/" + structObj.StructName + " " + CompilationContext.AppNamespace + "." +
                  CompilationContext.SalGlobalClass + "/" + (structObj.Parent as Variable).StructName + "::" + structObj.Name,
                  mhItem);
            }
         }
         // Otherwise, we need the native object's address
         else
         {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloca, extFcnIdx.ToString(), mhItem);
         }
      }

      /// <summary>
      /// Pushes a struct field's value from its wrapper argument, dereferencing by-reference
      /// arguments with the same type-based choice used for whole parameters.
      /// </summary>
      private void EmitWrapperParameterLoadOntoStack(int wrapperIdx, bool isByRef, Variable field)
      {
         if (isByRef)
         {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);

            if (field.Type == Datatype.Decimal || field.Type == Datatype.Date)
            {
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, field.TrueInheritedClass.Substring(field.TrueInheritedClass.IndexOf(" ") + 1), mhItem);
            }
            else if (field.Type == Datatype.Boolean || field.Type == Datatype.LongNative)
            {
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_I1);
            }
            else
            {
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref);
            }
         }
         else
         {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
         }
      }

      /// <summary>
      /// Runs after the native call to copy results back into the caller's by-reference arguments.
      /// The argument address is pushed, the local is loaded and converted from the mapped type
      /// back to the SAL type, and an indirect store chosen by type writes it. A StructPtr
      /// parameter writes back only its by-reference fields, and the helper advances wrapperIdx
      /// itself, hence the continue. Other parameters only advance both counters.
      /// </summary>
      private void EmitArgumentReassignment()
      {

         int chIdx = 0;
         int wrapperIdx = 0;
         foreach (Variable arg in mChildren)
         {
            if (arg.IsParameter)
            {
               if (arg.IsByRef)
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, chIdx.ToString(), mhItem);
                  arg.MappedType.EmitTypeConversion(arg.Type, mhItem);

                  if (arg.Type == Datatype.Boolean || arg.Type == Datatype.LongNative)
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I1);
                  }
                  else if (arg.Type.IsReferenceType)
                  {
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref);
                  }
                  else
                  {
                     // Value types other than Boolean and LongNative are written with stobj of
                     // their SAL IL type.
                     CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, arg.Type.ToILString(""), mhItem);
                  }
                  chIdx++;
               }
               else if (arg.DataType == Datatype.StructPtr)
               {
                  EmitStructArgReassignment(arg, ref wrapperIdx, chIdx);
                  chIdx++;
                  continue;
               }
               else
               {
                  chIdx++;
               }
               wrapperIdx++;
            }
         }
      }

      /// <summary>
      /// For each by-reference field, pushes the field's wrapper argument address, reads the field
      /// out of the struct local at extFcnIdx (through ldflda steps for nested levels), converts it
      /// back and stores it indirectly. By-value leaf fields are not written but still consume a
      /// wrapper index, so later fields stay aligned; nested structs recurse.
      /// </summary>
      private void EmitStructArgReassignment(Variable parameter, ref int wrapperIdx, int extFcnIdx)
      {
         foreach (Variable field in parameter.Children)
         {
            if (field.IsByRef)
            {
               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, wrapperIdx.ToString(), mhItem);
               EmitLoadStructReferenceOntoStack(extFcnIdx, true, field);

               CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, field.MappedType.ToILString("", true) + " " + CompilationContext.AppNamespace + "." +
                  CompilationContext.SalGlobalClass + "/" + parameter.StructName + "::" + field.Name, mhItem);

               field.MappedType.EmitTypeConversion(field.DataType, mhItem);

               if (field.Type == Datatype.Boolean || field.Type == Datatype.LongNative)
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_I1);
               }
               else if (field.Type.IsReferenceType)
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stind_Ref);
               }
               else
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stobj, field.Type.ToILString(""), mhItem);
               }
               wrapperIdx++;
            }
            else if (field.DataType == Datatype.Struct)
            {
               EmitStructArgReassignment(field, ref wrapperIdx, extFcnIdx);
            }
            else
            {
               wrapperIdx++;
            }
         }
      }

      /// <summary>
      /// Pushes the call arguments from the locals in order. By-reference non-String parameters and
      /// StructPtr parameters pass the local's address, matching the &amp; that GetParameterString
      /// adds to those native types. A by-reference String passes the StringBuilder buffer itself.
      /// </summary>
      private void EmitLoadLocalVariables()
      {
         int idx = 0;
         foreach (Variable arg in mChildren)
         {
            if (arg.IsParameter)
            {
               if (arg.IsByRef && arg.DataType != Datatype.String || arg.Type == Datatype.StructPtr)
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloca, " " + idx.ToString(), mhItem);
               }
               else
               {
                  CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, " " + idx.ToString(), mhItem);
               }
            }
            idx++;
         }
      }

      /// <summary>
      /// Calls the pinvokeimpl method by its alias in the global class. The signature uses the
      /// native types without names or marshal clauses, and its types must match the declaration
      /// for the IL call to resolve.
      /// </summary>
      private void EmitExternalFunctionCall()
      {
         String returnType = mNativeReturnType.ToILString("");
         String parameterString = GetParameterString(this, true, false);
         String fcnString = "'" + CompilationContext.AppNamespace + "'." + CompilationContext.SalGlobalClass + "::";
         CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, returnType + " " + fcnString + mMethodAlias + "( " + parameterString + " )", hItem);
      }

      /// <summary>
      /// The local setup, argument conversion, native call, result store and write-back all sit
      /// inside the try block, so an exception skips the write-back. After the try/catch the stored
      /// native result is reloaded and converted to the declared return type before the final
      /// branch.
      /// </summary>
      private void EmitWrapperFunctionBody()
      {
         CompilationContext.EmitEngine.BeginTry(hItem);
         EmitLocalVariables();
         EmitLocalVariableAssignment();
         EmitLoadLocalVariables();
         EmitExternalFunctionCall();
         if (mNativeReturnType != Datatype.NoneVoid)
         {
            // The result local is addressed as mChildren.Count, the slot after the parameter
            // locals when every child is a parameter; e.g. three parameters give local 3.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, mChildren.Count.ToString(), mhItem);
         }
         EmitArgumentReassignment();
         CompilationContext.EmitEngine.BeginCatch(hItem);
         EmitCatchCode();
         CompilationContext.EmitEngine.EndTryCatch(hItem);

         // Convert native return type to returnType before returning
         if (mNativeReturnType != Datatype.NoneVoid)
         {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, mChildren.Count.ToString(), mhItem);
            mNativeReturnType.EmitTypeConversion(mType, mhItem);
         }
         CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);

      }

      /// <summary>
      /// For the CSApp, CSClient and CSUI targets, shows the caught exception's message in a
      /// message box with a fixed caption and pops the dialog result; for other targets nothing is
      /// emitted into the catch block here. The exception is read from the slot after the parameter
      /// locals and the optional result local, e.g. local 3 with three parameters and no result, or
      /// 4 with a result.
      /// </summary>
      private void EmitCatchCode()
      {
         int localIdx = mChildren.Count;
         if (mNativeReturnType != Datatype.NoneVoid)
         {
            localIdx++;
         }

         if (CompilationContext.CompileTarget == CompileTarget.CSApp ||
            CompilationContext.CompileTarget == CompileTarget.CSClient ||
            CompilationContext.CompileTarget == CompileTarget.CSUI)
         {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_S, localIdx.ToString(), mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, " instance string [mscorlib]System.Exception::get_Message() ", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"Error occured while calling external function\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [PresentationFramework]System.Windows.MessageBoxResult [PresentationFramework]System.Windows.MessageBox::Show(string,string)", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
         }
      }

      /// <summary>
      /// Each parameter that uses structures emits its own structure definitions, which the struct
      /// locals and signatures refer to.
      /// </summary>
      private void EmitArgStructures()
      {
         foreach (Variable arg in mChildren)
         {
            if (arg.UsesStructures)
            {
               arg.EmitArgStructures();
            }
         }
      }

      /// <summary>
      /// At structure scope this derives the alias and native return type that Emit needs, then
      /// reports return types that cannot be bridged: a mapped HARRAY or NUMBER, or a DataObject,
      /// FileHandle, Date or Object return. A window return is an error unless EmitExtWndsAsNoOp is
      /// set, in which case it becomes a warning and the function is flagged no-op. The reported
      /// name is the mapped type when one is given, else the SAL type name. The base analysis runs
      /// for every scope.
      /// </summary>
      public override void Analyze(AnalyzeScope scope)
      {
         bool acceptsNull = false;
         if (scope == AnalyzeScope.Structure)
         {
            mMethodAlias = WRAPPER_METHOD_PREFIX + mName;
            // GetNativeType also produces the marshal descriptor that the declaration's return
            // clause uses.
            mNativeReturnType = mType.GetNativeType(mMappedReturnType, false, out mMarshalReturnType, out acceptsNull);
            if (mMappedReturnType == "HARRAY" || mMappedReturnType == "NUMBER" || mType == Datatype.DataObject ||
                mType == Datatype.FileHandle || mType == Datatype.Date || mType == Datatype.Object)
            {
               CompilationContext.ErrorEngine.Add(ErrorPhase.eAnalyze, ErrorCode.eErrCannotBridge, ErrorSeverity.eError, hItem, mMappedReturnType != "" ? mMappedReturnType : mType.ToSALString());
            }
            if (mType == Datatype.AnyWindow)
            {
               if (CompilationContext.CompileSettings.EmitExtWndsAsNoOp)
               {
                  mEmitAsNoOp = true;
                  CompilationContext.ErrorEngine.Add(ErrorPhase.eAnalyze, ErrorCode.eWarnWindowBridge, ErrorSeverity.eWarning, hItem, mMappedReturnType != "" ? mMappedReturnType : mType.ToSALString());
               }
               else
               {
                  CompilationContext.ErrorEngine.Add(ErrorPhase.eAnalyze, ErrorCode.eErrCannotBridge, ErrorSeverity.eError, hItem, mMappedReturnType != "" ? mMappedReturnType : mType.ToSALString());
               }
            }
         }
         base.Analyze(scope);
      }

      /// <summary>
      /// Struct definitions come first, then the native declaration, then the wrapper; the blank
      /// line only separates the output.
      /// </summary>
      public override void Emit()
      {
			CompilationContext.EmitEngine.Add("");
			if (this.mHasStructArgs) this.EmitArgStructures();
         EmitExternalFunctionDeclaration();
         EmitWrapperFunction();
      }

      /// <summary>
      /// Clearing the side link whenever the item is marked dirty keeps a stale link from outliving
      /// a change.
      /// </summary>
      public override void MarkDirty()
      {
         base.MarkDirty();
         SideLink = null;
      }

      public override int Size(bool includeCode)
      {
         return base.Size(includeCode) + 1;
      }

      public ISymbol ClassSymbol
      {
         get { return null; }
      }

      public Datatype DataType
      {
         get { return mType; }
      }

      /// <summary>
      /// These symbol queries return fixed false, null or empty results without searching.
      /// </summary>
      public bool DerivesFrom(ISymbol obj)
      {
         return false;
      }

      public bool DerivesFromIndirect(ISymbol obj,  ref List<ISymbol> delegateSymbols)
      {
         return false;
      }

      public void FindAllInheritedItems(string name, bool includeCurrent,  FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
      {
      }

      public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
      {
         return false;
      }

      public SALContext GetContext()
      {
         return null;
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
         get { return true; }
      }

      /// <summary>
      /// Appends one entry per argument: it stops at the first child that is not a Variable and
      /// skips non-parameters. A struct parameter is expanded into its fields, and a struct field
      /// is expanded once more into its own fields; deeper levels are not expanded. Each entry
      /// records only the data type and the by-reference flag.
      /// </summary>
      public void LoadArgInfo( ArgInfoList argInfo)
      {
         foreach (SALDOMBase arg in mChildren)
         {
            if ((arg as Variable) == null)
            {
               break;
            }

            Variable var = arg as Variable;
            if (var.IsParameter)
            {
               if (var.Type != Datatype.StructPtr && var.Type != Datatype.Struct)
               {
                  argInfo.Add(new FcnArgInfo(var.DataType, var.IsByRef, "", null));
               }
               else
               {
                  foreach (ISALDOM field in arg.Children)
                  {
                     if (field.Type != Datatype.Struct)
                     {
                        argInfo.Add(new FcnArgInfo((field as Variable).DataType, (field as Variable).IsByRef, "", null));
                     }
                     else
                     {
                        foreach (ISALDOM field2 in field.Children)
                        {
                           argInfo.Add(new FcnArgInfo((field2 as Variable).DataType, (field2 as Variable).IsByRef, "", null));
                        }
                     }
                  }
               }
            }
         }
      }



      /// <summary>
      /// Counts the item in mItemsMarkedUsed only the first time it is marked, but propagates to
      /// the parent and every child on each call.
      /// </summary>
      public override void MarkUsed()
      {
         if (!mIsUsed)
         {
            mIsUsed = true;
            mItemsMarkedUsed++;
         }
         (mParent as SALDOMBase).MarkUsed();
         foreach (SALDOMBase child in mChildren)
         {
            child.MarkUsed();
         }
      }

      public ISymbol ParentSymbol
      {
         get { return null; }
      }

      /// <summary>
      /// This is for the compiler and should never be accessed by plugins
      /// </summary>
      public ISymbol SideLink { get; set; }

      public string SymbolName
      {
         get { return mName; }
      }

      public SymbolType SymbolType
      {
         get { return SymbolType.eExternalFunction; }
      }

      /// <summary>
      /// Builds a comma-separated list from the parameters among parent's children. Native mode
      /// gives mapped IL types, or the generated value type for struct parameters. Managed mode
      /// gives TrueInheritedClass and expands struct parameters into their fields by recursion.
      /// Names, and in native mode marshal clauses, are added only when includeParameterName is
      /// set, and names are never added for struct parameters. Example, native with names: Number n
      /// and by-reference StructPtr p of struct R give n's mapped type, then n, then "valuetype
      /// NS.G/R&amp;".
      /// </summary>
      private string GetParameterString(ISALDOM parent, bool generateNativeType, bool includeParameterName)
      {
         StringBuilder sb = new StringBuilder();
         foreach (Variable parm in parent.Children)
         {
            if (parm.IsParameter)
            {
               String parameterType = string.Empty;
               if (generateNativeType)
               {
                  if (parm.Type != Datatype.StructPtr && parm.Type != Datatype.Struct)
                  {
                     parameterType = parm.MappedType.ToILString(parm.BaseClass);
                  }
                  else
                  {
                     parameterType = "valuetype " + CompilationContext.AppNamespace + "." + CompilationContext.SalGlobalClass + "/" + parm.StructName;
                  }
               }
               else if (parm.Type != Datatype.StructPtr && parm.Type != Datatype.Struct)
               {
                  parameterType = parm.TrueInheritedClass;
               }
               else
               {
                  parameterType = GetParameterString(parm, generateNativeType, includeParameterName);
               }

               sb.Append(parameterType);

               // In native mode a by-reference String gets no &, because it is passed as the
               // StringBuilder buffer built in the wrapper.
               if (parm.IsByRef || (generateNativeType && parm.Type == Datatype.StructPtr))
               {
                  if (!generateNativeType)
                  {
                     sb.Append("&");
                  }
                  else if (parm.DataType != Datatype.String)
                  {
                     sb.Append("&");
                  }
               }

               if (generateNativeType)
               {
                  if (includeParameterName && parm.MarshalAttribute != "")
                  {
                     sb.Append(" marshal( " + parm.MarshalAttribute + ") ");
                  }
               }
               if (includeParameterName && parm.Type != Datatype.StructPtr && parm.Type != Datatype.Struct)
               {
                  sb.Append(" " + parm.Name);
               }
               sb.Append(",");
            }
         }

         // Drops the trailing comma; with no parameters the string stays empty, which gives ( ) in
         // the emitted header.
         if (sb.Length > 0) sb.Remove(sb.Length - 1, 1);
         return sb.ToString();
      }

      /// <summary>
      /// Managed, named parameters for the wrapper header.
      /// </summary>
      private String GetFunctionCallDeclarationParameterString()
      {
         return GetParameterString(this, false, true);
      }

      /// <summary>
      /// Native, named parameters with marshal clauses for the pinvokeimpl header.
      /// </summary>
      private String GetExternalFunctionDeclarationParameterString()
      {
         return GetParameterString(this, true, true);
      }

      private String GetExternalFunctionCallParameterString()
      {
         return GetParameterString(this, true, false);
      }

      /// <summary>
      /// Writes the name between ExternalFunction tags and lets each child write its own element in
      /// child order.
      /// </summary>
      internal override void Save( StreamWriter saveFile)
      {
         saveFile.WriteLine("<ExternalFunction>");
         saveFile.WriteLine("<name>" + mName + "</name>");

         // Save the items
         foreach (SALDOMBase child in mChildren)
         {
            child.Save(saveFile);
         }
         saveFile.WriteLine("</ExternalFunction>");
      }

      /// <summary>
      /// Only Variables are accepted, and the foreach loops over mChildren that cast every child to
      /// Variable depend on this.
      /// </summary>
      protected override bool IsValidChild(ISALDOM newChild)
      {
         if (((newChild as Variable) != null))
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// Backslashes are doubled first so that the backslashes added before quotes are not doubled
      /// again; forward slashes are doubled as well. Example: a\b"c becomes a\\b\"c.
      /// </summary>
      private string AddEscapeCharacters(string literal)
      {
         String returnString = literal;

         returnString = returnString.Replace("\\", "\\\\");
         returnString = returnString.Replace("/", "//");
         returnString = returnString.Replace("\"", "\\\"");

         return returnString;
      }

      public bool EmitAsNoOp
      {
         get { return mEmitAsNoOp; }
         set { mEmitAsNoOp = value; }
      }

      public string EventMethodName { get; set; }

      /// <summary>
      /// For an Object return, the first entry of mClasses serves as the return's class symbol;
      /// otherwise there is none.
      /// </summary>
      public ISymbol ReturnSymbol
      {
         get 
         {
            if (mType == Datatype.Object)
            {
               return mClasses[0];
            }
            return null;
         }
      }

      public bool IsConstructor { get { return false; } }

      public bool IsWSOperation { get { return false; } }

      /// <summary>
      /// Matches only non-parameter, non-static Variables by Position; the first match wins, and
      /// null is returned when there is none.
      /// </summary>
      public ISymbol GetVariableAtPosition(int pos)
      {
         foreach (SALDOMBase child in mChildren)
         {
            Variable arg = child as Variable;
            if (arg != null && !arg.IsParameter && !arg.IsStatic && arg.Position == pos)
            {
               return arg;
            }
         }

         return null;
      }

      /// <summary>
      /// Considers parameters only; the first one at the given Position wins.
      /// </summary>
      public ISymbol GetArgAtPosition(int pos)
      {
         foreach (SALDOMBase child in mChildren)
         {
            Variable arg = child as Variable;
            if (arg != null && arg.IsParameter && arg.Position == pos)
            {
               return arg;
            }
         }

         return null;
      }

      /// <summary>
      /// Exact, case-sensitive match on SymbolName among parameters.
      /// </summary>
      public ISymbol GetArgByName(string argName)
      {
         foreach (SALDOMBase child in mChildren)
         {
            Variable arg = child as Variable;
            if (arg != null && arg.IsParameter && arg.SymbolName == argName)
            {
               return arg;
            }
         }
         return null;
      }

      /// <summary>
      /// The return type's SAL name followed by each parameter's SAL type name, comma-separated
      /// with no spaces; e.g. return R and parameters P1, P2 give R,P1,P2. When the parent is a
      /// Class, a trailing Window Handle entry is added.
      /// </summary>
      public String Signature
      {
         get
         {
            var sb = new StringBuilder(32);
            sb.Append(mType.ToSALString());
            foreach (ISALDOM child in mChildren)
            {
               Variable var = child as Variable;

               if (var != null && var.IsParameter)
               {
                  sb.Append(',').Append(var.DataType.ToSALString());
               }
            }
            if (mParent is Class)
            {
               sb.Append(',').Append("Window Handle");
            }
            return sb.ToString();
         }
      }

      /// <summary>
      /// These flags have fixed values, and their setters ignore the value given.
      /// </summary>
      public bool ClassQualifiedFlag { get { return false; } set { } }

      public bool BindProcess { get { return false; } }

      public bool SeparateVars { get { return false; } set { } }

      public bool AddSqlErrArg { get { return false; } }

      public bool UseBigStack { get; set; }
   }
}
