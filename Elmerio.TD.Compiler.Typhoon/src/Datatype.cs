/*
 * Represents each value type the compiler handles as a struct that pairs an InternalType kind with
 * an array flag. The kinds form a parent graph declared by DescendantOf attributes on the enum
 * members. IsDescendantOf reads that graph by reflection once per kind and caches the ancestors in
 * a static dictionary shared by all values. CanBeAssigned combines the graph with hand-written
 * compatibility tables, and FromString, FromEnumValue and Parse build values from macros, numbers
 * and names. ToILString and ToSALString render a value as IL type text or as a display name.
 * GetNativeType maps Windows API parameter names, and EmitTypeConversion writes conversion IL
 * through CompilationContext.EmitEngine.
 */
using System;
using System.Reflection.Emit;

namespace Elmerio.TD.Compiler.Typhoon
{

	/// <summary>
	///  Applied as an attribute, specifies the parent type of another type
	/// </summary>
	[System.AttributeUsage(AttributeTargets.Field, AllowMultiple = true)]
	internal sealed class DescendantOfAttribute : Attribute
        {
		/// <summary>
		/// Records one parent kind for the enum member it decorates. AllowMultiple is set, so a
		/// member such as Button can carry two of these and so have two parents. FindParents reads
		/// these attributes by reflection from the enum field itself, so the attribute must sit on
		/// the enum member and not anywhere else.
		/// </summary>
		public DescendantOfAttribute(Datatype.InternalType parent)
                {
			Parent = parent;
		}

		/// <summary>
		/// The setter is private, so only the constructor sets this. FindParents follows this value
		/// recursively to collect every ancestor of a kind.
		/// </summary>
		public Datatype.InternalType Parent
                {
			get;
			private set;
		}
	}

	public struct Datatype
        {
		/// <summary>
		/// Kinds known to the compiler. The numbers matter: Value exposes them, FromEnumValue turns
		/// stored ints back into kinds, and the switches in ToILString and EmitTypeConversion
		/// branch on them, so renumbering a member changes what previously stored numbers mean.
		/// Members without a DescendantOf attribute, such as Object, Date, StringOrBinary or
		/// AnyNum, are roots of the parent graph. Ancestors are found only by following the
		/// attributes, never by numeric order.
		/// </summary>
		internal enum InternalType
                {
			Object = 0,
			Date = 1,
			Boolean = 2,
			ReportBindString = 3,
			AnyLongString = 4,
			DateNative = 5,
			FileHandle = 6,
			ClassDefault = 7,
			UndefinedReturn = 8, /* for MSG_DEFAULT from SAM */
			/// <summary>
			/// ActiveX names AnyWindow as its parent even though AnyWindow is declared further
			/// down. Attribute arguments may refer to later members, and the graph depends only on
			/// the attributes, so ActiveX resolves to the ancestors AnyWindow and Object.
			/// </summary>
			[DescendantOf(InternalType.AnyWindow)]
			ActiveX = 9,
			Variant = 10, /* return type for ActiveX methods */
			Interface = 11,
			ContextMenu = 12,
			UnknownControl = 13, /* Custom Control */
			NoneVoid = 14,
			Messageable = 15, /* Something you can send SAM messages... */
			StringOrBinary = 16,
			MessageReturn = 17,
			[DescendantOf(StringOrBinary)]
			Binary = 18,
			[DescendantOf(InternalType.Object)]
			Resource = 19,
			[DescendantOf(InternalType.Object)]
			AnyMenu = 20,
			[DescendantOf(InternalType.Object)]
			Nothing = 21,
			/// <summary>
			/// Root of the SAL numeric kinds. IsNumeric tests descent from this kind or from
			/// AnyNumNative, so Long, Integer, TreeNode, Decimal and MessageParam all count as
			/// numeric through this root.
			/// </summary>
			AnyNum = 22,
			[DescendantOf(AnyNum)]
			Long = 23,
			[DescendantOf(AnyNum)]
			Integer = 24,
			[DescendantOf(AnyNum)]
			TreeNode = 25,
			[DescendantOf(AnyNum)]
			Decimal = 26,
			[DescendantOf(AnyNum)]
			MessageParam = 27,
			/// <summary>
			/// Second numeric root. LongNative and DecimalNative hang from this kind rather than
			/// from AnyNum, so IsDescendantOf(AnyNum) is false for them even though IsNumeric is
			/// true.
			/// </summary>
			AnyNumNative = 28,
			[DescendantOf(AnyNumNative)]
			LongNative = 29,
			[DescendantOf(AnyNumNative)]
			DecimalNative = 30,
			[DescendantOf(StringOrBinary)]
			String = 31,
			/// <summary>
			/// AnyString, LongString and StringNative descend from String, so IsString is true for
			/// them as well as for String itself. String in turn descends from StringOrBinary,
			/// which has no parent of its own.
			/// </summary>
			[DescendantOf(String)]
			AnyString = 32,
			[DescendantOf(String)]
			LongString = 33,
			[DescendantOf(String)]
			StringNative = 34,
			[DescendantOf(Object)]
			DataObject = 35,
			[DescendantOf(InternalType.Object)]
			Query = 36,
			[DescendantOf(InternalType.Object)]
			Context = 37,
			[DescendantOf(InternalType.Object)]
			Connection = 38,
			/// <summary>
			/// Every window and control kind reaches Object through this member. IsWindow tests
			/// descent from it, and a Messageable target in CanBeAssigned accepts exactly the
			/// values for which IsWindow holds.
			/// </summary>
			[DescendantOf(InternalType.Object)]
			AnyWindow = 39,
			[DescendantOf(Datatype.InternalType.AnyWindow)]
			GeneralWindow = 40,
			[DescendantOf(AnyWindow)]
			ParentWindow = 41,
			[DescendantOf(ParentWindow)]
			TopLevel = 42,
			[DescendantOf(InternalType.TopLevel)]
			MDI = 43,
			[DescendantOf(InternalType.TopLevel)]
			Form = 44,
			[DescendantOf(AnyWindow)]
			WindowHandle = 45,
			[DescendantOf(Form)]
			SplitterWindow = 46,
			[DescendantOf(ParentWindow)]
			TabPage = 47,
			[DescendantOf(AnyWindow)]
			Template = 48,
			[DescendantOf(TopLevel)]
			DialogBox = 49,
			[DescendantOf(Datatype.InternalType.AnyWindow)]
			Toolbar = 50,
			[DescendantOf(AnyWindow)]
			Control = 51,
			/// <summary>
			/// Button has two parents, Control and AnyPicture, so its cached ancestors are Control,
			/// AnyWindow, Object and AnyPicture. AnyPicture also leads back to Control, which
			/// FindParents skips because that kind is already listed.
			/// </summary>
			[DescendantOf(Control)]
			[DescendantOf(AnyPicture)]
			Button = 52,
			[DescendantOf(Control)]
			ProgressBar = 53,
			[DescendantOf(Control)]
			Spinner = 54,
			[DescendantOf(Control)]
			HScrollBar = 55,
			[DescendantOf(Control)]
			VScrollBar = 56,
			[DescendantOf(Control)]
			Tabs = 57,
			[DescendantOf(Control)]
			ListView = 58,
			[DescendantOf(Control)]
			MonthCalendar = 59,
			[DescendantOf(Control)]
			QuickReport = 60,
			[DescendantOf(Control)]
			SplitterBar = 61,
			[DescendantOf(Control)]
			Graph = 62,
			[DescendantOf(Control)]
			TreeControl = 63,
			[DescendantOf(Control)]
			Navigator = 64,
			[DescendantOf(Control)]
			WPFHost = 65,
			[DescendantOf(Control)]
			AnyField = 66,
			[DescendantOf(AnyField)]
			TextBox = 67,
			[DescendantOf(TextBox)]
			TextBoxString = 68,
			[DescendantOf(TextBox)]
			TextBoxDecimal = 69,
			[DescendantOf(TextBox)]
			TextBoxDateTime = 70,
			[DescendantOf(TextBox)]
			TextBoxBinary = 71,
			[DescendantOf(AnyField)]
			NumericUpDown = 72,
			[DescendantOf(AnyField)]
			DateTimePicker = 73,
			[DescendantOf(AnyField)]
			RichTextBox = 74,
			[DescendantOf(AnyField)]
			Multiline = 75,
			[DescendantOf(Control)]
			AnyCheck = 76,
			[DescendantOf(AnyCheck)]
			CheckBox = 77,
			[DescendantOf(AnyCheck)]
			Option = 78,
			[DescendantOf(AnyCheck)]
			Radio = 79,
			/// <summary>
			/// Two parents, ParentWindow and Control, so a grid is both a container window and a
			/// control. IsControl and IsWindow are therefore true for AnyGrid, ChildGrid and
			/// ParentGrid.
			/// </summary>
			[DescendantOf(ParentWindow)]
			[DescendantOf(Control)]
			AnyGrid = 80,
			[DescendantOf(AnyGrid)]
			ChildGrid = 81,
			/// <summary>
			/// Adds TopLevel to the grid line. The ancestors work out as TopLevel, ParentWindow,
			/// AnyWindow, Object, AnyGrid and Control, each listed once even though ParentWindow
			/// and AnyWindow are reached along two paths.
			/// </summary>
			[DescendantOf(TopLevel)]
			[DescendantOf(AnyGrid)]
			ParentGrid = 82,
			[DescendantOf(Control)]
			AnyList = 83,
			[DescendantOf(AnyList)]
			List = 84,
			/// <summary>
			/// Both a list and a field. AnyList and AnyField each lead to Control, so IsField is
			/// true for ComboBox while Control is recorded in its ancestors only once.
			/// </summary>
			[DescendantOf(AnyList)]
			[DescendantOf(AnyField)]
			ComboBox = 85,
			[DescendantOf(AnyList)]
			TreeView = 86,
			[DescendantOf(AnyList)]
			VisList = 87,
			[DescendantOf(AnyList)]
			VisCombo = 88,
			[DescendantOf(AnyList)]
			DirListBox = 89,
			[DescendantOf(TreeView)]
			DirTreeListBox = 90,
			[DescendantOf(AnyList)]
			DriveListBox = 91,
			[DescendantOf(AnyList)]
			DriveComboBox = 92,
			[DescendantOf(AnyList)]
			TreeViewDropDown = 93,
			[DescendantOf(AnyWindow)]
			GroupBox = 94,
			[DescendantOf(GroupBox)]
			Frame = 95,
			[DescendantOf(Control)]
			AnyPicture = 96,
			[DescendantOf(AnyPicture)]
			Picture = 97,
			[DescendantOf(AnyWindow)]
			Label = 98,
			[DescendantOf(AnyWindow)]
			Line = 99,
			[DescendantOf(AnyWindow)]
			GroupSeparator = 100,
			[DescendantOf(AnyWindow)]
			PaneSeparator = 101,
			[DescendantOf(AnyField)]
			Column = 102,
			[DescendantOf(Column)]
			ColumnString = 103,
			[DescendantOf(Column)]
			ColumnDecimal = 104,
			[DescendantOf(Column)]
			ColumnDateTime = 105,
			[DescendantOf(Column)]
			ColumnBinary = 106,
			/// <summary>
			/// From ObjectNative to IntPtr no member has a DescendantOf attribute. Each is its own
			/// root, so IsDescendantOf is true for them only against the same kind.
			/// </summary>
			ObjectNative = 107,
			ClassDefinition = 108,
			StructPtr = 109,
			Struct = 110,
                        Enumeration = 111,
                        NavPane = 112,
                        StringBuilder = 113,
                        UnsignedShort = 114,
			UnsignedInteger = 115,
                        Short = 116,
                        Float = 117,
                        Double = 118,
                        WebService = 119,
                        Byte = 120,
                        SByte = 121,
                        ComProxy = 122,
                        NamedToolbar = 123,
			IntPtr = 124,
			/// <summary>
			/// Array is numbered apart from the rest. Both constructors force the array flag on for
			/// this kind, so a Datatype built with kind Array always reports IsArray.
			/// </summary>
			Array  = 1024,
		}

		/// <summary>
		/// The kind. It is compared by == and by CanBeAssigned, and it is the key into the ancestor
		/// cache.
		/// </summary>
		InternalType mType;
		/// <summary>
		/// Whether the value is an array of mType rather than a single mType. The == operator and
		/// GetHashCode include this flag, while IsDescendantOf ignores it.
		/// </summary>
		bool mIsArray;
		/// <summary>
		/// Ancestor cache keyed by kind, filled lazily by IsDescendantOf and shared by every
		/// Datatype value. Entries are never removed, so once a kind has an entry, later queries
		/// for it reuse the stored array instead of reflecting again.
		/// </summary>
		static System.Collections.Generic.IDictionary<InternalType, InternalType[]> descMap = new System.Collections.Generic.Dictionary<InternalType, InternalType[]>();

