/*
 * Models a separator inside a navigation pane, emitted both as an IL field and as XAML. Both
 * constructors fix the datatype, clear the symbol flag and derive the inherited class string from
 * that type. SetFullName, EmitDeclaration and EmitXamlProperties each build a name from the parent
 * and grandparent names.
 */
using System;
using System.Reflection.Emit;
using spc = Elmerio.TD.Compiler;

namespace Elmerio.TD.Compiler.DOM
{
   public class NavPaneSeparator : XamlBase
   {
       #region private members
       string mTitle = "";
       bool mExpanded;
       int mPosition;
       #endregion

       #region constructor

       public NavPaneSeparator()
       {
           mType = spc.Typhoon.Datatype.PaneSeparator;
           mIsSymbol = false;
           mTrueInheritedClass = mType.ToILString("", true);
       }

       public NavPaneSeparator(ISALDOM parent)
           : base(parent)
       {
           mType = spc.Typhoon.Datatype.PaneSeparator;
           mIsSymbol = false;
           mTrueInheritedClass = mType.ToILString("", true);
       }

       #endregion

       #region override properties
       protected override void SetFullName()
       {
           // Splits the parent's full name at its first ::. The part after it loses its single
           // quotes and gets _ and this item's name appended. Example: parent A::'B' and name S
           // give A:: followed by the IL-safe form of B_S. The parent name must contain ::.
           mFullName = mParent.FullName.Substring(0, mParent.FullName.IndexOf("::")) + "::" + spc.Typhoon.Utils.GetILSafeValue(mParent.FullName.Substring(mParent.FullName.IndexOf("::") + 2).Replace("'", "") + "_" + mName);
       }

       #endregion

       #region internal methods
       internal void EmitDeclaration()
       {
           spc.Typhoon.CompilationContext.EmitEngine.Add("  .field public " + mTrueInheritedClass + " " + spc.Typhoon.Utils.GetILSafeValue(mParent.Parent.Name + "_" + mParent.Name + "_" + mName));
       }

       internal void EmitInstantiation()
       {
           spc.Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
           // Everything up to the first space is removed for the constructor reference, while
           // stfld keeps the full class string.
           spc.Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + mTrueInheritedClass.Substring(mTrueInheritedClass.IndexOf(" ") + 1) + "::.ctor()", mhItem);
           spc.Typhoon.CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, mTrueInheritedClass + " " + mFullName, mhItem);
       }
       #endregion
       #region public methods

       public override string ToString()
       {
           return "Pane Separator DOM object: " + mName;
       }

       #endregion

       #region protected methods

       protected override void EmitXamlProperties()
       {
           // The x:Name uses the same grandparent_parent_name pattern as the field declared in
           // EmitDeclaration.
           XamlEngine.Instance.Writer.WriteAttributeString("x:Name", mParent.Parent.Name + "_" + mParent.Name + "_" + mName);
           XamlEngine.Instance.Writer.WriteAttributeString("Title", mTitle);
           // IsExpanded is written as the literal text True or False.
           XamlEngine.Instance.Writer.WriteAttributeString("IsExpanded", mExpanded ? "True" : "False");
       }
       #endregion
       #region public properties

       public string Title
       {
           get { return mTitle; }
           set { mTitle = value; }
       }

       public bool Expanded
       {
           get { return mExpanded; }
           set { mExpanded = value; }
       }

       public int Position
       {
           get { return mPosition; }
           set { mPosition = value; }
       }

       #endregion

   }
}
