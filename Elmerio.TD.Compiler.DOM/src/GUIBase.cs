/*
 * Builds and processes the compiler's tree nodes for forms, GUI classes and controls.
 * InheritProperties runs down the tree and fills each node's property list from four sources in
 * turn: its classes (or its embedded source), the default list for its type, and its parent. It
 * also narrows the node's type and picks the class that supplies its value property. Analyze
 * checks image files in the structure pass, which sets the resource flag that the IResourceable
 * members read later, and checks message inheritance in the code pass. AmendUserEventList and
 * AmendAllEventList merge base-class messages into each node's lists once, guarded by the Final
 * flags. The Emit and Write methods then turn those lists and the menu children into IL text and
 * XAML.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;
using System.Resources;

using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// GUIBase is the base class for Uno.Control and Uno.Class and FormBase
    /// This class has common methods for handling user messages, 
    /// embedded links, resource aanlysis, message handling, menus etc. 
    /// Thus classes that are inheriting from this classs will have access
    /// to all these features
    /// </summary>
    public class GUIBase : XamlBase, IResourceable
    {
        /// <summary>
        /// constructor to be used when used as root node
        /// </summary>
        public GUIBase()
        {
        }

        /// <summary>
        /// Used for nodes that have a parent. InheritProperties later reads mParent as the last
        /// source of property values when that parent is itself a GUIBase.
        /// </summary>
        public GUIBase(ISALDOM parent)
            : base(parent)
        {
        }

        #region Properties

        /// <summary>
        /// When true, WriteMenuItems writes this node's own menu children. When false, it passes
        /// the call on to the truly inherited class, so a derived window without its own menu
        /// writes its base's menu.
        /// </summary>
        protected bool mHasMenu;
        public bool HasMenu
        {
            get { return mHasMenu; }
        }
        
        /// <summary>
        /// Set by AnalyzeImageResources once an image property's file exists and loads. It gates
        /// the handling of this node's own properties in EnumerateResources and GenerateResource,
        /// and HasResource reports it. Children are visited whether or not it is set.
        /// </summary>
        protected bool mHasResource;
        
        /// <summary>
        /// When true, InheritProperties takes class values from mEmbeddedSource instead of
        /// mClasses, and the user-event handler names are built on the parent symbol's full name
        /// instead of this node's.
        /// </summary>
        protected bool mIsEmbedded;
        public bool IsEmbedded
        {
            get { return mIsEmbedded; }
        }

        /// <summary>
        /// FindEmbeddedChild follows this link from node to node until it reaches one whose
        /// ClassChildRefKey is 0. InheritEmbeddedSourceProperties reads it as a GUIBase.
        /// </summary>
        protected ISALDOM mEmbeddedSource;
        public ISALDOM EmbeddedSource
        {
            get { return mEmbeddedSource; }
        }

        /// <summary>
        /// property list
        /// </summary>
        protected SALPropertyList mProperties = new SALPropertyList();
        /// <summary>
        /// Returns the field itself, so other nodes merging from it with Inherit read this node's
        /// current values.
        /// </summary>
        public SALPropertyList Properties
        {
            get { return mProperties; }
        }

        /// <summary>
        /// Created on first read by the UserMessages getter, so callers never get null. Assigning
        /// null through the setter only means the next read creates a fresh empty list.
        /// </summary>
        protected UserMessageInfoList mUserMessages;
        public UserMessageInfoList UserMessages
        {
            get
            {
                // Lazy creation means AmendUserEventList and the emit methods can append to or
                // count the list without a null check.
                if (mUserMessages == null)
                {
                    mUserMessages = new UserMessageInfoList();
                }
                return mUserMessages;
            }
            set
            {
                mUserMessages = value;
            }
        }

        /// <summary>
        /// Holds every message, where UserMessages holds only the user ones. AmendAllEventList
        /// fills it, and AnalyzeMessageInheritance reads the base classes' copies of it when it
        /// looks for conflicts.
        /// </summary>
        protected UserMessageInfoList mAllMessages;
        public UserMessageInfoList AllMessages
        {
            get
            {
                if (mAllMessages == null)
                {
                    mAllMessages = new UserMessageInfoList();
                }
                return mAllMessages;
            }
            set
            {
                mAllMessages = value;
            }
        }

        /// <summary>
        /// Set true at the end of AmendUserEventList, so any later call returns at once. Setting it
        /// back to false allows another merge, and because entries are matched by MsgNum, messages
        /// already present are not added twice.
        /// </summary>
        protected bool mUserMessageListFinal;
        public bool UserMessageListFinal
        {
            get
            {
                return mUserMessageListFinal;
            }
            set
            {
                mUserMessageListFinal = value;
            }
        }

        /// <summary>
        /// Works the same way as mUserMessageListFinal, but for AmendAllEventList and AllMessages.
        /// </summary>
        protected bool mAllMessageListFinal;

        public bool AllMessageListFinal
        {
            get
            {
                return mAllMessageListFinal;
            }
            set
            {
                mAllMessageListFinal = value;
            }
        }


        #endregion

        #region Inheritance
        /// <summary>
        /// This method inherits the appropriate class property values (for all levels of parent and children nodes)
        /// </summary>
        /// <param name="etchedParent"></param>
        internal void InheritProperties(bool etchedParent)
        {
            // The order is class or embedded values, then the type's defaults, then the parent's
            // values, then type narrowing and the choice of value-property class, and last the
            // children. Each child therefore starts from a parent that is already complete.
            try
            {
                // HasClassProperties is a once-only flag that is cleared after merging. A class
                // reached from several derived nodes therefore merges its own bases only once, and
                // later calls skip straight to defaults and parent values.
                if (mProperties.HasClassProperties)
                {
                    // An embedded copy takes its values from the node it was embedded from, not
                    // from its list of classes.
                    if (mIsEmbedded)
                    {
                        InheritEmbeddedSourceProperties();
                    }
                    // special handler for Table properties
                    // In case the current type is 'ChildGrid' then 
                    // the properties should be inherited from the first class
                    // that it was inheriting from as thats the Standard Chlidgrid
                    // class (This termination of property inheritance must happen
                    // only at the first level)
                    else if (this is Control && this.mType == Datatype.ChildGrid)
                    {
                        // The values come from the first class of the first class, not from the
                        // direct class. For a ChildGrid control deriving from class A, which
                        // itself derives from class B, the values come from B. If A has no
                        // classes, or A's first class is an ExternalClass, no class values are
                        // merged at all.
                        if (mClasses.Count > 0 && (mClasses[0] as GUIClass).Classes.Count > 0 && !((mClasses[0] as GUIClass).Classes[0] is ExternalClass))
                        {
                            this.mProperties.Inherit((((mClasses[0] as GUIClass).Classes[0]) as GUIClass).Properties, SALPropertyInstruction.UseInheritedValue, false);
                        }
                    }
                    else
                    {
                        // Go through all the inherited classes and update the relevant 
                        // class properties in the current node.
                        foreach (ISymbol sym in mClasses)
                        {
                            // Entries in mClasses that aren't GUIBase contribute nothing to the
                            // property list.
                            if (sym is GUIBase)
                            {
                                // The base class finishes its own inheritance first, so the values
                                // merged next already include its ancestors. The false passed in
                                // means no etched style is carried down from this node into the
                                // class.
                                if ((sym as GUIBase).Properties.HasClassProperties)
                                {
                                    (sym as GUIBase).InheritProperties(false);
                                }
                                this.mProperties.Inherit((sym as GUIBase).Properties, SALPropertyInstruction.UseInheritedValue, false);
                            }
                        }
                    }
                    // set the flag to false to indicate that we have inherited all the class properties
                    mProperties.HasClassProperties = false;

                    // Special handling to ensure that the inherited datatype doesnt get 
                    // updated instead we use string in place of the inherited type (ImpliedString)
                    if (mProperties.IsDefined(PropertyType.Datatype) && mProperties[PropertyType.Datatype].Instruction == SALPropertyInstruction.UseInheritedValue)
                    {
                        // A Datatype that still carries the inherited marker is pinned to
                        // ImpliedString as an explicitly set value. Because it is no longer marked
                        // as inherited, the Replace step below does not turn it into a default
                        // marker.
                        mProperties[PropertyType.Datatype].Value = "ImpliedString";
                        mProperties[PropertyType.Datatype].Instruction = SALPropertyInstruction.UseSpecifiedValue;
                    }

                    // replace the inherit flags with default flags to indicate that
                    // the inherited class didnt explicitly define the properties
                    // (so we need to inherit these defaults from lower control type's default)
                    mProperties.Replace(SALPropertyInstruction.UseInheritedValue, SALPropertyInstruction.UseDefaultValue);
                }

                // This runs on every call, even when the class flag is already cleared, so a node
                // that is processed again still gets the defaults for its current type.
                InheritDefaultProperties();
                // Only top-level windows and toolbars recompute the etched flag from their own
                // DisplayStyle. For example, a form whose DisplayStyle is Etched passes true to
                // its children, and one with any other defined value passes false, even if the
                // caller passed true. Other types pass the caller's value through unchanged.
                if (mType.IsDescendantOf(Datatype.TopLevel) || mType == Datatype.Toolbar)
                {
                    if (mProperties.IsDefined(PropertyType.DisplayStyle))
                    {
                        etchedParent = mProperties[PropertyType.DisplayStyle].Value == "Etched";
                    }
                }
                // Inherit from parents if parent is also a GUIBase
                // this is to ensure that any properties that do not have a default
                // gets a value (and also defined children inherit parent properties)
                if (mParent is GUIBase)
                {
                    // Parent values are merged last, as the fallback for properties that neither
                    // the classes nor the defaults set. The etched flag goes along with them.
                    mProperties.Inherit((mParent as GUIBase).Properties, SALPropertyInstruction.UseParentValue, etchedParent);
                }

                // handle special case where the control can be more specialized
                // based on it's property values
                ResolveSpecificControlType();
                // Handle the switching class creation 
                // based on the datatype of the control/column
                // in case they are inheriting from a class that has a different Valuetype
                CheckFieldValueTypeInheritance();

                // The recursion happens after all of this node's steps, including type narrowing.
                // Children that aren't GUIBase are skipped.
                foreach (SALDOMBase item in mChildren)
                {
                    if (item is GUIBase)
                    {
                        (item as GUIBase).InheritProperties(etchedParent);
                    }
                }
            }
            catch (LoadException le)
            {
                // Only a LoadException at Severity10 leaves the method. Any other LoadException
                // ends this node's processing silently, including the recursion into its children.
                if (le.FailureSeverity == ErrorSeverity.Severity10)
                    throw le;
            }
            catch (Exception)
            {
                // Any other failure is logged as Ecode1118 and named as Parent::Name, or just the
                // name at the root. As with the case above, this node's children are not
                // processed.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.Ecode1118, ErrorSeverity.Error, base.mhItem, 
                                                   mParent != null ? mParent.Name + "::" + mName : mName);
            }
        }

        /// <summary>
        /// Resolves the source's own class inheritance first, if it still has class values pending,
        /// and then merges the source's values marked as inherited. This assumes mEmbeddedSource is
        /// a GUIBase.
        /// </summary>
        private void InheritEmbeddedSourceProperties()
        {
            if ((mEmbeddedSource as GUIBase).Properties.HasClassProperties)
            {
                (mEmbeddedSource as GUIBase).InheritProperties(false);
            }
            this.mProperties.Inherit((mEmbeddedSource as GUIBase).Properties, SALPropertyInstruction.UseInheritedValue, false);
        }

        /// <summary>
        /// Replaces a generic type with a more specific one based on property values. Column and
        /// TextBox are narrowed by their Datatype, List becomes VisList when its root type is
        /// VisList, and a Frame with non-empty Xaml becomes WPFHost. Any other type is left as it
        /// is.
        /// </summary>
        private void ResolveSpecificControlType()
        {
            if (this.mType == Datatype.Column || this.mType == Datatype.TextBox)
            {
                bool typeNarrowed = false;
                Datatype inheritedType = this.mType;
                // Convert is called before ILValue is read, so the mapping below uses the Datatype
                // property's converted form.
                mProperties[PropertyType.Datatype].Convert(this);
                Datatype dataType = Datatype.FromEnumValue(mProperties[PropertyType.Datatype].ILValue);
                // Decimal, String and Date map to the matching Column variant. Any other datatype
                // leaves the type as Column unless the Picture cell check below applies.
                if (this.mType == Datatype.Column)
                {
                    if (dataType == Datatype.Decimal)
                    {
                        this.mType = Datatype.ColumnDecimal;
                        typeNarrowed = true;
                    }
                    else if (dataType == Datatype.String)
                    {
                        this.mType = Datatype.ColumnString;
                        typeNarrowed = true;
                    }
                    else if (dataType == Datatype.Date)
                    {
                        this.mType = Datatype.ColumnDateTime;
                        typeNarrowed = true;
                    }

                    // This check runs after the datatype mapping, so it wins. A Decimal column
                    // whose CellType is Picture ends up as ColumnBinary, not ColumnDecimal.
                    if (mProperties[PropertyType.CellType].Value == "Picture")
                    {
                        this.mType = Datatype.ColumnBinary;
                        typeNarrowed = true;
                    }
                }
                else if (this.mType == Datatype.TextBox)
                {
                    if (dataType == Datatype.Decimal)
                    {
                        this.mType = Datatype.TextBoxDecimal;
                        typeNarrowed = true;
                    }
                    else if (dataType == Datatype.String)
                    {
                        this.mType = Datatype.TextBoxString;
                        typeNarrowed = true;
                    }
                    else if (dataType == Datatype.Date)
                    {
                        this.mType = Datatype.TextBoxDateTime;
                        typeNarrowed = true;
                    }
                }
                // to populate inheritance properly 
                // so that lower types can check it easily
                if ((((this as GUIClass) != null && this.mClassWithTrueInheritance == -1) || (((this as Control) != null || (this as Column) != null) && this.mClasses.Count == 0)))
                {
                    // The stored class name follows the narrowing only if it was empty or still
                    // named the type from before narrowing. For example, a TextBox with Decimal
                    // data and no classes gets TextBoxDecimal's IL string, while a custom name set
                    // elsewhere is kept.
                    if (typeNarrowed && (inheritedType.ToILString("") == mTrueInheritedClass || this.mTrueInheritedClass.Length == 0))
                    {
                        mTrueInheritedClass = this.mType.ToILString("");
                    }
                }
            }
            else if (this.mType == Datatype.List)
            {
                // GetRootType follows the true inheritance chain down to its bottom. A List
                // switches only when that bottom is VisList, and otherwise stays a List.
                Datatype rootType = GetRootType();
                if (rootType == Datatype.VisList)
                {
                    this.mType = rootType;
                }
            }
            else if(mType == Datatype.Frame)
            {
                // The true inherited class is overwritten here without the condition used for the
                // other types. Defaults in this call have already been merged from the Frame list,
                // because InheritDefaultProperties ran first.
                if (mProperties.IsDefined(PropertyType.Xaml) && mProperties[PropertyType.Xaml].Value != "")
                {
                    mType = Datatype.WPFHost;
                    mTrueInheritedClass = mType.ToILString("");
                }
            }
        }

        /// <summary>
        /// Merges exactly one static default list, chosen by the current type. The first matching
        /// branch wins, and types with no branch get no defaults. The values are marked as defaults
        /// and passed a false etched flag.
        /// </summary>
        private void InheritDefaultProperties()
        {
            if (mType == Datatype.TextBox || mType == Datatype.TextBoxBinary ||
                mType == Datatype.TextBoxDateTime || mType == Datatype.TextBoxDecimal ||
                mType == Datatype.TextBoxString)
            {
                this.mProperties.Inherit(SALPropertyList.TextBoxDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Label)
            {
                this.mProperties.Inherit(SALPropertyList.LabelDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.GroupBox)
            {
                this.mProperties.Inherit(SALPropertyList.GroupBoxDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Frame)
            {
                this.mProperties.Inherit(SALPropertyList.FrameDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Line)
            {
                this.mProperties.Inherit(SALPropertyList.LineDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.ChildGrid)
            {
                this.mProperties.Inherit(SALPropertyList.ChildGridDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Button)
            {
                this.mProperties.Inherit(SALPropertyList.ButtonDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Radio)
            {
                mProperties.Inherit(SALPropertyList.RadioDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.ComboBox)
            {
                mProperties.Inherit(SALPropertyList.ComboBoxDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Option)
            {
                mProperties.Inherit(SALPropertyList.OptionDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.List)
            {
                mProperties.Inherit(SALPropertyList.ListDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.VisList)
            {
                mProperties.Inherit(SALPropertyList.VisListDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Picture)
            {
                mProperties.Inherit(SALPropertyList.PictureDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.HScrollBar)
            {
                mProperties.Inherit(SALPropertyList.HScrollBarDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.VScrollBar)
            {
                mProperties.Inherit(SALPropertyList.VScrollBarDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.MonthCalendar)
            {
                mProperties.Inherit(SALPropertyList.MonthCalendarDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.DateTimePicker)
            {
                mProperties.Inherit(SALPropertyList.DateTimeDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Tabs)
            {
                mProperties.Inherit(SALPropertyList.TabDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.RichTextBox)
            {
                mProperties.Inherit(SALPropertyList.RichTextBoxDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Form)
            {
                // A Form uses the window defaults when its FormType is FormWindow and the dialog
                // defaults otherwise. A node that isn't a GUIClass is read as a Form to get that
                // type.
                if (this is GUIClass)
                {
                    if ((this as GUIClass).FormType == FormBase.FormTypes.FormWindow)
                    {
                        mProperties.Inherit(SALPropertyList.FormDefaultList, SALPropertyInstruction.UseDefaultValue, false);
                    }
                    else
                    {
                        mProperties.Inherit(SALPropertyList.DialogDefaultList, SALPropertyInstruction.UseDefaultValue, false);
                    }
                }
                else
                {
                    if ((this as Form).FormType == FormBase.FormTypes.FormWindow)
                    {
                        mProperties.Inherit(SALPropertyList.FormDefaultList, SALPropertyInstruction.UseDefaultValue, false);
                    }
                    else
                    {
                        mProperties.Inherit(SALPropertyList.DialogDefaultList, SALPropertyInstruction.UseDefaultValue, false);
                    }
                }
            }
            else if (mType == Datatype.Toolbar)
            {
                mProperties.Inherit(SALPropertyList.ToolbarDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.ParentGrid)
            {
                mProperties.Inherit(SALPropertyList.ParentGridDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType.IsDescendantOf(Datatype.Column))
            {
                mProperties.Inherit(SALPropertyList.ColumnDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Multiline)
            {
                mProperties.Inherit(SALPropertyList.MultilineDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.MDI)
            {
                mProperties.Inherit(SALPropertyList.MDIDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.TreeControl || mType == Datatype.TreeView)
            {
                mProperties.Inherit(SALPropertyList.TreeDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.Navigator)
            {
                mProperties.Inherit(SALPropertyList.NavigatorDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.CheckBox)
            {
                mProperties.Inherit(SALPropertyList.CheckBoxDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
            else if (mType == Datatype.WPFHost)
            {
                mProperties.Inherit(SALPropertyList.WPFHostDefaultList, SALPropertyInstruction.UseDefaultValue, false);
            }
        }

        /// <summary>
        /// Looks among the children for the one whose ClassChildKey equals childRefKey, sets
        /// foundItem and returns true. With bFindActualSource true it follows embedded sources to
        /// the node where ClassChildRefKey is 0 and returns that node instead. foundItem is left
        /// untouched when nothing matches.
        /// </summary>
        internal bool FindEmbeddedChild(int childRefKey, ref ISALDOM foundItem, bool bFindActualSource)
        {
            bool bFound = false;
            ISALDOM emb = null;
            if (this is FormBase)
            {
                // A form searches its first class's children instead of its own. A form with no
                // classes returns false without looking at anything.
                if (mClasses.Count > 0)
                {
                    return (mClasses[0] as GUIBase).FindEmbeddedChild(childRefKey, ref foundItem, bFindActualSource);
                }
            }
            else
            {
                foreach (ISALDOM child in mChildren)
                {
                    if (child is Control)
                    {
                        // In plain mode the first Control with a matching key is returned as it
                        // is. Tabs controls are searched one level deeper through the same method.
                        if (!bFindActualSource)
                        {
                            if ((child as Control).ClassChildKey == childRefKey)
                            {
                                foundItem = child;
                                bFound = true;
                                break;
                            }
                            else if (child.Type == Datatype.Tabs && (child as GUIBase).FindEmbeddedChild(childRefKey, ref foundItem, bFindActualSource))
                            {
                                bFound = true;
                                break;
                            }
                        }
                        else
                        {
                            if ((child as Control).ClassChildKey == childRefKey)
                            {
                                // A ClassChildRefKey of 0 ends the search: this control is the
                                // actual source.
                                if ((child as Control).ClassChildRefKey == 0)
                                {
                                    foundItem = child;
                                    bFound = true;
                                    break;
                                }
                                // Links are loaded only while the source is still unset, and then
                                // the chain is walked from this control.
                                if ((child as Control).EmbeddedSource == null)
                                {
                                    (child as Control).LoadEmbeddedLinks();
                                }
                                emb = (child as Control).EmbeddedSource;
                                // The walk stops at the first Control in the chain whose ref key
                                // is 0, or when the chain ends. If the chain ends, nothing is
                                // found for this child.
                                while (emb != null)
                                {
                                    if (emb is Control && ((emb as Control).ClassChildRefKey == 0))
                                    {
                                        foundItem = emb;
                                        bFound = true;
                                        break;
                                    }
                                    emb = (emb as Control).EmbeddedSource;
                                }
                                if (bFound)
                                {
                                    break;
                                }
                                // Once a control's key matches, the Tabs and ChildGrid searches
                                // are not tried for it, even when its chain yields nothing, and
                                // the loop moves on to the next child.
                                continue;
                            }
                            else if (child.Type == Datatype.Tabs && (child as GUIBase).FindEmbeddedChild(childRefKey, ref foundItem, bFindActualSource))
                            {
                                bFound = true;
                                break;
                            }
                            else if (child.Type == Datatype.ChildGrid && (child.Class(0) as GUIBase).FindEmbeddedChild(childRefKey, ref foundItem, bFindActualSource))
                            {
                                bFound = true;
                                break;
                            }
                        }
                    }
                    else if (child is Column)
                    {
                        // Columns match on key alone and are returned directly in both modes, with
                        // no chain to walk.
                        if ((child as Column).ClassChildKey == childRefKey)
                        {
                            foundItem = child;
                            bFound = true;
                            break;
                        }
                    }
                    else if (child is Toolbar)
                    {
                        // Toolbars are searched recursively in both modes.
                        if ((child as Toolbar).FindEmbeddedChild(childRefKey, ref foundItem, bFindActualSource))
                        {
                            bFound = true;
                            break;
                        }
                    }
                    else if (child is TabPage)
                    {
                        // A TabPage follows the same chain rule as a Control, except that embedded
                        // links are never loaded here. A source that was never loaded is simply
                        // not found.
                        if ((child as TabPage).ClassChildKey == childRefKey)
                        {
                            if ((child as TabPage).ClassChildRefKey == 0)
                            {
                                foundItem = child;
                                bFound = true;
                                break;
                            }

                            emb = (child as GUIBase).EmbeddedSource;
                            while (emb != null)
                            {
                                if (emb is TabPage && ((emb as TabPage).ClassChildRefKey == 0))
                                {
                                    foundItem = emb;
                                    bFound = true;
                                    break;
                                }
                                emb = (emb as GUIBase).EmbeddedSource;
                            }
                            if (bFound)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            return bFound;
        }
        /// <summary>
        /// Function to check if the current GUI Control is a valuetype type (using inheritance)
        /// If it is then the Field PropertyType is updated in the parent to the correct switching class (of the current type)
        /// </summary>
        private void CheckFieldValueTypeInheritance()
        {
            // Starts empty. Whatever the GUIClass writes into it by ref becomes ValuePropSource.
            string sourceProperty = "";
            // Only Controls and Columns are affected, and each gets ValuePropSource set in one of
            // three ways. A node with no true inheritance uses its own type. A node whose type
            // differs from its inherited class's DataType, for example a TextBox narrowed to
            // TextBoxDecimal, swaps in a switching class. Otherwise the inherited class supplies
            // the value.
            if ((this is Control) || (this is Column))
            {
                if (this.mClassWithTrueInheritance == -1)
                {
                    if (this is Control)
                    {
                        (this as Control).ValuePropSource = this.mType.ToILString("", false);
                    }
                    else
                    {
                        (this as Column).ValuePropSource = this.mType.ToILString("", false);
                    }
                }
                else if (this.mType != mClasses[mClassWithTrueInheritance].DataType)
                {
                    GUIClass tmpClass;
                    if (mClasses[mClassWithTrueInheritance] is ExternalClass)
                    {
                        // An external class gets a fresh auto class built as a switching class for
                        // this node's type. It is given this node's hItem so that errors point at
                        // this node.
                        tmpClass = Application.GetApplication().CreateAutoClass();
                        tmpClass.CreateValuetypeSwitchingClass(mClasses[mClassWithTrueInheritance], this.mType);
                        tmpClass.hItem = this.mhItem;
                    }
                    else
                    {
                        // A GUIClass hands out its own auto class for the requested type.
                        tmpClass = (mClasses[mClassWithTrueInheritance] as GUIClass).GetAutoClassOfType(this.mType);
                    }
                    // The replacement is stored at mClassWithTrueInheritance, and
                    // inheritance is set up again so that it picks up the new class.
                    mClasses[mClassWithTrueInheritance] = tmpClass;
                    // Runs again after the swap, as the comment above requires. ValuePropSource
                    // then names the switching class.
                    this.InitializeInheritance();
                    if (this is Control)
                    {
                        (this as Control).ValuePropSource = tmpClass.FullName;
                    }
                    else
                    {
                        (this as Column).ValuePropSource = tmpClass.FullName;
                    }
                }
                else
                {
                    // A GUIClass reports its own source. Any other class is described by the IL
                    // string of its DataType.
                    if (mClasses[mClassWithTrueInheritance] is GUIClass)
                    {
                        (mClasses[mClassWithTrueInheritance] as GUIClass).GetValuePropertySource(ref sourceProperty);
                        if (this is Control)
                        {
                            (this as Control).ValuePropSource = sourceProperty;
                        }
                        else
                        {
                            (this as Column).ValuePropSource = sourceProperty;
                        }
                    }
                    else
                    {
                        sourceProperty = mClasses[mClassWithTrueInheritance].DataType.ToILString("", false);
                        if (this is Control)
                        {
                            (this as Control).ValuePropSource = sourceProperty;
                        }
                        else
                        {
                            (this as Column).ValuePropSource = sourceProperty;
                        }
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// The base version only passes the call down to GUIBase children, and overrides in derived
        /// types add their own linking. FindEmbeddedChild calls this on a Control whose source is
        /// still unset.
        /// </summary>
        internal virtual void LoadEmbeddedLinks()
        {
            foreach (SALDOMBase dom in mChildren)
            {
                if (dom is GUIBase)
                {
                    (dom as GUIBase).LoadEmbeddedLinks();
                }
            }
        }

        /// <summary>
        /// For every image property with a non-empty path, checks that the file exists and decodes,
        /// as an Icon for .ico paths in any case and as an Image otherwise. Each success sets
        /// mHasResource. A missing file, or any failure other than AnalyzeException, is logged as
        /// Ecode196 in the Prepare phase.
        /// </summary>
        protected virtual void AnalyzeImageResources()
        {
            foreach (ISALProperty prop in mProperties)
            {
                if (prop is SALImageProperty && prop.ILValue != "")
                {
                    try
                    {
                        if (System.IO.File.Exists(prop.ILValue))
                        {
                            if (prop.ILValue.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
                            {
                                // The object is created only to prove that the file decodes, and
                                // is then discarded.
                                new Icon(prop.ILValue);
                            }
                            else
                            {
                                Image.FromFile(prop.ILValue);
                            }
                            mHasResource = true;
                        }
                        else
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Prepare, ErrorCode.Ecode196, ErrorSeverity.Error, mhItem, "");
                        }
                    }
                    catch (Exception exp)
                    {
                        // An AnalyzeException is dropped without adding Ecode196.
                        if (!(exp is AnalyzeException))
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Prepare, ErrorCode.Ecode196, ErrorSeverity.Error, mhItem, "");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true at once when the node has no base classes. Otherwise, each message a
        /// GUIClass base carries that this node doesn't redefine is checked with
        /// FindInheritedMessageToUse. The first result of UserMsg logs Ecode351 and returns false.
        /// </summary>
        public bool AnalyzeMessageInheritance()
        {
            bool bDefinedAtCurLevel = false;
            InheritedMsgKind eRetVal;
            int iIndexCounter = 0;
            ISymbol baseClassSym = null;
            int hMsgTarget;
            string strInstanceName = "";
            List<int> msgsAtCurLevel = new List<int>();

            if (mBaseClasses.Count == 0)
            {
                return true;
            }

            // Collects the message numbers of message functions defined directly on this node.
            // Those numbers override inherited ones and are never checked for conflicts.
            for (int i = 0; i < mChildren.Count; i++)
            {
                if ((mChildren[i] is Function) && (mChildren[i] as Function).IsMessage)
                {
                    msgsAtCurLevel.Add((mChildren[i] as Function).MsgNumber);
                }
            }

            for (iIndexCounter = 0; iIndexCounter < base.BaseClasses.Count; iIndexCounter++)
            {
                // A base name that cannot be resolved only produces the warning Ecode1357. The
                // loop goes on, and the is-check below decides whether the symbol is used.
                if (!CompilationContext.SymbolTable.FindItem(base.BaseClasses[iIndexCounter], out baseClassSym))
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Prepare, ErrorCode.Ecode1357, ErrorSeverity.Warning,
                                                       mhItem, base.BaseClasses[iIndexCounter]);
                }
                if (baseClassSym is GUIClass)
                {
                    foreach (UserMessageInfo info in (baseClassSym as GUIBase).AllMessages)
                    {
                        bDefinedAtCurLevel = false;

                        int iMsgValue = info.MsgNum;
                        //now we check if there is a user message inheritance conflict
                        foreach (int iMsgNum in msgsAtCurLevel)
                        {
                            if (iMsgNum == info.MsgNum)
                            {
                                bDefinedAtCurLevel = true;
                                break;
                            }
                        }
                        if (!bDefinedAtCurLevel)
                        {
                            hMsgTarget = 0;
                            ScopeSwitchList scopeList = new ScopeSwitchList();
                            FoundMsgSymbolInfo foundInfo = null;
                            // Every lookup starts with an empty instance name, a new scope list, a
                            // null info object and a target of 0. Only the returned kind is used.
                            eRetVal = (this as IGUISymbol).FindInheritedMessageToUse(strInstanceName, iMsgValue, false,
                                ref foundInfo, scopeList, ref hMsgTarget);

                            // Analyze ignores the bool result, so the Ecode351 entry is what
                            // records the conflict.
                            if (eRetVal == InheritedMsgKind.UserMsg)
                            {
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Prepare, ErrorCode.Ecode351, ErrorSeverity.Error, mhItem, mName);
                                return false;
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Merges the user messages of each GUIClass base into this node's list once. A base is
        /// amended first if it isn't final yet, which carries messages down the whole hierarchy. A
        /// message is added only if its MsgNum is not already present, so messages defined here,
        /// and those of earlier bases, take priority.
        /// </summary>
        public void AmendUserEventList()
        {
            UserMessageInfoList eventList = UserMessages;
            IList<string> classNameList = base.BaseClasses;
            // The list is read before this check, so the getter's lazy creation happens even when
            // the merge is skipped.
            if (mUserMessageListFinal)
            {
                return;
            }
            if (classNameList.Count > 0)
            {
                UserMessageInfoList baseList;
                int index = 0;
                for (index = 0; index < classNameList.Count; index++)
                {
                    ISymbol baseClassSym;
                    CompilationContext.SymbolTable.FindItem(classNameList[index], out baseClassSym);
                    // it is only classes and newly introduced messages that we handle 
                    // for inheritance as these are the only messages
                    // that use the USR9 user32 and hook calls
                    if (baseClassSym is GUIClass)
                    {
                        if (!(baseClassSym as GUIClass).UserMessageListFinal)
                        {
                            (baseClassSym as GUIClass).AmendUserEventList();
                        }
                        baseList = (baseClassSym as GUIClass).UserMessages;
                        // Entries are appended in reverse of the base list's order. Duplicate
                        // checking is by MsgNum, so the order affects only where entries sit, not
                        // which ones are added.
                        for (int i = baseList.Count - 1; i >= 0; --i)
                        {
                            UserMessageInfo baseListEventInfo = baseList[i];
                            if (!eventList.Contains(baseListEventInfo.MsgNum))
                            {
                                UserMessageInfo info = new UserMessageInfo(baseListEventInfo.Constant, 
                                                                           baseListEventInfo.ScopeSwitches,
                                                                           baseListEventInfo.MsgNum);
                                // For example, with bases A and B and true inheritance at index 0,
                                // copies from A get a direct-inherit scope switch to A, and
                                // messages found only in B are marked virtual. EmitUserEventCalls
                                // builds its call targets from these two marks.
                                if (index != mClassWithTrueInheritance)
                                {
                                    info.IsVirtual = true;
                                }
                                else
                                {
                                    info.ScopeSwitches.Add(new MessageScopeSwitch(baseClassSym, true));
                                }
                                info.IsInherited = true;
                                eventList.Add(info);
                            }
                        }
                    }
                }
            }
            // Set even when there are no base classes, so every later call is a no-op.
            mUserMessageListFinal = true;
        }

        /// <summary>
        /// Does the same as AmendUserEventList, but over AllMessages and AllMessageListFinal.
        /// AnalyzeMessageInheritance reads the base classes' AllMessages, and those hold inherited
        /// entries only after this has run on them.
        /// </summary>
        public void AmendAllEventList()
        {
            UserMessageInfoList eventList = AllMessages;
            IList<string> classNameList = base.BaseClasses;
            if (mAllMessageListFinal)
            {
                return;
            }
            if (classNameList.Count > 0)
            {
                UserMessageInfoList baseList;
                int index = 0;
                for (index = 0; index < classNameList.Count; index++)
                {
                    ISymbol baseClassSym;
                    CompilationContext.SymbolTable.FindItem(classNameList[index], out baseClassSym);
                    // it is only classes and newly introduced messages that we handle 
                    // for inheritance as these are the only messages
                    // that use the USR9 user32 and hook calls
                    if (baseClassSym is GUIClass)
                    {
                        // this check makes sure the inheritance is done
                        // IMP: This becomes neccessary as there exists a case 
                        // where classes are added later to the parent class
                        // than then happens after the class has started to analyse itself
                        // or for special classes like XSharp/XPP based controls 
                        // that have a user message list created from Hash table routine
                        // that cannot be amended to have any inherited messages
                        if (!(baseClassSym as GUIClass).AllMessageListFinal)
                            (baseClassSym as GUIClass).AmendAllEventList();
                        baseList = (baseClassSym as GUIClass).AllMessages;
                        for (int i = baseList.Count - 1; i >= 0; --i)
                        {
                            UserMessageInfo baseListEventInfo = baseList[i];
                            if (!eventList.Contains(baseListEventInfo.MsgNum))
                            {
                                UserMessageInfo info = new UserMessageInfo(baseListEventInfo.Constant,
                                                                           baseListEventInfo.ScopeSwitches,
                                                                           baseListEventInfo.MsgNum);                                
                                if (index != mClassWithTrueInheritance)
                                {
                                    info.IsVirtual = true;
                                }
                                else
                                {
                                    info.ScopeSwitches.Add(new MessageScopeSwitch(baseClassSym, true));
                                }
                                info.IsInherited = true;
                                eventList.Add(info);
                            }
                        }
                    }
                }
            }
            mAllMessageListFinal = true;
        }

        /// <summary>
        /// The base version only passes the call down to GUIBase children, and overrides add the
        /// actual containment checks.
        /// </summary>
        internal virtual void ScanForContainership()
        {
            foreach (ISALDOM child in mChildren)
            {
                if (child is GUIBase)
                {
                    (child as GUIBase).ScanForContainership();
                }
            }
        }

        /// <summary>
        /// Emits, as IL text, a dispatcher for this node's user messages, and only when there is at
        /// least one. A GUIClass overrides OnUserEvent, which takes its arguments by reference, so
        /// every load of the argument is followed by Ldind_Ref. Other nodes get a public method
        /// named name_UserEvent.
        /// </summary>
        public virtual void EmitUserEventMethod()
        {
            UserMessageInfoList eventList;
            int iLoop = 0;
            int hLocal = 0;
            string hMsgVarName = null;

            {
                eventList = UserMessages;
                if (eventList.Count > 0)
                {
                    CompilationContext.EmitEngine.Add("");
                    if (this is GUIClass)
                    {
                        CompilationContext.EmitEngine.Add("  .method family hidebysig virtual instance " +
                                "void ");
                        CompilationContext.EmitEngine.Add("   OnUserEvent(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem" +
                            ".WindowsMsgEventArgs& WindowsMsgArgs) cil managed");
                    }
                    else
                    {
                        CompilationContext.EmitEngine.Add("  .method public hidebysig instance " +
                               "void ");
                        CompilationContext.EmitEngine.Add("   '" + mName + "_UserEvent" + "'(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem" +
                            ".WindowsMsgEventArgs WindowsMsgArgs) cil managed");
                    }
                    CompilationContext.EmitEngine.Add("  {");
                    
                    // The local declared next holds the message number. Its handle, turned into a
                    // string, names it in Stloc and Ldloc.
                    CompilationContext.EmitEngine.BeginMethod(Datatype.NoneVoid);
                    CompilationContext.EmitEngine.AddLocalVar(Datatype.Integer, ref hLocal);
                    hMsgVarName = hLocal.ToString();

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);

                    if (this is GUIClass)
                    {
                        //Load the details from the arg.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, mhItem);
                    }
                    // Pushes false for set_Processed, so the arguments start out unprocessed
                    // before any handler runs.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, 
                        "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::set_Processed(bool)",
                                                            mhItem);
                    // collect user message id
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, mhItem);

                    if (this is GUIClass)
                    {
                        //Load the details from the arg.
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, 
                            "instance int32 [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::get_Message()", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, hMsgVarName, mhItem);
                    // Emits one comparison per message, in list order. A match branches to label
                    // index+1, so with two messages the matches go to labels 1 and 2. No match
                    // falls through to the branch with target -1.
                    foreach (UserMessageInfo eventInfo in eventList)
                    {
                        ISymbol constant = eventInfo.Constant;
                        // The constant's resolved value is emitted as a literal with Ldc_I4, so it
                        // must resolve to an integer string.
                        string strMsgValue = constant.GetResolvedValue();

                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc, hMsgVarName, mhItem);
                        
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, strMsgValue, mhItem);

                        CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Beq, iLoop + 1, mhItem);
                        iLoop++;
                    }
                    CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);

                    // The call blocks are emitted right after the comparisons. They use labels
                    // from 1 upward in the same list order, which matches the branch targets
                    // above.
                    EmitUserEventCalls();

                    {
                        int retValue = 0;
                        CompilationContext.EmitEngine.EndMethod(ref retValue);
                        CompilationContext.EmitEngine.Add("  } // end of method " + FullName + 
                                            "_UserEvent");
                    }
                }
            }
        }

        /// <summary>
        /// Emits one labelled block per user message, in the same order as the dispatcher. Each
        /// block calls that message's handler. Virtual inherited messages call this node's On
        /// method, non-virtual inherited ones call the base class's On method, and messages defined
        /// here call the node's own handler.
        /// </summary>
        private void EmitUserEventCalls()
        {
            UserMessageInfoList eventList = UserMessages;
            ISymbol constant;
            string namespaceRoot = Application.Namespace;
            string methodName;
            int iLoop = 1;

            foreach (UserMessageInfo info in eventList)
            {
                constant = info.Constant;
                methodName = "";
                if (info.IsInherited)
                {
                    if (info.IsVirtual)
                    {
                        methodName = mFullName + "::" + Utils.GetILSafeValue("On" + constant.SymbolName);
                    }
                    else
                    {
                        methodName = namespaceRoot;
                        bool first = true;
                        for (int loop = info.ScopeSwitches.Count - 1; loop >= 0; loop--)
                        {
                            // Only scope switches that aren't direct inheritance load a field,
                            // walked from last to first. The first field load starts from this,
                            // and each later one reads from the object before it. For switches [A
                            // direct, F1, F2] the result is ldarg.0, ldfld of F2's field, then
                            // ldfld of F1's field.
                            if (!info.ScopeSwitches[loop].IsDirectInherit)
                            {
                                if (first)
                                {
                                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                                    first = false;
                                }
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, 
                                    "class " + info.ScopeSwitches[loop].Symbol.FullName + " SAL$" + 
                                    info.ScopeSwitches[loop].Symbol.SymbolName, mhItem);
                            }
                        }
                        // add the call to base class on message
                        methodName = info.ScopeSwitches[0].Symbol.FullName;
                        methodName += "::" + Utils.GetILSafeValue("On" + constant.SymbolName);
                    }
                }
                else
                {
                    // An embedded node's handler is a method on the symbol that contains it, named
                    // name__OnConstant.
                    if (mIsEmbedded)
                    {
                        if (this is Column)
                        {
                            methodName = (this as Column).ParentSymbol.FullName + "::" + mName + "__On" + constant.SymbolName;
                        }
                        else if (this is Control)
                        {
                            methodName = (this as Control).ParentSymbol.FullName + "::" + mName + "__On" + constant.SymbolName;
                        }
                    }
                    else
                    {
                        // to become std form uno::ctrl then fullname::context menu::msgdest becomes form::ctrl::msgdest
                        if (this is Column)
                        {
                            // The last character of mFullName is dropped and a quote is appended.
                            // For example, a full name 'Tbl.Col' gives the handler
                            // 'Tbl.Col__OnMsg'.
                            methodName = mFullName.Substring(0, mFullName.Length - 1) + "__On" + constant.SymbolName + "'";
                        }
                        else
                        {
                            methodName = mFullName + "::" + Utils.GetILSafeValue("On" + constant.SymbolName);
                        }
                    }
                }

                // The Nop carries this block's label number, which the dispatcher's branch for the
                // same list position targets.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, iLoop);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, iLoop);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, iLoop);

                // Inherited handlers are reached with callvirt. Handlers defined here use call,
                // which binds straight to the named method.
                if (info.IsInherited)
                {
                    //Load the details from the arg.
                    if (this is GUIClass)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, 
                                                                    "    instance void " + methodName + "(class [Elmerio.TD.Runtime.System]" +
                                                                    "Elmerio.TD.Runtime.SalSystem" +
                                                                    ".WindowsMsgEventArgs)", iLoop);
                }
                else
                {
                    //Load the details from the arg.
                    if (this is GUIClass)
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, 
                                                                    "    instance void " + methodName + "(class [Elmerio.TD.Runtime.System]" +
                                                                    "Elmerio.TD.Runtime.SalSystem" +
                                                                    ".WindowsMsgEventArgs)", iLoop);
                }

                // Every block ends with a branch to the same -1 target that the dispatcher uses
                // when nothing matches.
                CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, mhItem);
                iLoop++;
            }
        }

        /// <summary>
        /// The MainMenu1 field is declared only for the Client target. Unnamed menu children
        /// declare their own fields in every target, and named menus are skipped here and in the
        /// other menu methods.
        /// </summary>
        protected void EmitMenuFields()
        {
            if (CompilationContext.CompileTarget == CompileTarget.Client)
            {
                CompilationContext.EmitEngine.Add("  .field assembly class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio." +
                    "TD.Runtime.Windows.MainMenu MainMenu1");
            }
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Menu) && !(child as Menu).IsNamedMenu)
                {
                    (child as Menu).EmitDeclaration();
                }
            }
        }

        protected void EmitMenuInitialization()
        {
            // Forms and GUI classes push this and a new MainMenu. The store into MainMenu1 that
            // follows is emitted for every node type.
            if (this is FormBase)
            {
                // Create a new Instance of MainMenu()
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
                    "instance void [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu::.ctor()", mhItem);
            }
            else if (this is GUIClass)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, 
                    "instance void [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu::.ctor()",mhItem);
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld,
                "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + 
                mFullName + "::MainMenu1", mhItem);

            // Each unnamed menu's instantiation is emitted after MainMenu1 is stored, with false
            // passed to EmitInstantiation.
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Menu) && !(child as Menu).IsNamedMenu)
                {
                    (child as Menu).EmitInstantiation(false);
                }
            }
        }

        protected void EmitMenuSetup()
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Menu) && !(child as Menu).IsNamedMenu)
                {
                    // if emitting non static code 
                    if (!(child as Menu).IsNamedMenuInstance)
                    {
                        (child as Menu).EmitProperties(false);
                    }
                    // now we have handled all the menu properties and methods

                    // now we have to attach the current menu to the mainmenu

                    // this was done by attaching all toplevel menus to the attach points
                    // But now we are changing this to make it call Add method of the MainMenu for the 
                    // corres. menu lies in the chain. (because this would be more language friendly
                    // and also more accurately emulating the WPF Menu Architecture)
                    //
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class [Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.MainMenu " + mFullName + "::MainMenu1", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                        "instance class [System.Windows.Forms]System.Windows.Forms.Menu/MenuItemCollection [System.Windows.Forms]System.Windows.Forms.Menu::get_MenuItems()",mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);

                    // The field is typed by the menu's TrueInheritedClass and named by its
                    // FullName.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, (child as Menu).TrueInheritedClass + " " + (child as Menu).FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.Menu/MenuItemCollection::Add(class [System.Windows.Forms]System.Windows.Forms.MenuItem)", mhItem);
                    // Add returns the new item's index, and the pop removes it so the stack stays
                    // balanced.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
                }
            }
        }

        protected void EmitMenuCode()
        {
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Menu) && !(child as Menu).IsNamedMenu)
                {
                    // Each unnamed menu emits its own code.
                    child.Emit();
                }
            }
        }

        /// <summary>
        /// Writes a MainMenu element in the prefix mapped to the emulation namespace, containing
        /// the XAML of each unnamed menu, or else asks the truly inherited class. The request moves
        /// down the chain until a class has a menu, and nothing is written if none does.
        /// </summary>
        protected void WriteMenuItems(List<ISALDOM> wpfControlList)
        {
            if (mHasMenu)
            {
                string emulationNS = XamlEngine.Instance.NSMap.GetPrefix("Elmerio.TD.Runtime.Wpf.Emulation");

                XamlEngine.Instance.Writer.WritePrefixStartElement(emulationNS, "MainMenu");

                foreach (ISALDOM child in mChildren)
                {
                    if ((child is Menu) && !(child as Menu).IsNamedMenu)
                    {
                        (child as Menu).EmitXaml(wpfControlList);
                    }
                }
                XamlEngine.Instance.Writer.WriteEndElement();
            }
            else
            {
                if (this.mClassWithTrueInheritance != -1 && mClasses[this.mClassWithTrueInheritance] is GUIBase)
                {
                    (mClasses[this.mClassWithTrueInheritance] as GUIBase).WriteMenuItems(wpfControlList);
                }
            }
        }

        public void EmitUserEventSetup()
        {
            string userEvent = "";
            UserMessageInfoList eventList = UserMessages;

            // Wires the dispatcher from EmitUserEventMethod to the control's UserEvent, and only
            // when there are user messages. It loads this control's field, creates the handler
            // delegate over the dispatcher, and calls add_UserEvent on the base control type.
            if (eventList.Count > 0)
            {
                // get all the required strings from the current object
                try
                {
                    string typeStr;
                    Datatype dType = Type;
                    typeStr = TrueInheritedClass;
                    string baseTypeIL;
                    // TextBox descendants and Multiline share the TextBox event type, and Column
                    // descendants share the Column one. Any other type uses its own IL string.
                    if (dType.IsDescendantOf(Datatype.TextBox) || dType == Datatype.Multiline)
                    {
                        baseTypeIL = Datatype.TextBox.ToILString("TextBox");
                    }
                    else if (dType.IsDescendantOf(Datatype.Column))
                    {
                        baseTypeIL = Datatype.Column.ToILString("Column");
                    }
                    else
                    {
                        baseTypeIL = dType.ToILString("");
                    }
                    // Keeps what follows the first space, so an IL string 'X Y' gives 'Y'. With no
                    // space, IndexOf returns -1 and the whole string is kept.
                    string base_str = baseTypeIL.Substring(baseTypeIL.IndexOf(' ') + 1);
                    if (this is Control && (this as Control).IsEmbedded)
                    {
                        userEvent = (this as Control).ParentSymbol.FullName;
                        userEvent += "::" + Utils.GetILSafeValue(mName + "_UserEvent");
                    }
                    else if (this is Column && (this as Column).IsEmbedded)
                    {
                        userEvent = (this as Column).ParentSymbol.FullName;
                        userEvent += "::" + Utils.GetILSafeValue(mName + "_UserEvent");
                    }
                    else
                    {
                        // to become std form::ctrl then fullname::context menu::msgdest becomes form::ctrl::msgdest
                        userEvent = mFullName.Substring(0, mFullName.Length - 1) + "_UserEvent" + "'";
                    }

                    // The field is typed by TrueInheritedClass and named by FullName, matching the
                    // field declared for this control.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, typeStr + " " + FullName, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldftn, "instance void " + userEvent + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + base_str + "/UserEventEventHandler::.ctor(object, native int)", mhItem);

                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt,
                        "instance void " + base_str + "::add_UserEvent(" + baseTypeIL + "/UserEventEventHandler)", mhItem);
                }
                catch (Exception exp)
                {
                    throw exp;
                }
            }
        }

        /// <summary>
        /// Returns true only when AccessoriesEnabled is present and equals yes in any case. A
        /// missing property gives false.
        /// </summary>
        internal bool DefinesStatusBar()
        {
            bool retVal = false;
            ISALProperty prop = mProperties[PropertyType.AccessoriesEnabled];
            if (prop != null)
            {
                retVal = prop.Value.Equals("yes", StringComparison.OrdinalIgnoreCase);
            }
            return retVal;
        }

        /// <summary>
        /// GetRootType returns the lowest hierarchy datatype for the ISALDOM (using the inheritance method)
        /// </summary>
        /// <returns></returns>
        internal Datatype GetRootType()
        {
            // Follows the truly inherited class down the chain. A node with no true inheritance
            // returns its own type, and an external class ends the chain with its DataType. For
            // example, a control on class A, which sits on external class E, returns E's DataType.
            if (this.mClassWithTrueInheritance == -1)
            {
                return this.mType;
            }
            if (mClasses[mClassWithTrueInheritance] is ExternalClass)
            {
                return mClasses[mClassWithTrueInheritance].DataType;
            }

            return (mClasses[mClassWithTrueInheritance] as GUIClass).GetRootType();
        }

        /// <summary>
        /// The Analyze method for GUIBase with its onw functionality
        /// 1. Checks if the control has valid image
        /// 2. Checks for message inheritance correctness
        /// </summary>
        /// <param name="scope">The scope of the Analyze</param>
        public override void Analyze(AnalyzeScope scope)
        {
            // Images are checked only in the Structure pass, and message inheritance only in the Code
            // pass; the base analysis runs in every pass.
            if (scope == AnalyzeScope.Structure)
            {
                AnalyzeImageResources();
            } else
                if (scope == AnalyzeScope.Code)
                {
                    // The bool result is not used here. Conflicts show up only as error entries.
                    AnalyzeMessageInheritance();
                }
                
            base.Analyze(scope);
        }


        /// <summary>
        /// Reports only this node's own images, as found during the structure pass. Children are
        /// not considered.
        /// </summary>
        bool IResourceable.HasResource
        {
            get { return mHasResource; }
        }

        /// <summary>
        /// Adds each image path at most once, across this node and all its descendants. Children
        /// are visited even when this node has no resources.
        /// </summary>
        void IResourceable.EnumerateResources(List<string> resList)
        {
            //
            // Check for Propert Type resource
            //
            if (mHasResource)
            {
                foreach (ISALProperty prop in mProperties)
                {
                    if (prop is SALImageProperty && prop.ILValue != "" && !resList.Contains(prop.ILValue))
                    {
                        resList.Add(prop.ILValue);
                    }
                }
            }

            //
            // Check for in Child at all levels
            //
            foreach (ISALDOM child in mChildren)
            {
                if (child is IResourceable)
                {
                    ((IResourceable)child).EnumerateResources(resList);
                }
            }
        }

        /// <summary>
        /// Loads each image again and adds it under the property's resource name. A successful add
        /// sets resFileCreated. Chart properties are stored as a string named
        /// Parent.Name.ChartProps, but only inside the mHasResource branch. Children are always
        /// visited.
        /// </summary>
        void IResourceable.GenerateResource(IResourceWriter resWriter, ref bool resFileCreated)
        {
            if (mHasResource)
            {
                //
                //Check Filename anf add as icon 
                //
                foreach (ISALProperty prop in mProperties)
                {
                    if (prop is SALImageProperty && prop.ILValue != "")
                    {
                        if (prop.ILValue.EndsWith(".ICO", StringComparison.OrdinalIgnoreCase))
                        {
                            Icon img = new Icon(prop.ILValue);
                            try
                            {
                                resWriter.AddResource((prop as SALImageProperty).ResourceName, img);
                                resFileCreated = true;
                            }
                            catch
                            {
                            }
                            img = null;
                        }
                        else
                        {
                            Image img = Image.FromFile(prop.ILValue);
                            try
                            {
                                resWriter.AddResource((prop as SALImageProperty).ResourceName, img);
                                resFileCreated = true;
                            }
                            catch
                            {
                            }
                            img = null;
                        }
                    }
                    else if (prop.Type == PropertyType.ChartProps && !String.IsNullOrEmpty(prop.ILValue))
                    {
                        //
                        //Save charting information in res file for restoring back at run-time
                        //
                        resWriter.AddResource(mParent.Name + "." + mName + ".ChartProps", prop.ILValue);
                        resFileCreated = true;
                    }
                }
            }

            //
            // Check for resouce at all levels
            //
            foreach (ISALDOM child in mChildren)
            {
                // Passes the call down through every child that is IResourceable, sharing the same
                // writer and flag.
                if (child is IResourceable)
                {
                    ((IResourceable)child).GenerateResource(resWriter, ref resFileCreated);
                }
            }
        }
    }
}