		/// <summary>
		/// The property is settable. Datatype is a struct, so setting it on a copy, for example a
		/// value read from one of the static instances, leaves the original untouched; ElementType
		/// relies on this.
		/// </summary>
		public bool IsArray
                {
			get { return mIsArray; }
			set { mIsArray = value; }
		}

		/// <summary>
		/// Decides whether a value of newValueType may be stored into a target of this type. The
		/// array flags must match first. Next, an equal kind, or a newValueType that descends from
		/// this kind, is enough. Only after that does the switch on the target kind list the extra
		/// kinds each target also accepts. Targets with no case, and kinds a case does not list,
		/// fall through to false. For example, a Form value into an AnyWindow target passes the
		/// descendant test through TopLevel and ParentWindow.
		/// </summary>
		public bool CanBeAssigned(Datatype newValueType)
                {
			// Array is a special case, since we compare the "inner" type
			if (mIsArray != newValueType.IsArray)
				return false;

			#region Equality
			// Same type means it can be converted
			if (mType == newValueType.mType)
				return true;

			// Anyone with a "parent" type of this can be assigned
			if (newValueType.IsDescendantOf(this))
				return true;
			#endregion Equality

			switch (mType)
                        {
				#region Date

				// A Date target also takes native dates and the date-valued controls. Those
				// controls descend from TextBox, Column or Control, not from Date, so without this
				// list an assignment such as TextBoxDateTime to Date would be rejected.
				case InternalType.Date:
					return
						newValueType.mType == InternalType.DateNative ||
						newValueType.mType == InternalType.TextBoxDateTime ||
						newValueType.mType == InternalType.DateTimePicker ||
						newValueType.mType == InternalType.ColumnDateTime ||
						newValueType.mType == InternalType.MonthCalendar;

				#endregion Date

				#region Boolean

				// Boolean accepts every kind, provided the array flags already matched at the top
				// of the method.
				case InternalType.Boolean:
					return true;

				#endregion Boolean

				#region DateNative

				// Narrower than a Date target: only Date and TextBoxDateTime are accepted, not
				// DateTimePicker, MonthCalendar or ColumnDateTime.
				case InternalType.DateNative:
					return newValueType.mType == InternalType.Date ||
						newValueType.mType == InternalType.TextBoxDateTime;

				#endregion DateNative

				#region Numeric

				// All seven numeric targets share one list, so an Integer target accepts Decimal,
				// Double or even a CheckBox. The descendant test above has already let through
				// kinds under the target, and this list adds sideways moves. TreeNode shows the
				// difference: it descends from AnyNum and so is accepted by an AnyNum target, but
				// it is missing from this list, so a Long target rejects it.
				case InternalType.AnyNum:
				case InternalType.Long:
				case InternalType.Integer:
				case InternalType.Decimal:
				case InternalType.AnyNumNative:
				case InternalType.LongNative:
				case InternalType.DecimalNative:

					return newValueType.mType == InternalType.Decimal ||
						newValueType.mType == InternalType.Long ||
						newValueType.mType == InternalType.DecimalNative ||
						newValueType.mType == InternalType.LongNative ||
						newValueType.mType == InternalType.ColumnDecimal ||
						newValueType.mType == InternalType.TextBoxDecimal ||
						newValueType.mType == InternalType.Boolean ||
						newValueType.mType == InternalType.Integer ||
						newValueType.mType == InternalType.UnsignedInteger ||
						newValueType.mType == InternalType.MessageParam ||
						newValueType.mType == InternalType.HScrollBar ||
						newValueType.mType == InternalType.VScrollBar ||
						newValueType.mType == InternalType.CheckBox ||
						newValueType.mType == InternalType.Radio ||
						newValueType.mType == InternalType.Double ||
						newValueType.mType == InternalType.Float ||
						newValueType.mType == InternalType.Short ||
						newValueType.mType == InternalType.Enumeration ||
						newValueType.mType == InternalType.IntPtr;

				#endregion Numeric

				#region Query

				// A Query target accepts the same string-holding kinds as the string targets' core
				// list, so a plain string or a text field can stand where a statement is expected.
				case InternalType.Query:

					return newValueType.mType == InternalType.TextBoxString ||
						newValueType.mType == InternalType.ColumnString ||
						newValueType.mType == InternalType.String ||
						newValueType.mType == InternalType.ComboBox ||
						newValueType.mType == InternalType.Multiline;

				#endregion Query

				#region Template

				// A Template target accepts the window kinds Form, ParentGrid and MDI as well as
				// Object. ToILString renders Template as System.Type.
				case InternalType.Template:
					return newValueType.mType == InternalType.Form ||
						newValueType.mType == InternalType.ParentGrid ||
						newValueType.mType == InternalType.MDI ||
						newValueType.mType == InternalType.Object;

				#endregion Template

				#region Column decimal

				// A decimal column accepts SAL and native numbers, message parameters, the decimal
				// text box and the boolean-valued kinds, but not the floating or unsigned native
				// kinds.
				case InternalType.ColumnDecimal:
					return newValueType.mType == InternalType.Decimal ||
						newValueType.mType == InternalType.DecimalNative ||
						newValueType.mType == InternalType.LongNative ||
						newValueType.mType == InternalType.TextBoxDecimal ||
						newValueType.mType == InternalType.Long ||
						newValueType.mType == InternalType.Integer ||
						newValueType.mType == InternalType.MessageParam ||
						newValueType.mType == InternalType.Boolean ||
						newValueType.mType == InternalType.CheckBox ||
						newValueType.mType == InternalType.Radio;

				#endregion Column decimal

				#region Column Date

				case InternalType.ColumnDateTime:
					return newValueType.mType == InternalType.Date ||
						newValueType.mType == InternalType.DateNative ||
						newValueType.mType == InternalType.TextBoxDateTime;

				#endregion Column Date

				#region TextBox Date

				// A date text box accepts the date column, both date kinds and both picker
				// controls.
				case InternalType.TextBoxDateTime:
					return newValueType.mType == InternalType.ColumnDateTime ||
						newValueType.mType == InternalType.Date ||
						newValueType.mType == InternalType.DateNative ||
						newValueType.mType == InternalType.DateTimePicker ||
						newValueType.mType == InternalType.MonthCalendar;

				#endregion TextBox Date

				#region TextBox Decimal

				case InternalType.TextBoxDecimal:
					return newValueType.mType == InternalType.LongNative ||
						newValueType.mType == InternalType.Decimal ||
						newValueType.mType == InternalType.DecimalNative ||
						newValueType.mType == InternalType.Long ||
						newValueType.mType == InternalType.Boolean ||
						newValueType.mType == InternalType.MessageParam ||
						newValueType.mType == InternalType.ColumnDecimal ||
						newValueType.mType == InternalType.Integer;

				#endregion TextBox Decimal

				#region Strings

				// All seven string-holding targets share one list, so a ComboBox may receive
				// RichTextBox text and a String may receive a Label. ObjectNative is accepted
				// here. For the String, TextBoxString, ColumnString, Multiline and ComboBox
				// targets, EmitTypeConversion then casts it to string with castclass.
				case InternalType.RichTextBox:
				case InternalType.Multiline:
				case InternalType.TextBox:
				case InternalType.TextBoxString:
				case InternalType.ColumnString:
				case InternalType.ComboBox:
				case InternalType.String:

					return newValueType.mType == InternalType.TextBoxString ||
						newValueType.mType == InternalType.ColumnString ||
						newValueType.mType == InternalType.String ||
						newValueType.mType == InternalType.ComboBox ||
						newValueType.mType == InternalType.Multiline ||
						newValueType.mType == InternalType.RichTextBox ||
						newValueType.mType == InternalType.ObjectNative ||
						newValueType.mType == InternalType.StringNative ||
						newValueType.mType == InternalType.GroupBox ||
						newValueType.mType == InternalType.Label
                        ;

				#endregion Strings

				#region Message Param

				// A message parameter accepts any kind; EmitTypeConversion boxes the value types
				// it knows how to box.
				case InternalType.MessageParam:
					return true;

				#endregion Message Param

				#region Messageable

				// Uses IsWindow, so any kind under AnyWindow is accepted, including every control.
				case InternalType.Messageable:
					return newValueType.IsWindow;

				#endregion Messageable

				#region Message Return

				// Accepts any numeric kind or a plain Boolean. The == comparison also checks the
				// array flag, so an array of Boolean does not match Datatype.Boolean here.
				case InternalType.MessageReturn:
					return newValueType.IsNumeric || newValueType == Datatype.Boolean;

				#endregion Message Return

				#region Check Box / Option Button

				// Accepts any numeric kind plus Boolean and the decimal field kinds.
				// EmitTypeConversion turns several numeric kinds bound for CheckBox or Radio into
				// 0 or 1 by comparing them with zero.
				case InternalType.CheckBox: // Controls that have Text but are read as Value
				case InternalType.Option:
				case InternalType.Radio:

					return newValueType.IsNumeric ||
						newValueType.mType == InternalType.Boolean ||
						newValueType == Datatype.ColumnDecimal ||
						newValueType == Datatype.TextBoxDecimal;

				#endregion Check Box / Option Button

				#region ObjectNative

				// Apart from ObjectNative itself, only MessageParam is accepted; ObjectNative has
				// no descendants to pass the earlier test.
				case InternalType.ObjectNative:

					return newValueType.mType == InternalType.MessageParam;

				#endregion ObjectNative

				#region StringOrBinary

				// String and Binary already pass through the descendant test, because both descend
				// from StringOrBinary. This list adds the text-holding field kinds.
				case InternalType.StringOrBinary:
					
					return newValueType.mType == InternalType.TextBoxString ||
						newValueType.mType == InternalType.ColumnString ||
						newValueType.mType == InternalType.Multiline ||
						newValueType.mType == InternalType.RichTextBox;

				#endregion StringOrBinary

				#region ScrollBar

				// Scroll bars accept integer and decimal kinds, message parameters, Boolean and
				// the decimal column. EmitTypeConversion converts a Decimal bound for a scroll bar
				// to int64.
				case InternalType.HScrollBar:
				case InternalType.VScrollBar:

					return newValueType.mType == InternalType.LongNative ||
						newValueType.mType == InternalType.Decimal ||
						newValueType.mType == InternalType.DecimalNative ||
						newValueType.mType == InternalType.Long ||
						newValueType.mType == InternalType.Boolean ||
						newValueType.mType == InternalType.MessageParam ||
						newValueType.mType == InternalType.ColumnDecimal;

				#endregion ScrollBar

                #region ContextMenu

                // Only a String is accepted. EmitTypeConversion turns that string into a menu by
                // calling CreateCxtMenu on the application class.
                case InternalType.ContextMenu:
					return newValueType.mType == InternalType.String;

				#endregion  ContextMenu

				#region String holders

				// These kinds accept only a plain String besides their own kind. For GroupBox and
				// Label, EmitTypeConversion assigns the string through set_Text.
				case InternalType.StringNative:
				case InternalType.ColumnBinary:
				case InternalType.GroupBox:
				case InternalType.Label:
					return newValueType.mType == InternalType.String;

				#endregion String holders

				#region DateTimePicker

				// Both picker controls accept Date, DateNative and the date field kinds.
				case InternalType.DateTimePicker:
				case InternalType.MonthCalendar:

					return newValueType.mType == Datatype.InternalType.Date ||
						   newValueType.mType == Datatype.InternalType.TextBoxDateTime ||
						   newValueType.mType == Datatype.InternalType.ColumnDateTime ||
						   newValueType.mType == Datatype.InternalType.DateNative;

				#endregion DateTimePicker

				#region Ref Type
				// For an Array target the flag is always set, and the check at the top has already
				// made the new value an array as well. This case therefore returns true for an
				// array of any element kind.
				case Datatype.InternalType.Array:
					// Arrays can be assigned anything
					if (newValueType.IsArray)
						return true;
					break;
				#endregion
				#region Enumeration
				// Beyond Enumeration itself, only LongNative and Integer are accepted, not Long or
				// Decimal.
				case Datatype.InternalType.Enumeration:
					return (newValueType.mType == InternalType.LongNative || newValueType.mType == InternalType.Integer); 
      
				#endregion
				#region Value Types
				// These native kinds accept only Decimal or TextBoxDecimal, besides their own
				// kind.
				case Datatype.InternalType.Short:
				case Datatype.InternalType.Float:
				case Datatype.InternalType.Double:
					return (newValueType.mType == InternalType.Decimal || newValueType.mType == InternalType.TextBoxDecimal);

				#endregion
				default:
					break;
			}

			// Reached for targets with no case, such as Object or AnyWindow. For those targets,
			// acceptance rests on the descendant test alone.
			return false;
		}

		/// <summary>
		/// True only for Date and DateNative. Date-valued controls such as TextBoxDateTime or
		/// DateTimePicker return false even though they hold dates.
		/// </summary>
		public bool IsDate
                {
			get
                        {
				switch (mType)
                                {
					case InternalType.Date:
					case InternalType.DateNative:
						return true;
				}

				return false;
			}
		}

		/// <summary>
		/// IsGrid, IsControl and IsField are thin wrappers over IsDescendantOf against the matching
		/// static instance, so each is true for that kind and for everything below it.
		/// </summary>
		public bool IsGrid
                {
			get
                        {
				return this.IsDescendantOf(AnyGrid);
			}
		}

		public bool IsControl
                {
			get
                        {
				return this.IsDescendantOf(Control);
			}
		}

		public bool IsField
                {
			get
                        {
				return this.IsDescendantOf(AnyField);
			}
		}

		/// <summary>
		/// Two roots are checked because the native numeric kinds hang from AnyNumNative rather
		/// than from AnyNum.
		/// </summary>
		public bool IsNumeric
                {
			get
                        {
				return this.IsDescendantOf(AnyNum) || this.IsDescendantOf(AnyNumNative);
			}
		}

		/// <summary>
		/// True for Object and for everything below it, which includes every window and control
		/// through AnyWindow. It is false for the string, date and numeric kinds, which have other
		/// roots.
		/// </summary>
		public bool IsObject
                {
			get
                        {
				return this.IsDescendantOf(Object);
			}
		}

		/// <summary>
		/// The test compares mType directly, so descendants such as LongString or Form are not
		/// included. Any array counts, whatever its element kind.
		/// </summary>
		public bool IsReferenceType
                {
			get
                        {
				// SQL Bind variables support backwards compatibility with "List" syntax
				return mType == InternalType.String || mType == InternalType.AnyWindow ||
						mType == InternalType.DataObject || mType == InternalType.Object ||
						mIsArray;
			}
		}

		/// <summary>
		/// True for String, AnyString, LongString and StringNative. It is false for text fields and
		/// for StringOrBinary, which is a parent of String, not a child.
		/// </summary>
		public bool IsString
                {
			get
                        {
				return this.IsDescendantOf(String);
			}
		}

		/// <summary>
		/// True for AnyWindow and for every window and control kind below it, including ActiveX.
		/// </summary>
		public bool IsWindow
                {
			get
                        {
				return this.IsDescendantOf(AnyWindow);
			}
		}

		/// <summary>
		/// True when this kind equals parentType's kind, or when parentType's kind is among the
		/// cached ancestors. Only kinds are compared and both array flags are ignored, so an array
		/// of Form descends from AnyWindow here; CanBeAssigned checks arrays separately. On the
		/// first query for a kind, FindParents fills a list that is stored in descMap; later
		/// queries only search that array.
		/// </summary>
		public bool IsDescendantOf(Datatype parentType)
                {
			#region Exact Check

			if (mType == parentType.mType)
				return true;

			#endregion Exact Check

			#region Presto

			InternalType[] parents;
			if (!descMap.TryGetValue(mType, out parents))
                        {
				// Need to calc
				System.Collections.Generic.List<InternalType> parentList = new System.Collections.Generic.List<InternalType>();

				// FindParents appends the ancestors depth-first, starting from this kind's own
				// attributes.
				FindParents(mType, parentList);

				parents = parentList.ToArray();
				// The entry is stored under the kind, not under the Datatype, so array and
				// non-array values share it. A kind with no attributes stores an empty array,
				// which still prevents reflecting over that kind again.
				descMap[mType] = parents;
			}

			// We have an array at this point
			return System.Array.IndexOf(parents, parentType.mType) != -1;

			#endregion Presto
		}

		/// <summary>
		/// Collects every ancestor of dType into parents by reading the DescendantOf attributes of
		/// the enum field named dType.ToString(), then recursing into each parent not yet listed.
		/// The Contains check keeps each ancestor once when two paths meet, as Button's paths
		/// through Control and AnyPicture do. A kind value with no named enum member gives no field
		/// from GetField, and the chained call then throws.
		/// </summary>
		void FindParents(InternalType dType, System.Collections.Generic.IList<InternalType> parents)
                {
			foreach (DescendantOfAttribute attrib in typeof(InternalType).GetField(dType.ToString()).GetCustomAttributes(typeof(DescendantOfAttribute), false))
                        {
				if (!parents.Contains(attrib.Parent))
                                {
					// Recur
					parents.Add(attrib.Parent);
					FindParents(attrib.Parent, parents);
				}
			}
		}

		/// <summary>
		/// Gets native type at emit time. This is a conversion from our type 
		/// system to native code type.
		/// </summary>
		public Datatype GetNativeType(string mappedType, bool byRef, out string marshalAttribute, out bool nonAnsiString)
                {
			// Both out values start neutral, so every case that sets neither returns an empty
			// marshal attribute and nonAnsiString false. A null or empty mappedType skips the
			// table and uses the plain mapping, which turns Date, Decimal and Long into their
			// native kinds.
			nonAnsiString = false;
			marshalAttribute = "";
			int strsize = 0;
			Datatype retVal;

			if (string.IsNullOrEmpty(mappedType))
				return this.GetNativeType();
			else
                        {
				// WOrk out array sizes
				if (mappedType.IndexOf("[") > 0)
                                {
					// Fixed-size C arrays are written as name[count]. For 'char[32]' the text
					// after '[' is '32]'; the last character is dropped, strsize becomes 32, and
					// mappedType is rewritten to 'char[]' so the switch needs only one case per
					// element type. The test is IndexOf > 0, so a '[' in first position is not
					// read as a size, and an empty count as in 'char[]' makes int.Parse throw
					// FormatException.
					string sub = mappedType.Substring(mappedType.IndexOf("[") + 1);

					// Extract the size string
					sub = sub.Substring(0, sub.Length - 1);

					strsize = int.Parse(sub);

					// Make plain array
					mappedType = mappedType.Substring(0, mappedType.IndexOf("[")) + "[]";
				}
			}

			// Each Windows API type name maps to the same kind with or without its LP prefix. The
			// byRef flag and this value's own kind matter only in the string cases.
			switch (mappedType)
                        {
				#region LPBOOL

				case "BOOL":
				case "LPBOOL":
					retVal = Datatype.Boolean;
					break;

				#endregion LPBOOL

				#region SHORT

				case "SHORT":
				case "LPSHORT":
					retVal = Datatype.Short;
					break;

				#endregion SHORT

				#region INT

				// These names map to Integer, which ToILString renders as int32.
				case "INT":
				case "LPINT":
				case "HANDLE":
				case "LPHANDLE":
                                case "LONG":
                                case "LPLONG":
                                case "LPLPVOID":
					retVal = Datatype.Integer;
					break;

				#endregion INT

				#region INT

				// All of these names, including UINT, LPARAM and WCHAR, map to UnsignedShort,
				// which ToILString renders as uint16.
				case "ATOM":
				case "LPATOM":
				case "LPARAM":
				case "LPLPARAM":
				case "WPARAM":
				case "LPWPARAM":
				case "USHORT":
				case "LPUSHORT":
				case "WORD":
                                case "LPWORD":
				case "UINT":
                                case "LPUINT":
                                case "WCHAR":
                                case "LPWCHAR":
					retVal = Datatype.UnsignedShort;
					break;

				#endregion INT

				#region INT

				// DWORD and ULONG map to UnsignedInteger, which ToILString renders as uint32.
				case "DWORD":
				case "LPDWORD":
				case "ULONG":
				case "LPULONG":
					retVal = Datatype.UnsignedInteger;
					break;

				#endregion INT

				#region LPVOID / StringBuilder

				// Wide strings become a StringBuilder when passed by reference and a String
				// otherwise; the marshal attribute is lpwstr either way. EmitTypeConversion can
				// build a StringBuilder from a String with its string constructor.
				case "LPWSTR":
				case "LPCWSTR":

					if (byRef == true)
                                        {
						retVal = Datatype.StringBuilder;
						marshalAttribute = "lpwstr";
					}
					else
                                        {
						retVal = Datatype.String;
						marshalAttribute = "lpwstr";
					}
					break;

				// LPVOID depends on the declared kind of this value. A String parameter is
				// marshalled like a wide string, and any other kind becomes an Integer.
				case "LPVOID":
					if (this.mType == InternalType.String)
                                        {
						if (byRef == true)
                                                {
							retVal = Datatype.StringBuilder;
							marshalAttribute = "lpwstr";
						}
						else
                                                {
							retVal = Datatype.String;
							marshalAttribute = "lpwstr";
						}
					}
					else
						retVal = Datatype.Integer;
					
					break;

				#endregion LPVOID / StringBuilder

				#region LPSTR / StringBuilder

				// Same pattern as the wide strings, but with the lpstr marshal attribute.
				case "LPSTR":
				case "LPCSTR":
					if (byRef == true)
                                        {
						retVal = Datatype.StringBuilder;
						marshalAttribute = "lpstr";
					}
					else
                                        {
						retVal = Datatype.String;
						marshalAttribute = "lpstr";
					}
					break;

				#endregion LPSTR / StringBuilder

				#region FixedArray
				// strsize comes from the bracket parsing above, so 'char[32]' yields the attribute
				// 'fixed sysstring [32]'.
				case "char[]":
					retVal = Datatype.String;
					marshalAttribute = "fixed sysstring [" + strsize.ToString() + "]";
					break;

				// Identical to the char case except that nonAnsiString is set, which is the only
				// place this method sets it.
				case "wchar_t[]":
					retVal = Datatype.String;
					marshalAttribute = "fixed sysstring [" + strsize.ToString() + "]";
					nonAnsiString = true;
					break;

				#endregion FixedArray

				#region FLOAT OR DOUBLE
				case "FLOAT":
				case "LPFLOAT":
					retVal = Datatype.Float;
					break;
					#endregion
				#region SBYTE

				case "CHAR":
				case "LPCHAR":
					retVal = Datatype.SByte;
					break;

				#endregion SBYTE

				#region BYTE

				// BYTE is the only numeric mapping that also sets a marshal attribute.
				case "BYTE":
				case "LPBYTE":
					retVal = Datatype.Byte;
					marshalAttribute = "unsigned int8";
					break;

				#endregion BYTE

					#region DOUBLE
					case "DOUBLE":
					case "LPDOUBLE":
						retVal = Datatype.Double;
						break;
					#endregion
				// Unknown names fall back to the plain mapping, exactly as a null or empty name
				// does.
				default:
					retVal = this.GetNativeType();
					break;
			}

			return retVal;
		}
		/// <summary>
		/// Converts the SAL value kinds Date, Decimal and Long to DateNative, DecimalNative and
		/// LongNative, and returns every other value unchanged. The == comparisons include the
		/// array flag, so an array of Decimal is returned as it is rather than as an array of
		/// DecimalNative.
		/// </summary>
		Datatype GetNativeType()
		{
			if (this == Datatype.Date)
				return Datatype.DateNative;
			else if (this == Datatype.Decimal)
				return Datatype.DecimalNative;
			else if (this == Datatype.Long)
				return Datatype.LongNative;

			return this;
		}

		/// <summary>
		/// A kind of Array always yields an array value; for any other kind the flag starts false.
		/// </summary>
		internal Datatype(InternalType newType)
		{
			mType = newType;
			mIsArray = (mType == (InternalType.Array));
		}

		/// <summary>
		/// isArray is ORed with the Array test, so passing false for kind Array still gives IsArray
		/// true.
		/// </summary>
		internal Datatype(InternalType newType, bool isArray)
		{
			mType = newType;
			mIsArray = isArray || (mType == InternalType.Array);
		}

		/// <summary>
		/// Equal only when both the kind and the array flag match, so Decimal and an array of
		/// Decimal differ. The comparisons in EmitTypeConversion test against the static instances,
		/// which are all non-array except Array, so those branches match only non-array values.
		/// </summary>
		public static bool operator == (Datatype op1, Datatype op2)
                {
			return (op1.mType == op2.mType) && (op1.IsArray == op2.IsArray);
		}

		public static bool operator != (Datatype op1, Datatype op2)
                {
			return (op1.mType != op2.mType) || (op1.IsArray != op2.IsArray);
		}

		/// <summary>
		/// Agrees with ==, because equal values share both kind and flag and so hash alike. Decimal
		/// gives 26, and an array of Decimal gives 1026.
		/// </summary>
		public override int GetHashCode()
                {
			return (int)mType + (mIsArray ? 1000 : 0);
		}

		/// <summary>
		/// Only another boxed Datatype can be equal. Any other object, including null, gives false
		/// through the is test.
		/// </summary>
		public override bool Equals(object obj)
                {
			return obj is Datatype && (Datatype)obj == this;
		}

		/// <summary>
		/// True when this is an array whose element kind equals dType's kind. dType's own flag is
		/// ignored, so both Decimal and an array of Decimal match an array of Decimal, while a
		/// non-array this always gives false.
		/// </summary>
		public bool ElementTypeEquals(Datatype dType)
                {
			return mIsArray && (mType == dType.mType);
		}

		/// <summary>
		/// The raw enum number, for example 26 for Decimal or 1024 for Array. FromEnumValue turns
		/// it back into a value, and the array flag is lost except for Array itself.
		/// </summary>
		public int Value
		{
			get { return (int)mType; }
		}
		#region Convience Datatypes
		public Datatype ElementType
		{
			get
			{
				// MemberwiseClone on a struct boxes a copy of the current value, and unboxing it
				// gives an independent Datatype, so clearing IsArray on it leaves this value
				// unchanged. An array of Decimal yields plain Decimal. The kind Array yields a
				// non-array value of kind Array, because only the constructors force that flag.
				Datatype cpy = (Datatype)MemberwiseClone();
				cpy.IsArray = false;
				return cpy;
			}
		}
		#endregion

		/// <summary>
		/// Returns a new Datatype from a type macro or type name
		/// </summary>
		public static Datatype FromString(string macroString)
                {
			// Detect Array
			bool isArray;
			// Array detection applies only to three-letter macros, since the remainder from index
			// 3 must be exactly ARRAY. 'NUMARRAY' therefore becomes 'NUM' with isArray true, while
			// 'ARRAY' itself leaves 'AY' and reaches its own case unchanged. A null macroString
			// throws on the Length access.
			if (macroString.Length > 3 && macroString.Substring(3) == "ARRAY")
                        {
				isArray = true;
				macroString = macroString.Substring(0, 3);
			}
			else
				isArray = false;

			#region switch

			// Both short macros and long display names are accepted, and the match is
			// case-sensitive. Any unlisted string becomes Object and keeps the array flag found
			// above, so 'XYZARRAY' gives an array of Object.
			switch (macroString)
                        {
				#region Data Types

				// These give the SAL Decimal, not a native kind; 'DEC' below gives DecimalNative.
				case "Number":
				case "DBL":
					return new Datatype(InternalType.Decimal, isArray);

				case "NUM":
					return new Datatype(InternalType.AnyNum, isArray);

				case "NAT":
					return new Datatype(InternalType.AnyNumNative, isArray);

				// These give LongNative, the 64-bit native kind. No case in this switch produces
				// the SAL Long or Integer.
				case "LON":
				case "LONG":
					return new Datatype(InternalType.LongNative, isArray);

				case "DEC":
					return new Datatype(InternalType.DecimalNative, isArray);

				case "FIL":
				case "File Handle":
					return new Datatype(InternalType.FileHandle, isArray);

				case "DTE":
					return new Datatype(InternalType.DateNative, isArray);

				case "BOL":
				case "Boolean":
					return new Datatype(InternalType.Boolean, isArray);

				case "PRM":
					return new Datatype(InternalType.MessageParam, isArray);

				// 'Date/Time' is also what ToSALString returns for both Date and DateNative, so
				// reading that name back always yields Date.
				case "DAT":
				case "Date":
				case "Date/Time":
					return new Datatype(InternalType.Date, isArray);

				case "AST":
					return new Datatype(InternalType.AnyString, isArray);

				case "STL":
					return new Datatype(InternalType.LongString, isArray);

				// 'Long String' maps to String, while the macro 'STL' maps to LongString.
				case "String":
				case "Long String":
				case "STR":
					return new Datatype(InternalType.String, isArray);

				case "BIN":
				case "Binary":
					return new Datatype(InternalType.Binary, isArray);

				case "SOB":
					return new Datatype(InternalType.StringOrBinary, isArray);
				case "QRY":
					return new Datatype(InternalType.Query, isArray);

				case "SQL":
				case "Sql Handle":
					return new Datatype(InternalType.DataObject, isArray);

				case "RPT":
					return new Datatype(InternalType.ReportBindString, isArray);

				case "OBJ":
					return new Datatype(InternalType.Object, isArray);

				case "FRM":
					return new Datatype(InternalType.Form, isArray);

				case "GRD":
					return new Datatype(InternalType.AnyGrid, isArray);

				case "LST":
					return new Datatype(InternalType.AnyList, isArray);

				case "WIN":
				case "Window Handle":
					return new Datatype(InternalType.AnyWindow, isArray);

				case "CTL":
					return new Datatype(InternalType.Control, isArray);

				case "FLD":
					return new Datatype(InternalType.AnyField, isArray);

				case "PAR":
					return new Datatype(InternalType.ParentWindow, isArray);

				case "PIC":
					return new Datatype(InternalType.AnyPicture, isArray);

				case "PCT":
				case "Picture":
					return new Datatype(InternalType.Picture, isArray);

				case "COL":
					return new Datatype(InternalType.Column, isArray);

				case "TXT":
				case "Data Field":
					return new Datatype(InternalType.TextBox, isArray);

				case "Multiline Field":
					return new Datatype(InternalType.Multiline, isArray);

				case "LBX":
				case "List Box":
					return new Datatype(InternalType.List, isArray);

				case "LTV":
					return new Datatype(InternalType.ListView, isArray);

				case "VLB":
					return new Datatype(InternalType.VisList, isArray);

				case "TRE":
					return new Datatype(InternalType.TreeView, isArray);

				case "CMB":
				case "Combo Box":
					return new Datatype(InternalType.ComboBox, isArray);

				case "MDI":
				case "MDI Window":
					return new Datatype(InternalType.MDI, isArray);

				case "BUT":
				case "Pushbutton":
					return new Datatype(InternalType.Button, isArray);

				case "TOP":
					return new Datatype(InternalType.TopLevel, isArray);

				case "Check Box":
					return new Datatype(InternalType.CheckBox, isArray);

				case "OPT":
				case "Option Button":
					return new Datatype(InternalType.Option, isArray);

				case "RAD":
				case "Radio Button":
					return new Datatype(InternalType.Radio, isArray);

				case "CGR":
				case "Child Table":
				case "Child Grid":
					return new Datatype(InternalType.ChildGrid, isArray);

				case "Table Window":
				case "Grid Window":
					return new Datatype(InternalType.ParentGrid, isArray);

				case "TMP":
					return new Datatype(InternalType.Template, isArray);

				// Kind Array gets its flag set by the constructor regardless of isArray, which is
				// false here.
				case "ARRAY":
					return new Datatype(InternalType.Array, isArray);

				case "Class Default":
					return new Datatype(InternalType.ClassDefault, isArray);

				case "HWD":
					return new Datatype(InternalType.WindowHandle, isArray);

				// 'SCR' gives only the horizontal scroll bar; the vertical one has just its long
				// name.
				case "SCR":
				case "Horizontal Scroll Bar":
					return new Datatype(InternalType.HScrollBar, isArray);

				case "Vertical Scroll Bar":
					return new Datatype(InternalType.VScrollBar, isArray);

				case "TAB":
				case "Tab":
				case "Tab Bar":
					return new Datatype(InternalType.Tabs, isArray);

				case "RES":
					return new Datatype(InternalType.Resource, isArray);

				case "NOD":
					return new Datatype(InternalType.TreeNode, isArray);

				case "PRB":
					return new Datatype(InternalType.ProgressBar, isArray);

				case "ACK":
					return new Datatype(InternalType.AnyCheck, isArray);

				case "MNU":
					return new Datatype(InternalType.ContextMenu, isArray);

				case "CAL":
                case "DatePicker":
                case "Date Picker":
					return new Datatype(InternalType.MonthCalendar, isArray);

				case "PIK":
				case "DateTimePicker":
				case "Date Time Picker":
					return new Datatype(InternalType.DateTimePicker, isArray);

				case "NUD":
					return new Datatype(InternalType.NumericUpDown, isArray);

				case "SPT":
					return new Datatype(InternalType.SplitterWindow, isArray);

				case "CXT":
					return new Datatype(InternalType.Context, isArray);

				case "SCN":
				case "Session Handle":
					return new Datatype(InternalType.Connection, isArray);

				case "GRA":
					return new Datatype(InternalType.Graph, isArray);

				case "QRT":
					return new Datatype(InternalType.QuickReport, isArray);

				case "VDD":
					return new Datatype(InternalType.VisCombo, isArray);

				case "TVD":
					return new Datatype(InternalType.TreeViewDropDown, isArray);

				case "MEN":
					return new Datatype(InternalType.AnyMenu, isArray);

				case "DIR":
					return new Datatype(InternalType.DirListBox, isArray);

				case "DRT":
					return new Datatype(InternalType.DirTreeListBox, isArray);

				case "DRI":
					return new Datatype(InternalType.DriveListBox, isArray);

				case "DRC":
					return new Datatype(InternalType.DriveComboBox, isArray);

				case "Background Text":
					return new Datatype(InternalType.Label, isArray);

				case "Frame":
					return new Datatype(InternalType.Frame, isArray);

				case "Group Box":
					return new Datatype(InternalType.GroupBox, isArray);

				case "Group Separator":
					return new Datatype(InternalType.GroupSeparator, isArray);

				case "MES":
					return new Datatype(InternalType.Messageable, isArray);

				case "ActiveX":
					return new Datatype(InternalType.ActiveX, isArray);

                                case "ComProxy":
                                        return new Datatype(InternalType.ComProxy, isArray);

				case "Line":
					return new Datatype(InternalType.Line, isArray);

				case "Rich Text Control":
					return new Datatype(InternalType.RichTextBox, isArray);

				case "Column":
					return new Datatype(InternalType.Column, isArray);

				case "Tool Bar":
					return new Datatype(InternalType.Toolbar, isArray);

					//runtime pointer to a struct
				case "structPointer":
					// Inputs this long can never satisfy the eight-character array test, so
					// isArray is false for them anyway, and these cases use the one-argument
					// constructor.
					return new Datatype(InternalType.StructPtr);

				case "struct":
					return new Datatype(InternalType.Struct);

				case "Tree Control":
					return new Datatype(InternalType.TreeControl);
				case "Navigation Bar":
					return new Datatype(InternalType.Navigator);

                                case "WPF Custom":
                                case "WPFCustom":
					return new Datatype(InternalType.WPFHost);

				case "Custom Control":
					return new Datatype(InternalType.UnknownControl);
                				// Default is Object
				default:
					// Unknown names fall back to Object, as ToILString does with
					// SalFunctionalClass for that kind.
					return new Datatype(InternalType.Object, isArray);

				#endregion Data Types
			}

			#endregion switch
		}

		/// <summary>
		/// Returns a new Datatype from an Int32, by cast to internalType
		/// </summary>
		public static Datatype FromEnumValue(int enumVal)
                {
			// The cast accepts any int. 23 gives Long and 1024 gives an array of kind Array. A
			// number with no named member still gives a Datatype, but its ToILString is 'UNK' and
			// IsDescendantOf throws against any other kind, because there is no enum field to
			// reflect over.
			return new Datatype((InternalType)enumVal);
		}


		/// <summary>
		/// Returns a new Datatype from a string holding the numeric enum value
		/// </summary>
		public static Datatype FromEnumValue(string enumVal)
                {
			// Convert.ToInt32 parses decimal digits. Non-numeric text throws FormatException, and
			// a null string gives 0, which is Object.
			return Datatype.FromEnumValue(Convert.ToInt32(enumVal));
		}

		public static Datatype Parse(string val)
		{
			// Parses a member name such as 'TextBoxDecimal', the form ToString produces. Names are
			// case-sensitive, a numeric string is also accepted by Enum.Parse, and an unknown name
			// throws ArgumentException. The result carries no array flag unless the name is Array.
			InternalType dtName = (InternalType)Enum.Parse(typeof(InternalType), val);

			return new Datatype(dtName);
		}

		public static string[] TypeNames
		{
			get
			{
				// Names of every InternalType member, in value order, so Array comes last.
				return Enum.GetNames(typeof(InternalType));
			}
		}

		/// <summary>
		/// Our custom DataTypes are of the form
		/// Window.SalWindow.  Window is our enum, and SalWindow is
                /// essentially a constructor.
		/// </summary>
		public string ToILString(string strBaseClass)
                {
			// Same as the two-argument overload with the 'class ' or 'valuetype ' prefix included.
			return ToILString(strBaseClass, true);
		}

		/// <summary>
		/// Returns the IL spelling of this type; for Decimal it is 'valuetype
		/// [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal'. The first
		/// switch fills str with the type reference and prefix with 'valuetype ', 'class ' or
		/// nothing for IL primitives; the second switch wraps array element types. With
		/// includePrefix false the prefix is dropped, which callers use to name a type before '::'
		/// in a method reference. strBaseClass is read only by the array wrappers.
		/// </summary>
		public string ToILString(string strBaseClass, bool includePrefix)
                {
			// A copy of mType, the element kind that the array switch below reads.
			InternalType elementType=this.mType;
			// Both start empty, so a kind with no case keeps an empty prefix and gets the str
			// 'UNK'.
			string str = "";
			string prefix = "";

			#region switch

			switch (mType)
                        {
				#region Data types

				case InternalType.Long:
					str = "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong";
					prefix = "valuetype ";
					break;

				case InternalType.Decimal:
					str = "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal";
					prefix = "valuetype ";
					break;

				// AnyNum renders exactly like Decimal, as the SAL decimal value type.
				case InternalType.AnyNum:
					str = "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal";
					prefix = "valuetype ";
					break;

				case InternalType.Boolean:
					str = "bool";
					break;

				// Message parameters are carried as plain object, which is why EmitTypeConversion
				// boxes value types bound for MessageParam.
				case InternalType.MessageParam:
					str = "object";
					break;

				case InternalType.Date:
					str = "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate";
					prefix = "valuetype ";
					break;

				case InternalType.LongNative:
					str = "int64";
					break;

				case InternalType.DecimalNative:
					str = "[mscorlib]System.Decimal";
					prefix = "valuetype ";
					break;

				// A file handle is an int32, which is why FileHandle to LongNative needs only
				// conv.i8 in EmitTypeConversion.
				case InternalType.FileHandle:
					str = "int32";
					break;

				case InternalType.Integer:
					str = "int32";
					break;

				case InternalType.UnsignedInteger:
					str = "uint32";
					break;

				case InternalType.DateNative:
					str = "[mscorlib]System.DateTime";
					prefix = "valuetype ";
					break;

				case InternalType.String:
				case InternalType.AnyString:
				case InternalType.StringNative:
					str = "string";
					break;

				case InternalType.LongString:
					str = "string";
					break;

				case InternalType.StringBuilder:
					prefix = "class ";
					str = "[mscorlib]System.Text.StringBuilder";
					break;

				case InternalType.Binary:
					str = "uint8[]";
					break;

				case InternalType.Query:
					str = "[Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlStatement";
					prefix = "class ";
					break;

				case InternalType.DataObject:
					str = "[Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle";
					prefix = "class ";
					break;

				case InternalType.Object:
					str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionalClass";
					prefix = "class ";
					break;

				case InternalType.Form:
					// Window kinds take their assembly reference from
					// Utils.GetIL(RuntimeAssembly.Windows) rather than a fixed bracketed name like
					// the NumberDate and Database types.
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalForm";
					prefix = "class ";
					break;

				case InternalType.AnyGrid:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalGrid";
					prefix = "class ";
					break;

				case InternalType.AnyList:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalList";
					prefix = "class ";
					break;

				case InternalType.AnyWindow:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow";
					prefix = "class ";
					break;

				case InternalType.GeneralWindow:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalGeneralWindow";
					prefix = "class ";
					break;

				case InternalType.Control:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalControl";
					prefix = "class ";
					break;

				case InternalType.AnyField:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalField";
					prefix = "class ";
					break;

				case InternalType.ParentWindow:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalParentWindow";
					prefix = "class ";
					break;

				case InternalType.Picture:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalPictureBox";
					prefix = "class ";
					break;

				case InternalType.AnyPicture:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalPicture";
					prefix = "class ";
					break;

				case InternalType.Button:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalButton";
					prefix = "class ";
					break;

				case InternalType.CheckBox:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalCheckBox";
					prefix = "class ";
					break;

				case InternalType.Option:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalOptionButton";
					prefix = "class ";
					break;

				case InternalType.Radio:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalRadioButton";
					prefix = "class ";
					break;

				case InternalType.List:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalListBox";
					prefix = "class ";
					break;

				case InternalType.ComboBox:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalComboBox";
					prefix = "class ";
					break;

				case InternalType.ParentGrid:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid";
					prefix = "class ";
					break;

				case InternalType.Column:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalColumn";
					prefix = "class ";
					break;

				case InternalType.ColumnBinary:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalColumnBinary";
					prefix = "class ";
					break;

				case InternalType.ColumnDateTime:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalColumnDate";
					prefix = "class ";
					break;

				case InternalType.ColumnDecimal:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalColumnDecimal";
					prefix = "class ";
					break;

				case InternalType.ColumnString:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalColumnString";
					prefix = "class ";
					break;

				case InternalType.ChildGrid:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalChildGrid";
					prefix = "class ";
					break;

				case InternalType.TextBox:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTextBox";
					prefix = "class ";
					break;

				case InternalType.TextBoxString:
				case InternalType.Multiline:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTextBoxString";
					prefix = "class ";
					break;

				case InternalType.TextBoxDecimal:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTextBoxDecimal";
					prefix = "class ";
					break;

				case InternalType.TextBoxDateTime:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTextBoxDate";
					prefix = "class ";
					break;

				case InternalType.MDI:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMDI";
					prefix = "class ";
					break;

				case InternalType.TopLevel:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow";
					prefix = "class ";
					break;

				// This kind and a few below, such as UnknownControl, VisCombo, QuickReport and
				// AnyMenu, get a bare name with no prefix and no assembly reference.
				case InternalType.WindowHandle:
					str = "Window Handle";
					break;

				case InternalType.HScrollBar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalHScrollBar";
					prefix = "class ";
					break;

				case InternalType.VScrollBar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalVScrollBar";
					prefix = "class ";
					break;

				case InternalType.Tabs:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTabControl";
					prefix = "class ";
					break;

				case InternalType.TabPage:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTabPage";
					prefix = "class ";
					break;

				case InternalType.Frame:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalFrame";
					prefix = "class ";
					break;

				case InternalType.GroupBox:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalGroupBox";
					prefix = "class ";
					break;

				case InternalType.Label:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalLabel";
					prefix = "class ";
					break;

				case InternalType.Resource:
					str = "object";
					break;

				case InternalType.ProgressBar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalProgressBar";
					prefix = "class ";
					break;

				case InternalType.Spinner:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNumericUpDown";
					prefix = "class ";
					break;

				case InternalType.ListView:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalListView";
					prefix = "class ";
					break;

				case InternalType.VisList:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.VisListBox";
					prefix = "class ";
					break;

				case InternalType.TreeView:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTreeView";
					prefix = "class ";
					break;

				case InternalType.Navigator:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNavigationBar";
					prefix = "class ";
					break;

				case InternalType.NavPane:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNavigationPane";
					prefix = "class ";
					break;

				case InternalType.GroupSeparator:
					// The separator class comes from one of two assemblies depending on
					// CompilationContext.CompileTarget. PaneSeparator below resolves to the same
					// GroupSeparator class.
					if (CompilationContext.CompileTarget == CompileTarget.Windows)
						str = "[Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.GroupSeparator";
					else
						str = "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.GroupSeparator";
					prefix = "class ";
					break;

				case InternalType.PaneSeparator:
					if (CompilationContext.CompileTarget == CompileTarget.Windows)
						str = "[Elmerio.TD.Runtime.Windows.CSharp]Elmerio.TD.Runtime.Windows.GroupSeparator";
					else
						str = "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.GroupSeparator";
					prefix = "class ";
					break;

				case InternalType.TreeControl:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTreeControl";
					prefix = "class ";
					break;

				case InternalType.TreeNode:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTreeItem";
					prefix = "class ";
					break;

				case InternalType.Variant:
					str = Utils.GetIL(RuntimeAssembly.Automation) + "Elmerio.TD.Runtime.Automation.SalVariant";
					prefix = "class ";
					break;

				case InternalType.AnyCheck:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalCheckable";
					prefix = "class ";
					break;

				case InternalType.RichTextBox:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalRichTextBox";
					prefix = "class ";
					break;

				case InternalType.ContextMenu:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalContextMenu";
					prefix = "class ";
					break;

				case InternalType.UnknownControl:
					str = "Unknown Control";
					break;

				case InternalType.MonthCalendar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMonthCalendar";
					prefix = "class ";
					break;

				case InternalType.DateTimePicker:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalDateTimePicker";
					prefix = "class ";
					break;

				case InternalType.NumericUpDown:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNumericUpDown";
					prefix = "class ";
					break;

				case InternalType.SplitterWindow:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalSplitterForm";
					prefix = "class ";
					break;

                                case InternalType.WPFHost:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWPFHost";
					prefix = "class ";
					break;

				case InternalType.SplitterBar:
					// Here the choice uses CompileTarget.IsGUIType() rather than a comparison with
					// CompileTarget.Windows, as the separators use.
					if (CompilationContext.CompileTarget.IsGUIType())
						str = "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.Splitter";
					else
						str = Utils.GetIL(RuntimeAssembly.Windows) + "System.Windows.Forms.Splitter";
					prefix = "class ";
					break;

				case InternalType.ActiveX:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalAxHost";
					prefix = "class ";
					break;

                                case InternalType.ComProxy:
					str = Utils.GetIL(RuntimeAssembly.Automation) + "Elmerio.TD.Runtime.Automation.SalComProxyClass";
					prefix = "class ";
					break;

				case InternalType.Line:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalLine";
					prefix = "class ";
					break;

				case InternalType.Context:
					str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalContext";
					prefix = "class ";
					break;

				case InternalType.Connection:
					str = "[Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SalConnection";
					prefix = "class ";
					break;

				case InternalType.VisCombo:
					str = "SalVisDropDownListBox";
					break;

				case InternalType.Graph:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalQuickGraph";
					prefix = "class ";
					break;

				case InternalType.QuickReport:
					str = "SalQuickReport";
					break;

				case InternalType.TreeViewDropDown:
					str = "SalVisDropDownTreeView";
					break;

				case InternalType.AnyMenu:
					str = "Menu";
					break;

				case InternalType.DirListBox:
					str = "SalDirListBox";
					break;

				case InternalType.DirTreeListBox:
					str = "SalDirTreeListBox";
					break;

				case InternalType.DriveListBox:
					str = "SalDriveListBox";
					break;

				case InternalType.DriveComboBox:
					str = "SalDriveComboBox";
					break;

				case InternalType.Messageable:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.IMessageable";
					prefix = "class ";
					break;

				// The kind Array maps directly to SalBaseArray. The wrapping below skips it, even
				// though its flag is always set.
				case InternalType.Array:
					str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalBaseArray";
					prefix = "class ";
					break;

				case InternalType.NoneVoid:
					str = "void";
					break;

				case InternalType.ObjectNative:
					str = "object";
					break;

				case InternalType.Toolbar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalToolbar";
					prefix = "class ";
					break;

				case InternalType.NamedToolbar:
					str = Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalNamedToolbar";
					prefix = "class ";
					break;

				// Template and ClassDefinition both render as System.Type.
				case InternalType.Template:
					str = "[mscorlib]System.Type";
					prefix = "class ";
					break;

				case InternalType.UnsignedShort:
					str = "uint16";
					break;

				case InternalType.Short:
					str = "int16";
					break;

				case InternalType.Float:
					str = "float32";
					break;

				case InternalType.Double:
					str = "float64";
					break;

				case InternalType.Byte:
					str = "uint8";
					break;

				case InternalType.SByte:
					str = "int8";
					break;

				case InternalType.WebService:
                                        str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalWebService";
					prefix = "class ";
					break;

				case InternalType.ClassDefinition:
					str = "[mscorlib]System.Type";
					prefix = "class ";
					break;

				// str is only the keyword 'valuetype', and prefix stays empty.
				case InternalType.Struct:
					str = "valuetype";
					break;

				case InternalType.IntPtr:
					str = "native int";
					break;

				default:
					str = "UNK";
					break;

					#endregion Data types
			}

			#endregion switch

			#region Array

			// Wraps the element type built above. For an array of Decimal, prefix is 'valuetype '
			// and str is the SalDecimal reference; the result becomes
			// '[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalNumericArray`1<valuetype
			// ...SalDecimal>' with prefix 'class '. Kinds not listed become plain CLI arrays, so
			// an array of Integer gives 'int32[]' with no prefix.
			if (mIsArray && mType != (InternalType.Array))
			{
				switch (elementType)
	                        {
					case InternalType.Long:
					case InternalType.Decimal:
					case InternalType.Boolean:
						str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalNumericArray`1<" + prefix + str + ">";
						prefix = "class ";
						break;

					// Object arrays use strBaseClass as the generic argument instead of the
					// SalFunctionalClass name built above, so the caller supplies the element
					// class text.
					case InternalType.Object:
						str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalArray`1<" + strBaseClass + ">";
						prefix = "class ";
						break;

					// With a base class the array is a SalArray of that class. Without one it is
					// an object array with no prefix.
					case InternalType.ComProxy:
						if (!string.IsNullOrEmpty(strBaseClass))
	                                        {
							str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalArray`1<" + strBaseClass + ">";
							prefix = "class ";
						}
						else
	                                        {
							str = "object[]";
							prefix = "";
						}
						break;

					case InternalType.ObjectNative:
						if (!string.IsNullOrEmpty(strBaseClass))
	                                        {
							// The leading 'class ' (six characters) is removed and '[]' appended,
							// and then the prefix is set back. 'class Foo' therefore becomes
							// 'Foo[]' with prefix 'class ', which gives 'class Foo[]' when the
							// prefix is included.
							if (strBaseClass.StartsWith("class "))
								strBaseClass = strBaseClass.Substring(6);

							str = strBaseClass + "[]";
							prefix = "class ";
						}
						else
	                                        {
							str = "object[]";
							prefix = "";
						}
						break;

					// These element kinds go into SalArray`1 and keep the element's own prefix
					// inside the angle brackets; an array of Date becomes SalArray`1<valuetype
					// ...SalDate>.
					case InternalType.String:
					case InternalType.Date:
					case InternalType.AnyWindow:
					case InternalType.LongString:
					case InternalType.Query:
					case InternalType.DataObject:
					case InternalType.Connection:
					case InternalType.FileHandle:
						str = "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalArray`1<" + prefix + str + ">";
						prefix = "class ";
						break;

					// Any other element kind becomes a plain CLI array, and the element's prefix
					// is dropped. An array of DecimalNative becomes '[mscorlib]System.Decimal[]'
					// without 'valuetype '.
					default:
						prefix = "";
						str += "[]";
						break;
				}
			}

			#endregion Array

			if (includePrefix == true)
				return prefix + str;
			else
				return str;
		}

		/// <summary>
		/// Gives the display name of a kind. Several kinds share a name: the five numeric kinds
		/// listed all read 'Number', and all TextBox kinds read 'Data Field'. Kinds without a case
		/// read 'Unknown', and the array flag is not shown.
		/// </summary>
		public string ToSALString()
                {
			#region switch

			switch (mType)
                        {
				#region Data Types

				case InternalType.Long:
				case InternalType.Integer:
				case InternalType.Decimal:
				case InternalType.LongNative:
				case InternalType.DecimalNative:
					return "Number";

				case InternalType.String:
				case InternalType.AnyString:
				case InternalType.StringNative:
					return "String";

				case InternalType.Date:
				case InternalType.DateNative:
					return "Date/Time";

				case InternalType.DataObject:
					return "Sql Handle";

				case InternalType.Boolean:
					return "Boolean";

				case InternalType.Object:
					return "Functional Class";

				case InternalType.Label:
					return "Background Text";

				case InternalType.TextBox:
				case InternalType.TextBoxString:
				case InternalType.TextBoxDecimal:
				case InternalType.TextBoxDateTime:
				case InternalType.TextBoxBinary:
					return "Data Field";

				case InternalType.Column:
				case InternalType.ColumnString:
				case InternalType.ColumnDecimal:
				case InternalType.ColumnDateTime:
				case InternalType.ColumnBinary:
					return "Column";

				case InternalType.Multiline:
					return "Multiline Field";

				case InternalType.Button:
					return "Pushbutton";

				case InternalType.Option:
					return "Option Button";

				case InternalType.Radio:
					return "Radio Button";

				case InternalType.ComboBox:
					return "Combo Box";

				case InternalType.List:
					return "List Box";

				case InternalType.Frame:
					return "Frame";

				case InternalType.ChildGrid:
					return "Child Table";

				case InternalType.Tabs:
					return "Tab Bar";

				case InternalType.AnyWindow:
					// AnyWindow reads 'Window Handle', a name FromString maps back to AnyWindow.
					return "Window Handle";

				case InternalType.GeneralWindow:
					return "General Window";

				case InternalType.FileHandle:
					return "File Handle";

				case InternalType.Binary:
					return "Binary";

				case InternalType.RichTextBox:
					return "Rich Text Control";

				case InternalType.Form:
					return "Form";

				case InternalType.ParentGrid:
					return "Table Window";

				case InternalType.Connection:
					return "Session Handle";

				case InternalType.Toolbar:
					return "Tool Bar";

				case InternalType.Picture:
					return "Picture";

				case InternalType.StructPtr:
					return "StructPointer";

				case InternalType.TreeControl:
					return "Tree Control";

				case InternalType.GroupBox:
					return "Group Box";

				case InternalType.CheckBox:
					return "Check Box";

				case InternalType.Enumeration:
					return "Enumeration";

				case InternalType.Navigator:
					return "Navigator Bar";

				case InternalType.ObjectNative:
					return "Object";

				case InternalType.WPFHost:
					return "WPF Custom";

				case InternalType.GroupSeparator:
					return "Group Separator";

				case InternalType.Spinner:
					return "Spinner";

				case InternalType.ProgressBar:
					return "Progress Bar";

				case InternalType.MonthCalendar:
					return "Date Picker";

				default:
					return "Unknown";

					#endregion Data Types
			}

			#endregion switch
		}

		#region Emit Utils

		/// <summary>
		/// Emits code that converts an item at the top of eval stack, to a type compatible with the target.
		/// </summary>
		public void EmitTypeConversion(Datatype newType, int hItem)
                {
			// Don't convert Still the same
			if (this == newType && IsField == false )
				return;
			// Reached when the types differ, or when this is a field kind, since IsField lets even
			// identical types through. hItem is passed unchanged to every emitted line. Most
			// branches expect a value of this type on top of the evaluation stack and leave the
			// converted value in its place. Source and target pairs that no branch lists emit
			// nothing.
			int intOldSize;
			Datatype dTemp;

			#region Array types
			// Array-to-array conversions are handled first. For the element kinds in the two
			// groups below, this block emits at most one call and returns. Other element kinds
			// fall through to the scalar switch further down.
			if (IsArray == true && newType.IsArray == true)
                        {
				InternalType internalType = this.mType;

				#region switch

				switch (internalType)
                                {
					case InternalType.Date:
					case InternalType.Decimal:
					case InternalType.String:
                                        {
                                                // String, Decimal, Date and Array target elements
                                                // return without emitting anything. Any other target
                                                // element type gets a call to
                                                // CompilerUtil.ConvertListToArray<T>, which turns
                                                // the IList on the stack into a T[] of that element
                                                // type, for example int32 for an Integer array.
                                                dTemp = newType.ElementType;
                                                if (dTemp == Datatype.String ||
                                                    dTemp == Datatype.Decimal ||
                                                    dTemp == Datatype.Date ||
                                                    dTemp.mType == Datatype.Array.mType)
                                                        // Will be handled by IAssemblyHandler
                                                        return;

                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "!!0[]  " + Utils.GetIL(RuntimeAssembly.Common) + "Elmerio.TD.Common.CompilerUtil::ConvertListToArray<" + dTemp.ToILString("", false) + "> (class [mscorlib]System.Collections.IList)", hItem);
                                        }
                                        return;

					case InternalType.Integer:
					case InternalType.LongNative:
					case InternalType.DecimalNative:
					case InternalType.StringNative:
                                        case InternalType.UnsignedShort:
                                        case InternalType.UnsignedInteger:
                                        case InternalType.Short:
                                        case InternalType.Float:
                                        case InternalType.Double:
                                        case InternalType.Byte:
                                        case InternalType.SByte:
                                        {
                                                // Native element arrays go the other way. For
                                                // String, Decimal, Date or Array targets, a static
                                                // ToSalArray on the target array type wraps the CLI
                                                // array, and the return type names SalNumericArray
                                                // for Decimal and SalArray otherwise. Other target
                                                // element kinds emit nothing.
                                                dTemp = newType.ElementType;
						if (dTemp == Datatype.String ||
							dTemp == Datatype.Decimal ||
							dTemp == Datatype.Date ||
							dTemp.mType == Datatype.Array.mType)
						{
							string baseType = (dTemp == Datatype.Decimal) ? "SalNumericArray" : "SalArray";

							CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call,
																	"class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem." + baseType + "`1<!0> " + newType.ToILString("", true) + "::ToSalArray(class [mscorlib]System.Array)",
																	hItem);
						}
                                                return;
					}
			}

				#endregion switch
			}

			#endregion

			#region Scalar types

			#region switch

			// Scalar conversions dispatch first on the source kind and then on the target. Many
			// chains pass through System.Decimal; for example, LongNative to Decimal emits newobj
			// Decimal(int64) followed by SalDecimal::op_Implicit.
			switch (this.mType)
                        {
				// From a native int64. Decimal-like targets (Decimal, AnyNum and the decimal field
				// kinds) need two steps, while DecimalNative stops after the first. Integer and
				// Enumeration targets use conv.i4, which keeps the low 32 bits without an overflow
				// check, so 4294967297 becomes 1. Message targets and ObjectNative box the value
				// as System.Int64.
				case InternalType.LongNative:
					if (newType == DecimalNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int64)", hItem);
					else if (newType == Decimal || newType == AnyNum || newType == TextBoxDecimal || newType == ColumnDecimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int64)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Long)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Implicit(int64)", hItem);
					else if (newType == MessageReturn || newType == MessageParam || newType == ObjectNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Int64", hItem);
					else if (newType == Boolean || newType == CheckBox || newType == Radio)
                                        {
                                                // Turns the int64 into x != 0. A ceq with 0 gives 1
                                                // for zero, and the second ceq with 0 inverts that.
                                                // For 5, 5 == 0 gives 0 and 0 == 0 gives 1 (true);
                                                // for 0 the result is 0 (false).
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I8, "0", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == Integer || newType == Enumeration)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I4, hItem);

					break;

				// From int32. Radio is the only control target made boolean here. Long needs
				// conv.i8 first because SalLong::op_Implicit takes int64, and Decimal-like targets
				// go through Decimal::op_Implicit(int32).
				case InternalType.Integer:
					if (newType == MessageReturn || newType == MessageParam)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Int32", hItem);
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I8, hItem);
					else if (newType == Decimal || newType == TextBoxDecimal || newType == ColumnDecimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Implicit(int32)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Radio)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == Long)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I8, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Implicit(int64)", hItem);
                                        }
                                        else if (newType == ObjectNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Int32", hItem);
					break;

				// From the SAL Long. DecimalNative first unwraps the value to int64 with
				// op_Explicit and then builds the System.Decimal. LongNative and Integer use
				// SalLong's ToLong and ToInt helpers.
				case InternalType.Long:

					if (newType == Decimal || newType == AnyNum || newType == TextBoxDecimal || newType == ColumnDecimal)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong)", hItem);
					else if (newType == DecimalNative)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int64)", hItem);
					}
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::ToLong(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong)", hItem);
					else if (newType == Integer)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int32 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::ToInt(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong)", hItem);
                                        else if (newType == Boolean)
                                        {
                                                // This function is to make GroupBox.NullableValue work for Longs as boolean
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int32 [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::ToInt(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong)", hItem);
                                                // ToInt gives an int32, and the double ceq then
                                                // makes it 1 when non-zero and 0 otherwise.
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                        }
					break;

				// From the SAL Decimal. Almost every branch first unwraps to System.Decimal with
				// SalDecimal::op_Explicit. Decimal's own op_Explicit to int64, int32 and uint32
				// truncates toward zero, so 2.7 becomes 2. Convert.ToUInt16, ToInt16, ToByte and
				// ToSByte round to the nearest even number, so 2.5 becomes 2 and 3.5 becomes 4.
				// Both kinds throw OverflowException when the value does not fit. Scroll bar
				// targets receive int64, like LongNative.
				case InternalType.Decimal:

					if (newType == LongNative || newType == VScrollBar || newType == HScrollBar)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 [mscorlib]System.Decimal::op_Explicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Boolean || newType == CheckBox || newType == Radio)
                                        {
						// Compares the unwrapped System.Decimal with Decimal.Zero and inverts the
						// result, so 0 gives false and 0.5 gives true.
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::Zero", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "bool [mscorlib]System.Decimal::op_Equality(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == DecimalNative || newType == AnyNumNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
					else if (newType == Integer)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int32 [mscorlib]System.Decimal::op_Explicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == UnsignedInteger)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "uint32 [mscorlib]System.Decimal::op_Explicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Long)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::ToSalLong(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
					else if (newType == MessageParam || newType == MessageReturn)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal", hItem);
					else if (newType == UnsignedShort)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "uint16 [mscorlib]System.Convert::ToUInt16(valuetype [mscorlib]System.Decimal)", hItem);
					}
                                        else if (newType == Short)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int16 [mscorlib]System.Convert::ToInt16(valuetype [mscorlib]System.Decimal)", hItem);
					}
                                        else if (newType == Float)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "float32 [mscorlib]System.Decimal::ToSingle(valuetype [mscorlib]System.Decimal)", hItem);
					}
                                        else if (newType == Double)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "float64 [mscorlib]System.Decimal::ToDouble(valuetype [mscorlib]System.Decimal)", hItem);
					}
                                        else if (newType == Byte)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "uint8 [mscorlib]System.Convert::ToByte(valuetype [mscorlib]System.Decimal)", hItem);
                                        }
                                        else if (newType == SByte)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int8 [mscorlib]System.Convert::ToSByte(valuetype [mscorlib]System.Decimal)", hItem);
                                        }
					else if (newType == String)
                                        {
                                                // ToString is called as a static method on
                                                // SalDecimal that takes the value as its argument.
                                                // The method reference is built from ToILString
                                                // without the prefix for the owner and with it for
                                                // the parameter.
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "string " + Decimal.ToILString("", false) + "::ToString(" + Decimal.ToILString("", true) + ")", hItem);
                                        }
					break;

				// From System.Decimal. LongNative and Integer use Decimal's op_Explicit, which
				// truncates toward zero, so -1.9 becomes -1. Long is built with SalLong's Decimal
				// constructor.
				case InternalType.DecimalNative:

					if (newType == Decimal || newType == ColumnDecimal || newType == AnyNum || newType == TextBoxDecimal)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 [mscorlib]System.Decimal::op_Explicit(valuetype [mscorlib]System.Decimal)", hItem);
					else if (newType == Integer)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int32 [mscorlib]System.Decimal::op_Explicit(valuetype [mscorlib]System.Decimal)", hItem);
					else if (newType == Boolean || newType == CheckBox || newType == Radio)
                                        {
						// The same zero test as for the SAL Decimal, minus the unwrapping step.
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::Zero", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "bool [mscorlib]System.Decimal::op_Equality(valuetype [mscorlib]System.Decimal, valuetype [mscorlib]System.Decimal)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == Long)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::.ctor(valuetype [mscorlib]System.Decimal)", hItem);
					else if (newType == MessageParam)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Decimal", hItem);
					break;

				// From an object. SalMsgUtils does the unwrapping: ToDecimal for the decimal
				// kinds, ToLong for int64 and ToBool for Boolean. Integer reuses ToLong followed
				// by conv.i4, so only the low 32 bits remain. DecimalNative goes through the SAL
				// Decimal and then unwraps it.
				case InternalType.MessageParam:

					if (newType == Decimal || newType == TextBoxDecimal || newType == ColumnDecimal || newType == AnyNum)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToDecimal(object)", hItem);
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToLong(object)", hItem);
					else if (newType == Boolean)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "bool " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToBool(object)", hItem);
					else if (newType == Long)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToLong(object)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Implicit(int64)", hItem);
					}
					else if (newType == Integer)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToLong(object)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I4, hItem);
					}
					else if (newType == DecimalNative)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMsgUtils::ToDecimal(object)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", hItem);
					}
					break;

				case InternalType.Boolean:

					if (newType == AnyNum)
                                        {
						// For AnyNum, a two-way branch pushes 1 when the bool is true and 0
						// otherwise; System.Decimal(int32) is then built and wrapped as
						// SalDecimal. The other Decimal targets use SalDecimal's own
						// op_Explicit(bool) instead. Message targets box the bool as System.Int32.
						CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Brtrue_S, 0, hItem, 3);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeBranchILOffset(OpCodes.Br_S, 0, hItem, 2);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int32)", 0);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Decimal)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(bool)", hItem);
					else if (newType == Long)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalLong::op_Implicit(bool)", hItem);
					else if (newType == MessageReturn)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Int32", hItem);
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I8, hItem);
					else if (newType == TextBoxDecimal || newType == ColumnDecimal)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Explicit(bool)", hItem);
					else if (newType == MessageParam)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[mscorlib]System.Int32", hItem);
					break;

				// From string. TextBox, GroupBox and Label targets are set by a virtual call to
				// set_Text, which takes the control reference below the string and leaves nothing
				// on the stack. ContextMenu is built through CreateCxtMenu on the SAL$App class in
				// CompilationContext.AppNamespace, and Decimal and Date go through the static
				// Parse and StringToDate.
				case InternalType.String:

					if (newType == TextBox)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalTextBox::set_Text(string)", hItem);
					else if (newType == Boolean)
                                        {
                                                // Pushes a string literal and compares it with ceq,
                                                // which compares the two references, then inverts
                                                // the result, so the Boolean is true when they
                                                // differ.
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"\"", hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == ContextMenu)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, ContextMenu.ToILString("", true) + " '" + CompilationContext.AppNamespace + "'.SAL$App::CreateCxtMenu(string)", hItem);
					else if (newType == Decimal)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Decimal.ToILString("", true) + " " + Decimal.ToILString("", false) + "::Parse(string)", hItem);
					else if (newType == Date)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Date.ToILString("", true) + " " + Date.ToILString("", false) + "::StringToDate(string)", hItem);
					else if (newType == ColumnBinary)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, Binary.ToILString("", false) + " [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalString::ToByteArray(string)", hItem);
					else if (newType == StringBuilder)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Text.StringBuilder::.ctor(string)", hItem);
					else if (newType == GroupBox)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalGroupBox::set_Text(string)", hItem);
					else if (newType == Label)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalLabel::set_Text(string)", hItem);
					break;

				// From object. String-like targets get castclass to string, which throws
				// InvalidCastException at run time for a non-string. Decimal and Date targets use
				// unbox.any, which needs exactly a boxed System.Decimal or System.DateTime, and
				// then wrap the value. Boolean is true when the reference is non-null.
				case InternalType.ObjectNative:
					if (newType == Datatype.String || newType == Datatype.TextBoxString || newType == Datatype.ColumnString || newType == Datatype.Multiline || newType == Datatype.ComboBox)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Castclass, Datatype.String.ToILString("", true), hItem);
					else if (newType == Datatype.Decimal || newType == Datatype.TextBoxDecimal || newType == Datatype.ColumnDecimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Unbox_Any, "[mscorlib]System.Decimal", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == Datatype.Date || newType == Datatype.TextBoxDateTime || newType == Datatype.ColumnDateTime)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Unbox_Any, "[mscorlib]System.DateTime", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Implicit(valuetype [mscorlib]System.DateTime)", hItem);
					}
					else if (newType == Datatype.Boolean)
                                        {
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
                                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					break;

				case InternalType.Date:

					if (newType == DateNative)
                                        {
						// Boxes the SalDate and lets Convert.ToDateTime(object) produce the
						// System.DateTime.
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.DateTime [mscorlib]System.Convert::ToDateTime(object)", hItem);
					}
					else if (newType == Boolean)
                                        {
						// get_IsNull is an instance method of the value type SalDate, so the value
						// is stored into a new local and its address is loaded. intOldSize, passed
						// by reference to AddLocalVar, supplies the slot for both stloc and
						// ldloca. The result is then inverted, so a non-null date gives true.
						intOldSize = 0;
						CompilationContext.EmitEngine.AddLocalVar(Date, ref intOldSize);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, intOldSize.ToString(), hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloca, intOldSize.ToString(), hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance bool [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::get_IsNull()", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					else if (newType == String)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "string " + Date.ToILString("", false) + "::ToString(" + Date.ToILString("", true) + ")", hItem);
					break;

				// Every date-holding target, control kinds included, receives the SalDate produced
				// by op_Implicit(DateTime).
				case InternalType.DateNative:

					if (newType == Datatype.Date || newType == Datatype.TextBoxDateTime || newType == Datatype.ColumnDateTime || newType == Datatype.MonthCalendar || newType == Datatype.DateTimePicker)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::op_Implicit(valuetype [mscorlib]System.DateTime)", hItem);
					break;

				// A connection or SQL handle becomes a Boolean through its connected test, called
				// with the handle as its argument.
				case InternalType.Connection:
					if (newType == Boolean)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "bool " + Utils.GetIL(RuntimeAssembly.Database) + "Elmerio.TD.Runtime.Database.SalConnection::IsConnectedConnection(" + Datatype.Connection.ToILString("") + ")", hItem);
					break;

				// For MessageParam the handle, already a class reference, is boxed with its own
				// class type.
				case InternalType.DataObject:
					if (newType == Boolean)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "bool " + Utils.GetIL(RuntimeAssembly.Database) + "Elmerio.TD.Runtime.Database.SqlHandle::get_IsConnectedHandle(" + DataObject.ToILString("") + ")", hItem);

					else if (newType == MessageParam)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Box, DataObject.ToILString("", true), hItem);
					break;

				// A file handle is an int32: conv.i8 widens it for LongNative, and the double ceq
				// gives true when it is non-zero.
				case InternalType.FileHandle:
					if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I8, hItem);
					else if (newType == Boolean)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}
					break;

				// Reference kinds become true when non-null. The reference is compared with
				// ldnull, and the result is inverted.
				case InternalType.Object:
				case InternalType.AnyWindow:
				case InternalType.Binary:
					if (newType == Boolean)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ceq, hItem);
					}

					break;

				// An enumeration is an int32, so it converts like Integer: through
				// Decimal::op_Implicit(int32) for Decimal, or conv.i8 for LongNative.
				case InternalType.Enumeration:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Implicit(int32)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					else if (newType == LongNative)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Conv_I8, hItem);
					break;

				// Date pickers give up their value through a virtual call to get_NullableValue,
				// which returns a SalDate.
				case InternalType.DateTimePicker:
					if (newType == TextBoxDateTime || newType == ColumnDateTime || newType == Date)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalDateTimePicker::get_NullableValue()", hItem);
					break;

				case InternalType.MonthCalendar:
					if (newType == TextBoxDateTime || newType == ColumnDateTime || newType == Date)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalMonthCalendar::get_NullableValue()", hItem);
					break;

				// An option button yields its bool through get_NullableValue.
				case InternalType.Option:
					if (newType == Boolean)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance bool " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalOptionButton::get_NullableValue()", hItem);
					break;

				// Object::ToString, called through callvirt, returns the builder's contents.
				case InternalType.StringBuilder:
					if (newType == String)
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance string [mscorlib]System.Object::ToString()", hItem);
					break;

				// Each of the small native numeric kinds converts only to Decimal, through
				// System.Decimal and then SalDecimal. Other targets emit nothing.
				case InternalType.UnsignedShort:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Convert::ToDecimal(uint16)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				case InternalType.Short:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Convert::ToDecimal(int16)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				// Float and Double use the Decimal constructors, which throw OverflowException for
				// NaN, infinities or values outside Decimal's range.
				case InternalType.Float:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(float32)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				case InternalType.Double:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(float64)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				case InternalType.Byte:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Convert::ToDecimal(uint8)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				case InternalType.SByte:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Convert::ToDecimal(int8)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				case InternalType.UnsignedInteger:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [mscorlib]System.Decimal [mscorlib]System.Decimal::op_Implicit(uint32)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}
					break;

				// The native int is widened to int64 first, since Decimal is then built with its
				// int64 constructor.
				case Datatype.InternalType.IntPtr:
					if (newType == Decimal)
                                        {
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "int64 [mscorlib]System.IntPtr::op_Explicit(native int)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int64)", hItem);
						CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", hItem);
					}

					break;
			}
			#endregion
			#endregion
		}
		#endregion

		#region Visual Studio Controls
		/// <summary>
		/// Useful for conversion of TextBoxDateTime to Date
		/// </summary>
		public Datatype GetValueType()
                {
			// Maps a field or control kind to the value kind it holds. TextBoxDecimal and
			// ColumnDecimal give Decimal; List, ComboBox and TreeControl give String; Radio and
			// CheckBox give Boolean. Plain kinds, including Decimal itself, fall through to
			// Object, and the array flag is not carried.
			if (mType == InternalType.TextBoxDecimal || mType == InternalType.ColumnDecimal)
				return Datatype.Decimal;
			else if (mType == InternalType.TextBoxBinary || mType == InternalType.ColumnBinary)
				return Datatype.Binary;
			else if (mType == InternalType.TextBoxDateTime || mType == InternalType.ColumnDateTime)
				return Datatype.Date;
			else if (mType == InternalType.TextBoxString || 
                                       mType == InternalType.ColumnString || 
                                       mType == InternalType.ComboBox || 
                                       mType == InternalType.Multiline || 
                                       mType == InternalType.List || 
                                       mType == InternalType.TreeControl)
				return Datatype.String;
			else if (mType == InternalType.Radio || mType == InternalType.CheckBox)
				return Datatype.Boolean;			
			return Datatype.Object;
		}
		#endregion Visual Studio Controls

                #region Overrides and Convenience members
                /// <summary>
                /// Returns the enum member name, for example 'TextBoxDecimal', which Parse accepts.
                /// The array flag is not shown, so an array of Decimal also prints 'Decimal'.
                /// </summary>
                public override string ToString()
                {
                        return mType.ToString();
                }
                #endregion

       
        #region Singleton Instances
        /// <summary>
        /// <Remarks>
        /// The object in SAL-BEL
        /// </Remarks>
        /// </summary>
        public static readonly Datatype Object = new Datatype(InternalType.Object);
        /// <summary>
        /// The dynamic type in Compiled SAL
        /// </summary>
        public static readonly Datatype ObjectNative = new Datatype(InternalType.ObjectNative);
        /// <summary>
        /// The date in SAL-BEL
        /// </summary>
        public static readonly Datatype Date = new Datatype(InternalType.Date);

        /// <summary>
        /// Each static instance is a non-array value of one kind, except Array. Datatype is a
        /// struct, so reading one of these gives a copy.
        /// </summary>
        public static readonly Datatype Boolean = new Datatype(InternalType.Boolean);

        public static readonly Datatype ReportBindString = new Datatype(InternalType.ReportBindString);

        public static readonly Datatype AnyLongString = new Datatype(InternalType.AnyLongString);

        public static readonly Datatype DateNative = new Datatype(InternalType.DateNative);

        public static readonly Datatype FileHandle = new Datatype(InternalType.FileHandle);

        public static readonly Datatype ClassDefault = new Datatype(InternalType.ClassDefault);

        public static readonly Datatype ActiveX = new Datatype(InternalType.ActiveX);

        public static readonly Datatype ComProxy = new Datatype(InternalType.ComProxy);

        public static readonly Datatype Variant = new Datatype(InternalType.Variant);

        public static readonly Datatype Interface = new Datatype(InternalType.Interface);

        public static readonly Datatype ContextMenu = new Datatype(InternalType.ContextMenu);

        public static readonly Datatype UnknownControl = new Datatype(InternalType.UnknownControl);

        public static readonly Datatype NoneVoid = new Datatype(InternalType.NoneVoid);

        public static readonly Datatype Binary = new Datatype(InternalType.Binary);

        public static readonly Datatype Messageable = new Datatype(InternalType.Messageable);

        public static readonly Datatype StringOrBinary = new Datatype(InternalType.StringOrBinary);

        public static readonly Datatype MessageReturn = new Datatype(InternalType.MessageReturn);

        public static readonly Datatype Resource = new Datatype(InternalType.Resource);

        public static readonly Datatype AnyMenu = new Datatype(InternalType.AnyMenu);

        public static readonly Datatype Nothing = new Datatype(InternalType.Nothing);

        public static readonly Datatype AnyNum = new Datatype(InternalType.AnyNum);

        public static readonly Datatype Long = new Datatype(InternalType.Long);

        public static readonly Datatype Integer = new Datatype(InternalType.Integer);

        public static readonly Datatype TreeNode = new Datatype(InternalType.TreeNode);

        /// <summary>
        /// Inside the struct these instances are referred to by short names, as in newType ==
        /// Decimal in EmitTypeConversion. Because == checks the array flag, such tests match only
        /// non-array values.
        /// </summary>
        public static readonly Datatype Decimal = new Datatype(InternalType.Decimal);

        public static readonly Datatype MessageParam = new Datatype(InternalType.MessageParam);

        public static readonly Datatype AnyNumNative = new Datatype(InternalType.AnyNumNative);

        public static readonly Datatype LongNative = new Datatype(InternalType.LongNative);

        public static readonly Datatype DecimalNative = new Datatype(InternalType.DecimalNative);

        public static readonly Datatype String = new Datatype(InternalType.String);

        public static readonly Datatype StringNative = new Datatype(InternalType.StringNative);

        public static readonly Datatype AnyString = new Datatype(InternalType.AnyString);

        public static readonly Datatype LongString = new Datatype(InternalType.LongString);

        public static readonly Datatype DataObject = new Datatype(InternalType.DataObject);

        public static readonly Datatype Query = new Datatype(InternalType.Query);

        public static readonly Datatype Context = new Datatype(InternalType.Context);

        public static readonly Datatype Connection = new Datatype(InternalType.Connection);

        public static readonly Datatype AnyWindow = new Datatype(InternalType.AnyWindow);

        public static readonly Datatype GeneralWindow = new Datatype(InternalType.GeneralWindow);

        public static readonly Datatype ParentWindow = new Datatype(InternalType.ParentWindow);

        public static readonly Datatype TopLevel = new Datatype(InternalType.TopLevel);

        public static readonly Datatype MDI = new Datatype(InternalType.MDI);

        public static readonly Datatype Form = new Datatype(InternalType.Form);

        public static readonly Datatype WindowHandle = new Datatype(InternalType.WindowHandle);

        public static readonly Datatype SplitterWindow = new Datatype(InternalType.SplitterWindow);

        public static readonly Datatype TabPage = new Datatype(InternalType.TabPage);

        public static readonly Datatype Template = new Datatype(InternalType.Template);

        public static readonly Datatype DialogBox = new Datatype(InternalType.DialogBox);

        public static readonly Datatype Control = new Datatype(InternalType.Control);

        public static readonly Datatype Button = new Datatype(InternalType.Button);

        public static readonly Datatype ProgressBar = new Datatype(InternalType.ProgressBar);

        public static readonly Datatype Spinner = new Datatype(InternalType.Spinner);

        public static readonly Datatype HScrollBar = new Datatype(InternalType.HScrollBar);

        public static readonly Datatype VScrollBar = new Datatype(InternalType.VScrollBar);

        public static readonly Datatype Tabs = new Datatype(InternalType.Tabs);

        public static readonly Datatype ListView = new Datatype(InternalType.ListView);

        public static readonly Datatype MonthCalendar = new Datatype(InternalType.MonthCalendar);

        public static readonly Datatype QuickReport = new Datatype(InternalType.QuickReport);

        public static readonly Datatype SplitterBar = new Datatype(InternalType.SplitterBar);

        public static readonly Datatype Graph = new Datatype(InternalType.Graph);

        public static readonly Datatype AnyField = new Datatype(InternalType.AnyField);

        public static readonly Datatype TextBox = new Datatype(InternalType.TextBox);

        public static readonly Datatype TextBoxString = new Datatype(InternalType.TextBoxString);

        public static readonly Datatype TextBoxDecimal = new Datatype(InternalType.TextBoxDecimal);

        public static readonly Datatype TextBoxDateTime = new Datatype(InternalType.TextBoxDateTime);

        public static readonly Datatype TextBoxBinary = new Datatype(InternalType.TextBoxBinary);

        public static readonly Datatype Multiline = new Datatype(InternalType.Multiline);

        public static readonly Datatype NumericUpDown = new Datatype(InternalType.NumericUpDown);

        public static readonly Datatype DateTimePicker = new Datatype(InternalType.DateTimePicker);

        public static readonly Datatype RichTextBox = new Datatype(InternalType.RichTextBox);

        public static readonly Datatype AnyCheck = new Datatype(InternalType.AnyCheck);

        public static readonly Datatype CheckBox = new Datatype(InternalType.CheckBox);

        public static readonly Datatype Option = new Datatype(InternalType.Option);

        public static readonly Datatype Radio = new Datatype(InternalType.Radio);

        public static readonly Datatype AnyGrid = new Datatype(InternalType.AnyGrid);

        public static readonly Datatype ChildGrid = new Datatype(InternalType.ChildGrid);

        public static readonly Datatype ParentGrid = new Datatype(InternalType.ParentGrid);

        public static readonly Datatype AnyList = new Datatype(InternalType.AnyList);

        public static readonly Datatype List = new Datatype(InternalType.List);

        public static readonly Datatype ComboBox = new Datatype(InternalType.ComboBox);

        public static readonly Datatype TreeView = new Datatype(InternalType.TreeView);

        public static readonly Datatype TreeControl = new Datatype(InternalType.TreeControl);

        public static readonly Datatype VisList = new Datatype(InternalType.VisList);

        public static readonly Datatype VisCombo = new Datatype(InternalType.VisCombo);

        public static readonly Datatype DirListBox = new Datatype(InternalType.DirListBox);

        public static readonly Datatype DirTreeListBox = new Datatype(InternalType.DirTreeListBox);

        public static readonly Datatype DriveListBox = new Datatype(InternalType.DriveListBox);

        public static readonly Datatype DriveComboBox = new Datatype(InternalType.DriveComboBox);

        public static readonly Datatype TreeViewDropDown = new Datatype(InternalType.TreeViewDropDown);

        public static readonly Datatype GroupBox = new Datatype(InternalType.GroupBox);

        public static readonly Datatype Frame = new Datatype(InternalType.Frame);

        public static readonly Datatype AnyPicture = new Datatype(InternalType.AnyPicture);

        public static readonly Datatype Picture = new Datatype(InternalType.Picture);

        public static readonly Datatype Label = new Datatype(InternalType.Label);

        public static readonly Datatype Line = new Datatype(InternalType.Line);

        public static readonly Datatype Column = new Datatype(InternalType.Column);

        public static readonly Datatype ColumnString = new Datatype(InternalType.ColumnString);

        public static readonly Datatype ColumnDecimal = new Datatype(InternalType.ColumnDecimal);

        public static readonly Datatype ColumnDateTime = new Datatype(InternalType.ColumnDateTime);

        public static readonly Datatype ColumnBinary = new Datatype(InternalType.ColumnBinary);

        /// <summary>
        /// The only static instance with IsArray true. The array branches in EmitTypeConversion
        /// compare element kinds against Array.mType.
        /// </summary>
        public static readonly Datatype Array = new Datatype(InternalType.Array);

        public static readonly Datatype Toolbar = new Datatype(InternalType.Toolbar);

        public static readonly Datatype ClassDefinition = new Datatype(InternalType.ClassDefinition);

        public static readonly Datatype StructPtr = new Datatype(InternalType.StructPtr);

        public static readonly Datatype Struct = new Datatype(InternalType.Struct);

        public static readonly Datatype Enumeration = new Datatype(InternalType.Enumeration);

        public static readonly Datatype Navigator = new Datatype(InternalType.Navigator);

        public static readonly Datatype NavPane = new Datatype(InternalType.NavPane);

        public static readonly Datatype GroupSeparator = new Datatype(InternalType.GroupSeparator);

        public static readonly Datatype PaneSeparator = new Datatype(InternalType.PaneSeparator);

        public static readonly Datatype WPFHost = new Datatype(InternalType.WPFHost);

        public static readonly Datatype StringBuilder = new Datatype(InternalType.StringBuilder);

        public static readonly Datatype UnsignedShort = new Datatype(InternalType.UnsignedShort);

        public static readonly Datatype Short = new Datatype(InternalType.Short);

        public static readonly Datatype Float = new Datatype(InternalType.Float);

        public static readonly Datatype Double = new Datatype(InternalType.Double);

        public static readonly Datatype WebService = new Datatype(InternalType.WebService);

        public static readonly Datatype Byte = new Datatype(InternalType.Byte);

        public static readonly Datatype SByte = new Datatype(InternalType.SByte);

        public static readonly Datatype UnsignedInteger = new Datatype(InternalType.UnsignedInteger);

        public static readonly Datatype NamedToolbar = new Datatype(InternalType.NamedToolbar);

	/// <summary>
	/// IntPtr is accepted by the numeric targets in CanBeAssigned and converts only to Decimal in
	/// EmitTypeConversion. ToILString renders it as native int.
	/// </summary>
	public static readonly Datatype IntPtr = new Datatype(InternalType.IntPtr);
        #endregion
  
	}
}
